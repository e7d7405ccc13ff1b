' Defines the serializable data model of a production program. ProductionProgram owns the product
' lines and the list of transport types, ProductLine owns its operations, transports and display
' data, and Resource carries a name and a GUID. Property setters report changes through the
' inherited RaisePropertyChanged. Transports point at transport type objects by reference, so
' deleting or replacing a type rewires every transport in every product line before the type
' leaves the list. ProductLine.ReplaceDocument moves a line into another document, matching
' transport types by identifier and registering its load carriers and conveyed items in that
' document's autocomplete journals.
Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary


<DataContract(Name:="ProductionProgram", IsReference:=True)>
Partial Public Class ProductionProgram
    Inherits ModelBase

    ''' <summary>
    ''' Public lock object that data contract serialization skips. The serializer does not run
    ''' constructors or field initializers, so this would be Nothing after loading, which is why
    ''' OnDeserialized creates it again.
    ''' </summary>
    <System.Runtime.Serialization.IgnoreDataMember>
    Public _synclockProductLines As New Object()
#Region "Data Members"

    Private _name As String
    Private _duration As String
    ''' <summary>
    ''' The initializer only applies to objects built with New. After deserialization the collection
    ''' is whatever the stored data holds.
    ''' </summary>
    Private _productLines As New System.Collections.ObjectModel.ObservableCollection(Of ProductLine)
    Private _transportationTypeCosts As New ObservableCollection(Of TransportCost)


    ''' <summary>
    ''' This is the field that is actually stored. TransportTypeList only wraps it. Data saved
    ''' without this member leaves it Nothing, and ReplaceTransportType and ReplaceDocument create
    ''' an empty list in that case.
    ''' </summary>
    <OptionalField(VersionAdded:=2)>
    <DataMember>
    Public TransportTypeListSerialized As ObservableCollection(Of TransportType)

    ''' <summary>
    ''' Exposed through BiasValues, whose setter raises no change notification.
    ''' </summary>
    Private _BiasValues As List(Of BiasValues)

#End Region

    ' this constructor is called within the document when creating a new ProdUctionProgram (during document creating or during deserialization)
    Public Sub New(document As Document)


        ' Document must be set first and must have an UndoRedoJournal, otherwise the next line
        ' throws before the Try is entered.
        Me.Document = document

        Me.Document.UndoRedoJournal.RecordChanges = False
        Try

            ' resume saving document state into the undo/redo buffer
        Finally
            ' The Finally switches recording back on even if the guarded block throws, so the
            ' journal is never left disabled.
            Me.Document.UndoRedoJournal.RecordChanges = True
        End Try

    End Sub

#Region "Public Properties"

    <DataMember()>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so replacing Nothing with ""
            ' raises no notification.
            If _name <> value Then
                _name = value

                ' raise notification, that some property on the object has been changed
                RaisePropertyChanged("Name")

            End If
        End Set
    End Property

    <DataMember()>
    Public Property Duration() As String
        Get
            Return _duration
        End Get
        Set(value As String)
            If _duration <> value Then
                _duration = value

                ' raise notification, that some property on the object has been changed
                RaisePropertyChanged("Duration")

            End If
        End Set
    End Property

    <DataMember()>
    Public Property ProductLines() As ObservableCollection(Of ProductLine)
        Get
            Return _productLines
        End Get
        Set(value As ObservableCollection(Of ProductLine))
            ' No equality check, so the notification fires even when the same collection instance
            ' is assigned again.
            _productLines = value

            ' raise notification, that some property on the object has been changed
            RaisePropertyChanged("ProductLines")
        End Set
    End Property

    ''' <summary>
    ''' Still a DataMember, so older stored cost data keeps loading and saving alongside the newer
    ''' transport type list.
    ''' </summary>
    <Obsolete("please use Property TransportTypeList")>
    <DataMember()>
    Public Property TransportationTypeCosts() As ObservableCollection(Of TransportCost)
        Get
            Return _transportationTypeCosts
        End Get
        Set(value As ObservableCollection(Of TransportCost))
            _transportationTypeCosts = value

            ' raise notification, that some property on the object has been changed
            RaisePropertyChanged("TransportationTypeCosts")
        End Set
    End Property

    ''' <summary>
    ''' Not a DataMember itself. Reads and writes go straight to TransportTypeListSerialized, so
    ''' both names always refer to the same collection.
    ''' </summary>
    Public Property TransportTypeList() As ObservableCollection(Of TransportType)
        Get
            Return TransportTypeListSerialized
        End Get

        Set(value As ObservableCollection(Of TransportType))
            TransportTypeListSerialized = value

            ' raise notification, that some property on the object has been changed
            RaisePropertyChanged("TransportTypeList")
        End Set
    End Property

#End Region

    ''' <summary>
    '''  this function is called during the deserialization of this class.
    ''' </summary>
    ''' <param name="context"></param>
    <OnDeserialized()>
    Private Sub OnDeserialized(context As StreamingContext)
        ' Restores the lock object, because the field initializer is skipped when an instance is
        ' created by deserialization.
        Me._synclockProductLines = New Object()
    End Sub

    ''' <summary>
    ''' Returns False without touching anything when the type is internal or when no "Sonstige"
    ''' fallback exists. Otherwise every transport that references the exact instance is moved to
    ''' the fallback, the type is removed from the list, and the method returns True.
    ''' </summary>
    Public Function DeleteTransportType(value As TransportType) As Boolean
        If value.IsSystemInternalTransportType Then Return False 'Baustein-interner TransportType -> nicht löschbar!
        Dim fallbackType As TransportType
        Try
            ' First throws when no element matches, and the query throws when the list is Nothing.
            ' Both cases are caught below, and the method gives up before any transport has been
            ' changed.
            fallbackType = (From item In Me.TransportTypeList Where item.Identifier = "Sonstige" Select item).First
        Catch ex As Exception
            fallbackType = Nothing
            Return False
        End Try
        For Each pl In ProductLines
            For Each t In pl.Transports
                ' The comparison is by reference, so a different object that has the same
                ' Identifier is left alone.
                If t.TransportType Is value Then
                    t.TransportType = fallbackType
                End If
            Next
        Next
        Try
            ' Remove returns False for an absent item rather than throwing. Any exception here is
            ' swallowed, and the method still reports success.
            Me.TransportTypeList.Remove(value)
        Catch ex As Exception

        End Try
        Return True
    End Function

    'in einer Modellierung kann es mehrere identische Transporttypen  geben -> wichtig, da aus der Modellierung unterschiedliche Bausteinpaarungen resultieren können
    'es gibt keine "leeren" Identifier. In diesem Fall "Empty" einsetzen (vgl. .XAML
    Public Function ReplaceTransportType(oldTransportType As TransportType, newTransportType As TransportType) As Boolean
        ' Example: old type A and a new type B that is not yet in the list, with Identifier "X". B
        ' is appended, every transport that pointed at A now points at B, A is removed, and the
        ' method returns True.
        If oldTransportType.IsSystemInternalTransportType Then Return False 'Baustein-interner TransportType -> nicht löschbar!
        Dim _newTransportType As TransportType = Nothing

        Try
            ' The lookup is by reference, not by Identifier. A new type with the same identifier
            ' as an existing one is therefore added as a separate entry, which the comment above
            ' allows.
            _newTransportType = (From item In Me.TransportTypeList Where item Is newTransportType Select item).First
        Catch ex As Exception
            _newTransportType = Nothing
        End Try

        'falls ein Transporttype mit dem identifier noch nicht existiert, wird er als neuer transporttype hinzugefügt
        If _newTransportType Is Nothing Then
            ' A new type with no identifier is rejected before any change is made, so the list and
            ' the transports stay untouched.
            If newTransportType.Identifier Is Nothing OrElse newTransportType.Identifier.Length < 1 Then
                Return False
            End If
            If Me.TransportTypeList Is Nothing Then
                Me.TransportTypeList = New ObservableCollection(Of TransportType)
            End If
            Me.TransportTypeList.Add(newTransportType)
            _newTransportType = newTransportType
        End If
        If _newTransportType Is Nothing Then
            Return False
        End If

        'alle transporte, welche den oldTransportType referenzieren werden auf _newTransportType umgelenkt
        If Not ProductLines Is Nothing Then
            For Each pl In ProductLines
                If Not pl.Transports Is Nothing Then
                    For Each t In pl.Transports
                        ' Only the exact old instance is redirected. Null product line or
                        ' transport collections are skipped rather than failing.
                        If t.TransportType Is oldTransportType Then
                            t.TransportType = _newTransportType
                        End If
                    Next
                End If
            Next
        End If

        Try
            ' Removal happens only after all references have been moved, so no transport is left
            ' pointing at a type outside the list.
            Me.TransportTypeList.Remove(oldTransportType)
        Catch ex As Exception

        End Try
        Return True
    End Function

