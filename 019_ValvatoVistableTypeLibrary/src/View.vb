' Describes a named view of a layout: its layers, viewport, camera and a preview image, serialized
' as a data contract with references preserved. The KnownType entries let the serializer handle
' the concrete classes behind the interface-typed members.
Imports System
Imports System.Runtime.Serialization

<DataContract(IsReference:=True), KnownType(GetType(BoundingBox2D)), KnownType(GetType(CameraConfiguration)), KnownType(GetType(LayerConfiguration))>
Public Class View
    Implements IView

    Public Sub New(name As String)
        Me.Name = name
    End Sub


    <DataMember()>
    Public Property Name As String Implements IView.Name

    <DataMember()>
    Public Property Layers As List(Of ILayerConfiguration) Implements IView.Layers


    <DataMember()>
    Public Property Viewport As IBoundingBoxResult Implements IView.Viewport

    <DataMember()>
    Public Property CameraConfiguration As Primitives.ICameraType Implements IView.CameraConfiguration


    ''' <summary>
    ''' Has no DataMember attribute, so data-contract serialization leaves the preview image out.
    ''' </summary>
    Public Property PreviewImage As Byte() Implements IView.PreviewImage

    Public Overrides Function ToString() As String
        If (String.IsNullOrEmpty(Me.Name) = False) Then
            Return Me.Name
        Else
            Return MyBase.ToString()
        End If
    End Function
End Class
