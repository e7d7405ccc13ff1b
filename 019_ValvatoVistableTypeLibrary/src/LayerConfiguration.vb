''' <summary>
''' Stores a layer's name and its locked and visible flags; the parameterless constructor leaves
''' Name Nothing and both flags False.
''' </summary>
Public Class LayerConfiguration
    Implements ILayerConfiguration

    Public Sub New()

    End Sub

    Public Sub New(name As String, locked As Boolean, visible As Boolean)
        Me.Name = name
        Me.IsLocked = locked
        Me.IsVisible = visible
    End Sub

    Public Property Name As String Implements ILayerConfiguration.Name

    Public Property IsLocked As Boolean Implements ILayerConfiguration.IsLocked


    Public Property IsVisible As Boolean Implements ILayerConfiguration.IsVisible


    ''' <summary>
    ''' Yields the full type name, a dash and the layer name, so a layer named Walls ends in
    ''' "LayerConfiguration - Walls".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return MyBase.ToString & " - " & Me.Name
    End Function
End Class
