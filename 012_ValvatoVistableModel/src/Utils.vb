' Utils holds shared helpers that copy layout-object data from one object to another.
' CopyProperties checks, group by group, which interfaces both source and target implement and
' copies the matching values, while CopyPosition2D copies only X and Y. CopyProperties runs its
' blocks in a fixed order, so later blocks can overwrite earlier ones, notably PosZ and MasterId.
' Nullable flags and Color2D are copied only when the source has a value, so unset source values
' leave the target as it is. The nested HexColor class supplies colour strings as constants.
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives

''' <summary>
''' Contains menthods to simplify common tasks handling layout object related data.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class Utils

#Region "Constructor"
    ''' <summary>
    ''' No instance of the class can be created.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()

    End Sub
#End Region

#Region "Static Methods"

    ''' <summary>
    ''' Copies the property values of the source object onto the target object.
    ''' </summary>
    ''' <param name="source">The source object to copy from.</param>
    ''' <param name="target">The target object to copy to.</param>
    ''' <remarks></remarks>
    Public Shared Sub CopyProperties(source As ILayoutObject,
                                     target As ILayoutObject,
                                     Optional keepWidthAndHeight As Boolean = False,
                                     Optional keepMasterId As Boolean = False,
                                     Optional keepZHeight As Boolean = False)

        'INamedType
        If TypeOf source Is INamedType AndAlso TypeOf target Is INamedType Then
            ' Setting the name may be refused with NotSupportedException, which is swallowed so
            ' the remaining properties still copy; any other exception is rethrown.
            Dim name = CType(target, INamedType)

            Try
                name.Name = CType(source, INamedType).Name
            Catch e1 As NotSupportedException
                'Keine Objektnamen (-> Name) bei NetworkObjects zulässig
            Catch e2 As Exception
                Throw
            End Try

            ' If(a, b) with a nullable takes the source value when it has one, otherwise it keeps
            ' the target's current value.
            name.ShowAreaLabel = If(CType(source, INamedType).ShowAreaLabel, name.ShowAreaLabel)
            name.ShowLabel = If(CType(source, INamedType).ShowLabel, name.ShowLabel)

            ' Font size is copied only when both objects are backed by proxies.
            If (source.UseProxy AndAlso target.UseProxy) Then name.FontSize = CType(source, INamedType).FontSize
        End If

        'IPositionType
        If TypeOf source Is IPositionType AndAlso TypeOf target Is IPositionType Then
            ' PosZ copied here is replaced further down when the source is an IMaster.
            target.AsPositionType.PosZ = source.AsPositionType.PosZ
        End If

        'IDimensionType
        If TypeOf source Is IDimensionType AndAlso TypeOf target Is IDimensionType Then
            Dim dimension = CType(target, IDimensionType)

            ' With keepZHeight the target keeps its own height. Otherwise a source height of 0
            ' becomes 10, and any other value, such as 25, is copied unchanged.
            If Not keepZHeight Then
                If (CType(source, IDimensionType).zHeight = 0) Then
                    'WORKAROUND: Simulation berechnet nur, wenn zHeight > 0 ist.
                    dimension.zHeight = 10
                Else
                    dimension.zHeight = CType(source, IDimensionType).zHeight
                End If
            End If

            If Not keepWidthAndHeight Then
                dimension.Width = CType(source, IDimensionType).Width
                dimension.Length = CType(source, IDimensionType).Length
            End If
        End If

        'I3DType
        If TypeOf source Is I3DType AndAlso TypeOf target Is I3DType Then
            Dim type3D = CType(target, I3DType)

            type3D.Visible = If(CType(source, I3DType).Visible, type3D.Visible)
            type3D.Transparent = If(CType(source, I3DType).Transparent, type3D.Transparent)
            type3D.Shadow = If(CType(source, I3DType).Shadow, type3D.Shadow)
        End If

        'IFileAssetType (3D Objects)
        If TypeOf source Is IFileAssetType AndAlso TypeOf target Is IFileAssetType Then
            Dim fileAssetType = CType(target, IFileAssetType)

            ' Files are appended to the target's existing list, not replacing it, and the same
            ' FileAsset instances end up shared by both objects. Entries whose path is empty or
            ' only whitespace after trimming are skipped.
            For Each file In CType(source, IFileAssetType).Files
                If (file.Path.Trim.Length > 0) Then
                    fileAssetType.Files.Add(file)
                End If
            Next

        End If

        'IAttributesType (Attributes, Properties)
        If TypeOf source Is IAttributeType AndAlso TypeOf target Is IAttributeType Then
            Dim attributeType = CType(target, IAttributeType)

            If CType(source, IAttributeType).Attributes IsNot Nothing Then
                ' Each attribute is cloned before it is added, so source and target do not share
                ' attribute instances. A source whose Attributes is Nothing copies nothing.
                For Each item As ILayoutObjectAttribute In CType(source, IAttributeType).Attributes.Values
                    attributeType.AttributesAdd(CType(item.Clone, ILayoutObjectAttribute))
                Next
            End If

        End If

        'IResourceType
        If TypeOf source Is IResourceType AndAlso TypeOf target Is IResourceType Then
            Dim resource = CType(target, IResourceType)
            resource.AreaType = CType(source, IResourceType).AreaType
            ' As with the name above, setting IsFlowObject may throw NotSupportedException for
            ' some targets; that exception is ignored and all others propagate.
            Try
                resource.IsFlowObject = CType(source, IResourceType).IsFlowObject
            Catch e1 As NotSupportedException
                'Keine Flowobjekteigenschaft (IsFlobObject) bei Areas zulässig.
                'Diese Exception hier gewollt.
            Catch e2 As Exception
                Throw
            End Try
            resource.IsCollisionObject = CType(source, IResourceType).IsCollisionObject
            resource.FlowPointInRelative = CType(source, IResourceType).FlowPointInRelative
            resource.FlowPointOutRelative = CType(source, IResourceType).FlowPointOutRelative
        End If

        'IPolygon
        If TypeOf source Is IPolygon AndAlso TypeOf target Is IPolygon Then
            Dim polygon = CType(target, IPolygon)

            Dim vertices = New List(Of Position)
            ' Builds new Position objects from X and Y only, so the target's vertex list is
            ' independent of the source's list.
            For Each point As Position In CType(source, IPolygon).VerticesRelative
                vertices.Add(New Position(point.X, point.Y))
            Next
            polygon.VerticesRelative = vertices

        End If

        'ITextField
        If TypeOf source Is ITextField AndAlso TypeOf target Is ITextField Then
            CType(target, ITextField).Text = CType(source, ITextField).Text
        End If

        'INetworkObject (WayMark)
        If TypeOf source Is INetworkObject AndAlso TypeOf target Is INetworkObject Then
            CType(target, INetworkObject).NetworkName = CType(source, INetworkObject).NetworkName
        End If

        'All Layoutobjects
        target.Layer = source.Layer
        ' Layer is always overwritten, while a source colour of Nothing leaves the target's colour
        ' unchanged.
        If source.Color2D IsNot Nothing Then target.Color2D = source.Color2D

        'Specific for IPhysicalLayoutObject
        If TypeOf source Is IResourceType AndAlso TypeOf source Is IPhysicalLayoutObject AndAlso
           TypeOf target Is IResourceType AndAlso TypeOf target Is IPhysicalLayoutObject Then
            CType(target, IResourceType).OriginalSafetySize = CType(source, IResourceType).OriginalSafetySize
        End If

        'Specific for Master
        'Setting MasterId for layoutobject target using Master source
        If TypeOf source Is IMaster AndAlso TypeOf target Is IPhysicalLayoutObject Then
            ' The target must also implement IPositionType or the next cast throws. PosZ is then
            ' set to the master's OffsetPosZ, overriding the value copied earlier; a master with
            ' OffsetPosZ 5 gives the target PosZ 5.
            CType(target, IPhysicalLayoutObject).MasterId = CType(source, IMaster).Guid
            CType(target, IPositionType).PosZ = CType(source, IMaster).OffsetPosZ
        End If

        'Physical Layoutobjects
        If TypeOf source Is IPhysicalLayoutObject AndAlso
           TypeOf target Is IPhysicalLayoutObject Then
            ' Runs after the master block, so a source that is both IMaster and
            ' IPhysicalLayoutObject overwrites the MasterId taken from its Guid, unless
            ' keepMasterId is True.
            If Not keepMasterId Then
                CType(target, IPhysicalLayoutObject).MasterId = CType(source, IPhysicalLayoutObject).MasterId
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies only X and Y and leaves PosZ and every other property untouched; does nothing unless
    ''' both objects implement IPositionType.
    ''' </summary>
    Public Shared Sub CopyPosition2D(source As ILayoutObject,
                                     target As ILayoutObject)

        'IPositionType
        If TypeOf source Is IPositionType AndAlso TypeOf target Is IPositionType Then
            Dim position = target.AsPositionType
            position.PosX = source.AsPositionType.PosX
            position.PosY = source.AsPositionType.PosY
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Vorgegebene Farben als Konstante
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class HexColor
        ''' <summary>
        ''' The values use the #AARRGGBB form, alpha first.
        ''' </summary>
        Public Const Blue As String = "#FF0000FF"
        Public Const Pink As String = "#FFFF00FF"
        Public Const LightRed As String = "#FFE68A8A"

        ''' <summary>
        ''' Keine Instanz von Klasse "HexColor" erzeugbar
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
        End Sub
    End Class
End Class