#Region "Public Properties"

    ''' <summary>
    ''' Stored with the program, but assigning it raises no change notification.
    ''' </summary>
    <DataMember()>
    Public Property BiasValues() As List(Of BiasValues)
        Get
            Return _BiasValues
        End Get
        Set(value As List(Of BiasValues))
            _BiasValues = value

        End Set
    End Property

#End Region

End Class

<DataContract(Name:="ProductLine")>
Partial Public Class ProductLine
    Inherits ModelBase


#Region "Data Members"

    ''' <summary>
    ''' Data saved without this member leaves the name Nothing.
    ''' </summary>
    <OptionalField()>
    Private _name As String

    <OptionalField()>
    Private _quantity As Integer = 1

    Private _Operations As ObservableCollection(Of Operation)
    Private _Transports As ObservableCollection(Of Transport)

    <IgnoreDataMember>
    Private _bitmapImage As Object


    <IgnoreDataMember>
    Private _pngBitmapByteArray As Byte()

    <OptionalField()>
    Private _colorRGB As New Tuple(Of Integer, Integer, Integer)(0, 0, 200)
#End Region


    ''' <summary>
    ''' Gives new lines empty collections. Deserialized lines take their collections from the stored
    ''' data instead, since the constructor is not run then.
    ''' </summary>
    Public Sub New()
        Me.Operations = New ObservableCollection(Of Operation)
        Me.Transports = New ObservableCollection(Of Transport)
    End Sub


    <OptionalField()>
    Private _lastChange As String = Nothing

    <DataMember()>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            If value <> _name Then
                ' The old name is kept so that UpdateTransports can find the autocomplete entry to
                ' rename, and so the notification can carry both values.
                Dim oldValue As String = _name
                _name = value


                Try
                    ' Opening a change set groups the journal rename and the property notification
                    ' into one undo step. Failures such as a missing Document are swallowed so
                    ' that the rename itself still happens.
                    If Document.UndoRedoJournal Is Nothing = False Then
                        Document.UndoRedoJournal.BeginChangeSet()
                    End If
                Catch ex As Exception

                End Try

                ' Renames the conveyed item that carried the old name. For example, renaming a
                ' line from "Housing" to "Cover" also renames the conveyed item "Housing" to
                ' "Cover".
                UpdateTransports(oldValue)

                RaisePropertyChanged("Name", oldValue, value)

                Try
                    If Document.UndoRedoJournal Is Nothing = False Then
                        ' Closes the change set opened above. Its Try mirrors the opening one, so
                        ' a failure on either side cannot stop the setter.
                        Document.UndoRedoJournal.EndChangeSet()
                    End If
                Catch ex As Exception

                End Try

            End If
        End Set
    End Property

    <DataMember()>
    Public Property Quantity() As Integer
        Get
            Return _quantity
        End Get
        Set(value As Integer)
            ' No equality check, so assigning the same value still raises a notification with
            ' equal old and new values.
            Dim oldValue As Integer = _quantity
            _quantity = value

            RaisePropertyChanged("Quantity", oldValue, value)

        End Set
    End Property

    Private Sub UpdateTransports(conveyedItem As String)
        ' An empty old name, as on the first naming of a line, means there is no entry to rename.
        If conveyedItem Is Nothing OrElse conveyedItem.Length < 1 Then
            Return
        End If
        Dim ci As ConveyedItem
        Try
            ' Only the first conveyed item with a matching name is renamed. When none matches,
            ' First throws and the exception is swallowed, which leaves the journal unchanged.
            ci = (From i In Me.Document.AutoCompleteJournal.GetItems(Of ConveyedItem)() Where i.Name = conveyedItem Select i).First
            ci.Name = _name
        Catch ex As Exception

        End Try

    End Sub


    <DataMember()>
    Public Property Operations() As ObservableCollection(Of Operation)
        Get
            Return _Operations
        End Get
        Set(value As ObservableCollection(Of Operation))
            _Operations = value
        End Set
    End Property

    <DataMember()>
    Public Property Transports() As ObservableCollection(Of Transport)
        Get
            Return _Transports
        End Get
        Set(value As ObservableCollection(Of Transport))
            _Transports = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in memory only. The serialized picture is PngBitmapByteArray.
    ''' </summary>
    <IgnoreDataMember>
    Public Property PreviewImage As Object
        Get
            Try
                Return _bitmapImage
            Catch ex As Exception

                Return Nothing
            End Try
        End Get
        Set(value As Object)
            _bitmapImage = value
            ' raise notification, that some property on the object has been changed
            RaisePropertyChanged("PreviewImage")
        End Set
    End Property

    ''' <summary>
    ''' The field is marked IgnoreDataMember, but this property is a DataMember, so the PNG bytes
    ''' are still stored through the property.
    ''' </summary>
    <DataMember()>
    Public Property PngBitmapByteArray() As Byte()
        Get
            Return _pngBitmapByteArray
        End Get
        Set(value As Byte())
            _pngBitmapByteArray = value

        End Set
    End Property

    <DataMember()>
    Public Property ColorRGB As Tuple(Of Integer, Integer, Integer)
        Get
            Return _colorRGB
        End Get
        Set(value As Tuple(Of Integer, Integer, Integer))
            _colorRGB = value
            RaisePropertyChanged("ColorRGB")
            ' ColorHTML is computed from ColorRGB, so bindings to it must be told that it changed
            ' too.
            RaisePropertyChanged("ColorHTML")
        End Set

    End Property

    <DataMember()>
    Public Property LastChange() As DateTime
        Get
            Dim dt As DateTime
            Try
                ' The value is stored as text in the invariant format "dd.MM.yyyy HH:mm:ss". If it
                ' is missing or cannot be parsed, the getter falls back to the document file's
                ' last write time, and then to the current time. The result can therefore differ
                ' between calls.
                dt = DateTime.ParseExact(_lastChange, "dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Try
                    dt = IO.File.GetLastWriteTime(Me.Document.FullFilePath)
                Catch ex2 As Exception
                    dt = DateTime.Now
                End Try
            End Try
            Return dt
        End Get
        Set(value As DateTime)
            ' Writing through the fixed format drops fractional seconds and the DateTime kind, so
            ' reading back returns the value truncated to whole seconds.
            _lastChange = value.ToString("dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            RaisePropertyChanged("LastChange")
        End Set
    End Property


#Region "Property which will be removed in future"

    'To avoid referencing issues for the WPF binding in future version
    <DataMember()>
    Public Property QuantityNotSpecified() As Boolean
        Get
            Return _QuantityNotSpecified
        End Get
        Set(value As Boolean)
            _QuantityNotSpecified = value
            RaisePropertyChanged("QuantityNotSpecified")
        End Set
    End Property

    <OptionalField()>
    Private _QuantityNotSpecified As Boolean = False

    <OptionalField()>
    Private _intensityBaseUnit As IntensityBaseUnitEnum.IntensityBaseUnit = IntensityBaseUnitEnum.IntensityBaseUnit.PerDay

    <DataMember()>
    Public Property IntensityBaseUnit() As IntensityBaseUnitEnum.IntensityBaseUnit
        Get
            Return _intensityBaseUnit
        End Get
        Set(value As IntensityBaseUnitEnum.IntensityBaseUnit)
            _intensityBaseUnit = value
        End Set
    End Property

#End Region

#Region "Color Management"

    'we need this property to write the color information to the model
    <DataMember(Name:="Color")>
    Public Property ColorHTML As String
        Get
            ' Produces "#FF" followed by two hex digits each for red, green and blue, where the
            ' leading FF is the alpha. For example, (0, 0, 200) gives Hex values "0", "0", "C8",
            ' which are padded to "#FF0000C8". The padding only guarantees two digits, which fits
            ' components from 0 to 255.
            If Me.ColorRGB Is Nothing Then
                Return "#FF000000" 'default
            End If
            Try
                ' Convert to hex
                Dim r As String = Hex(Me.ColorRGB.Item1)
                Dim g As String = Hex(Me.ColorRGB.Item2)
                Dim b As String = Hex(Me.ColorRGB.Item3)

                ' Pad each value with a leading 0 if necessary
                If Len(r) < 2 Then
                    r = "0" & r
                End If
                If Len(g) < 2 Then
                    g = "0" & g
                End If
                If Len(b) < 2 Then
                    b = "0" & b
                End If
                Return "#FF" & r & g & b
            Catch ex As Exception
                Return "#FF000000" 'default
            End Try
        End Get
        Set(value As String)

        End Set
    End Property

#End Region

    Public Sub ReplaceDocument(doc As Document)
        ' Rebinds every transport and operation of this line, including its referenced types,
        ' carriers, items and resources, to doc. Each transport must have a TransportType, and doc
        ' must have a ProductionProgram.
        Me.Document = doc
        'rebind
        For Each t In Me.Transports
            t.Document = doc
            t.TransportType.Document = doc
            If doc.ProductionProgram.TransportTypeList Is Nothing Then
                doc.ProductionProgram.TransportTypeList = New ObservableCollection(Of TransportType)
            End If

            'if the document does not contain a transortTyp with this transortTypeIdentifier then a new transportyType item will be added to the loaded documnet
            If (From tt In doc.ProductionProgram.TransportTypeList Where tt.Identifier = t.TransportType.Identifier Select tt).Any = False Then
                doc.ProductionProgram.TransportTypeList.Add(t.TransportType)
            Else
                t.TransportType = (From tt In doc.ProductionProgram.TransportTypeList Where tt.Identifier = t.TransportType.Identifier Select tt).First
            End If

            If t.LoadCarrier IsNot Nothing Then
                t.LoadCarrier.Document = doc
                'add to loaded document autocompleteJournal, if not already there
                If (From lc In doc.AutoCompleteJournalLoadCarrier.GetItems(Of LoadCarrier) Where lc.Name = t.LoadCarrier.Name Select lc).Any = False Then
                    doc.AutoCompleteJournalLoadCarrier.Add(Of LoadCarrier)(New AutoCompleteEntryLoadCarrier(t.LoadCarrier))
                End If
            End If

            If t.Item IsNot Nothing Then
                t.Item.Document = doc
                'add to loaded document autocompleteJournal, if not already there
                If (From ci In doc.AutoCompleteJournal.GetItems(Of ConveyedItem) Where ci.Name = t.Item.Name Select ci).Any = False Then
                    If t.Item IsNot Nothing Then 'Deserialisierung kann NULL zurückgeben!
                        doc.AutoCompleteJournal.Add(Of ConveyedItem)(New AutoCompleteEntryConveyedItem(t.Item))
                    End If
                End If
            End If
        Next

        ' Operations and their resources are only rebound to doc. No journal entries are added for
        ' them.
        For Each op In Me.Operations
            op.Document = doc
            If op.Resource IsNot Nothing Then
                op.Resource.Document = doc

            End If
        Next

    End Sub


End Class

''' <summary>
''' IsReference makes the serializer write a resource that is shared by several operations once and
''' restore the shared reference on load.
''' </summary>
<DataContract(Name:="Resource", IsReference:=True)>
Public Class Resource
    Inherits ModelBase

    <OptionalField()>
    Private _name As String

    <OptionalField()>
    Private _guid As Guid

#Region "Public Properties"

    ''' <summary>
    ''' In earlier versions the resource was kind of a process step. This continued in the Layout-Model
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            ' No equality check, so the notification is raised on every assignment.
            _name = value

            ' raise notification, that some property on the object has been changed
            RaisePropertyChanged("Name")
        End Set
    End Property

    <DataMember()>
    Public Property GUID() As Guid
        Get
            Return _guid
        End Get
        Set(value As Guid)
            _guid = value

            ' raise notification, that some property on the object has been changed
            RaisePropertyChanged("GUID")
        End Set
    End Property

#End Region

End Class
