' Wraps one Visio Shape and exposes it through several interfaces: geometry (angle, bounding box,
' size, pin position), layer and name, text, measurement link cells, flow points, 3D and DXF data.
' Much of this data lives in Visio user cells, read and written through the UserCell helpers, with
' quotes stripped from stored text. Many accessors catch COM errors and return a neutral value
' ("", 0, Nothing) instead of failing, so callers often cannot tell a missing shape from an empty
' cell. Two shared, lazily created MemoryCache instances hold attribute lookups under one
' five-minute sliding policy, and ResetAttributeCaches discards both. Sizes are converted between
' Visio internal units and millimetres with Units.
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Runtime.Caching
Imports System.Windows
Imports Microsoft.Office.Interop.Visio
Imports Valvato.Core
Imports Valvato.Vistable.BasicObjectProperties
Imports Valvato.Vistable.FloorSpaceFootprint.Calculation
Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.Touch.UserCell
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.UserCellNames

''' <summary>Extension to IVisTableBasicObject interface and Shape objects.
''' Defines basic properties for all vistable objects.</summary>
Partial Public Class visTABLEBasicObject
    Implements IVisioVisTABLEBasicObject

    ''' <summary>
    ''' The wrapped shape that nearly every member reads through; it may be Nothing when the
    ''' constructor is given Nothing, which is why many members test it first. WithEvents lets
    ''' Handles clauses in the class subscribe to its events.
    ''' </summary>
    Private WithEvents shp As Shape = Nothing
    ''' <summary>
    ''' One policy object shared by every cache entry, created on first use by CachePolicyShort.
    ''' </summary>
    Private Shared _cachePolicyShort As CacheItemPolicy = Nothing
    ''' <summary>
    ''' Shared across all instances of the class; created lazily by CacheXmlAttributes and discarded
    ''' by ResetAttributeCaches.
    ''' </summary>
    Private Shared _cacheXMLAttributes As MemoryCache = Nothing
    ''' <summary>
    ''' Shared across all instances of the class; created lazily by CacheXmlAttribute and discarded
    ''' by ResetAttributeCaches.
    ''' </summary>
    Private Shared _cacheXMLAttribute As MemoryCache = Nothing

    ''' <summary>
    ''' Stores the shape as given; no validation happens here, so a Nothing shape is only noticed by
    ''' later member calls.
    ''' </summary>
    Public Sub New(value As Shape)
        shp = value
    End Sub

    ''' <summary>
    ''' Returns the wrapped shape, or Nothing when none was given; the attribute steers callers
    ''' toward GivenObject.
    ''' </summary>
    <Obsolete("Please use only in case you've got an instance to a visTABLEBasicObject. In all other cases please use [T] IVisTableBasicObject(of T).GivenObject")>
    Friend ReadOnly Property VisioShape As Shape
        Get
            If shp Is Nothing Then Return Nothing
            Try
                Return shp
            Catch ex As Exception
                ' ignore
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same result as VisioShape, used internally (for example by Position) so that the class does
    ''' not go through the obsolete member.
    ''' </summary>
    Private ReadOnly Property _VisioShape As Shape
        Get
            If shp Is Nothing Then Return Nothing
            Try
                Return shp
            Catch ex As Exception
                ' ignore
                Return Nothing
            End Try
        End Get
    End Property


