' Contract through which a layout object's placement, size, appearance, label and visibility are
' set on and read from an engine object, identified by a Guid and a type string.
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Public Interface IEngineProxy


    ReadOnly Property Guid() As Guid

    ReadOnly Property VistableType() As String


    ''' <summary>
    ''' Write-only, so the layout object can be handed over but never read back through this
    ''' contract.
    ''' </summary>
    WriteOnly Property LayoutObject() As ILayoutObject

    Property Color2D() As String

    Property Layer() As ILayer

    Property PosX() As Int32
    Property PosY() As Int32
    Property PosZ() As Int32

    Property Angle() As Double

    Property Width() As Int32
    Property Length() As Int32
    Property zHeight() As Int32
    ReadOnly Property Area() As Decimal
    Property IsAreaLocked() As Boolean

    ReadOnly Property IsFlowMember() As Boolean

    Property Name() As String

    Property FontSize() As Decimal
    Property ShowAreaLabel() As Boolean
    Property ShowLabel() As Boolean

    Sub Lock()
    Sub Unlock()

    ''' <summary>
    ''' Transparent, Shadow and Visible are write-only, so callers must keep their own copy of these
    ''' states.
    ''' </summary>
    WriteOnly Property Transparent() As Boolean
    WriteOnly Property Shadow() As Boolean

    WriteOnly Property Visible() As Boolean

    Property Text() As String

    Property Notify3D() As Boolean

    Sub AreaTypeChanged()
    Sub Delete()

    Sub AttributesChanged()

End Interface
