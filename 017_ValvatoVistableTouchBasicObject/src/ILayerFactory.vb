''' <summary>
''' Contract for creating a named ILayer from two callbacks. Each callback takes the affected
''' ILayer, and they are named for after-visibility and after-lock changes. The two delegate types
''' have the same signature.
''' </summary>
Public Interface ILayerFactory

#Region "Public Delegates"
    Delegate Sub DelAfterVisibilityChanged(ByVal layer As Valvato.Vistable.TypeLibrary.ILayer)
    Delegate Sub DelAfterLockChanged(ByVal layer As Valvato.Vistable.TypeLibrary.ILayer)

#End Region

#Region "Public Methods"


    Function ManufactureAnILayer(ByVal name As String,
                                     ByVal afterVisibilityChanged As DelAfterVisibilityChanged,
                                     ByVal afterLockChanged As DelAfterLockChanged) _
                                     As Valvato.Vistable.TypeLibrary.ILayer
#End Region

End Interface
