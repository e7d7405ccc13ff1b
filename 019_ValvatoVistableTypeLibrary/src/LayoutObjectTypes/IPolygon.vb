Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace LayoutObjectTypes
    ''' <summary>
    ''' Generic polygon representation, not bound to a specific physical polygon but with items (points) and position
    ''' </summary>
    Public Interface IPolygon
        Inherits IPhysicalLayoutObject

#Region "Properties"

        ''' <summary>
        ''' List with all points of the polygon, relative to the object's center position
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property VerticesRelative As List(Of Position)

#End Region

    End Interface
End Namespace
