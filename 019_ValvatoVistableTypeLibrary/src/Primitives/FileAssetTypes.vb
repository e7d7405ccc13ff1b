Imports System.Runtime.Serialization

Namespace Primitives

    ''' <summary>
    ''' Member names and numbers are written to stored data. Never rename or renumber them, and give
    ''' new members new numbers.
    ''' </summary>
    <DataContract(Name:="FileAssetTypes")>
    Public Enum FileAssetTypes
        <EnumMember> Unknown = 0
        <EnumMember> Geometry2D = 1
        <EnumMember> Geometry3D = 2
        <EnumMember> Source2D = 3
        <EnumMember> Source3D = 4
        <EnumMember> PointCloud = 5
        <EnumMember> PreviewImage = 6
        <EnumMember> Document = 7
        <EnumMember> [Module] = 8
    End Enum

End Namespace
