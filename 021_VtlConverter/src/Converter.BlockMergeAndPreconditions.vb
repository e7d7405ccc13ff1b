' Finishes a layout conversion by removing duplicate file assets, writing DXF files for objects
' backed by blocks, merging blocks from extracted DWG files into a model, and checking metadata
' before conversion goes on. Failures go through FailWithCode. Outside batch mode it writes a
' partial log, sets the process exit code and shuts down the WPF application. In batch mode it
' returns unless forced. MergeBlocks changes the shared model vpl and collects layer names, while
' RestoreDxfObjects works on a copy of that model so that its temporary references never reach
' vpl.
Imports System.IO
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports devDept.Geometry

Imports devDept.Eyeshot
Imports devDept.Eyeshot.CoordinateSystem

Imports System.Windows
Imports System.Xml
Imports System.Xml.Serialization


Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.Models
Imports Valvato.Vistable.TypeLibrary.LayoutDocument
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Partial Public Class Converter


    ''' <summary>
    ''' For each asset type, drops entries with blank paths and then keeps one file per
    ''' GetFileAssetHash value, in order of first appearance. For example, files A, B, A2, where A
    ''' and A2 share a hash, become A, B.
    ''' </summary>
    Private Sub CleanUpFileAssets(los As ILayoutObjectCollection)
        For Each assetType In los.OfType(Of IFileAssetType)()

            assetType.Files.RemoveAll(Function(fa) fa.Path.Trim.Length = 0)
            ' ToList builds the groups before Clear runs. Without it, the deferred GroupBy would
            ' enumerate the already cleared list and every file would be lost.
            Dim grouped = assetType.Files.GroupBy(Function(fh) GetFileAssetHash(fh)).ToList
            assetType.Files.Clear()
            For Each ffa In grouped
                If ffa.Count = 0 Then Continue For

                assetType.Files.Add(ffa.First)
            Next
        Next
    End Sub
    ''' <summary>
    ''' For each object whose block exists, inserts a scaled and rotated reference to that block and
    ''' writes the model copy as a DXF at the asset's path. On success it replaces the object's
    ''' files with that single DXF asset and registers the object as valid.
    ''' </summary>
    Private Sub RestoreDxfObjects(
                  restoreFromShape As Dictionary(Of Guid, IDxfObject),
                  outputdir As String,
                  blockbuilder As BlockBuilderService,
                  vpl As devDept.Eyeshot.Model)

        If restoreFromShape.Count = 0 Then Return

        'replacing block references for dxf objects
        Dim vpl2 = New Model
        ' Block references added below go into this copy, not into vpl. The copy is shared by all
        ' iterations; each reference is removed again once its file has been written.
        vpl.CopyTo(vpl2, True)
        For Each dxfEntry In restoreFromShape

            ' Blocks are named after the normalized object Guid; objects with no such block are
            ' skipped.
            Dim alreadyExists = vpl2.Blocks.Any(Function(b) b.Name = NormalizeBlockName(dxfEntry.Value.Guid.ToString))
            If Not alreadyExists Then Continue For

            ' The first non-blank .dxf file decides both the output location and the path of the
            ' replacement asset.
            Dim dxfAsset As IFileAsset = dxfEntry.Value.Files.Where(Function(f) f.Path.Trim().Length > 0 AndAlso f.FileExtension.ToLower() = ".dxf").FirstOrDefault
            Dim dxfFile = GetAssetFileName(outputdir, dxfEntry.Value.MasterId, dxfAsset.Path)
            Dim layoutObject As ILayoutObject = CType(dxfEntry.Value, ILayoutObject)

            Dim pt As IPositionType = layoutObject.AsPositionType
            Dim dt As IDimensionType = layoutObject.AsDimensionType

            Dim sx As Double = 1
            Dim sy As Double = 1

            ' The block's extent in meters, measured from the origin, divides the object's Width
            ' and Length to stretch the block to the object's size. For example, a block 2 m wide
            ' with Width 4 gives sx = 2.
            Dim blocksize = blockbuilder.GetBlockSizeMeters(vpl2, vpl2.Blocks(NormalizeBlockName(layoutObject.Guid.ToString)), New Point3D(), True)

            sx = dt.Width / blocksize.X
            sy = dt.Length / blocksize.Y

            ' A zero Width or Length gives a zero scale. The throw ends the whole method instead
            ' of skipping just this object.
            If (sx.Equals(0) OrElse sy.Equals(0)) Then
                Throw New ArgumentException("scale must not be zero")
            End If


            ' Placed at the object's position with z = 0, rotated by Angle after converting it
            ' from degrees to radians.
            Dim br As New BlockReference(pt.PosX, pt.PosY, 0, NormalizeBlockName(layoutObject.Guid.ToString), sx, sy, 1, Utility.DegToRad(layoutObject.AsDimensionType.Angle))
            vpl2.Entities.Add(br)

            Dim param = New WriteAutodeskParams(vpl2)
            param.Purge = True
            Dim writer = New WriteAutodesk(param, dxfFile)

            Try
                ' A failed directory creation is only logged, and the write is still attempted.
                Directory.CreateDirectory(Path.GetDirectoryName(dxfFile))

            Catch ex As Exception
                Log(ex.ToString)

            End Try

            Try
                writer.DoWork()
            Catch ex As Exception
                Log(ex.ToString)
                Continue For
            Finally
                ' Removing the reference even on failure means each later file does not carry
                ' references from earlier iterations.
                vpl2.Entities.Remove(br)
            End Try

            ' A failed write skips the object; otherwise success is judged by the file existing.
            If (File.Exists(dxfFile)) Then
                dxfEntry.Value.Files.Clear()
                dxfEntry.Value.Files.Add(New FileAsset(dxfAsset.Path))
                Log("dxf object restored: " + dxfAsset.Path.ToString())
                AddToValidLayoutObjects(dxfEntry.Value)
            End If

        Next

    End Sub

    ''' <summary>
    ''' For each extracted DWG, reads it, adds its layer names to the shared list without
    ''' duplicates, and lets PostProcessVisioBlocks adjust the read blocks against vpl. It then
    ''' copies layers, line types and text styles into vpl and adds each non-empty block under its
    ''' own name. Any exception stops the remaining files and calls FailWithCode with code 1.
    ''' </summary>
    Private Sub MergeBlocks(blockBuilder As BlockBuilderService, vpl As Model, files As List(Of String), ByRef layersRenamedByVisioExport As List(Of String), outputdir As String)
        Try
            For Each fileName In files
                Log("processing extracted dwg file: " + fileName)

                Dim reader As New ReadAutodesk(fileName, Nothing, False, True)

                reader.DoWork()

                For Each layer In reader.Layers
                    If Not layersRenamedByVisioExport.Contains(layer.Name) Then layersRenamedByVisioExport.Add(layer.Name)
                Next

                PostProcessVisioBlocks(vpl, blockBuilder, reader.Blocks)

                reader.FillLayers(vpl)
                reader.FillLineTypes(vpl)
                reader.FillTextStyles(vpl)

                For Each readBlock In reader.Blocks
                    If readBlock.Entities.Count = 0 Then
                        Log("Skipping block without entities: " + readBlock.Name)
                        Continue For
                    End If
                    Dim mergedBlock = New Block(readBlock.Name)
                    mergedBlock.Entities.AddRange(readBlock.Entities)
                    vpl.Blocks.Add(mergedBlock)

                Next

                ' The file is deleted only after its blocks are merged; after an exception, the
                ' current and remaining files stay on disk.
                File.Delete(fileName)
            Next
        Catch ex As Exception
            Log(ex.ToString)
            FailWithCode(1, outputdir)
        End Try

    End Sub

    Public ReadOnly Property IsRepoProviderAlive As Boolean
        Get
            Return _repoProviderInitialized
        End Get
    End Property

    ''' <summary>
    ''' A failed master load is only logged and the flag is still set to True at the end, so
    ''' IsRepoProviderAlive reports that initialization finished, not that the masters loaded.
    ''' </summary>
    Public Function InitRepoProvider() As RepositoryProviderService
        _repoProviderInitialized = False
        Dim sw As New Stopwatch
        sw.Start()
        Dim repoProvider As New RepositoryProviderService()
        repoProvider.SetV3Mode()
        Try
            repoProvider.LoadAllMasters()
        Catch ex As Exception
            Log(ex.ToString())
        End Try
        sw.Stop()
        Log("Init repo provider masters ms=" & sw.ElapsedMilliseconds)
        Log("RepoPath=" + repoProvider.LocalModelRepoPath)
        _repoProviderInitialized = True
        Return repoProvider
    End Function

    ''' <summary>
    ''' In batch mode without force this returns at once and the caller keeps running.
    ''' CheckForPreconditions therefore returns False itself after calling it.
    ''' </summary>
    Public Sub FailWithCode(exitCode As Integer, outputdir As String, Optional force As Boolean = False)

        If Me.IsBatchMode AndAlso Not force Then Exit Sub

        WritePartialLog(outputdir)
        System.Environment.ExitCode = exitCode
        ShutdownApplication()
    End Sub

    ''' <summary>
    ''' Ends the WPF application. Kept apart and not inlined, so FailWithCode also runs where WPF
    ''' is missing (Mono) up to this call.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub ShutdownApplication()
        Application.Current.Shutdown()
    End Sub

    ''' <summary>
    ''' Rewrites uppercase type names that sit directly before the closing tag. For example,
    ''' CIRCLE&lt;/_visTabletype&gt; becomes Kreis&lt;/_visTabletype&gt;. Other spellings, or text
    ''' not followed immediately by the tag, are left unchanged.
    ''' </summary>
    Private Sub ConvertLegacyObjectTypes(ByRef xml As String)
        Dim closingTag = "</_visTabletype>"
        xml = xml.Replace("POLYGON" + closingTag, "Polygon" + closingTag)
        xml = xml.Replace("AREA" + closingTag, "Flaeche" + closingTag)
        xml = xml.Replace("CIRCLE" + closingTag, "Kreis" + closingTag)
        xml = xml.Replace("UNKNOWN" + closingTag, "Unbekannt" + closingTag)
        xml = xml.Replace("DXF" + closingTag, "Dxf" + closingTag)
        xml = xml.Replace("IMAGE" + closingTag, "Image" + closingTag)
        xml = xml.Replace("TEXTFIELD" + closingTag, "TextField" + closingTag)
        xml = xml.Replace("NODE" + closingTag, "KNOTEN" + closingTag)
        xml = xml.Replace("CAMERA" + closingTag, "Kamera" + closingTag)
    End Sub

    ''' <summary>
    ''' Sets md from the legacy metadata. Missing metadata, or a version number below 27002 (27001
    ''' fails, 27002 passes), fails with code 2 and returns False. With ignoreVersion, both cases
    ''' return True, and md may then be Nothing.
    ''' </summary>
    Public Function CheckForPreconditions(ignoreVersion As Boolean, ByRef md As IMetaData, outputdir As String) As Boolean

        md = GetLegacyMetaData(outputdir)
        If md Is Nothing Then
            Log("Warning: unable to read any meta data")
            If ignoreVersion Then
            Else

                FailWithCode(2, outputdir)
                Return False
            End If
        Else 'ok we have metadata
            If md.Version.VersionNumber() >= 27002 Then
                Log("Vtl version meta data: " + md.Version.VersionString)
            Else
                Log("Vtl not saved with version >= 2.7.002: " + md.Version.VersionString)
                If ignoreVersion Then
                Else
                    Log("Thus failed.")
                    FailWithCode(2, outputdir)
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    Public ReadOnly Property IsBatchMode As Boolean
        Get
            Return _IsBatchMode
        End Get
    End Property

    Public ReadOnly Property VtlFileSizeMB As Double
        Get
            Return _VtlFileSizeMB
        End Get
    End Property

End Class
