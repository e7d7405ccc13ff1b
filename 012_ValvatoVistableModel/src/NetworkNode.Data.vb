Imports System.Runtime.Serialization

Partial Public Class NetworkNode

    ''' <summary>
    ''' Name of the network the node belongs to.
    ''' </summary>
    <DataMember(Name:="NetworkName")>
    Private _networkName As String

End Class
