Imports System.IO
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives

Public Class MasterUtils

    ''' <summary>
    ''' Add an asset file to a Master.
    ''' </summary>
    ''' <param name="master">Master instance.</param>
    ''' <param name="assetFile">File to be added as an asset.</param>
    ''' <param name="basePath">Path to Master.</param>
    ''' <param name="assetType">Type of asset</param>
    ''' 
    ''' <returns>Empty string if successfull or error message otherwise.</returns>
    Public Shared Function AddAsset(master As IMaster, assetFile As String, basePath As String,
                                    assetType As FileAssetTypes) As String

        ' A missing source returns before any folder is created or the master is changed.
        If Not File.Exists(assetFile) Then
            Return "file not found"
        End If

        Try
            Directory.CreateDirectory(basePath)
        Catch x As Exception
            Return x.ToString()
        End Try

        Try
            ' The target name is the source file name only, so an existing file with that name in
            ' basePath is overwritten.
            File.Copy(assetFile, Path.Combine(basePath, Path.GetFileName(assetFile)), True)
        Catch x As Exception
            Return x.ToString()
        End Try

        ' The master is updated only after the copied file is confirmed to exist.
        If File.Exists(Path.Combine(basePath, Path.GetFileName(assetFile))) Then
            ' The master keeps at most one asset per type. Entries of that type are replaced, but
            ' the earlier file is left on disk.
            master.Files.RemoveAll(Function(at) at.Type = assetType)
            master.Files.Add(New FileAsset(Path.GetFileName(assetFile), assetType))
        Else
            Return "copy failed"
        End If

        ' An empty string means success. Every failure returns a non-empty message.
        Return ""

    End Function

End Class
