' Holds a production program together with its catalogue of transport types, its dirty state and
' its journals, and handles cloning, import, export and repair of loaded data. The constructor
' builds a fresh program with an empty type list and fills it with ten default transport types. A
' deserialized or cloned instance gets none of that, so InitAfterDeserialized must run afterwards:
' it recreates the undo/redo and auto-complete journals and reconciles each transport with the
' type list. When the loaded list is empty, it converts legacy per-enum cost entries into types,
' adds the missing defaults and binds every transport to a type by identifier, in that order. The
' identifier strings in the conversion, the defaults and the binding must match exactly for those
' lookups to succeed.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports Valvato.Logix.Model.ImportExport
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml
Imports Valvato.Logix.Model.UndoRedo

''' <summary>
''' IsReference keeps object identity during serialization. The program is built with this document
''' as its owner and refers back to it, so this cycle is written once rather than followed
''' endlessly, and Clone relies on the same setting.
''' </summary>
<DataContract(IsReference:=True)>
Public Class Document
    Implements INotifyPropertyChanged
    Implements System.ICloneable
#Region "Events"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the given name. The IsDirty setter calls it on every assignment,
    ''' even when the value does not change.
    ''' </summary>
    Protected Overridable Sub RaisePropertyChanged(ByVal [property] As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs([property]))
    End Sub
#End Region
#Region "constructor"

    ''' <summary>
    ''' DataContractSerializer does not run this constructor when it reads a document, so everything
    ''' set up here must also be rebuilt by InitAfterDeserialized after loading or cloning.
    ''' </summary>
    Public Sub New()
        ' The journals are excluded from serialization and are created only here and in
        ' InitAfterDeserialized. IsDirty reads UndoRedoJournal without a null check, so it must
        ' exist before IsDirty is read.
        Me.UndoRedoJournal = New UndoRedoJournal()
        Me.AutoCompleteJournal = New AutoCompleteJournal()
        Me.AutoCompleteJournalLoadCarrier = New AutoCompleteJournal()

        ' On a freshly constructed instance the backing field is still Nothing, so this branch
        ' always runs. It creates a program owned by this document, and DeleteFirstProductLine
        ' later reaches the document back through ProductionProgram.Document.
        If (Me.ProductionProgram Is Nothing) Then
            Me.ProductionProgram = New ProductionProgram(Me)

        End If

        If (Me.ProductionProgram IsNot Nothing) Then
            ' The list is replaced with an empty collection before the defaults are added, so a
            ' new document starts with exactly the ten default transport types and nothing else.
            Me.ProductionProgram.TransportTypeList = New ObservableCollection(Of TransportType)()
        End If


        CreateDefaultTransportTypes()
    End Sub
#End Region

    ''' <summary>
    ''' Not serialized, so it is empty after loading or cloning until a caller sets it. IsNew
    ''' depends only on whether this is empty.
    ''' </summary>
    <IgnoreDataMember>
    Public Property FullFilePath As String

    ''' <summary>
    ''' OptionalField lets formatter-based deserialization accept a stream that lacks this field.
    ''' The property below carries the DataMember used by DataContractSerializer.
    ''' </summary>
    <OptionalField> Private _productionProgram As ProductionProgram

    <DataMember>
    Public Property ProductionProgram As ProductionProgram
        Get
            Return _productionProgram
        End Get
        Set(value As ProductionProgram)
            _productionProgram = value
        End Set
    End Property

    ''' <summary>
    ''' Flag whether the document content was converted from a legacy Vistable format
    ''' </summary>
    <OptionalField> Private _isLegacyFlowTableConverted As Boolean

    ''' <summary>
    ''' Flag whether the document was saved by VISTABLE GUI. For older version of the GUI
    ''' this value is overwritten by False
    ''' </summary>
    ''' <remarks>This flag is serialized.</remarks>
    <OptionalField> Private _isSavedFromVistableGui As Boolean

    ''' <summary>
    ''' Flag whether a document was modified since load/save and needs to get saved.
    ''' </summary>
    ''' <remarks>This flag is not serialized.</remarks>
    <IgnoreDataMember> Private _isDirty As Boolean = False

    <DataMember>
    Public Property IsLegacyFlowTableConverted As Boolean
        Get
            Return _isLegacyFlowTableConverted
        End Get
        Set(value As Boolean)
            _isLegacyFlowTableConverted = value
        End Set
    End Property

    <DataMember>
    Public Property IsSavedFromVistableGui As Boolean
        Get
            Return _isSavedFromVistableGui
        End Get
        Set(value As Boolean)
            _isSavedFromVistableGui = value
        End Set
    End Property

    ''' <summary>
    ''' Combines the explicit flag with pending undo history, so edits recorded in the journal count
    ''' as changes even if nobody set the flag.
    ''' </summary>
    <IgnoreDataMember>
    Public Property IsDirty As Boolean
        Get
            ' Or evaluates both operands, so UndoRedoJournal must be non-null here. Example: with
            ' _isDirty False and two executable undo actions the result is True; after assigning
            ' False the journal is reset and the result becomes False.
            Return Me._isDirty Or (Me.UndoRedoJournal.ExecutableUndoActions() > 0)
        End Get
        Set(value As Boolean)
            Me._isDirty = value
            ' Clearing the flag also resets the journal, because otherwise leftover undo actions
            ' would keep the getter returning True. Setting True leaves the journal untouched.
            If Me.UndoRedoJournal IsNot Nothing AndAlso Not value Then _
                Me.UndoRedoJournal.Reset()
            RaisePropertyChanged("IsDirty")
        End Set
    End Property

    ''' <summary>
    ''' True while no file path is set, which also covers a document produced by Clone.
    ''' </summary>
    <IgnoreDataMember>
    Public ReadOnly Property IsNew As Boolean
        Get
            Return String.IsNullOrEmpty(Me.FullFilePath)
        End Get
    End Property

    <IgnoreDataMember>
    Public Property UndoRedoJournal As IUndoRedoJournal

    <IgnoreDataMember>
    Public Property AutoCompleteJournal As IAutoCompleteJournal

    <IgnoreDataMember>
    Public Property AutoCompleteJournalLoadCarrier As IAutoCompleteJournal

    ''' <summary>
    ''' Must be called after deserialization, because the serializer skips the constructor and all
    ''' ignored members are Nothing. An empty or missing TransportTypeList marks legacy data and
    ''' takes the conversion path; otherwise existing transports are matched against the stored
    ''' list.
    ''' </summary>
    Public Sub InitAfterDeserialized()
        Me.UndoRedoJournal = New UndoRedoJournal()
        Me.AutoCompleteJournal = New AutoCompleteJournal(Me.ProductionProgram)
        Me.AutoCompleteJournalLoadCarrier = CreateAutoCompleteJournalForLoadCarriers()
        ' Order matters here. The conversion runs first so that converted legacy costs occupy
        ' their identifiers, and CreateDefaultTransportTypes then adds only the identifiers still
        ' missing. Binding the transports runs last, so every default identifier is already
        ' present when it is looked up.
        If ((Me.ProductionProgram.TransportTypeList Is Nothing) OrElse
            (Me.ProductionProgram.TransportTypeList.Count < 1)) Then
            ConvertTransportTypeEnumToTransportTypeList()
            CreateDefaultTransportTypes()
            ConvertTransportsOfProductFamilies()
        Else
            ' Product lines with no transports list, or an empty one, are skipped.
            For Each pl As ProductLine In Me.ProductionProgram.ProductLines
                If pl.Transports Is Nothing OrElse pl.Transports.Count = 0 Then
                    Continue For
                End If
                For Each t As Transport In pl.Transports
                    Dim matchingType As TransportType = Nothing

                    ' First throws when nothing matches. It also throws when the transport has no
                    ' TransportType, since the query reads its Identifier. Both cases end as
                    ' Nothing, and the transport is left unchanged.
                    Try
                        'LINQ to find TransportType this Transport is tied to
                        matchingType = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = t.TransportType.Identifier
                                     Select item).First()
                    Catch ex As Exception
                        matchingType = Nothing
                    End Try

                    ' The list entry and the transport's own type share an identifier but may be
                    ' separate objects; their hash codes decide whether to swap them.
                    If matchingType IsNot Nothing AndAlso matchingType.GetHashCode() <> t.TransportType.GetHashCode() Then
                        'costs are different -> use costs of deserialized production program
                        Me.ProductionProgram.TransportTypeList.Remove(matchingType)
                        t.TransportType.Costs = matchingType.Costs
                        Me.ProductionProgram.TransportTypeList.Add(t.TransportType)
                    End If

                Next


            Next
        End If
    End Sub

    ''' <summary>
    ''' Collects one entry for every transport that has a LoadCarrier, visiting product lines and
    ''' transports in collection order. A transport without a load carrier adds nothing.
    ''' </summary>
    Friend Function CreateAutoCompleteJournalForLoadCarriers() As IAutoCompleteJournal
        Dim autoCompleteJournalLoadCarriers As AutoCompleteJournal = New AutoCompleteJournal()

        ' Any exception, such as a product line whose Transports is Nothing, ends the scan
        ' silently. The journal is then returned with only the entries gathered up to that point.
        Try
            For Each pl As ProductLine In Me.ProductionProgram.ProductLines
                For Each t As Transport In pl.Transports
                    If t.LoadCarrier IsNot Nothing Then
                        Dim entry As IAutoCompleteEntry(Of LoadCarrier) = New AutoCompleteEntryLoadCarrier(t.LoadCarrier)
                        autoCompleteJournalLoadCarriers.Add(entry)
                    End If
                Next
            Next
        Catch ex As Exception

        End Try


        Return autoCompleteJournalLoadCarriers
    End Function


    ''' <summary>
    ''' Generates a formated string representing a detailed summary of the document content
    ''' </summary>
    <IgnoreDataMember> ' --> DO NOT SERIALIZE THIS
    Public ReadOnly Property ContentDetails() As String
        Get
            ' Returns an empty string when there is no program or no product line collection,
            ' instead of a summary with zero counts.
            If Me.ProductionProgram Is Nothing Then Return ""
            If Me.ProductionProgram.ProductLines Is Nothing Then Return ""

            Dim details As String = ""
            Dim transports As Integer
            Dim operations As Integer
            ' The count includes entries that are Nothing, although those add no operations,
            ' transports or detail text.
            Dim products As Integer = Me.ProductionProgram.ProductLines.Count
            For Each pl As ProductLine In Me.ProductionProgram.ProductLines
                If pl Is Nothing Then
                    ' Leer
                Else
                    If pl.Operations IsNot Nothing Then
                        operations += pl.Operations.Count
                    End If
                    If pl.Transports IsNot Nothing Then
                        transports += pl.Transports.Count
                    End If
                    ' A product line without a name still adds to the totals but gets no segment
                    ' in the detail text. Segments after the first are joined with " | ".
                    If pl.Name IsNot Nothing Then
                        If details.Length > 0 Then
                            details &= " | " & pl.Name & "[Op=" & If(pl.Operations Is Nothing, 0, pl.Operations.Count) & " ; T=" & If(pl.Transports Is Nothing, 0, pl.Transports.Count) & "]"
                        Else
                            details = pl.Name & "[Op=" & If(pl.Operations Is Nothing, 0, pl.Operations.Count) & " ; T=" & If(pl.Transports Is Nothing, 0, pl.Transports.Count) & "]"
                        End If
                    End If
                End If
            Next

            ' Example: lines "A" with 3 operations and 2 transports, and "B" with both collections
            ' Nothing, give "Product lines=2 ( A[Op=3 ; T=2] | B[Op=0 ; T=0] ) transports=2
            ' operations=3".
            Return "Product lines=" & products & " ( " & details & " ) transports=" & transports & " operations=" & operations

        End Get
    End Property

#Region "Import/Export"

    ''' <summary>
    ''' Convert FoG file to document
    ''' </summary>
    ''' <param name="file"></param>
    ''' <param name="overwrite">[optional] whether to overwrite the existing document or to add new imported entries</param>
    ''' <returns>String containing error messages, notices, warnings</returns>
    ''' <remarks></remarks>
    Public Function ImportFoG(ByVal file As String, ByVal resources As List(Of Resource), Optional ByVal overwrite As Boolean = True) As String
        ' Each import builds a new Importer from the given resources and passes this document to
        ' it. The returned text is whatever the importer reports.
        Return New Importer(resources).ImportFoG(file, Me, overwrite)
    End Function

    Public Function ImportTable(ByVal file As String, ByVal resources As List(Of Resource), Optional ByVal overwrite As Boolean = True) As String
        Return New Importer(resources).ImportTable(file, Me, overwrite)
    End Function

    Public Function ImportMatrix(ByVal file As String, ByVal resources As List(Of Resource), Optional ByVal overwrite As Boolean = True) As String
        Return New Importer(resources).ImportMatrix(file, Me, overwrite)
    End Function

    ''' <summary>
    ''' Does nothing on an empty list. It requires ProductLines to be non-null, because Count is
    ''' read without a check.
    ''' </summary>
    Public Sub DeleteFirstProductLine()
        If Me.ProductionProgram.ProductLines.Count = 0 Then
            Exit Sub
        End If

        Me.ProductionProgram.ProductLines.RemoveAt(0)
        ' Goes through the program's back-reference, which the constructor set to this document,
        ' to flag the change.
        Me.ProductionProgram.Document.IsDirty = True
    End Sub

    ''' <summary>
    ''' Returns an empty string on success and the exception message when an IOException occurs.
    ''' Other exception types are not caught here and reach the caller.
    ''' </summary>
    Public Function Export(ByVal file As String) As String
        Dim msg As String = ""
        Dim exp As New Exporter()
        Try
            exp.Export(file, Me)
        Catch ioex As IOException
            msg = ioex.Message
        End Try
        Return msg
    End Function

