''' <summary>
''' Holds a module's label, description, current stencil and available stencils; strings start
''' empty, and the list starts as a new empty list.
''' </summary>
Public Class ModulePropertySetImplementation
    Implements IModulePropertySet

    Public Property AvailableStencils As List(Of String) = New List(Of String) Implements IModulePropertySet.AvailableStencils
    Public Property CurrentStencil As String = "" Implements IModulePropertySet.CurrentStencil
    Public Property ModuleDescription As String = "" Implements IModulePropertySet.ModuleDescription
    Public Property ModuleLabel As String = "" Implements IModulePropertySet.ModuleLabel
End Class
