Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace LayoutObjectTypes

    ''' <summary>
    ''' A property bag to display merged properties from a <see cref="ISelection"/>
    ''' </summary>
    Public MustInherit Class MergedPropertyBagBase
        Implements IMergedPropertyBag


        ''' <summary>
        ''' Setters, merged getters and EqualizeFontSize all enumerate this selection at call time,
        ''' so they follow any change made to it after construction.
        ''' </summary>
        Protected _selection As ISelection
        ''' <summary>
        ''' Filled once in the constructor and never refreshed, so LayoutObjects and Type reflect
        ''' the objects that were selected at construction.
        ''' </summary>
        Protected _layoutObjects As New List(Of ILayoutObject)
        Public ReadOnly Property LayoutObjects As List(Of ILayoutObject) Implements IMergedPropertyBag.LayoutObjects
            Get
                Return _layoutObjects
            End Get
        End Property

        ''' <summary>
        ''' Only the reference is stored and _selection is never reassigned, so the caller's
        ''' variable is unaffected despite ByRef. An empty selection gives an empty list, and every
        ''' setter then does nothing.
        ''' </summary>
        Public Sub New(ByRef selection As ISelection)
            _selection = selection
            For Each obj As ILayoutObject In _selection
                _layoutObjects.Add(obj)
            Next
        End Sub