#End Region

    ''' <summary>
    ''' Rebuilds the type list from the legacy TransportationTypeCosts, one new TransportType per
    ''' entry. Entries that map to the same identifier are all added, with no merging.
    ''' </summary>
    Private Sub ConvertTransportTypeEnumToTransportTypeList()
        ' Any list already present is discarded, so only converted entries are in it when
        ' CreateDefaultTransportTypes runs next.
        Me.ProductionProgram.TransportTypeList = New ObservableCollection(Of TransportType)()
        If Me.ProductionProgram IsNot Nothing AndAlso Me.ProductionProgram.TransportationTypeCosts IsNot Nothing Then
            For Each ttc As TransportCost In Me.ProductionProgram.TransportationTypeCosts
                Dim identifier As String = ""

                ' These identifier strings must match the ones in CreateDefaultTransportTypes and
                ' ConvertTransportsOfProductFamilies. An enum value outside these cases leaves the
                ' identifier at its initial value.
                Select Case ttc.TransportationType.TransportationType
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Bruckenkran
                        identifier = "Brückenkran"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.ExterneLogistik
                        identifier = "ExterneLogistik"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Handwagen
                        identifier = "Handwagen"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Hangefrderer
                        identifier = "Hängeförderer"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.ManuellerTransport
                        identifier = "ManuellerTransport"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Rollenbahn
                        identifier = "Rollenbahn"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Routenzug
                        identifier = "Routenzug"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Sonstige
                        identifier = "Sonstige"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Stapler
                        identifier = "Stapler"
                    Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.WerkerDirekt
                        identifier = "WerkerDirekt"
                End Select

                ' The cost values are copied into a new TransportationTypeCost rather than reusing
                ' the legacy object, and the owning Document is carried over from the legacy
                ' entry.
                Dim ttcNew As New TransportationTypeCost()
                ttcNew.CostPerMeter = ttc.CostPerMeter
                ttcNew.Document = ttc.Document
                ttcNew.FixedInvestmentCosts = ttc.FixedInvestmentCosts
                ttcNew.HasFixedInvestmentCosts = ttc.HasFixedInvestmentCosts
                ttcNew.HasVariableInvestmentCosts = ttc.HasVariableInvestmentCosts
                ttcNew.VariableInvestmentCosts = ttc.VariableInvestmentCosts
                Dim tt As New TransportType(identifier, ttcNew)


                tt.Document = ttc.Document
                Me.ProductionProgram.TransportTypeList.Add(tt)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Ensures every transport refers to a TransportType and that this type is reachable in the
    ''' program's list by its identifier.
    ''' </summary>
    Private Sub ConvertTransportsOfProductFamilies()
        If ((Me.ProductionProgram IsNot Nothing) AndAlso (Me.ProductionProgram.ProductLines IsNot Nothing)) Then
            For Each pf As ProductLine In Me.ProductionProgram.ProductLines
                If pf.Transports Is Nothing Then Continue For
                For Each currentTransport As Transport In pf.Transports
                    ' A transport without a type comes from legacy data. Its enum Type is mapped
                    ' to the same identifier strings as in the conversion and looked up in the
                    ' list.
                    If currentTransport.TransportType Is Nothing Then
                        'legacy Vistable -> no TransportType tied to the Transport
                        Dim t As TransportType = Nothing

                        ' Each branch uses First, which throws when no entry matches. The empty
                        ' Catch leaves t as Nothing, which the block below handles.
                        Select Case currentTransport.Type
                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Bruckenkran
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "Brückenkran"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.ExterneLogistik
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "ExterneLogistik"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Handwagen
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "Handwagen"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Hangefrderer
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "Hängeförderer"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.ManuellerTransport
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "ManuellerTransport"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Rollenbahn
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "Rollenbahn"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Routenzug
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "Routenzug"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Sonstige
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "Sonstige"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.Stapler
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "Stapler"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                            Case Vistable.Infrastructure.Transportation.TransportationTypeEnum.WerkerDirekt
                                Try
                                    'LINQ to find TransportType this Transport is tied to
                                    t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                         Where item.Identifier = "WerkerDirekt"
                                         Select item).First()
                                Catch ex As Exception
                                End Try

                        End Select

                        ' Reached when the lookup failed or the enum value is outside the listed
                        ' cases. In the InitAfterDeserialized order all ten default identifiers
                        ' are already present, so mostly the second case leads here.
                        If t Is Nothing Then
                            'Transporttype NOT found --> create new one
                            t = New TransportType("Unknown", New TransportationTypeCost())
                            t.Document = Me
                            Try
                                Me.ProductionProgram.TransportTypeList.Add(t)
                            Catch ex As Exception
                            End Try

                        End If
                        ' Every transport that takes this branch leaves with a non-null
                        ' TransportType.
                        currentTransport.TransportType = t

                    Else
                        'Transporttype already tied to the Transport
                        Dim t As TransportType = Nothing
                        ' For a transport that already has a type, only the identifier is
                        ' compared. FirstOrDefault gives Nothing instead of throwing when no entry
                        ' matches.
                        Try
                            'LINQ to find TransportType this Transport is tied to
                            t = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                                     Where item.Identifier = currentTransport.TransportType.Identifier
                                                     Select item).FirstOrDefault()
                        Catch ex As Exception
                            t = Nothing
                        End Try

                        ' The transport's own instance is added to the list only when no entry
                        ' with its identifier exists. A transport whose identifier is already
                        ' present keeps its instance, and the list keeps its entry.
                        If t Is Nothing Then
                            Try
                                Me.ProductionProgram.TransportTypeList.Add(currentTransport.TransportType)
                            Catch ex As Exception
                            End Try

                        End If
                    End If
                Next
            Next
        End If
    End Sub


    ''' <summary>
    ''' For each of the ten identifiers, adds a type with fresh costs only when no entry with that
    ''' identifier exists. A repeated call therefore adds nothing, and entries from the legacy
    ''' conversion keep their costs. TransportTypeList must be non-null, because the Add calls are
    ''' not guarded.
    ''' </summary>
    Public Sub CreateDefaultTransportTypes()
        Dim t As TransportType
        Dim tc As TransportationTypeCost

        Dim result As TransportType = Nothing

        ' An exception during the lookup is treated as not found, so a new default is added.
        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "Brückenkran"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        ' Brückenkran, Handwagen and Stapler are created with fixed investment costs only.
        ' Hängeförderer, Rollenbahn, Routenzug and Sonstige get both fixed and variable.
        ' ExterneLogistik, ManuellerTransport and WerkerDirekt get neither.
        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = True
            tc.HasVariableInvestmentCosts = False
            t = New TransportType("Brückenkran", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

        ' The result is cleared before every lookup, so a failed query cannot leave the previous
        ' identifier's match in place.
        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "ExterneLogistik"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = False
            tc.HasVariableInvestmentCosts = False
            t = New TransportType("ExterneLogistik", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "Handwagen"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = True
            tc.HasVariableInvestmentCosts = False
            t = New TransportType("Handwagen", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "Hängeförderer"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = True
            tc.HasVariableInvestmentCosts = True
            t = New TransportType("Hängeförderer", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "ManuellerTransport"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = False
            tc.HasVariableInvestmentCosts = False
            t = New TransportType("ManuellerTransport", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "Rollenbahn"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = True
            tc.HasVariableInvestmentCosts = True
            t = New TransportType("Rollenbahn", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If


        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "Routenzug"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = True
            tc.HasVariableInvestmentCosts = True
            t = New TransportType("Routenzug", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "Sonstige"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = True
            tc.HasVariableInvestmentCosts = True
            t = New TransportType("Sonstige", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "Stapler"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = True
            tc.HasVariableInvestmentCosts = False
            t = New TransportType("Stapler", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

        result = Nothing

        Try
            'LINQ to find TransportType this Transport is tied to
            result = (From item As TransportType In Me.ProductionProgram.TransportTypeList
                                     Where item.Identifier = "WerkerDirekt"
                                     Select item).FirstOrDefault()
        Catch ex As Exception
            result = Nothing
        End Try

        If result Is Nothing Then
            tc = New TransportationTypeCost()
            tc.Document = Me
            tc.HasFixedInvestmentCosts = False
            tc.HasVariableInvestmentCosts = False
            t = New TransportType("WerkerDirekt", tc)
            t.Document = Me
            Me.ProductionProgram.TransportTypeList.Add(t)
        End If

    End Sub

    ''' <summary>
    ''' Makes a deep copy by writing this document to memory and reading it back with
    ''' DataContractSerializer. Only serialized members are copied, so the copy has no journals, an
    ''' empty FullFilePath and a cleared _isDirty until the caller sets them.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim newDocument As Document = Nothing
        ' The fifth argument turns on preservation of object references. Shared objects, such as
        ' one TransportType used by several transports, stay shared in the copy, and
        ' back-references to the document do not recurse.
        Dim ds As New DataContractSerializer(GetType(Document), Nothing, Integer.MaxValue, False, True, Nothing)


        Using memoryStream As New MemoryStream()
            ds.WriteObject(memoryStream, Me)
            ' The stream has to be rewound to the start, because after writing its position is at
            ' the end, where reading would find no data.
            memoryStream.Position = 0
            newDocument = DirectCast(New DataContractSerializer(GetType(Document), Nothing, Integer.MaxValue, False, True, Nothing).ReadObject(memoryStream), Document)
            memoryStream.Close()
        End Using
        ' Like any deserialized document, the copy needs InitAfterDeserialized before IsDirty or
        ' the journals are used.
        Return newDocument

    End Function
End Class
