Imports System.Runtime.Serialization

Namespace Global.Valvato.Vistable.UI.Wpf.LayoutExplorer

    ''' <summary>
    ''' One entry of the legacy layout explorer tree (LayoutExplorerData.xml): a group with
    ''' children, or a layout object named by its Guid.
    ''' </summary>
    <DataContract(IsReference:=True, Name:="TreeObjectViewModel", [Namespace]:="http://schemas.valvato.de/vistable/v1")>
    Public Class TreeObjectViewModel

        <DataMember>
        Public Property Caption As String

        ''' <summary>
        ''' The layout object's Guid as Guid.ToString writes it; empty for a group.
        ''' </summary>
        <DataMember>
        Public Property GUID As String = ""

        ''' <summary>
        ''' The localization key of a predefined group, or empty.
        ''' </summary>
        <DataMember>
        Public Property ValueString As String = ""

        <DataMember>
        Public Property IsAGroup As Boolean

        <DataMember>
        Public Property Children As New List(Of TreeObjectViewModel)

    End Class

    ''' <summary>
    ''' The top entries of the legacy layout explorer tree.
    ''' </summary>
    <CollectionDataContract(Name:="TreeViewModel", [Namespace]:="http://schemas.valvato.de/vistable/v1", ItemName:="Item")>
    Public Class TreeViewModel
        Inherits List(Of TreeObjectViewModel)
    End Class

    ''' <summary>
    ''' Reads the layout explorer tree stored in a layout.
    ''' </summary>
    Public Class BasicLayoutExplorerDataProvider

        Public Sub New(eventAggregator As Prism.Events.IEventAggregator)
        End Sub

        ''' <summary>
        ''' The tree from the XML text of LayoutExplorerData.xml.
        ''' </summary>
        Public Function Deserialize(xml As String) As TreeViewModel
            Using sr As New System.IO.StringReader(xml)
                Using xr = System.Xml.XmlReader.Create(sr)
                    Return CType(New DataContractSerializer(GetType(TreeViewModel)).ReadObject(xr), TreeViewModel)
                End Using
            End Using
        End Function

    End Class

End Namespace
