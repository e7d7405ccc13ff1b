Partial Public Class Converter

    ''' <summary>
    ''' Inserts one block reference per physical object: its block is the one of its path group,
    ''' scaled to the object's width and length and rotated by its angle at its position, as
    ''' RestoreDxfObjects does. Objects whose block is not in the model get no reference.
    ''' </summary>
    Private Sub CreateBlockRefsForPhysicalObjects(layoutObjects As Dictionary(Of Guid, Valvato.Vistable.Model.PhysicalLayoutObject),
                                                  filePathsToExtract As Dictionary(Of Guid, String),
                                                  filePathsExisting As Dictionary(Of Guid, String),
                                                  foldersContainingLegacyPrimitives As Dictionary(Of String, List(Of Guid)),
                                                  vpl As devDept.Eyeshot.Model,
                                                  blockbuilder As BlockBuilderService)

        Dim blockrefs As New List(Of devDept.Eyeshot.Entities.BlockReference)

        For Each group In layoutObjects.Values.GroupBy(Function(lo) lo.Layer.Name)
            AddAndReturnESLayer(vpl, group.Key)
        Next

        For Each lo In layoutObjects
            ' An object of a path group takes the group's block, named after its first Guid (WriteBlocksForExistingFiles,
            ' the Visio masters of ExportShapesToNamedBlocks); the others (legacy primitives) go through GetBlockName.
            Dim paths = If(filePathsExisting.ContainsKey(lo.Key), filePathsExisting, filePathsToExtract)
            Dim blockName As String = If(paths.ContainsKey(lo.Key), NormalizeBlockName(paths.First(Function(p) p.Value = paths(lo.Key)).Key.ToString),
                                         GetBlockName(lo, filePathsToExtract, filePathsExisting, foldersContainingLegacyPrimitives))
            If Not vpl.Blocks.Contains(blockName) Then
                Log("no block for layout object: " & lo.Key.ToString & " " & blockName)
                Continue For
            End If

            Dim pt As Primitives.IPositionType = lo.Value.AsPositionType
            Dim dt As Primitives.IDimensionType = lo.Value.AsDimensionType
            Dim blocksize = blockbuilder.GetBlockSizeMeters(vpl, vpl.Blocks(blockName), New devDept.Geometry.Point3D(), True)
            Dim sx As Double = dt.Width / blocksize.X
            Dim sy As Double = dt.Length / blocksize.Y
            If sx.Equals(0) OrElse sy.Equals(0) Then
                Throw New ArgumentException("scale must not be zero")
            End If

            AddToValidLayoutObjects(lo.Value)
            Dim br As New devDept.Eyeshot.Entities.BlockReference(pt.PosX, pt.PosY, 0, blockName, sx, sy, 1, devDept.Geometry.Utility.DegToRad(dt.Angle))
            InsertBlockRefPrepare(lo.Value, br, vpl, lo.Value.Layer.Name)
            blockrefs.Add(br)
        Next
        vpl.Entities.AddRange(blockrefs)

    End Sub

    ''' <summary>
    ''' The program's run on one layout: unzips the .vtl into the temp path's
    ''' vtlconverter\&lt;name of the .vtl&gt; folder, emptied first,
    ''' then InitVisio, InitRepoProvider, CheckForPreconditions, ConvertVtlToDwg (the .dwg and the
    ''' .vtlx next to the .vtl), ShutdownVisio and WriteAndShowLog. A conversion that throws is
    ''' logged and fails with code 1.
    ''' </summary>
    ''' <param name="args">-vtl &lt;file&gt;, optionally -ignoreversion and -batch</param>
    Public Shared Sub Run(args As String())
        Dim cla As New Valvato.Core.CommandLineArgs(args)
        Dim vtl As String = IO.Path.GetFullPath(cla("-vtl"))
        Dim ignoreVersion As Boolean = cla.Contains("-ignoreversion")
        Dim outputdir As String = IO.Path.Combine(IO.Path.GetTempPath, "vtlconverter", IO.Path.GetFileNameWithoutExtension(vtl))
        If IO.Directory.Exists(outputdir) Then IO.Directory.Delete(outputdir, True) ' a folder with only this .vtl's files
        Valvato.Core.IO.Zip.DecompressFile(vtl, outputdir)

        Dim c As New Converter With {._IsBatchMode = cla.Contains("-batch")}
        c.InitVisio()
        Dim repoProvider = c.InitRepoProvider()
        Dim md As LayoutDocument.IMetaData = Nothing
        If c.CheckForPreconditions(ignoreVersion, md, outputdir) Then
            Try
                c.ConvertVtlToDwg(vtl, IO.Path.ChangeExtension(vtl, ".dwg"), outputdir, ignoreVersion, repoProvider, md, c.IsBatchMode)
            Catch ex As Exception
                c.Log(ex.ToString)
                c.FailWithCode(1, outputdir)
            End Try
        End If
        c.ShutdownVisio()
        c.WriteAndShowLog(ignoreVersion)
    End Sub

End Class
