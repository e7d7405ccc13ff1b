Imports System.Runtime.Serialization

''' <summary>
''' A plain layer: name, visibility and lock state.
''' </summary>
<DataContract(IsReference:=True)>
Public Class LayerImplementation
    Implements ILayer

    Public Sub New()
    End Sub

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    <DataMember()>
    Public Property Name As String Implements ILayer.Name

    ''' <summary>
    ''' The name in the user's language where LayerNames has one, else the name itself.
    ''' </summary>
    Public ReadOnly Property NameUI As String Implements ILayer.NameUI
        Get
            ' A null or empty name is returned unchanged, so the Replace calls below never run on
            ' Nothing and no lookup is made with an empty key.
            If String.IsNullOrEmpty(Name) Then Return Name
            ' The resource key is the name with every hyphen and space removed, e.g. "Layer-1 A"
            ' becomes "Layer1A". ResourceManager.GetString returns Nothing when the key has no
            ' entry.
            Dim ui As String = Localization.LayerNames.ResourceManager.GetString(Name.Replace("-", "").Replace(" ", ""), Localization.LayerNames.Culture)
            ' A name without a translation is shown as it is stored.
            Return If(ui, Name)
        End Get
    End Property

    <DataMember()>
    Public Property IsVisible As Boolean Implements ILayer.IsVisible
    <DataMember()>
    Public Property IsLocked As Boolean Implements ILayer.IsLocked
    ''' <summary>
    ''' These six flags have no DataMember, so they are not written to the file and read back as
    ''' False.
    ''' </summary>
    Public Property IsLockStateDirty As Boolean Implements ILayer.IsLockStateDirty
    Public Property IsVisibleStateDirty As Boolean Implements ILayer.IsVisibleStateDirty
    Public Property IsVisibleStateChangable As Boolean Implements ILayer.IsVisibleStateChangable
    Public Property IsLockStateChangable As Boolean Implements ILayer.IsLockStateChangable
    Public Property IsDeletable As Boolean Implements ILayer.IsDeletable
    Public Property IsRenamable As Boolean Implements ILayer.IsRenamable
    <DataMember()>
    Public Property Color As String Implements ILayer.Color

End Class