#Region "ILayoutObject"

        ''' <summary>
        ''' Checks if the Types within a mmultiple selection are equal.
        ''' </summary>
        ''' <remarks>If the Types are not equal, an empty string is returned. 
        ''' Otherwise the Type string of the first object is returned.</remarks>
        Public ReadOnly Property Type As String Implements IMergedPropertyBag.Type
            Get
                ' Returns "" both for an empty selection and for mixed types, so callers cannot
                ' tell the two apart from this value.
                If _layoutObjects.Count > 0 Then
                    Dim firstType As String = _layoutObjects(0).VistableType
                    For Each obj In _layoutObjects
                        If obj.VistableType <> firstType Then
                            Return ""
                        End If
                    Next
                    Return firstType
                End If
                Return ""
            End Get
        End Property

        Public Property Layer As ILayer Implements IMergedPropertyBag.Layer
            Get
                Return Me.MergedLayer()
            End Get
            Set(ByVal value As ILayer)
                ' value must not be Nothing while the selection has objects, because its Name is
                ' read once per object. A layer with an empty name is ignored and no object is
                ' changed.
                For Each obj As ILayoutObject In _selection
                    If value.Name <> "" Then
                        obj.Layer = value
                    End If
                Next
            End Set
        End Property

#End Region

#Region "INamedType"

        ''' <summary>
        ''' Gets/Sets the "UseNameAsLabel"-Hook of an <see cref="INamedType">INamedType</see>.
        ''' </summary>
        ''' <remarks>If the "UseNameAsLabel" values of the selected objects does not match, null is returned.</remarks>
        ''' <autocomplete>True</autocomplete>
        Public Property ShowLabel As Boolean? Implements IMergedPropertyBag.ShowLabel
            Get
                Return MergedShowLabel()
            End Get
            Set(ByVal value As Boolean?)
                ' value must hold a Boolean. Reading .Value of an empty Boolean? throws
                ' InvalidOperationException as soon as an INamedType is reached; objects without
                ' INamedType are skipped.
                For Each obj As ILayoutObject In _selection
                    Dim primitive = TryCast(obj, INamedType)
                    If primitive IsNot Nothing Then primitive.ShowLabel = value.Value
                Next
            End Set
        End Property


        ''' <summary>
        ''' Gets/Sets the "showAreaLabel"-Hook of an <see cref="INamedType">INamedType</see>.
        ''' </summary>
        ''' <remarks>If the "showAreaLabel" values of the selected objects does not match, null is returned.</remarks>
        ''' <autocomplete>True</autocomplete>
        Public Property ShowAreaLabel As Boolean? Implements IMergedPropertyBag.ShowAreaLabel
            Get
                Return MergedShowAreaLabel()
            End Get
            Set(ByVal value As Boolean?)
                ' Same rule as ShowLabel: a null value throws once an INamedType is reached.
                For Each obj As ILayoutObject In _selection
                    Dim primitive = TryCast(obj, INamedType)
                    If primitive IsNot Nothing Then primitive.ShowAreaLabel = value.Value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Acts as a relative scale factor, not an absolute size. The getter always reports 1
        ''' (unchanged), and a value that is set multiplies each label's own size.
        ''' </summary>
        Public Property FontSize As Decimal? Implements IMergedPropertyBag.FontSize
            Get
                Return 1
            End Get
            Set(Value As Decimal?)
                ' Example: sizes 10 and 6 with Value 1.5 become 15 and 9, so the ratio between
                ' labels is kept.
                For Each obj As ILayoutObject In _selection
                    Dim primitive = TryCast(obj, INamedType)
                    If primitive IsNot Nothing Then
                        primitive.FontSize = primitive.FontSize * Value
                    End If
                Next
            End Set
        End Property

        ''' <summary>
        ''' Each INamedType steps its own size; the step is decided by the object, not here.
        ''' </summary>
        Public Sub DecreaseFontSize() Implements IMergedPropertyBag.DecreaseFontSize
            For Each obj As ILayoutObject In _selection
                Dim primitive = TryCast(obj, INamedType)
                If primitive IsNot Nothing Then
                    primitive.DecreaseFontSize()
                End If
            Next
        End Sub

        Public Sub IncreaseFontSize() Implements IMergedPropertyBag.IncreaseFontSize
            For Each obj As ILayoutObject In _selection
                Dim primitive = TryCast(obj, INamedType)
                If primitive IsNot Nothing Then
                    primitive.IncreaseFontSize()
                End If
            Next
        End Sub


        ''' <summary>
        ''' Grades label sizes by object extent. The reference size is the largest font among
        ''' objects that are both IDimensionType and INamedType. The reference extent is the largest
        ''' plan diagonal among all IDimensionType objects. Objects that are not IDimensionType are
        ''' left untouched, text fields included.
        ''' </summary>
        Public Sub EqualizeFontSize() Implements IMergedPropertyBag.EqualizeFontSize

            Dim equalSize As Double = 0
            Dim boxSize As Double = 0
            Dim namedLayoutObjectList As IList(Of Tuple(Of Double, INamedType)) = New List(Of Tuple(Of Double, INamedType))

            For Each obj As ILayoutObject In _selection
                Dim primitive = TryCast(obj, IDimensionType)
                Dim boxsize2D As Double = 0

                If primitive IsNot Nothing Then
                    ' Plan diagonal of width and length. Example: width 300 and length 400 give
                    ' 500.
                    boxsize2D = Math.Sqrt(Math.Pow(primitive.Width, 2) + Math.Pow(primitive.Length, 2))

                    ' boxSize counts every IDimensionType, including objects without a label, so a
                    ' large unlabelled object still lowers the grade of the others.
                    If boxsize2D > boxSize Then
                        boxSize = boxsize2D
                    End If

                    Dim namedPrimitive = TryCast(obj, INamedType)
                    If namedPrimitive IsNot Nothing Then
                        ' equalSize starts at 0. With no labelled object it stays 0, the list is
                        ' empty, and nothing is written.
                        If Convert.ToDouble(namedPrimitive.FontSize) > equalSize Then
                            equalSize = Convert.ToDouble(namedPrimitive.FontSize)
                        End If
                        namedLayoutObjectList.Add(New Tuple(Of Double, INamedType)(boxsize2D, namedPrimitive))
                    End If

                End If
            Next

            For Each namedLayoutObject As Tuple(Of Double, INamedType) In namedLayoutObjectList
                ' Text fields always get the full reference size, whatever their extent.
                If TypeOf (namedLayoutObject.Item2) Is ITextField Then
                    namedLayoutObject.Item2.FontSize = equalSize

                    ' Resource
                ElseIf namedLayoutObject.Item1 >= (0.5 * boxSize) Then

                    ' If the conversion fails, the size keeps its previous value; the fixed-size
                    ' check after it still runs.
                    Try
                        namedLayoutObject.Item2.FontSize = Convert.ToDecimal(equalSize)
                    Catch ex As Exception
                    End Try

                    ' A diagonal up to 700 always ends at 4, even when the graded size was larger.
                    If namedLayoutObject.Item1 <= 700 Then
                        namedLayoutObject.Item2.FontSize = 4
                    End If

                ElseIf ((namedLayoutObject.Item1 < (0.5 * boxSize)) AndAlso (namedLayoutObject.Item1 > (0.25 * boxSize))) Then

                    Try
                        namedLayoutObject.Item2.FontSize = Convert.ToDecimal(equalSize * 0.5)
                    Catch ex As Exception
                    End Try

                    ' Up to 700 gives 4, and above 700 up to 1000 gives 8, overriding the graded
                    ' size in either direction. Example from above: 800 ends at 8 instead of 6,
                    ' and 400 at 4 instead of 3.
                    If namedLayoutObject.Item1 <= 1000 Then
                        If namedLayoutObject.Item1 <= 700 Then
                            namedLayoutObject.Item2.FontSize = 4
                        Else
                            namedLayoutObject.Item2.FontSize = 8
                        End If
                    End If

                Else

                    ' A diagonal of exactly a quarter of boxSize fails the strict test of the
                    ' previous branch and lands here.
                    Try
                        namedLayoutObject.Item2.FontSize = Convert.ToDecimal(equalSize * 0.25)
                    Catch ex As Exception
                    End Try

                    ' Same fixed sizes as the half branch.
                    If namedLayoutObject.Item1 <= 1000 Then
                        If namedLayoutObject.Item1 <= 700 Then
                            namedLayoutObject.Item2.FontSize = 4
                        Else
                            namedLayoutObject.Item2.FontSize = 8
                        End If

                    End If
                End If

            Next


        End Sub


