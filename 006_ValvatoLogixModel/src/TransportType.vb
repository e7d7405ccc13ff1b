Imports System.Runtime.Serialization
Imports Valvato.Core

''' <summary>
''' Implementation of <see cref="ITransportType"/>. Represents user defined/selected transport types.
''' </summary>
<DataContract(Name:="TransportType")>
Public Class TransportType
    Inherits ModelBase
    Implements ITransportType
    Implements IComparable

    ''' <summary>
    ''' OptionalField lets older serialized data without this field still load.
    ''' </summary>
    <OptionalField>
    Private _costs As TransportationTypeCost
    <OptionalField>
    Private _identifier As String
    <OptionalField>
    <DataMember(Name:="Icon")>
    Private _icon As String
    <OptionalField>
    Private _humanReadableIdentifierLanguageSpecific As Dictionary(Of String, String)
    ''' <summary>
    ''' Initializers run only on construction. The serializer does not call constructors, so the
    ''' defaults for data lacking these members are set in OnDeserializingSetDefaults.
    ''' </summary>
    <OptionalField>
    Private _IsOneWay As Boolean = False
    <OptionalField>
    Private _CanBeRestrictedToPathways As Boolean = True


    ''' <summary>
    ''' Costs may be Nothing here. Replace then fails because it needs Costs.Document.
    ''' </summary>
    Public Sub New(identifier As String, costs As TransportationTypeCost)
        _identifier = identifier
        _costs = costs
    End Sub

    ''' <summary>
    ''' The new cost object has no Document yet, and Replace needs one.
    ''' </summary>
    Public Sub New(identifier As String)
        _identifier = identifier
        _costs = New TransportationTypeCost()
    End Sub

    <OnDeserializing>
    Private Sub OnDeserializingSetDefaults(context As StreamingContext)
        _CanBeRestrictedToPathways = True
    End Sub

    ''' <summary>
    ''' Contains investment information.
    ''' </summary>
    ''' <value>Investment information of this transport type</value>
    ''' <returns>Investment information of this transport type</returns>
    <DataMember>
    Public Property Costs As TransportationTypeCost Implements ITransportType.Costs
        Get
            Return _costs
        End Get
        Set(value As TransportationTypeCost)
            _costs = value
            RaisePropertyChanged("Costs")
        End Set
    End Property

    ''' <summary>
    ''' Identifier (name) of this transport type.
    ''' </summary>
    ''' <value>Identifier of this transport type</value>
    ''' <returns>Identifier of this transport type</returns>
    <DataMember>
    Public Property Identifier As String Implements ITransportType.Identifier
        Get
            Return _identifier
        End Get
        Set(value As String)
            ' The display name is derived from Identifier, so it is announced as changed too.
            _identifier = value
            RaisePropertyChanged("Identifier")
            RaisePropertyChanged("HumanReadableIdentifier")
        End Set
    End Property

    ''' <summary>
    ''' Icon to be shown in the UI
    ''' </summary>
    ''' <value>Icon name to be used in the UI</value>
    ''' <returns>Icon name to be used in the UI</returns>
    Public Property Icon As String
        Get
            ' Without its own icon the identifier is used. Only the own icon is serialized, so
            ' after reload the fallback still follows identifier changes.
            If String.IsNullOrEmpty(_icon) Then
                Return _identifier
            End If
            Return _icon
        End Get
        Set(value As String)
            _icon = value
            RaisePropertyChanged("Icon")
        End Set
    End Property

    <DataMember>
    Public Property HumanReadableIdentifierLanguageSpecific() As Dictionary(Of String, String)
        Get
            Return _humanReadableIdentifierLanguageSpecific
        End Get
        Set(value As Dictionary(Of String, String))
            ' No change notification is raised when the whole dictionary is swapped.
            _humanReadableIdentifierLanguageSpecific = value
        End Set
    End Property

    ''' <summary>
    ''' This should be shown in the UI instead of the Identifier
    ''' </summary>
    ''' <value>Some more user readable name for the UI</value>
    ''' <returns>Some more user readable name for the UI</returns>
    Public Property HumanReadableIdentifier As String Implements ITransportType.HumanReadableIdentifier
        Get
            ' The display culture comes from the application settings, falling back to en-US if
            ' reading them throws. The setter keys by the same culture.
            Dim currentCultureInfoName As System.Globalization.CultureInfo
            Try
                currentCultureInfoName = PublicSettingsProperty.Settings.CultureInfo
            Catch ex As Exception
                currentCultureInfoName = New System.Globalization.CultureInfo("en-US", False)
            End Try

            ' Matches specific cultures such as "de-DE" or "de-AT". A bare "de" does not match.
            ' Only three built-in identifiers get a German spelling; the rest fall through to the
            ' dictionary.
            If currentCultureInfoName.Name.ToLower.Contains("de-") Then
                Select Case Identifier
                    Case "ExterneLogistik"
                        Return "Externe Logistik"
                    Case "ManuellerTransport"
                        Return "Manueller Transport"
                    Case "WerkerDirekt"
                        Return "Werker direkt"
                End Select
            ElseIf currentCultureInfoName.Name.ToLower.Contains("en-") Then
                ' Both the German built-in identifiers and their English names map to the same
                ' English label, so either form shows the same text.
                Select Case Identifier
                    Case "Brückenkran"
                        Return "gantry crane"
                    Case "gantry crane"
                        Return "gantry crane"
                    Case "ExterneLogistik"
                        Return "external logistics"
                    Case "external logistics"
                        Return "external logistics"
                    Case "Handwagen"
                        Return "trolly"
                    Case "trolly"
                        Return "trolly"
                    Case "Hängeförderer"
                        Return "overhead conveyor"
                    Case "overhead conveyor"
                        Return "overhead conveyor"
                    Case "ManuellerTransport"
                        Return "manually"
                    Case "manually"
                        Return "manually"
                    Case "Rollenbahn"
                        Return "conveyor track"
                    Case "conveyor track"
                        Return "conveyor track"
                    Case "Routenzug"
                        Return "tugger train system"
                    Case "tugger train system"
                        Return "tugger train system"
                    Case "Sonstige"
                        Return "others"
                    Case "others"
                        Return "others"
                    Case "Stapler"
                        Return "forklift"
                    Case "forklift"
                        Return "forklift"
                    Case "WerkerDirekt"
                        Return "worker (direct)"
                    Case "worker (direct)"
                        Return "worker (direct)"
                End Select
            End If

            ' Looks up by the full culture name, e.g. "en-US". A missing key throws and is treated
            ' as empty, and an empty stored name also falls back to Identifier.
            If _humanReadableIdentifierLanguageSpecific IsNot Nothing Then
                Dim currentName = ""
                Try
                    currentName = HumanReadableIdentifierLanguageSpecific.Item(currentCultureInfoName.Name)
                Catch ex As Exception
                    currentName = ""
                End Try
                If currentName.Length > 0 Then
                    Return currentName
                End If
            End If
            Return Identifier
        End Get
        Set(value As String)
            Dim currentCultureInfoName As System.Globalization.CultureInfo
            Try
                currentCultureInfoName = PublicSettingsProperty.Settings.CultureInfo
            Catch ex As Exception
                currentCultureInfoName = New System.Globalization.CultureInfo("en-US", False)
            End Try

            ' Stores the name only for the current display culture. Removing first and then adding
            ' replaces an existing entry, because Add alone throws on a duplicate key.
            If _humanReadableIdentifierLanguageSpecific Is Nothing Then
                _humanReadableIdentifierLanguageSpecific = New Dictionary(Of String, String)
            End If

            If _humanReadableIdentifierLanguageSpecific.ContainsKey(currentCultureInfoName.Name) Then
                Try
                    _humanReadableIdentifierLanguageSpecific.Remove(currentCultureInfoName.Name)
                Catch ex As Exception

                End Try
            End If
            Try
                _humanReadableIdentifierLanguageSpecific.Add(currentCultureInfoName.Name, value)
            Catch ex As Exception

            End Try

            RaisePropertyChanged("HumanReadableIdentifier")
        End Set
    End Property

    ''' <summary>
    ''' Comparing function to be used if member of a list should be ordered
    ''' </summary>
    ''' <param name="obj">Other instance of transport type to compare to</param>
    ''' <returns>See IComparable.CompareTo</returns>
    Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' String.CompareTo compares with the current culture. Nothing sorts first, and an instance
        ' with no Identifier throws.
        If obj Is Nothing Then Return 1
        Dim otherTransportType = TryCast(obj, TransportType)
        If otherTransportType IsNot Nothing Then
            Return Me.Identifier.CompareTo(otherTransportType.Identifier)
        Else
            Throw New ArgumentException("Object is not an TransportationType")
        End If
    End Function


    ''' <summary>
    ''' Flag if this is a one way transport
    ''' </summary>
    ''' <value>Flag if this is a one way transport</value>
    ''' <returns>Flag if this is a one way transport</returns>
    <DataMember>
    Public Property IsOneWay As Boolean Implements ITransportType.IsOneWay
        Get

            ' Built-in identifiers have a fixed answer and ignore the stored flag. The setter
            ' still stores it, and for any other identifier the stored value is returned.
            Select Case Identifier
                Case "Brückenkran", "ExterneLogistik", "ManuellerTransport", "Handwagen", "Stapler", "Sonstige", "WerkerDirekt"
                    Return False
                Case "Rollenbahn", "Hängeförderer", "Routenzug"
                    Return True
                Case Else
                    Return Me._IsOneWay
            End Select

        End Get
        Set(value As Boolean)
            _IsOneWay = value
        End Set
    End Property

    ''' <summary>
    ''' Flag if transport cost should be restricted to Allowed pathway connections
    ''' </summary>
    ''' <value>Flag if transport cost should be restricted to Allowed pathway connections</value>
    ''' <returns>Flag if transport cost should be restricted to Allowed pathway connections</returns>
    <DataMember>
    Public Property CanBeRestrictedToPathways As Boolean Implements ITransportType.CanBeRestrictedToPathways
        Get
            ' Same rule as IsOneWay: built-in identifiers override the stored flag. "Brückenkran"
            ' and "WerkerDirekt" can never be restricted to pathways.
            Select Case Identifier
                Case "Brückenkran", "WerkerDirekt"
                    Return False
                Case "ExterneLogistik", "Handwagen", "Hängeförderer", "ManuellerTransport", "Routenzug", "Stapler", "Sonstige", "Rollenbahn"
                    Return True
                Case Else
                    Return Me._CanBeRestrictedToPathways
            End Select
        End Get
        Set(value As Boolean)
            _CanBeRestrictedToPathways = value
        End Set
    End Property

    ''' <summary>
    ''' Flag to determine if it is a system internal transport type
    ''' </summary>
    ''' <value>Flag if its a system internal transport type</value>
    ''' <returns>Flag if its a system internal transport type</returns>
    <IgnoreDataMember>
    Public ReadOnly Property IsSystemInternalTransportType As Boolean Implements ITransportType.IsSystemInternalTransportType
        Get
            ' Only the German built-in identifiers count. A type named with the English label,
            ' e.g. "forklift", is not system internal.
            Select Case Identifier
                Case "Brückenkran", "ExterneLogistik", "Handwagen", "Hängeförderer", "ManuellerTransport", "Rollenbahn", "Routenzug", "Stapler", "Sonstige", "WerkerDirekt"
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Completly replaces this transport type by another transport type. All transport connections etc. affected will be disconnected and re-connected to the new transport type.
    ''' </summary>
    ''' <param name="newTransportType">The new transport type instance which will replace this one</param>
    Public Sub Replace(ByRef newTransportType As ITransportType) Implements ITransportType.Replace
        ' Checks run in this order: missing argument, built-in type, missing document. The cast
        ' fails for an ITransportType that is not a TransportType.
        If newTransportType Is Nothing Then
            Throw New NullReferenceException("no TransportType given to be replaced by")
        End If
        If Me.IsSystemInternalTransportType Then
            Throw New ConstraintException("system internal TransportTypes cannot be replaced")
        End If
        If Costs Is Nothing OrElse Costs.Document Is Nothing Then
            Throw New NullReferenceException("no document found")
        End If
        Try
            Costs.Document.ProductionProgram.ReplaceTransportType(Me, CType(newTransportType, TransportType))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Flag if this is a not available TransportType
    ''' </summary>
    ''' <value>Flag if this is a not available TransportType</value>
    ''' <returns>Flag if this is a not available TransportType</returns>
    Public ReadOnly Property HasNoCosts() As Boolean Implements ITransportType.HasNoCosts
        Get
            ' Exact, case-sensitive match on "N/A".
            If Identifier = "N/A" Then Return True
            Return False
        End Get
    End Property
End Class
