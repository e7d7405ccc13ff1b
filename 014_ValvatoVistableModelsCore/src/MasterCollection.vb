' A list of Master items that data contract serialization reads and writes as a Masters element
' containing Master entries.
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary.Models

<CollectionDataContract(Name:="Masters", ItemName:="Master", Namespace:="http://schemas.valvato.de/vistable/models/v1")>
<KnownType(GetType(Master))>
Public Class MasterCollection
    Inherits List(Of Master)

End Class
