Imports System.Globalization

Namespace Global.Valvato.Vistable.Infrastructure.Transportation

    ''' <summary>
    ''' The legacy transport kinds. Older files and parts of the code name the same kind in German,
    ''' in English or by an older English name; such names share one value, as the identifiers they
    ''' map to show ("Brückenkran" for Crane and Bruckenkran, "trolly" for Handwagen, "overhead
    ''' conveyor" for Hängeförderer, "conveyor track" for Rollenbahn, "tugger train system" for
    ''' Routenzug, "forklift" for Stapler). The value 1 has no name; the legacy cost table matches it
    ''' by number.
    ''' </summary>
    Public Enum TransportationTypeEnum
        NotSpecified = 0
        Crane = 2
        Bruckenkran = Crane
        ExternalTransportation = 3
        ExterneLogistik = ExternalTransportation
        Handcart = 4
        Handwagen = Handcart
        Trolly = Handcart
        Hanging = 5
        Hangefrderer = Hanging
        OverheadConveyor = Hanging
        Manual = 6
        ManuellerTransport = Manual
        Roller = 7
        Rollenbahn = Roller
        ConveyorTrack = Roller
        Trolley = 8
        Routenzug = Trolley
        Tugger = Trolley
        Other = 9
        Sonstige = Other
        Forklift = 10
        Stapler = Forklift
        Worker = 11
        WerkerDirekt = Worker
        CustomTransport = 12
        Robot = 13
        BulldozerTrack = 14
        Pipes = 15
    End Enum

    ''' <summary>
    ''' A legacy transport kind with its name, as kept by the obsolete TransportCost.
    ''' </summary>
    Public Class TransportationType
        Public Property TransportationType As TransportationTypeEnum
        Public Property Name As String
    End Class

    ''' <summary>
    ''' Gives the display text of a transport kind: the identifier the kind maps to, shown the way
    ''' <see cref="Valvato.Logix.Model.TransportType.HumanReadableIdentifier"/> shows it.
    ''' NotSpecified and kinds without an identifier count as "Sonstige".
    ''' </summary>
    Public Class TransportationTypeEnumStringToLocalizedStringConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Dim identifier As String
            Select Case CType(value, TransportationTypeEnum)
                Case TransportationTypeEnum.Crane : identifier = "Brückenkran"
                Case TransportationTypeEnum.ExternalTransportation : identifier = "ExterneLogistik"
                Case TransportationTypeEnum.Handcart : identifier = "Handwagen"
                Case TransportationTypeEnum.Hanging : identifier = "Hängeförderer"
                Case TransportationTypeEnum.Manual : identifier = "ManuellerTransport"
                Case TransportationTypeEnum.Roller : identifier = "Rollenbahn"
                Case TransportationTypeEnum.Trolley : identifier = "Routenzug"
                Case TransportationTypeEnum.Forklift : identifier = "Stapler"
                Case TransportationTypeEnum.Worker : identifier = "WerkerDirekt"
                Case Else : identifier = "Sonstige"
            End Select
            Return New Valvato.Logix.Model.TransportType(identifier).HumanReadableIdentifier
        End Function

    End Class

End Namespace
