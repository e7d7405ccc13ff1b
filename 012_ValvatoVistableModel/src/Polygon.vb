' Represents a layout object of type "Polygon" that adds a list of relative vertices to
' PhysicalLayoutObject; both constructors start this list empty.
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports System.Runtime.Serialization

<DataContract(IsReference:=True)> _
Public Class Polygon
	Inherits PhysicalLayoutObject
	Implements IPolygon

    Public Sub New(id As Guid, Optional proxy As IEngineProxy = Nothing)
        MyBase.New(id, "Polygon", proxy)
        _verticesRelative = New List(Of Position)()
    End Sub

	Public Sub New(proxy As IEngineProxy)
		MyBase.New(proxy)
        _verticesRelative = New List(Of Position)()
    End Sub

	<DataMember(Name:="VerticesRelative")> Private _verticesRelative As List(Of Position)
	Public Property VerticesRelative As List(Of Position) Implements IPolygon.VerticesRelative
		Get
            Return _verticesRelative
		End Get
		Set(value As List(Of Position))
            _verticesRelative = value
		End Set
	End Property

	Public Overrides Sub RetrieveLegacyDataFromProxy()
		MyBase.RetrieveLegacyDataFromProxy()

		Dim p As ILegacyVisioProxy = CType(proxy, ILegacyVisioProxy)

		' After the inherited fill-if-unset retrieval, the vertices are overwritten with the
		' proxy's list, so vertices set earlier are lost.
		_verticesRelative = p.VerticesRelative

        p = Nothing
	End Sub
End Class
