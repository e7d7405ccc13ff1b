Imports Microsoft.Office.Interop.Visio

''' <summary>
''' An ILayer over the layer of that name on a Visio page. Visibility and lock are the layer's
''' cells; after a change the matching ILayerFactory delegate, where given, gets this layer.
''' Without a page or a layer of that name it reads as not visible and not locked. Layout objects
''' keep it, so its name and colour are written with the layout.
''' </summary>
<Runtime.Serialization.DataContract(IsReference:=True)>
Public Class LayerForVisTableBasicObject
    Implements Valvato.Vistable.TypeLibrary.ILayer

    <Runtime.Serialization.DataMember(Name:="Name")>
    Private _name As String
    Private ReadOnly _page As Page
    Private ReadOnly _afterVisibilityChanged As ILayerFactory.DelAfterVisibilityChanged
    Private ReadOnly _afterLockChanged As ILayerFactory.DelAfterLockChanged

    Public Sub New(name As String, page As Page,
                   afterVisibilityChanged As ILayerFactory.DelAfterVisibilityChanged,
                   afterLockChanged As ILayerFactory.DelAfterLockChanged)
        _name = name
        _page = page
        _afterVisibilityChanged = afterVisibilityChanged
        _afterLockChanged = afterLockChanged
    End Sub

    ''' <summary>
    ''' The page layer of this name, or Nothing.
    ''' </summary>
    Private ReadOnly Property PageLayer As Layer
        Get
            If _page Is Nothing OrElse String.IsNullOrEmpty(_name) Then Return Nothing
            For Each pageLayerItem As Layer In _page.Layers
                If pageLayerItem.Name = _name Then Return pageLayerItem
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Setting it renames the page layer too.
    ''' </summary>
    Public Property Name As String Implements TypeLibrary.ILayer.Name
        Get
            Return _name
        End Get
        Set(value As String)
            Dim pageLayerItem As Layer = PageLayer
            If pageLayerItem IsNot Nothing Then pageLayerItem.Name = value
            _name = value
        End Set
    End Property

    Public ReadOnly Property NameUI As String Implements TypeLibrary.ILayer.NameUI
        Get
            Return New TypeLibrary.LayerImplementation(_name).NameUI
        End Get
    End Property

    Public Property IsVisible As Boolean Implements TypeLibrary.ILayer.IsVisible
        Get
            Return LayerFlag(VisCellIndices.visLayerVisible)
        End Get
        Set(value As Boolean)
            If SetLayerFlag(VisCellIndices.visLayerVisible, value) AndAlso _afterVisibilityChanged IsNot Nothing Then _afterVisibilityChanged(Me)
        End Set
    End Property

    Public Property IsLocked As Boolean Implements TypeLibrary.ILayer.IsLocked
        Get
            Return LayerFlag(VisCellIndices.visLayerLock)
        End Get
        Set(value As Boolean)
            If SetLayerFlag(VisCellIndices.visLayerLock, value) AndAlso _afterLockChanged IsNot Nothing Then _afterLockChanged(Me)
        End Set
    End Property

    ''' <summary>A flag cell of the page layer; False when the page has no such layer.</summary>
    Private Function LayerFlag(cell As VisCellIndices) As Boolean
        Dim pageLayerItem As Layer = PageLayer
        Return pageLayerItem IsNot Nothing AndAlso pageLayerItem.CellsC(cell).ResultIU <> 0
    End Function

    ''' <summary>Writes a flag cell of the page layer; False (nothing written) when the page has no such layer.</summary>
    Private Function SetLayerFlag(cell As VisCellIndices, value As Boolean) As Boolean
        Dim pageLayerItem As Layer = PageLayer
        If pageLayerItem Is Nothing Then Return False
        pageLayerItem.CellsC(cell).FormulaU = If(value, "1", "0")
        Return True
    End Function

    Public Property IsLockStateDirty As Boolean Implements TypeLibrary.ILayer.IsLockStateDirty
    Public Property IsVisibleStateDirty As Boolean Implements TypeLibrary.ILayer.IsVisibleStateDirty
    Public Property IsVisibleStateChangable As Boolean Implements TypeLibrary.ILayer.IsVisibleStateChangable
    Public Property IsLockStateChangable As Boolean Implements TypeLibrary.ILayer.IsLockStateChangable
    Public Property IsDeletable As Boolean Implements TypeLibrary.ILayer.IsDeletable
    Public Property IsRenamable As Boolean Implements TypeLibrary.ILayer.IsRenamable
    <Runtime.Serialization.DataMember()>
    Public Property Color As String Implements TypeLibrary.ILayer.Color

End Class
