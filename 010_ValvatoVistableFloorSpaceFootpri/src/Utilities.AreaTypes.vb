' Supplies the area-type attribute name, the matching of the two special area types, a cached
' table of system area types, and the classes for area types, tagged geometries and per-type
' footprint summaries. AreaTypes keeps a dictionary keyed by ID that starts with Unbestimmt and
' Freifläche. CreateEmptySummary turns that dictionary into a summary with one zero-size footprint
' per type. After sizes are filled in, Sort orders the footprints by size, largest first, and
' Total sums them unless a reference area applies. RectFromBoundingBoxes merges geometry bounds,
' and DrawOnGrid puts a geometry on a WPF grid as a Path.
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media

Partial Public NotInheritable Class Utilities

    Public Shared ReadOnly Property AttributeName As String
        Get
            Return "Valvato.Vistable.FloorSpaceFootprint.AreaType"
        End Get
    End Property

    ''' <summary>
    ''' A value counts as Freifläche if it matches any of three spellings: the German text, the
    ''' localized string or the English text.
    ''' </summary>
    Friend Shared Function IsFreiflaeche(value As String) As Boolean
        If value = "Freifläche" OrElse value = Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeFrei OrElse value = "Open space" Then
            Return True
        End If
        Return False
    End Function

    Friend Shared Function IsUnbestimmt(value As String) As Boolean
        If value = "Unbestimmt" OrElse value = Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeUnbestimmt OrElse value = "Unspecified" Then
            Return True
        End If
        Return False
    End Function
    Public Shared ReadOnly Property ValvatoFloorSpaceFootPrintAreaTypeIdentifier() As String
        Get
            Return "Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaType"
        End Get
    End Property
    ''' <summary>
    ''' Builds the table once and caches it in _systemareatype, so later calls return the same
    ''' instance. The localized display names are therefore read only on the first call. Keys are
    ''' fixed IDs and values are display names.
    ''' </summary>
    Public Shared Function SystemAreaTypes() As Dictionary(Of String, String)

        If Not _systemareatype Is Nothing Then Return _systemareatype
        _systemareatype = New Dictionary(Of String, String)
        _systemareatype.Add("Unbestimmt", Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeUnbestimmt)
        _systemareatype.Add("Fertigung", Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeFertigung)
        _systemareatype.Add("Montage", Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeMontage)
        _systemareatype.Add("Lager", Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeLager)
        _systemareatype.Add("Transport", Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeTransport)
        _systemareatype.Add("Verwaltung", Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeVerwaltung)
        _systemareatype.Add("Nebenfläche", Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeNeben)
        _systemareatype.Add("Freifläche", Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeFrei)

        Return _systemareatype
    End Function

    ''' <summary>
    ''' Each edge starts at its opposite extreme, so the first geometry sets every edge. Example:
    ''' bounds (0,0)-(10,5) and (8,-2)-(12,3) give a Rect from (0,-2) to (12,5). Coordinates are
    ''' narrowed to Single along the way.
    ''' </summary>
    Public Shared Function RectFromBoundingBoxes(geometries As List(Of Geometry)) As Rect
        Dim Left As Single = Single.MaxValue
        Dim Right As Single = Single.MinValue
        Dim Top As Single = Single.MaxValue
        Dim Bottom As Single = Single.MinValue
        For Each g In geometries
            Dim r = g.Bounds
            If r.Left < Left Then Left = r.Left
            If r.Right > Right Then Right = r.Right
            If r.Top < Top Then Top = r.Top
            If r.Bottom > Bottom Then Bottom = r.Bottom
        Next
        Return New Rect(New Point(Left, Top), New Point(Right, Bottom))
    End Function

    ''' <summary>
    ''' Creates one footprint of Size 0 for each area type, keyed by the type's ID. A caller can
    ''' then fill in sizes by ID.
    ''' </summary>
    Public Shared Function CreateEmptySummary(atypes As AreaTypes) As FloorSpaceFootprintSummary
        Dim summary As New FloorSpaceFootprintSummary
        For Each kvp In atypes.Items
            Dim footPrint As New myAreaFootPrint
            footPrint.AreaType = kvp.Value
            summary.AreaFootPrints.Add(footPrint.AreaType.ID, footPrint)
        Next
        Return summary
    End Function

    Public Class AreaTypes

#Region "Members"

        ''' <summary>
        ''' Keyed by ID. Both Add overloads create the AreaType with the same ID as its key.
        ''' </summary>
        Private areas As Dictionary(Of String, AreaType)

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The two special types exist from construction, each named by its ID.
        ''' </summary>
        Public Sub New()
            areas = New Dictionary(Of String, AreaType)
            Add("Unbestimmt")
            Add("Freifläche")
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Items As Dictionary(Of String, AreaType)
            Get
                Return areas
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for an unknown id instead of throwing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal id As String) As AreaType
            Get
                If areas.ContainsKey(id) Then
                    Return areas(id)
                End If
                Return Nothing
            End Get
        End Property