#End Region

#Region "I3DType"

        ''' <summary>
        ''' Gets/Sets the value of a group of I3DTypes, which determines if the objesct shall be drawn with a shadow or not.
        ''' </summary>
        ''' <remarks>If the group's values are not equal, a null value is returned</remarks>
        ''' <autocomplete>True</autocomplete>
        Public Property Shadow As Boolean? Implements IMergedPropertyBag.Shadow
            Get
                Return MergedShadow()
            End Get
            Set(ByVal value As Boolean?)
                ' value must hold a Boolean; a null value throws once an I3DType is reached.
                For Each obj As ILayoutObject In _selection
                    Dim primitive = TryCast(obj, I3DType)
                    If primitive IsNot Nothing Then primitive.Shadow = value.Value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets the value of a group of I3DTypes, which determines if the objesct shall be drawn transparent or not.
        ''' </summary>
        ''' <remarks>If the group's values are not equal, a null value is returned</remarks>
        ''' <autocomplete>True</autocomplete>
        Public Property Transparent As Boolean? Implements IMergedPropertyBag.Transparent
            Get
                Return MergedTransparent()
            End Get
            Set(ByVal value As Boolean?)
                ' Same rule as Shadow: a null value throws once an I3DType is reached.
                For Each obj As ILayoutObject In _selection
                    Dim primitive = TryCast(obj, I3DType)
                    If primitive IsNot Nothing Then primitive.Transparent = value.Value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets the value of a group of I3DTypes, which determines if the objesct shall be drawn visible or not.
        ''' </summary>
        ''' <remarks>If the group's values are not equal, a null value is returned</remarks>
        ''' <autocomplete>True</autocomplete>
        Public Property Visible As Boolean? Implements IMergedPropertyBag.Visible
            Get
                Return MergedVisible3D()
            End Get
            Set(ByVal value As Boolean?)
                ' Same rule as Shadow: a null value throws once an I3DType is reached.
                For Each obj As ILayoutObject In _selection
                    Dim primitive = TryCast(obj, I3DType)
                    If primitive IsNot Nothing Then primitive.Visible = value.Value
                Next
            End Set
        End Property

#End Region

#Region "IResourceType"

        ''' <summary>
        ''' Gets/Sets the "isCollisionObject"-value of the <see cref="IResourceType">IResourceTypes</see> within the <see cref="ISelection">Selection</see>.
        ''' </summary>
        ''' <remarks>If the values between selected resources do differ, the value null is returned.</remarks>
        ''' <autocomplete>True</autocomplete>
        Public Property IsCollisionObject As Boolean? Implements IMergedPropertyBag.IsCollisionObject
            Get
                Return Me.MergedIsCollisionObject()
            End Get
            Set(ByVal value As Boolean?)
                ' A null value, as shown for mixed selections, is ignored, so writing back the
                ' displayed value leaves the objects unchanged.
                If value.HasValue = True Then
                    For Each obj As ILayoutObject In _selection
                        Dim primitive = TryCast(obj, IResourceType)
                        If primitive IsNot Nothing Then primitive.IsCollisionObject = value
                    Next
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets/Sets the "isFlowObject"-value of the <see cref="IResourceType">IResourceTypes</see> within the <see cref="ISelection">Selection</see>.
        ''' </summary>
        ''' <remarks>If the values between selected resources do differ, the value null is returned.</remarks>
        ''' <autocomplete>True</autocomplete>
        Public Property IsFlowObject As Boolean? Implements IMergedPropertyBag.IsFlowObject
            Get
                Return Me.MergedIsFlowObject()
            End Get
            Set(ByVal value As Boolean?)
                ' Same null handling as IsCollisionObject.
                If value.HasValue = True Then
                    For Each obj As ILayoutObject In _selection
                        Dim primitive = TryCast(obj, IResourceType)
                        If primitive IsNot Nothing Then primitive.IsFlowObject = value
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets the Area type of <see cref="IResourceType">IResourceTypes</see> within the <see cref="ISelection">Selection</see>.
        ''' </summary>
        ''' <remarks>If the Areatype between selected resources does differ, the value null is returned.</remarks>
        Public Property AreaType As String Implements IMergedPropertyBag.AreaType
            Get
                Return Me.MergedAreaType()
            End Get
            Set(ByVal value As String)

                ' Unlike the flag setters, Nothing is passed on to every resource.
                For Each obj As ILayoutObject In _selection
                    Dim primitive = TryCast(obj, IResourceType)
                    If primitive IsNot Nothing Then primitive.AreaType = value
                Next
            End Set
        End Property

#End Region

#Region "I2dType"

        ''' <summary>
        ''' Both start as Nothing. Reading PosX or PosY before a value is set throws
        ''' InvalidOperationException.
        ''' </summary>
        Protected _posX As Nullable(Of Integer) = Nothing
        Protected _posY As Nullable(Of Integer) = Nothing

        ''' <summary>
        ''' Gets/Sets the x-Position of the <see cref="I2dType">I2DTypes</see> within the <see cref="ISelection">Selection</see>.
        ''' </summary>
        Public Overridable Property PosX() As Integer Implements IMergedPropertyBag.PosX
            Get
                Return _posX.Value
            End Get
            Set(ByVal value As Integer)

                ' Only stored here; this base setter moves no selected object.
                Me._posX = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets the y-Position of the <see cref="I2dType">I2DTypes</see> within the <see cref="ISelection">Selection</see>.
        ''' </summary>
        Public Overridable Property PosY() As Integer Implements IMergedPropertyBag.PosY
            Get
                Return Me._posY.Value

            End Get
            Set(ByVal value As Integer)

                Me._posY = value
            End Set
        End Property

#End Region

#Region "I3DType"
        ''' <summary>
        ''' Gets/Sets the z-Position of the <see cref="I3dType">I3DTypes</see> within the <see cref="ISelection">Selection</see>.
        ''' </summary>
        Public Property PosZ() As Integer Implements IMergedPropertyBag.PosZ
            Get
                ' Read from the bottom of the selection's Z bounding box on every call, so it
                ' follows changes to the objects' heights.
                Return _selection.BoundingBoxZ().Bottom
            End Get
            Set(ByVal value As Integer)

                ' Moves the whole selection so its lowest point lands at value, keeping relative
                ' heights. Example: bottom 100 and value 250 give a delta
                ' of 150, so an object at 120 moves to 270.
                Dim PosZdelta As Integer = (value - _selection.BoundingBoxZ().Bottom)

                ' A zero delta skips the loop, so setting the current bottom touches no object.
                If Math.Abs(PosZdelta) > 0 Then
                    For Each obj As ILayoutObject In _selection

                        ' Every selected object must convert to IPositionType; otherwise the
                        ' implicit conversion throws InvalidCastException.
                        Dim primitive As IPositionType = obj

                        ' absolute value
                        primitive.PosZ = primitive.PosZ + PosZdelta

                    Next
                End If


            End Set
        End Property

        ''' <summary>
        ''' Operation is not supported
        ''' for multiple-selections
        ''' </summary>
        Public Property zHeight As Decimal Implements IMergedPropertyBag.zHeight
            Get
                Throw New NotSupportedException
            End Get
            Set(ByVal value As Decimal)
                Throw New NotSupportedException
            End Set
        End Property