#Region "IvisTABLEBasicObject Members"

    ''' <summary>
    ''' Each visTABLEBasicObject creates its own notification object when it is constructed.
    ''' </summary>
    Private WithEvents _xmlAttributesEventChangedModifier As New XMLAttributesEventChangedNotification

    ''' <summary>
    ''' Nested holder whose Instance method creates its object lazily on first call.
    ''' </summary>
    Private Class XMLAttributesEventChangedNotification
        ''' <summary>
        ''' A per-instance field, not Shared, so the same holder returns one object on every call
        ''' but separate holders return separate objects.
        ''' </summary>
        Private _instance As XMLAttributesEventChangedNotification = Nothing
        Friend Function Instance() As XMLAttributesEventChangedNotification
            If _instance Is Nothing Then
                _instance = New XMLAttributesEventChangedNotification()
            End If
            Return _instance
        End Function


    End Class


    ''' <summary>
    ''' Built once and then shared: entries stay cached as long as they are read again within five
    ''' minutes of their last access.
    ''' </summary>
    Private Shared ReadOnly Property CachePolicyShort As CacheItemPolicy
        Get
            If _cachePolicyShort Is Nothing Then
                _cachePolicyShort = New CacheItemPolicy()
                _cachePolicyShort.Priority = CacheItemPriority.[Default]
                _cachePolicyShort.SlidingExpiration = TimeSpan.FromMinutes(5)
            End If
            Return _cachePolicyShort
        End Get
    End Property


    ''' <summary>
    ''' Disposes both caches and clears the fields, so the next access through CacheXmlAttributes or
    ''' CacheXmlAttribute builds a fresh, empty cache with the same name.
    ''' </summary>
    Public Shared Sub ResetAttributeCaches()
        If _cacheXMLAttributes IsNot Nothing Then _cacheXMLAttributes.Dispose()
        If _cacheXMLAttribute IsNot Nothing Then _cacheXMLAttribute.Dispose()
        _cacheXMLAttributes = Nothing
        _cacheXMLAttribute = Nothing
    End Sub

    ''' <summary>
    ''' Creates the named cache on first access, including the first access after
    ''' ResetAttributeCaches.
    ''' </summary>
    Private Shared ReadOnly Property CacheXmlAttributes As MemoryCache
        Get
            If _cacheXMLAttributes Is Nothing Then
                _cacheXMLAttributes = New MemoryCache("Valvato.Vistable.touch.net.XMLAttributes")
            End If
            Return _cacheXMLAttributes
        End Get
    End Property

    ''' <summary>
    ''' Creates the named cache on first access, including the first access after
    ''' ResetAttributeCaches.
    ''' </summary>
    Private Shared ReadOnly Property CacheXmlAttribute As MemoryCache
        Get
            If _cacheXMLAttribute Is Nothing Then
                _cacheXMLAttribute = New MemoryCache("Valvato.Vistable.touch.net.XMLAttribute")
            End If
            Return _cacheXMLAttribute
        End Get
    End Property

    ' In radians
    Private Property Angle As Double Implements IvisTABLEBasicObject.Angle
        Get
            ' Reads section 1, row 1, cell index 6 as an internal-unit result; any COM failure,
            ' including a missing shape, yields 0.
            Try
                Return shp.CellsSRC(1, 1, 6).ResultIU
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(value As Double)
            Try
                ' ResultIUForce writes the value even when the cell is protected or holds a
                ' formula; failures are swallowed, so the setter never reports an error.
                shp.CellsSRC(1, 1, 6).ResultIUForce = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Private ReadOnly Property AreaTypeString As String Implements IvisTABLEBasicObject.AreaTypeString
        Get
            ' Looks up the area attribute by its configured name; the same fixed fallback text is
            ' returned both when no attribute exists and when its value is empty.
            Dim areaAttribute As Structures.Attribute = XMLAttributeProperties_XMLAttribute(FloorSpaceFootprint.Calculation.Utilities.AttributeName, True)
            If areaAttribute IsNot Nothing Then
                If areaAttribute.Value.Length = 0 Then
                    Return "Unbestimmt"
                Else
                    Return areaAttribute.Value
                End If
            Else
                Return "Unbestimmt"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the raw box through ReadBoundingBox using the given flags, then converts each edge to
    ''' millimetres unless convertToMm is False. Without a shape, a default BoundingBox2D is used,
    ''' so the result is that default box converted.
    ''' </summary>
    Friend ReadOnly Property BoundingBox(Optional args As Integer = 8196, Optional convertToMm As Boolean = True) As IBoundingBoxResult Implements IvisTABLEBasicObject.BoundingBox
        Get
            Dim box As New BoundingBox2D()
            If shp IsNot Nothing Then
                box = DirectCast(ReadBoundingBox(args), BoundingBox2D)
            End If
            If convertToMm Then
                Return New BoundingBox2DInMM() With {
                    .Left = CSng(Units.InternalToMm(box.Left)),
                    .Right = CSng(Units.InternalToMm(box.Right)),
                    .Top = CSng(Units.InternalToMm(box.Top)),
                    .Bottom = CSng(Units.InternalToMm(box.Bottom))}
            Else
                Return box
            End If
        End Get
    End Property

    ''' <summary>
    ''' Tries Visio's BoundingBox with the given flags, retries with Flags + 1 when the width comes
    ''' out negative, and as a last resort builds the box from cells. Arrows and nodes then replace
    ''' these edges with their own rules. Results are narrowed to Single.
    ''' </summary>
    Private Function ReadBoundingBox(ByVal Flags As Integer) As IBoundingBoxResult
        Dim left As Double
        Dim right As Double
        Dim top As Double
        Dim bottom As Double
        Try
            ' A failure here is ignored and leaves all four edges at 0, which yields width 0 and
            ' skips the retry below.
            shp.BoundingBox(CShort(Flags), left, bottom, right, top)
        Catch ex As Exception
        End Try
        ' A negative width (right below left) marks an unusable first result, so a second flag
        ' value is tried.
        If right - left < 0 Then
            Try
                shp.BoundingBox(CShort(Flags + 1), left, bottom, right, top)
            Catch ex As Exception
                ' Fallback from cell values: the cells at indices 0 and 1 become left and bottom,
                ' and width and height are projected with the cosine of the angle. At angle 0,
                ' width 100 gives right = left + 100; at angle π/3 it gives right = left + 50.
                left = shp.CellsSRC(1, 1, 0).ResultIU
                bottom = shp.CellsSRC(1, 1, 1).ResultIU
                right = left + VistableBasicObjectProperties.WidthVisio(shp) * System.Math.Cos(Me.Angle)
                top = bottom + VistableBasicObjectProperties.HeightVisio(shp) * System.Math.Cos(Me.Angle)
            End Try
        End If

        ' Only arrows and nodes override the box computed above; every other object type keeps it.
        Select Case VisTableObjectType
            Case VistableObjectTypes.ARROW
                Dim coordinates As Double() = New Double() {}
                ' Fills the array with the flattened x,y coordinates of the first path, using
                ' tolerance 1; pairs are then rebuilt as points.
                shp.Paths(1).Points(1, coordinates)
                Dim pathPoints As New List(Of System.Drawing.PointF)
                For index As Integer = 0 To coordinates.Length - 1 Step 2
                    pathPoints.Add(New System.Drawing.PointF(CSng(coordinates(index)), CSng(coordinates(index + 1))))
                Next
                ' Edges start at opposite extremes, so the first point sets all four. With no
                ' points they keep these start values.
                left = Double.MaxValue
                right = Double.MinValue
                top = Double.MinValue
                bottom = Double.MaxValue
                ' Points (0,0), (10,5) and (4,-2) give left 0, right 10, top 5 and bottom -2.
                For Each pathPoint As System.Drawing.PointF In pathPoints
                    left = System.Math.Min(left, pathPoint.X)
                    right = System.Math.Max(right, pathPoint.X)
                    top = System.Math.Max(top, pathPoint.Y)
                    bottom = System.Math.Min(bottom, pathPoint.Y)
                Next
            Case VistableObjectTypes.NODE
                ' A node collapses to a single point: left equals right and top equals bottom,
                ' giving a zero-size box.
                left = shp.CellsSRC(1, 1, 0).ResultIU
                right = shp.CellsSRC(1, 1, 0).ResultIU
                top = shp.CellsSRC(1, 1, 1).ResultIU
                bottom = shp.CellsSRC(1, 1, 1).ResultIU
        End Select

        Return New BoundingBox2D() With {.Left = CSng(left), .Bottom = CSng(bottom), .Right = CSng(right), .Top = CSng(top)}
    End Function

    Private ReadOnly Property Caption As IvisTableObjectCaption Implements IvisTABLEBasicObject.Caption
        Get
            ' Builds a new caption wrapper on every access; nothing is cached.
            Return New visTableObjectCaption(VisioShape)
        End Get
    End Property

    Private ReadOnly Property IsLatched As Boolean Implements IvisTABLEBasicObject.IsLatched
        Get
            ' Reads the cell with default "0", strips quotes, then converts through Int16, so "1"
            ' or "-1" gives True and "0" gives False. Text that is not a number throws, because
            ' there is no Try here.
            Return Convert.ToBoolean(Convert.ToInt16(UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.IsLatched), True, "0", False).Replace("""", "")))
        End Get
    End Property

    Private ReadOnly Property Layer As ILayer Implements IvisTABLEBasicObject.Layer
        Get
            Try
                ' Built from the first layer's name and the containing page. When reading the page
                ' fails, an object with all-Nothing arguments is returned instead of an exception.
                Return New LayerForVisTableBasicObject(LayerName, shp.ContainingPage, Nothing, Nothing)
            Catch ex As Exception
                Return New LayerForVisTableBasicObject(Nothing, Nothing, Nothing, Nothing)
            End Try
        End Get
    End Property

    Private ReadOnly Property LayerCount As Integer Implements IvisTABLEBasicObject.LayerCount
        Get
            Try
                ' 0 both for a shape on no layer and for any failure, including a missing shape.
                Return shp.LayerCount
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Friend ReadOnly Property LayerName As String Implements IvisTABLEBasicObject.LayerName
        Get
            Try
                ' Only the first layer is reported, using Visio's 1-based index; a shape on
                ' several layers still yields just one name.
                If shp.LayerCount = 0 Then Return ""
                Return shp.Layer(1).Name
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    Friend Property Name As String Implements IvisTABLEBasicObject.Name
        Get
            Try
                ' "" on any failure, including a missing shape.
                Return shp.Name
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(value As String)
            Try
                ' Failures such as an invalid or duplicate name are swallowed, so the old name
                ' stays without notice.
                shp.Name = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Friend ReadOnly Property Position As IvisTablePosition Implements IVisioVisTABLEBasicObject.Position
        Get
            Return New visTablePosition(_VisioShape)
        End Get
    End Property

    Private Property Text As String Implements IvisTABLEBasicObject.Text
        Get
            Try
                ' "" on any failure, including a missing shape.
                Return shp.Text
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(value As String)
            Try
                ' First write attempt; a failure here is swallowed so that the second attempt
                ' below still runs.
                shp.Text = value
            Catch ex As Exception
            End Try
            Try
                ' Reads the text back and writes again only when it differs, so a failed first
                ' write gets one retry without writing twice on success.
                If shp.Text <> value Then shp.Text = value
            Catch ex As Exception
            End Try
        End Set
    End Property

#End Region

#Region "zHeight"

    ''' <summary>
    ''' Converts radians to degrees and maps exactly 360 or more to 0: π gives 180 and 2π gives 0.
    ''' Negative angles pass through unchanged, so -π/2 gives -90.
    ''' </summary>
    Private Function RadToDegree(ByVal rad As Single) As Single
        Dim result As Single = rad * 180 / System.Math.PI
        If result >= 360 Then result = 0
        Return result
    End Function

    ''' <summary>
    ''' Inverse conversion without wrapping: 90 gives about 1.5708 and 450 gives about 7.854.
    ''' </summary>
    Private Function DegreeToRad(ByVal degree As Single) As Single
        Return degree * System.Math.PI / 180
    End Function

#End Region


#Region "IVisTableBasicObject(Of Shape) Members"

    ''' <summary>
    ''' Returns the first sub-shape whose Data2 is exactly "Flaeche", otherwise the shape itself,
    ''' also when enumerating sub-shapes fails. Throws NoShapeException when no shape is wrapped.
    ''' </summary>
    Private ReadOnly Property AreaShape As Shape Implements IvisTABLEBasicObject(Of Shape).AreaShape
        Get
            If shp Is Nothing Then Throw New NoShapeException()
            Try
                If shp.Shapes.Count > 0 Then
                    For Each subShape As Shape In shp.Shapes
                        If subShape.Data2 = "Flaeche" Then Return subShape
                    Next
                End If
            Catch ex As Exception
                Return shp
            End Try
            Return shp
        End Get
    End Property

    ''' <summary>
    ''' Moves the shape one step forward in z-order; errors are swallowed.
    ''' </summary>
    Private Sub BringForward() Implements IvisTABLEBasicObject(Of Shape).BringForward
        Try
            shp.BringForward()
        Catch ex As Exception
        End Try
    End Sub

    Private ReadOnly Property Data2 As String Implements IvisTABLEBasicObject(Of Shape).Data2
        Get
            Try
                ' "" on any failure, including a missing shape.
                Return shp.Data2
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    Private ReadOnly Property Data3 As String Implements IvisTABLEBasicObject(Of Shape).Data3
        Get
            Try
                ' "" on any failure, including a missing shape.
                Return shp.Data3
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the shape without any checks, so the result may be Nothing.
    ''' </summary>
    Private ReadOnly Property GivenObject As Shape Implements IvisTABLEBasicObject(Of Shape).GivenObject
        Get
            Return shp
        End Get
    End Property

    'location of the pin relative to the bottom left hand corner of the shape 
    'in the x direction, measured in the ruler units of the drawing page.
    Private Property LocPinXFormula As String Implements IvisTABLEBasicObject(Of Shape).LocPinXFormula
        Get
            ' Returns the formula text, not the evaluated value. "0" stands in both when there is
            ' no shape and when the cell cannot be read.
            If shp Is Nothing Then Return CStr(0)
            Try
                Return shp.Cells("locpinx").FormulaU
            Catch ex As Exception
                Return CStr(0)
            End Try
        End Get
        Set(value As String)
            If shp Is Nothing Then Return
            Try
                ' Takes a formula string in universal syntax; a formula Visio rejects is swallowed
                ' and the old formula stays.
                shp.Cells("locpinx").FormulaU = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    'location of the pin relative to the bottom left hand corner of the shape 
    'in the y direction, measured in the ruler units of the drawing page.
    Private Property LocPinYFormula As String Implements IvisTABLEBasicObject(Of Shape).LocPinYFormula
        Get
            ' Returns the formula text, not the evaluated value. "0" stands in both when there is
            ' no shape and when the cell cannot be read.
            If shp Is Nothing Then Return CStr(0)
            Try
                Return shp.Cells("locpiny").FormulaU
            Catch ex As Exception
                Return CStr(0)
            End Try
        End Get
        Set(value As String)
            If shp Is Nothing Then Return
            Try
                ' Takes a formula string in universal syntax; a formula Visio rejects is swallowed
                ' and the old formula stays.
                shp.Cells("locpiny").FormulaU = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The measurement type picks one of three user cells. Any other value leaves the name empty,
    ''' which is then passed to the read or write as is. Stored IDs have quotes stripped on both
    ''' read and write.
    ''' </summary>
    Private Property MeasureSourceShapeId(arrowType As MeasurementType) As String Implements IvisTABLEBasicObject(Of Shape).MeasureReferenceShapeId
        Get
            Dim cellName As String = ""
            Select Case arrowType
                Case MeasurementType.Aligned
                    cellName = UserCellName(UserCells.MeasureSourceAligned)
                Case MeasurementType.Horizontal
                    cellName = UserCellName(UserCells.MeasureSourceHorizontal)
                Case MeasurementType.Vertical
                    cellName = UserCellName(UserCells.MeasureSourceVertical)
            End Select
            Try
                ' Defaults to "" when the cell is absent; read failures also give "".
                Return UserCell.UserCell.LeseNutzerZelle(shp, cellName, True, "", False).Replace("""", "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(value As String)
            Dim cellName As String = ""
            Select Case arrowType
                Case MeasurementType.Aligned
                    cellName = UserCellName(UserCells.MeasureSourceAligned)
                Case MeasurementType.Horizontal
                    cellName = UserCellName(UserCells.MeasureSourceHorizontal)
                Case MeasurementType.Vertical
                    cellName = UserCellName(UserCells.MeasureSourceVertical)
            End Select
            Try
                ' Quotes are removed before writing, so reading back returns the same text; write
                ' errors are swallowed.
                UserCell.UserCell.SchreibeNutzerZelle(shp, cellName, True, value.Replace("""", ""), False, False)
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Mirrors MeasureSourceShapeId, but uses the three sink cells; an unmatched measurement type
    ''' leaves the cell name empty.
    ''' </summary>
    Private Property MeasureSinkShapeId(arrowType As MeasurementType) As String Implements IvisTABLEBasicObject(Of Shape).MeasureSinkShapeId
        Get
            Dim cellName As String = ""
            Select Case arrowType
                Case MeasurementType.Aligned
                    cellName = UserCellName(UserCells.MeasureSinkAligned)
                Case MeasurementType.Horizontal
                    cellName = UserCellName(UserCells.MeasureSinkHorizontal)
                Case MeasurementType.Vertical
                    cellName = UserCellName(UserCells.MeasureSinkVertical)
            End Select
            Try
                ' Defaults to "" when the cell is absent; read failures also give "".
                Return UserCell.UserCell.LeseNutzerZelle(shp, cellName, True, "", False).Replace("""", "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(value As String)
            Dim cellName As String = ""
            Select Case arrowType
                Case MeasurementType.Aligned
                    cellName = UserCellName(UserCells.MeasureSinkAligned)
                Case MeasurementType.Horizontal
                    cellName = UserCellName(UserCells.MeasureSinkHorizontal)
                Case MeasurementType.Vertical
                    cellName = UserCellName(UserCells.MeasureSinkVertical)
            End Select
            Try
                ' Quotes are removed before writing, so reading back returns the same text; write
                ' errors are swallowed.
                UserCell.UserCell.SchreibeNutzerZelle(shp, cellName, True, value.Replace("""", ""), False, False)
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns a SafetyObject flagged True only when a sub-shape of the safety-distance type
    ''' exists. In every other case it wraps the shape itself, or Nothing when there is no shape or
    ''' its GUID cannot be obtained, flagged False.
    ''' </summary>
    Private ReadOnly Property SafetyAreaObject As SafetyObject Implements IvisTABLEBasicObject(Of Shape).SafetyAreaObject
        Get
            If shp Is Nothing Then Return New SafetyObject(Nothing, Me, False)
            Try
                ' visGetOrMakeGUID creates a GUID when the shape has none. The comparison result
                ' is not used; only an exception here changes the outcome.
                If shp.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID) = "" Then
                End If
            Catch ex As Exception
                Return New SafetyObject(Nothing, Me, False)
            End Try
            ' Sub-shapes are searched only when there are at least two; with a single sub-shape
            ' the search is skipped.
            If shp.Shapes.Count > 1 Then
                For Each subShape As Shape In shp.Shapes
                    If VisTableObjectServiceProvider.visTableObjectType(subShape) = VistableObjectTypes.SAFETYDISTANCE Then
                        Return New SafetyObject(subShape, Me, True)
                    End If
                Next
            End If
            ' Each listed type returns the same result as the fallback after the Select.
            Select Case VisTableObjectServiceProvider.visTableObjectType(shp)
                Case VistableObjectTypes.MARKUPINK
                    Return New SafetyObject(shp, Me, False)
                Case VistableObjectTypes.AREA
                    Return New SafetyObject(shp, Me, False)
                Case VistableObjectTypes.CIRCLE
                    Return New SafetyObject(shp, Me, False)
                Case VistableObjectTypes.MODULEOBJECT
                    Return New SafetyObject(shp, Me, False)
                Case VistableObjectTypes.TEXTFIELD
                    Return New SafetyObject(shp, Me, False)
                Case VistableObjectTypes.CAD
                    Return New SafetyObject(shp, Me, False)
                Case VistableObjectTypes.IMAGE
                    Return New SafetyObject(shp, Me, False)
            End Select
            Return New SafetyObject(shp, Me, False)
        End Get
    End Property

    Private ReadOnly Property TextFieldObject As ITextfield Implements IvisTABLEBasicObject(Of Shape).TextField
        Get
            If shp Is Nothing Then Return Nothing
            ' Builds a new Textfield over the shape on every access.
            Return New Textfield(shp, Me)
        End Get
    End Property

#End Region

#Region "I3DProperties Members"

    Private ReadOnly Property IsVisibleIn3D As Boolean Implements I3DProperties.IsVisibleIn3D
        Get
            If shp IsNot Nothing Then
                ' A stored "0" reads as visible and any other number as hidden. The
                ' conversion from the cell text runs outside the Try.
                Dim visibleValue As String = CStr(CLng(UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.HideIn3D), False, "0", False)) = 0)
                Try
                    Return CBool(visibleValue)
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If
        End Get
    End Property

    Private Property PathTo3DFile As String Implements I3DProperties.PathTo3DFile
        Get
            Try
                ' Defaults to "" when the cell is absent, with quotes stripped. The setter below
                ' stores nothing, so this value only changes through other code.
                Return UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.PathTo3DFile), True, "", False).Replace("""", "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(value As String)
        End Set
    End Property

#End Region


#Region "ConvertMetaFileToLoadableImage"

    ''' <summary>converts metafile to image for load in vistable3</summary>
    ''' <param name="fullPath">convert this file (metafile => wmf)</param>
    ''' <param name="targetFullPath">the filename what must be set (png => png)</param>
    ''' <returns>true if convert was successful</returns>
    ''' <remarks>if targetfile already exists return true</remarks>
    Private Function ConvertMetaFileToLoadableImage(ByVal fullPath As String, ByVal targetFullPath As String) As Boolean

        ' The source must exist. An existing target counts as success without being checked or
        ' overwritten.
        If Not File.Exists(fullPath) Then Return False
        If File.Exists(targetFullPath) Then Return True
        Dim newMetaImage As Metafile = Nothing
        Try
            ' A file GDI+ cannot open as a metafile leaves the image Nothing and leads to False
            ' below.
            newMetaImage = New Metafile(fullPath)
        Catch ex As Exception
            newMetaImage = Nothing
        End Try
        If newMetaImage IsNot Nothing Then
            Try
                ' Saves as PNG. Finally disposes the metafile whether or not saving succeeds, and
                ' a failed save returns False.
                newMetaImage.Save(targetFullPath, System.Drawing.Imaging.ImageFormat.Png)
            Catch ex As Exception
                Return False
            Finally
                newMetaImage.Dispose()
            End Try
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "IDxfProperties members"

    Private ReadOnly Property InitialWidth As String Implements IDxfProperties.InitialWidth
        Get
            ' Returned as text; "-1" when the cell is absent, quotes stripped, with no numeric
            ' check.
            Return UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.InitialDXFWidth), True, "-1", False).Replace("""", "")
        End Get
    End Property

    Private ReadOnly Property InitialHeight As String Implements IDxfProperties.InitialHeight
        Get
            ' Returned as text; "-1" when the cell is absent, quotes stripped, with no numeric
            ' check.
            Return UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.InitialDXFHeight), True, "-1", False).Replace("""", "")
        End Get
    End Property

    Private ReadOnly Property LinesCount As Long Implements IDxfProperties.LinesCount
        Get
            ' Parsed with Long.Parse using the current culture and no Try, so non-numeric cell
            ' text throws; an absent cell gives 0.
            Return Long.Parse(UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.LinesCountOutOfDXF), True, "0", False).Replace("""", ""))
        End Get
    End Property

#End Region

#Region "IFlowPointProvider members"

    Private ReadOnly Property FlowPointIn As Point Implements IFlowPointProvider.FlowPointIn
        Get
            Dim result As New Point(0, 0)
            Try
                ' Commas become dots, so "0,25" parses as 0.25 under the invariant culture. If
                ' parsing X fails, both stay 0; if only Y fails, X keeps its parsed value.
                result.X = Single.Parse(UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.FlowpointInX), True, 0, False).Replace(",", "."), CultureInfo.InvariantCulture)
                result.Y = Single.Parse(UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.FlowpointInY), True, 0, False).Replace(",", "."), CultureInfo.InvariantCulture)
            Catch
            End Try
            ' Each coordinate is kept only within [-0.5, 0.5], and anything outside becomes 0: X =
            ' 0.7 becomes 0, while X = -0.3 stays.
            If result.X < -0.5 Then result.X = 0
            If result.X > 0.5 Then result.X = 0
            If result.Y < -0.5 Then result.Y = 0
            If result.Y > 0.5 Then result.Y = 0
            Return result
        End Get
    End Property

    Private ReadOnly Property FlowPointOut As Point Implements IFlowPointProvider.FlowPointOut
        Get
            Dim result As New Point(0, 0)
            Try
                ' Same parsing as FlowPointIn, but using the out cells; a failure part-way leaves
                ' the remaining coordinate at 0.
                result.X = Single.Parse(UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.FlowpointOutX), True, 0, False).Replace(",", "."), CultureInfo.InvariantCulture)
                result.Y = Single.Parse(UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.FlowpointOutY), True, 0, False).Replace(",", "."), CultureInfo.InvariantCulture)
            Catch
            End Try
            ' Values outside [-0.5, 0.5] are reset to 0, so 0.6 or -0.51 become 0.
            If result.X < -0.5 Then result.X = 0
            If result.X > 0.5 Then result.X = 0
            If result.Y < -0.5 Then result.Y = 0
            If result.Y > 0.5 Then result.Y = 0
            Return result
        End Get
    End Property

#End Region

#Region "IVistableObjectPositionAndDezimension members"

#Region "Position"

    Private Property PosX As Integer Implements IPositionType.PosX
        Get
            ' Each access builds a new visTablePosition over the shape; the pin value is converted
            ' to Integer on return.
            Return Position.PinX
        End Get
        Set(value As Integer)
            ' Writes through a freshly built visTablePosition; nothing is cached between the get
            ' and the set.
            Position.PinX = value
        End Set
    End Property

    Private Property PosY As Integer Implements IPositionType.PosY
        Get
            Return Position.PinY
        End Get
        Set(value As Integer)
            Position.PinY = value
        End Set
    End Property

    Private Property PosZ As Integer Implements IPositionType.PosZ
        Get
            ' Reads the z-height user cell with default 0; the cell text is converted implicitly
            ' to Integer, so non-numeric text throws.
            Return UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.ZHeight), False, 0, False)
        End Get
        Set(value As Integer)
            ' Writes the integer into the z-height user cell, through the same helper as the read
            ' above.
            UserCell.UserCell.SchreibeNutzerZelle(shp, UserCellName(UserCells.ZHeight), False, value, False, False)
        End Set
    End Property

#End Region

#Region "Dimension"


    ' In degrees
    Private Property AngleInDegree As Double Implements IDimensionType.Angle
        Get
            ' Degrees derived from the radian Angle, so an angle of exactly 2π reads as 0 degrees.
            Return RadToDegree(Angle)
        End Get
        Set(value As Double)
            ' Stores the value as radians through Angle, which forces the write into the cell.
            Angle = DegreeToRad(value)
        End Set
    End Property


    Private Property Width As Integer Implements IDimensionType.Width
        Get
            If shp Is Nothing Then Return 0
            Try
                ' Reads the width cell in internal units and returns millimetres as Integer; 0
                ' without a shape or on failure.
                Return Units.InternalToMm(shp.CellsSRC(VisSectionIndices.visSectionObject, VisRowIndices.visRowXFormOut, VisCellIndices.visXFormWidth).ResultIU)

            Catch
                Return 0
            End Try
        End Get
        Set(value As Integer)
            If shp Is Nothing Then Return
            Try

                ' Converts the millimetre value to internal units before writing; failures are
                ' swallowed.
                shp.CellsSRC(VisSectionIndices.visSectionObject, VisRowIndices.visRowXFormOut, VisCellIndices.visXFormWidth).ResultIU = Units.MmToInternal(value)
            Catch
            End Try
        End Set
    End Property

    Private Property Length As Integer Implements IDimensionType.Length
        Get
            If shp Is Nothing Then Return 0
            Try
                ' Length is the Visio height cell, converted to millimetres; 0 without a shape or
                ' on failure.
                Return Units.InternalToMm(shp.CellsSRC(VisSectionIndices.visSectionObject, VisRowIndices.visRowXFormOut, VisCellIndices.visXFormHeight).ResultIU)
            Catch
                Return 0
            End Try
        End Get
        Set(value As Integer)
            If shp Is Nothing Then Return
            Try
                ' Converts the millimetre value to internal units before writing into the height
                ' cell. Only a COMException gets the extra attempt below; other errors are
                ' swallowed.
                shp.CellsSRC(VisSectionIndices.visSectionObject, VisRowIndices.visRowXFormOut, VisCellIndices.visXFormHeight).ResultIU = Units.MmToInternal(value)
            Catch ex As System.Runtime.InteropServices.COMException
                Try
                    Units.InternalToMm(shp.CellsSRC(VisSectionIndices.visSectionObject, VisRowIndices.visRowXFormOut, VisCellIndices.visXFormWidth).ResultIU = CDbl(value.ToString().Replace(".", ",")))
                Catch
                End Try
            Catch
            End Try
        End Set
    End Property

    Private Property zHeight As Decimal Implements IDimensionType.zHeight
        Get
            ' Read from the height user cell (VistableBasicObjectProperties.zHeight).
            Return New VistableBasicObjectProperties(shp).zHeight
        End Get
        Set(value As Decimal)
            ' Always throws, so callers must set z-height through ILayoutObject.
            Throw New ReadOnlyException("Please use ILayoutObject to set zHeight. Property IVisTABLEBasicObject.zHeight ist ReadOnly and should only be accessed by a VisioEngineProxy.")
        End Set
    End Property

    Private ReadOnly Property AreaValue As Decimal Implements IDimensionType.Area
        Get
            ' Builds a new area wrapper on each access and converts its Size to Decimal.
            Return New Decimal(Me.Area.Size)
        End Get
    End Property

    Private Property IsAreaLocked As Boolean Implements IDimensionType.IsAreaLocked
        Get
            ' Reads the cell with default "0" and converts it through Int16, so non-numeric text
            ' throws. The setter below stores nothing.
            Return Convert.ToBoolean(Convert.ToInt16(UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.IsAreaLocked), False, "0", False)))
        End Get
        Set(value As Boolean)
        End Set
    End Property

#End Region

#End Region

#Region "visTABLEBasicObject"


    Private ReadOnly Property UID As String Implements IvisTABLEBasicObject.UID
        Get
            ' Returns "" when there is no shape or its ID is below 1. Otherwise the ID is fetched
            ' once and kept in _uid for later calls.
            If shp Is Nothing OrElse shp.ID < 1 Then Return ""
            Try
                If String.IsNullOrEmpty(_uid) Then _uid = UserCell.UserCell.UniqueId(shp)
                Return _uid
            Catch
                Return ""
            End Try
        End Get
    End Property

    Private ReadOnly Property UniqueID As Guid Implements IvisTABLEBasicObject.UniqueID
        Get
            ' Unlike UID, this throws when there is no shape or its ID is below 1, and it shares
            ' the _uid cache with UID.
            If shp Is Nothing OrElse shp.ID < 1 Then Throw New NullReferenceException("Unable to return UniqueID: shp is nothing.")
            Try
                If String.IsNullOrEmpty(_uid) Then _uid = UserCell.UserCell.UniqueId(shp)
            Catch ex As Exception
                Throw ex
            End Try
            Try
                ' _uid must be in GUID format; text in any other form raises FormatException,
                ' which is passed on to the caller.
                Return New Guid(_uid)
            Catch ex As FormatException
                Throw ex
            Catch ex As OverflowException
                Throw ex
            Catch ex As Exception
                Throw ex
            End Try
        End Get
    End Property

    Private ReadOnly Property Area As IvisTableObjectArea Implements IvisTABLEBasicObject.Area
        Get
            ' Builds a new visTableObjectArea over the shape on every access.
            Return New visTableObjectArea(VisioShape)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Appends one line of the form "timestamp: description [source]" to visTABLEBasicObject.log in
    ''' the configured logging path; logging failures are swallowed.
    ''' </summary>
    Private Sub WriteToLogFile(ByVal description As String, ByVal source As String)
        Try
            Valvato.Core.IO.File.WriteTextToFile(System.IO.Path.Combine(PublicSettingsProperty.Settings.LoggingPath, "visTABLEBasicObject.log"), Now.ToString & ": " & description & " [" & source & "]" & vbNewLine)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Holds no value until something stores a type in it.
    ''' </summary>
    Private _visTableObjectType As VistableObjectTypes? = Nothing
    ''' <summary>
    ''' Per-instance ID text filled lazily by UID or UniqueID; once set, it is not read from the
    ''' shape again.
    ''' </summary>
    Private _uid As String = Nothing

End Class