#End Region

#Region "Methods"

        ''' <summary>
        ''' An id that already exists is ignored and its name is not updated; ChangeName is the way
        ''' to rename.
        ''' </summary>
        Public Sub Add(id As String, name As String)
            If Not areas.ContainsKey(id) Then
                areas.Add(id, New AreaType(id, name))
            End If
        End Sub

        Public Sub Add(id As String)
            If Not areas.ContainsKey(id) Then
                areas.Add(id, New AreaType(id, id))
            End If
        End Sub

        Public Sub Remove(id As String)
            If areas.ContainsKey(id) Then
                areas.Remove(id)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the entry with a new AreaType object. Objects that already hold the old
        ''' instance, such as a myGeometry, keep the old name. An unknown id is ignored.
        ''' </summary>
        Public Sub ChangeName(id As String, name As String)
            If areas.ContainsKey(id) Then
                areas.Remove(id)
                Add(id, name)
            End If
        End Sub

#End Region

    End Class

    Public Class AreaType

#Region "Properties"

        Public Property Name As String
        Public Property ID As String

#End Region

#Region "Constructors"

        Public Sub New(id As String, name As String)
            Me.Name = name
            Me.ID = id
        End Sub

        Public Sub New(id As String)
            Me.Name = id
            Me.ID = id
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Defaults to its own new Unbestimmt AreaType, not the instance stored in an AreaTypes
    ''' collection.
    ''' </summary>
    Public Class myGeometry
        Property Geometry As Geometry
        Property AreaType As AreaType
        Property Origin As String

        Public Sub New()
            Me.AreaType = New AreaType("Unbestimmt")
        End Sub
    End Class

    Public Class FloorSpaceFootprintSummary
        Public Property AreaFootPrints As Dictionary(Of String, myAreaFootPrint) = New Dictionary(Of String, myAreaFootPrint)
        Public Property ResultsWithLessThanOnePercent As Boolean = False
        Public Property TotalReferenceArea As Double
        ''' <summary>
        ''' A Dictionary cannot be sorted, so the values are sorted in a list and then reinserted
        ''' into a fresh dictionary in that order. This relies on a newly filled dictionary
        ''' enumerating in insertion order. It also replaces the AreaFootPrints instance, so
        ''' references taken earlier do not see the new order.
        ''' </summary>
        Public Sub Sort()
            Dim list As New List(Of myAreaFootPrint)
            For Each kvp In AreaFootPrints
                list.Add(kvp.Value)
            Next

            list.Sort(New Utilities.myAreaFootPrintComparer)

            AreaFootPrints = New Dictionary(Of String, myAreaFootPrint)

            For Each x In list
                AreaFootPrints.Add(x.AreaType.ID, x)
            Next
        End Sub

        ''' <summary>
        ''' If ResultsWithLessThanOnePercent is set and the reference area is positive, the
        ''' reference area is returned instead of the sum. Example: sizes 30 and 20 give 50, but
        ''' with the flag set and TotalReferenceArea 60 the result is 60.
        ''' </summary>
        ReadOnly Property Total As Double
            Get
                If ResultsWithLessThanOnePercent AndAlso TotalReferenceArea > 0 Then Return TotalReferenceArea
                Dim totals As New Double
                For Each kvp In AreaFootPrints
                    totals += CDbl(kvp.Value.Size)
                Next
                Return totals
            End Get
        End Property
    End Class

    Public Class myAreaFootPrintComparer
        Implements IComparer(Of myAreaFootPrint)

        Public Function Compare(x As myAreaFootPrint, y As myAreaFootPrint) As Integer Implements IComparer(Of myAreaFootPrint).Compare
            ' Comparing y to x gives descending order, so sizes 5 and 12 sort as 12, 5.
            Return y.Size.CompareTo(x.Size)
        End Function
    End Class
    Public Class myAreaFootPrint
        Public Property AreaType As AreaType = New AreaType("Unbestimmt")
        Public Property Size As Single = 0
    End Class

#Region "Methods"

    Private Sub New()
        ' Do not allow instantiating this class.
    End Sub

    ''' <summary>
    ''' The path gets a one-unit stroke and is appended last, so it draws above the grid's existing
    ''' children.
    ''' </summary>
    Public Shared Sub DrawOnGrid(grid As Grid, geometry As Geometry, fill As Brush, stroke As Brush, opacity As Double)
        Dim path As New Shapes.Path

        path.Fill = fill
        path.Stroke = stroke
        path.StrokeThickness = 1
        path.Data = geometry
        path.Opacity = opacity

        grid.Children.Add(path)
    End Sub

#End Region

#Region "Members"

    ''' <summary>
    ''' Stays Nothing until the first SystemAreaTypes call.
    ''' </summary>
    Private Shared _systemareatype As Dictionary(Of String, String) = Nothing

#End Region

End Class
