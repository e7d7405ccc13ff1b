''' <summary>
''' simple implementation of ExcelCell
''' </summary>
''' <remarks></remarks>
Public Class ExcelCell
    Implements IExcelCell

    Public Sub New(value As String)
        Me.Value = value
    End Sub

    ''' <summary>
    ''' The colour goes through the Background setter, so it gets the same "#" prefix.
    ''' </summary>
    Public Sub New(value As String, color As String)
        Me.Value = value
        Me.Background = color
    End Sub

    Private _background As String
    Public Property Background As String Implements IExcelCell.Background
        Get
            Return _background
        End Get
        Set(value As String)
            ' Adds a leading "#" unless one is already first, so an ARGB value such as "FF00FF00"
            ' is stored as "#FF00FF00" and "#FF00FF00" stays unchanged.
            If value.IndexOf("#") <> 0 Then
                value = "#" + value
            End If
            _background = value
        End Set
    End Property

    Public Property Value As String Implements IExcelCell.Value

    Public Shared Function FromString(str As List(Of String)) As List(Of IExcelCell)
        Return FromString(str.ToArray)
    End Function

    ''' <summary>
    ''' Makes one cell per string in the same order, each with no background; an empty input gives
    ''' an empty list.
    ''' </summary>
    Public Shared Function FromString(str As String()) As List(Of IExcelCell)

        Dim cellList As New List(Of IExcelCell)

        For Each value As String In str
            cellList.Add(New ExcelCell(value))
        Next

        Return cellList
    End Function
End Class
