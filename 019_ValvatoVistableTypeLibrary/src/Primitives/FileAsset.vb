' Describes one file by path and asset type for data-contract serialization, and picks matching
' files out of an item's file list. Both lookups skip entries whose path is empty or only spaces.
Imports System
Imports System.Runtime.Serialization
Imports System.IO

Namespace Primitives
<DataContract(IsReference:=True), KnownType(GetType(FileAssetTypes))>
Public Class FileAsset
    Implements IFileAsset

    ''' <summary>
    ''' Accepts any path, blank included, and marks the type Unknown; only the two-argument
    ''' constructor rejects a blank path.
    ''' </summary>
    Public Sub New(path As String)
        Me.Path = path
        Me.Type = FileAssetTypes.Unknown
    End Sub

    Public Sub New(path As String, type As FileAssetTypes)
        If (path.Trim.Length = 0) Then
            Throw New ArgumentException("path must not be empty")
        End If
        Me.Path = path
        Me.Type = type
    End Sub

    Public ReadOnly Property FileExtension As String Implements IFileAsset.FileExtension
        Get
            ' Keeps the leading dot and upper-cases it, so "plan.dwg" gives ".DWG".
            Return System.IO.Path.GetExtension(Me.Path).ToUpper
        End Get
    End Property

    <DataMember()>
    Public Property Path As String Implements IFileAsset.Path

    <DataMember()>
    Public Property Type As FileAssetTypes Implements IFileAsset.Type


    ''' <summary>
    ''' Returns the first match in list order, or Nothing when no entry has that type and a
    ''' non-blank path.
    ''' </summary>
    Public Shared Function GetAsset(item As IFileAssetType, type As FileAssetTypes) As IFileAsset
        Return item.Files.Find(Function(fa) fa.Type = type AndAlso fa.Path.Trim.Length > 0)
    End Function

    Public Shared Function GetAssets(item As IFileAssetType, type As FileAssetTypes) As List(Of IFileAsset)
        Return item.Files.FindAll(Function(fa) fa.Type = type AndAlso fa.Path.Trim.Length > 0)
    End Function

End Class
End Namespace
