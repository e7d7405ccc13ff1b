Imports System.Runtime.Serialization

''' <summary>
''' The layout's meta data in the new (.vtlx) format, written by Converter.ConvertToNewMetaData.
''' </summary>
<DataContract(IsReference:=True, Name:="MetaData", [Namespace]:="http://schemas.valvato.de/vistable/typeLibrary")>
Public Class MetaData

    <DataMember>
    Public Property Additional As Dictionary(Of String, String)

    ''' <summary>
    ''' Grid spacing in metres.
    ''' </summary>
    <DataMember>
    Public Property GridSpacing As Single

    <DataMember>
    Public Property IsEduLayout As Boolean

    ''' <summary>
    ''' Page width and height in metres.
    ''' </summary>
    <DataMember>
    Public Property LayoutSize As Cartesian3Dimension

    <DataMember>
    Public Property MaxArrowWidth As Long

    <DataMember>
    Public Property Notes As String

    <DataMember>
    Public Property Title As String

    <DataMember>
    Public Property Version As Version

    ''' <summary>
    ''' The ink strokes of the Markup layer, each a list of points in mm.
    ''' </summary>
    <DataMember>
    Public Property InkShapes As List(Of List(Of Position))

End Class
