Namespace Primitives
    ''' <summary>
    ''' FlowPointOutRelative is a parameterized property. A plain read gets the non-null form, and
    ''' allowNullableRead must be True to see unset coordinates.
    ''' </summary>
    Public Interface IResourceType
        Property IsFlowObject() As Boolean?
        Property IsCollisionObject() As Boolean?
        Property AreaType() As String

        ''' <summary>
        ''' The designated out point relative to the object's center position
        ''' </summary>
        ''' <param name="allowNullableRead">Determines if nullables values should be returned. If this is set to False, null values of the relative point will be replaced by empty values. Default is False.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property FlowPointInRelative(Optional allowNullableRead As Boolean = False) As Position

        Property FlowPointOutRelative(Optional allowNullableRead As Boolean = False) As Position

        ''' <summary>
        ''' FlowPointIn has no setter and no relative counterpart in this interface.
        ''' </summary>
        ReadOnly Property FlowPointIn() As Position

        ''' <summary>
        ''' Absolute touch input out point. If no relative point is defined the center position will be used as
        ''' absolute out point.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property FlowPointOut() As Position

        Property OriginalSafetySize As Cartesian3Dimension

    End Interface
End Namespace