#End Region

#Region "IDimensionType"
        ''' <summary>
        ''' Gets the Depth of the IResource <see cref="IResourceType">BoundingBox</see>.
        ''' </summary>
        ''' <remarks>If the depths of the selected objects don't match,
        ''' or no IResource is selected, -1 is returned.</remarks>
        Public Overridable ReadOnly Property Width() As Integer Implements IMergedPropertyBag.Width
            Get
                ' This base always returns -1; a real merged width can only come from an override.
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Gets the Height of the IResource <see cref="IResourceType">BoundingBox</see>.
        ''' </summary>
        ''' <remarks>If the Heights of the selected objects don't match,
        ''' or no IResource is selected, -1 is returned.</remarks>
        Public Overridable ReadOnly Property Length() As Integer Implements IMergedPropertyBag.Length
            Get
                ' This base always returns -1; a real merged length can only come from an
                ' override.
                Return -1
            End Get
        End Property


#End Region

#Region "IRotateType"
        ''' <summary>
        ''' Gets the Angle (Degree) of the IResource <see cref="IResourceType">BoundingBox</see>.
        ''' </summary>
        Public Property Angle() As Double
            Get
                Return 0
            End Get
            Set(ByVal value As Double)
            End Set
        End Property

#End Region
#Region "Private methods"

        ''' <summary>
        ''' Shared by the private merge functions below. The first object that implements the
        ''' interface sets the reference, and any difference returns Nothing. Objects without the
        ''' interface are ignored, and a selection with no such object also gives Nothing.
        ''' </summary>
        Private Function MergedAreaType() As String

            Dim areaTypeValue As String = Nothing
            Dim areaTypeFound As Boolean = False
            For Each obj As ILayoutObject In _selection
                Dim primitivespezial = TryCast(obj, IResourceType)
                If primitivespezial IsNot Nothing Then
                    If Not areaTypeFound Then
                        areaTypeValue = primitivespezial.AreaType
                        areaTypeFound = True
                    End If
                    ' String <> in Visual Basic treats Nothing and "" as equal, so those two area
                    ' types do not count as a difference.
                    If primitivespezial.AreaType <> areaTypeValue Then Return Nothing
                End If
            Next

            Return areaTypeValue
        End Function

        Private Function MergedLayer() As ILayer
            ' "" marks "no name seen yet". Empty layer names ahead of the first named layer are
            ' not compared, but one after it counts as a difference.
            Dim layerName As String = ""
            ' Every object must have a Layer; a Nothing layer throws when its Name is read.
            For Each obj As ILayoutObject In _selection

                If layerName = "" Then
                    layerName = obj.Layer.Name
                End If

                If obj.Layer.Name <> layerName Then
                    Return Nothing
                End If
            Next

            ' An empty selection also reaches this point and gives a layer with an empty name.
            Return New LayerImplementation(layerName)
        End Function

        Private Function MergedIsFlowObject() As Boolean?
            Dim flowObjectValue As Boolean? = Nothing
            For Each obj As ILayoutObject In _selection
                Dim primitivespezial = TryCast(obj, IResourceType)
                If primitivespezial IsNot Nothing Then
                    If flowObjectValue Is Nothing Then flowObjectValue = primitivespezial.IsFlowObject
                    If primitivespezial.IsFlowObject <> flowObjectValue Then Return Nothing
                End If
            Next

            Return flowObjectValue
        End Function

        Private Function MergedIsCollisionObject() As Boolean?
            Dim collisionObjectValue As Boolean? = Nothing
            For Each obj As ILayoutObject In _selection
                Dim primitivespezial = TryCast(obj, IResourceType)
                If primitivespezial IsNot Nothing Then
                    If collisionObjectValue Is Nothing Then collisionObjectValue = primitivespezial.IsCollisionObject
                    If primitivespezial.IsCollisionObject <> collisionObjectValue Then Return Nothing
                End If
            Next

            Return collisionObjectValue
        End Function

        Private Function MergedShadow() As Boolean?
            Dim shadowValue As Boolean? = Nothing
            For Each obj As ILayoutObject In _selection
                Dim primitivespezial = TryCast(obj, I3DType)
                If primitivespezial IsNot Nothing Then
                    If shadowValue Is Nothing Then shadowValue = primitivespezial.Shadow
                    If primitivespezial.Shadow <> shadowValue Then Return Nothing
                End If
            Next

            Return shadowValue
        End Function

        Private Function MergedVisible3D() As Boolean?
            Dim visibleValue As Boolean? = Nothing
            For Each obj As ILayoutObject In _selection
                Dim primitivespezial = TryCast(obj, I3DType)
                If primitivespezial IsNot Nothing Then
                    If visibleValue Is Nothing Then visibleValue = primitivespezial.Visible
                    If primitivespezial.Visible <> visibleValue Then Return Nothing
                End If
            Next

            Return visibleValue
        End Function

        Private Function MergedTransparent() As Boolean?
            Dim transparentValue As Boolean? = Nothing
            For Each obj As ILayoutObject In _selection
                Dim primitivespezial = TryCast(obj, I3DType)
                If primitivespezial IsNot Nothing Then
                    If transparentValue Is Nothing Then transparentValue = primitivespezial.Transparent
                    If primitivespezial.Transparent <> transparentValue Then Return Nothing
                End If
            Next

            Return transparentValue
        End Function

        Private Function MergedShowLabel() As Boolean?
            Dim showLabelValue As Boolean? = Nothing
            For Each obj As ILayoutObject In _selection
                Dim primitivespezial = TryCast(obj, INamedType)
                If primitivespezial IsNot Nothing Then
                    If showLabelValue Is Nothing Then showLabelValue = primitivespezial.ShowLabel
                    If primitivespezial.ShowLabel <> showLabelValue Then Return Nothing
                End If
            Next

            Return showLabelValue
        End Function

        Private Function MergedShowAreaLabel() As Boolean?
            Dim showAreaLabelValue As Boolean? = Nothing
            For Each obj As ILayoutObject In _selection
                Dim primitivespezial = TryCast(obj, INamedType)
                If primitivespezial IsNot Nothing Then
                    If showAreaLabelValue Is Nothing Then showAreaLabelValue = primitivespezial.ShowAreaLabel
                    If primitivespezial.ShowAreaLabel <> showAreaLabelValue Then Return Nothing
                End If
            Next

            Return showAreaLabelValue
        End Function

