''' <summary>
''' An autocomplete entry: the text offered and the model object behind it.
''' </summary>
Public Interface IAutoCompleteEntry(Of T)

    ''' <summary>
    ''' The text offered for completion.
    ''' </summary>
    ReadOnly Property Caption As String

    ''' <summary>
    ''' The object the entry stands for.
    ''' </summary>
    ReadOnly Property Item As T

End Interface

''' <summary>
''' Autocomplete entry of a load carrier; the caption follows the carrier's name.
''' </summary>
Public Class AutoCompleteEntryLoadCarrier
    Implements IAutoCompleteEntry(Of LoadCarrier)

    Public Sub New(item As LoadCarrier)
        Me.Item = item
    End Sub

    Public ReadOnly Property Caption As String Implements IAutoCompleteEntry(Of LoadCarrier).Caption
        Get
            Return Item.Name
        End Get
    End Property

    Public ReadOnly Property Item As LoadCarrier Implements IAutoCompleteEntry(Of LoadCarrier).Item

End Class

''' <summary>
''' Autocomplete entry of a conveyed item; the caption follows the item's name.
''' </summary>
Public Class AutoCompleteEntryConveyedItem
    Implements IAutoCompleteEntry(Of ConveyedItem)

    Public Sub New(item As ConveyedItem)
        Me.Item = item
    End Sub

    Public ReadOnly Property Caption As String Implements IAutoCompleteEntry(Of ConveyedItem).Caption
        Get
            Return Item.Name
        End Get
    End Property

    Public ReadOnly Property Item As ConveyedItem Implements IAutoCompleteEntry(Of ConveyedItem).Item

End Class

''' <summary>
''' Keeps autocomplete entries of any item type in the order they were added.
''' </summary>
Public Class AutoCompleteJournal
    Implements IAutoCompleteJournal

    Private ReadOnly entries As New List(Of Object)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Seeds the journal with the conveyed items of the program's transports, each item once.
    ''' </summary>
    Public Sub New(program As ProductionProgram)
        If program Is Nothing OrElse program.ProductLines Is Nothing Then Return
        For Each item In program.ProductLines.Where(Function(pl) pl.Transports IsNot Nothing).
                SelectMany(Function(pl) pl.Transports).Select(Function(t) t.Item).Where(Function(i) i IsNot Nothing).Distinct()
            Add(New AutoCompleteEntryConveyedItem(item))
        Next
    End Sub

    Public Function GetItems(Of T)() As IEnumerable(Of T) Implements IAutoCompleteJournal.GetItems
        Return GetAutoCompleteEntries(Of T)().Select(Function(e) e.Item)
    End Function

    Public Function GetAutoCompleteEntries(Of T)() As IEnumerable(Of IAutoCompleteEntry(Of T)) Implements IAutoCompleteJournal.GetAutoCompleteEntries
        Return entries.OfType(Of IAutoCompleteEntry(Of T))().ToList()
    End Function

    Public Sub Add(Of T)(entry As IAutoCompleteEntry(Of T)) Implements IAutoCompleteJournal.Add
        entries.Add(entry)
    End Sub

End Class
