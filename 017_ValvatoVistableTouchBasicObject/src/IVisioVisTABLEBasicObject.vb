''' <summary>
''' A basic object over a Visio Shape: the typed view plus the members its users read besides it.
''' </summary>
Public Interface IVisioVisTABLEBasicObject
    Inherits IvisTABLEBasicObject(Of Microsoft.Office.Interop.Visio.Shape)

#Region "Public Interfaces"

    ''' <summary>
    ''' Pin position of the shape in internal units.
    ''' </summary>
    ReadOnly Property Position() As Valvato.Vistable.BasicObjectProperties.IvisTablePosition

    ''' <summary>
    ''' Size of the safety area before it was minimized, as stored in the oldWidth and oldHeight
    ''' user cells of the safety area shape.
    ''' </summary>
    ReadOnly Property SafetyOldWidth() As Single
    ReadOnly Property SafetyOldHeight() As Single

#End Region

End Interface
