' Kinds of file an asset can be, as a data-contract enum with fixed integer values 0 to 19; each
' of these members carries EnumMember, so it takes part in serialization.
Imports System.Runtime.Serialization

Namespace Primitives

    <DataContract(Name:="FileAssetTypes")>
    Public Enum FileAssetTypes
        ''' <summary>
        ''' Unknown is 0, the value an unset FileAssetTypes field holds.
        ''' </summary>
        <EnumMember> Unknown = 0
        <EnumMember> Geometry2D = 1
        <EnumMember> Geometry3D = 2
        <EnumMember> Source2D = 3
        <EnumMember> Source3D = 4
        <EnumMember> PointCloud = 5
        <EnumMember> PreviewImage = 6
        <EnumMember> Document = 7
        <EnumMember> [Module] = 8
        <EnumMember> Layer1Data = 9
        <EnumMember> Layer2Data = 10
        <EnumMember> LayoutObjectLayerData = 11
        <EnumMember> VisioBinary = 12
        <EnumMember> Vtl = 13
        <EnumMember> Image = 14
        <EnumMember> Obj = 15
        <EnumMember> Dxf = 16
        <EnumMember> Rendermodel = 17
        <EnumMember> CadDrawing2D = 18
        <EnumMember> Model2d_v1 = 19
        ''' <summary>
        ''' The same asset as VisioBinary (the master's Visio file).
        ''' </summary>
        VisioBinaryData = VisioBinary
    End Enum

End Namespace