#End Region

#Region "Unsupported methods of mutlitple selection"
        ''' <summary>
        ''' Operation is not supported
        ''' for multiple-selections
        ''' </summary>
        <Browsable(False)>
        Public Property Name As String Implements IMergedPropertyBag.Name
            Get
                ' Every accessor in this region throws NotSupportedException. Browsable(False)
                ' keeps a PropertyGrid from listing and reading these properties.
                Throw New NotSupportedException
            End Get
            Set(ByVal value As String)
                Throw New NotSupportedException
            End Set
        End Property

        ''' <summary>
        ''' Operation is not supported
        ''' for multiple-selections
        ''' </summary>
        Public Property FlowPointInRelative(Optional allowNullableRead As Boolean = False) As Position Implements IMergedPropertyBag.FlowPointInRelative

            Get
                Throw New NotSupportedException
            End Get
            Set(ByVal value As Position)
                Throw New NotSupportedException
            End Set
        End Property

        ''' <summary>
        ''' Operation is not supported
        ''' for multiple-selections
        ''' </summary>
        Public Property FlowPointOutRelative(Optional allowNullableRead As Boolean = False) As Position Implements IMergedPropertyBag.FlowPointOutRelative

            Get
                Throw New NotSupportedException
            End Get
            Set(ByVal value As Position)
                Throw New NotSupportedException
            End Set
        End Property

        ''' <summary>
        ''' Operation is not supported
        ''' for multiple-selections
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property FlowPointIn As Position Implements IMergedPropertyBag.FlowPointIn
            Get
                Throw New NotSupportedException
            End Get
        End Property

        ''' <summary>
        ''' Operation is not supported
        ''' for multiple-selections
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property FlowPointOut As Position Implements IMergedPropertyBag.FlowPointOut
            Get
                Throw New NotSupportedException
            End Get

        End Property

        ''' <summary>
        ''' Operation is not supported
        ''' for multiple-selections
        ''' </summary>
        <Browsable(False)>
        Public Property OriginalSafetySize As Cartesian3Dimension Implements IMergedPropertyBag.OriginalSafetySize
            Get
                Throw New NotSupportedException
            End Get
            Set(ByVal value As Cartesian3Dimension)
                Throw New NotSupportedException
            End Set
        End Property

#End Region

    End Class

End Namespace
