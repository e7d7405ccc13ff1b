Imports Microsoft.Office.Interop.Visio
Imports Valvato.Vistable.BasicObjectProperties
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.UserCellNames

''' <summary>
''' The members of visTABLEBasicObject that its interfaces and users need besides those in
''' VisTableBasicObject.vb.
''' </summary>
Partial Public Class visTABLEBasicObject

#Region "Type"

    ''' <summary>
    ''' The type name from the Typ user cell, quotes removed. While TempObjectTypeCache holds a
    ''' temporary type for the shape (SetTmpObjectType), that one is returned instead.
    ''' </summary>
    Private Property ObjectType As String Implements IvisTABLEBasicObject.ObjectType
        Get
            Dim tmpType As String = Nothing
            Try
                If TempObjectTypeCache.ReadItem(UniqueID, tmpType) Then Return tmpType
            Catch ex As Exception
            End Try
            Try
                Return UserCell.UserCell.LeseNutzerZelle(shp, UserCellName(UserCells.Typ), True, "", False).Replace("""", "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(value As String)
            _visTableObjectType = Nothing
            Try
                UserCell.UserCell.SchreibeNutzerZelle(shp, UserCellName(UserCells.Typ), True, value.Replace("""", ""), False, False)
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Keeps a type for the shape in TempObjectTypeCache without touching the Typ user cell.
    ''' </summary>
    Private WriteOnly Property SetTmpObjectType As String Implements IvisTABLEBasicObject.SetTmpObjectType
        Set(value As String)
            _visTableObjectType = Nothing
            Try
                TempObjectTypeCache.UpdateItem(UniqueID, value)
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' ObjectType as a VistableObjectTypes value, read once per wrapper.
    ''' </summary>
    Friend ReadOnly Property VisTableObjectType As VistableObjectTypes
        Get
            If Not _visTableObjectType.HasValue Then
                _visTableObjectType = VisTableObjectServiceProvider.GetInstance().visTableObjectTypeValue(ObjectType)
            End If
            Return _visTableObjectType.Value
        End Get
    End Property

#End Region

#Region "Colour and flags"

    ''' <summary>
    ''' The fill colour of the shape (FillForegnd). On writing, transparency (0 to 100) and fill
    ''' pattern are written too where the colour holds them.
    ''' </summary>
    Private Property Color As VistableColour Implements IvisTABLEBasicObject.Color
        Get
            Try
                Return New VistableColour(shp.Cells("FillForegnd").FormulaU)
            Catch ex As Exception
                Return New VistableColour("")
            End Try
        End Get
        Set(value As VistableColour)
            If shp Is Nothing OrElse value Is Nothing Then Return
            Try
                shp.Cells("FillForegnd").FormulaU = value.RawString
                If value.Transparency >= 0 Then shp.Cells("FillForegndTrans").FormulaU = CStr(value.Transparency).Replace(",", ".") & "%"
                If Not String.IsNullOrEmpty(value.FillPattern) Then shp.Cells("FillPattern").FormulaU = value.FillPattern
            Catch ex As Exception
            End Try
        End Set
    End Property

    Private ReadOnly Property IsFlowObject As Boolean Implements IvisTABLEBasicObject.IsFlowObject
        Get
            Return New VistableBasicObjectProperties(shp).IsFlowObject
        End Get
    End Property

    Private ReadOnly Property IsCollisionObject As Boolean Implements IvisTABLEBasicObject.IsCollisionObject
        Get
            Return New VistableBasicObjectProperties(shp).IsCollisionObject
        End Get
    End Property

    Private ReadOnly Property IsTransparent3D As Boolean Implements I3DProperties.IsTransparent3D
        Get
            Return New VistableBasicObjectProperties(shp).IsTransparent
        End Get
    End Property

    Private ReadOnly Property ThrowsShadow As Boolean Implements I3DProperties.ThrowsShadow
        Get
            Return New VistableBasicObjectProperties(shp).ShadowVisible
        End Get
    End Property

#End Region

#Region "Text"

    ''' <summary>
    ''' Makes the shape its own text field (Textfield.Create).
    ''' </summary>
    Private Sub CreateTextField() Implements IvisTABLEBasicObject.CreateTextField
        If shp Is Nothing Then Return
        TextFieldObject.Create(shp)
    End Sub

    ''' <summary>
    ''' Writes the layout object's text (a text field's Text, else its name) to the shape. With
    ''' setSizeAutomatically the alignment box follows the text.
    ''' </summary>
    Private Sub UpdateText(lo As ILayoutObject, Optional setSizeAutomatically As Boolean = False) Implements IvisTABLEBasicObject.UpdateText
        If shp Is Nothing OrElse lo Is Nothing Then Return
        If TypeOf lo Is TypeLibrary.LayoutObjectTypes.ITextField Then
            Text = DirectCast(lo, TypeLibrary.LayoutObjectTypes.ITextField).Text
        ElseIf lo.AsNamedType() IsNot Nothing Then
            Text = lo.AsNamedType().Name
        End If
        If setSizeAutomatically Then
            Try
                shp.UpdateAlignmentBox()
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region "XMLAttributeProperties members"

    ''' <summary>
    ''' The attributes stored on the shape (016's reader), cached per shape for five minutes
    ''' without access; ResetAttributeCaches drops them.
    ''' </summary>
    Private ReadOnly Property XMLAttributes As IList(Of ILayoutObjectAttribute) Implements XMLAttributeProperties.XMLAttributes
        Get
            Dim key As String = UID
            If key.Length > 0 AndAlso CacheXmlAttributes.Contains(key) Then Return DirectCast(CacheXmlAttributes.Get(key), IList(Of ILayoutObjectAttribute))
            Dim result As IList(Of ILayoutObjectAttribute) = ObjectAttribute.XmlAttributesUtils.GetXmlAttributes(shp)
            If key.Length > 0 Then CacheXmlAttributes.Set(key, result, CachePolicyShort)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The first attribute of that name, or Nothing. Found attributes are cached per shape and
    ''' name like XMLAttributes.
    ''' </summary>
    Private Function XMLAttributeProperties_XMLAttribute(name As String, notCaseSensitive As Boolean) As Structures.Attribute Implements XMLAttributeProperties.XMLAttribute
        Dim key As String = UID & "|" & name & "|" & notCaseSensitive.ToString
        If UID.Length > 0 AndAlso CacheXmlAttribute.Contains(key) Then Return DirectCast(CacheXmlAttribute.Get(key), Structures.Attribute)
        Dim comparison As StringComparison = If(notCaseSensitive, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        For Each att As ILayoutObjectAttribute In XMLAttributes
            If String.Equals(att.Name, name, comparison) Then
                If UID.Length > 0 Then CacheXmlAttribute.Set(key, att, CachePolicyShort)
                Return DirectCast(att, Structures.Attribute)
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Image"

    ''' <summary>
    ''' The picture of an image object as a file. The file name is the one in the Datei user cell;
    ''' the data come from the picture cell (ReadPictureFromShapeService), or else from a file of
    ''' that name beside the layout. A metafile is converted to PNG beside it. "" when there is none.
    ''' </summary>
    Private ReadOnly Property ImagePath(layoutFullName As String) As String Implements IImageProperties.ImagePath
        Get
            If shp Is Nothing Then Return ""
            Dim fileName As String = ""
            Try
                fileName = System.IO.Path.GetFileName(PathTo3DFile)
            Catch ex As Exception
            End Try
            If fileName.Length = 0 Then Return ""
            Dim result As String = ReadPictureFromShapeService.Deserialize(shp, fileName)
            If result.Length = 0 AndAlso Not String.IsNullOrEmpty(layoutFullName) Then
                Dim besideLayout As String = System.IO.Path.Combine(If(System.IO.Path.GetDirectoryName(layoutFullName), ""), fileName)
                If System.IO.File.Exists(besideLayout) Then result = besideLayout
            End If
            Select Case System.IO.Path.GetExtension(result).ToLower
                Case ".wmf", ".emf"
                    Dim pngPath As String = System.IO.Path.ChangeExtension(result, ".png")
                    If ConvertMetaFileToLoadableImage(result, pngPath) Then Return pngPath
            End Select
            Return result
        End Get
    End Property

#End Region

#Region "IvisTABLEBasicObject(Of Shape) members"

    ''' <summary>
    ''' Brings the shape forward until it lies in front of the other object's shape.
    ''' </summary>
    Private Sub MoveInFrontOfObjectAsync(otherVistableObject As IvisTABLEBasicObject(Of Shape)) Implements IvisTABLEBasicObject(Of Shape).MoveInFrontOfObjectAsync
        If shp Is Nothing OrElse otherVistableObject Is Nothing OrElse otherVistableObject.GivenObject Is Nothing Then Return
        Try
            Dim lastIndex As Integer = -1
            Do While shp.Index < otherVistableObject.GivenObject.Index AndAlso shp.Index <> lastIndex
                lastIndex = shp.Index
                shp.BringForward()
            Loop
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "IVisioVisTABLEBasicObject members"

    Private ReadOnly Property SafetyOldWidth As Single Implements IVisioVisTABLEBasicObject.SafetyOldWidth
        Get
            Return SafetyOldSize(UserCells.OldWidth)
        End Get
    End Property

    Private ReadOnly Property SafetyOldHeight As Single Implements IVisioVisTABLEBasicObject.SafetyOldHeight
        Get
            Return SafetyOldSize(UserCells.OldHeight)
        End Get
    End Property

    ''' <summary>
    ''' Reads an old size cell of the safety area shape; 0 when it is missing or no number.
    ''' </summary>
    Private Function SafetyOldSize(cell As UserCells) As Single
        Try
            Dim value As String = UserCell.UserCell.LeseNutzerZelle(SafetyAreaObject.Shape, UserCellName(cell), False, "0", False)
            Return Single.Parse(value.Replace("""", "").Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

End Class
