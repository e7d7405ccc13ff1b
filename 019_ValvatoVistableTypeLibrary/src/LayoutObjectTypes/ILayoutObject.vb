Imports System.Xml.Serialization
Imports Valvato.Vistable.TypeLibrary.MaterialFlow
Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace LayoutObjectTypes
    Public Interface ILayoutObject

        ''' <summary>
        ''' Read-only. CopyToNew is how an object with a different Guid is made.
        ''' </summary>
        ReadOnly Property Guid() As System.Guid

        ''' <summary>
        ''' Fullname of the concrete type; used for serialization
        ''' </summary>
        ReadOnly Property VistableType() As String

        Property Color2D() As String
        ''' <summary>
        ''' Holds the ILayer object itself, not a layer name.
        ''' </summary>
        Property Layer() As ILayer

        ''' <summary>
        ''' The first layout object (aka master object) of an group that moves together in the layout. Leader object is used to define media points for entities.
        ''' </summary>
        ''' <value>Guid</value>
        ''' <returns></returns>
        ''' <remarks>Movement of group members can be implemented publisher/subscriber-pattern (i.e. on change of one object, all members that share the same leader get updated).
        ''' Also for binding movement inside an entity, a leader is not required to "control" the process but could be helpful for faster lookup at runtime (e.g. one
        ''' could register itself as a set of bound objects if a leader exists or become the leader for other objects to return complete set of bound objects).</remarks>
        Property HeadOfGroup As Guid

        ''' <summary>
        ''' True, if object is marked for delete during iteration over SelectionPool..
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property IsDeletionPending As Boolean

        ''' <summary>
        ''' Optional field that holds the viewport instance. Will sync automatically when changing properties.
        ''' </summary>
        ''' <value>Type of Viewport.TypeLibrary.EngineProxy</value>
        ''' <returns></returns>
        ''' <remarks>To support dependency injection, according interface implementations neeed to be used/created. This approach is not recommended but problems occur when using the directly.</remarks>
        Property Proxy As IEngineProxy

        ''' <summary>
        ''' If set to false, no Proxy synchronisation will be attempted. Use to increase performance during batch operations. Default is true.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property UseProxy As Boolean

        ''' <summary>
        ''' Identifier of the drawing shape the object was read from (the shape's unique ID).
        ''' </summary>
        Property LoiReference As String

        ''' <summary>
        ''' Lock state of the object; Nothing while it is not known.
        ''' </summary>
        Property IsLocked(Optional allowNullableRead As Boolean = False) As Boolean?


        Sub Delete()

        ''' <summary>
        ''' Requests current data from viewport proxy
        ''' </summary>
        ''' <remarks></remarks>
        Sub RetrieveDataFromProxy()

        ''' <summary>
        ''' Not every layout object type inherits every primitive. For example, IImage has no
        ''' INamedType and ITextField has no IResourceType.
        ''' </summary>
        Function AsPositionType() As Primitives.IPositionType
        Function AsDimensionType() As Primitives.IDimensionType
        Function As3DType() As Primitives.I3DType
        Function AsNamedType() As Primitives.INamedType
        Function AsPhysicalLayoutObject() As IPhysicalLayoutObject

        ''' <summary>
        ''' Pass a Guid when the new object's identity must be known in advance. The parameterless
        ''' overload leaves the choice to the implementation.
        ''' </summary>
        Function CopyToNew(ByVal newGuid As System.Guid) As ILayoutObject

        Function CopyToNew() As ILayoutObject

    End Interface
End Namespace
