Imports Valvato.Vistable.TypeLibrary.Primitives

''' <summary>
''' This Proxy hold all properties which are needed create a visio vistable version
''' via old vistable version alternatively to the former terch., XX and clean vistable versions
''' </summary>
''' <remarks></remarks>
Public Interface ILegacyVisioProxy


    ''' <summary>
    ''' Every member is read-only, so the legacy conversion reads values through this proxy and
    ''' never writes them back.
    ''' </summary>
    ReadOnly Property AreaType() As String
    ReadOnly Property Attributes() As Dictionary(Of String, ILayoutObjectAttribute)


    ' Maybe only via syn.link flow stuff
    ReadOnly Property FlowPointInRelative() As Position
    ReadOnly Property FlowPointOutRelative() As Position

    ReadOnly Property IsCollisionObject() As Boolean
    ReadOnly Property IsFlowObject() As Boolean
    ReadOnly Property IsLocked() As Boolean

    ReadOnly Property NetworkName() As String

    ReadOnly Property PosZ() As Integer
    ReadOnly Property zHeight() As Integer
    ReadOnly Property Shadow3D() As Boolean
    ReadOnly Property Transparent3D() As Boolean
    ReadOnly Property Visible3D() As Boolean

    ReadOnly Property PathTo3DFile() As String

    ReadOnly Property VerticesRelative() As List(Of Position)
    ReadOnly Property ImagePath() As String


    ' Visio Visioproxy properties
    ReadOnly Property Pitch() As Double
    ReadOnly Property ShowLabel() As Boolean
    ReadOnly Property ShowAreaLabel() As Boolean
    ''' <summary>
    ''' These two are Single while the other sizes here are Integer, so convert explicitly when
    ''' mixing them.
    ''' </summary>
    ReadOnly Property SafetyOldWidth() As Single
    ReadOnly Property SafetyOldHeight() As Single


End Interface
