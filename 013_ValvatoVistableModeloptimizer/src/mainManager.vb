' Drives a native 3D DLL to load, view, reduce, snapshot and export models, and post-processes
' exported OBJ and MTL files. The instance part runs an event-driven pipeline. PerformOptimization
' starts an Optimizer analysis, and the SmallLayersChanged handler deletes the reported layers and
' may repeat the analysis. It then hands off to a Reducer, whose Done handler may run a second
' pass before raising Done with the final polygon count. The shared members call the DLL directly,
' and ConvertByFileExtension shows the order they expect: InitAt3D, clear, ReadFile, SaveFile,
' then DeInitAt3D. LockBitmap gives RetrieveCurrentPicture byte-level pixel access between its
' LockBits and UnlockBits calls.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class Manager

''' <summary>
''' Declared WithEvents so that the Handles clauses below attach to it; each Analyse call is
''' expected to end in SmallLayersChanged, which drives the next step.
''' </summary>
Private WithEvents _optimizer As New Optimizer
''' <summary>
''' Replaced in the SmallLayersChanged handler. Assigning a WithEvents variable moves the Done and
''' UpdateStatus handlers to the new Reducer.
''' </summary>
Private WithEvents _reducer As New Reducer
''' <summary>
''' Raised once per PerformOptimization, after the last reduction round, with the polygon count left
''' in the scene.
''' </summary>
Public Event Done(polygonCount As Long)
''' <summary>
''' Relays progress from both the optimizer and the reducer unchanged.
''' </summary>
Public Event UpdateStatus(message As String, progress As Double)
''' <summary>
''' Shared, so every Manager instance sees the data last passed to PerformOptimization. The handlers
''' reuse it for the later rounds.
''' </summary>
Private Shared _at3dData As CAt3dData
''' <summary>
''' Read by both handlers to choose how many rounds to run and which parameters to pass.
''' </summary>
Private _compressionValue As TypeLibrary.Compression
''' <summary>
''' Counts analysis rounds first. It is reset to 1 before reduction and then counts reduction
''' rounds.
''' </summary>
Private Property _reductionRound As Integer

''' <summary>
''' Takes the caller's variable ByRef and replaces it with a fresh instance, then starts the DLL.
''' Flags are pushed only if the start returned nonzero. An earlier DLL session is not stopped here,
''' so each call should be paired with DeInitAt3D.
''' </summary>
Public Shared Sub InitAt3D(ByRef at3dData As CAt3dData, caller As String)
    Logger.Instance.Write("InitAt3D caller=" & caller)
    Logger.Instance.Write("InitAt3D data is nothing=" & (at3dData Is Nothing))
    If Not at3dData Is Nothing Then
        Logger.Instance.Write("InitAt3D reset data, caller=" & caller)
        at3dData = Nothing
    End If
    Logger.Instance.Write("InitAt3D creating new data, caller=" & caller)
    at3dData = New CAt3dData
    ' A zero dllOpen means the DLL did not start: every flag write below is skipped, and
    ' DeInitAt3D will decline to stop it.
    at3dData.dllOpen = At3d_Start()
    Logger.Instance.Write("InitAt3D dllOpen=" & at3dData.dllOpen & " caller=" & caller)
    If at3dData.dllOpen <> 0 Then
        At3d_FormStyle(0) '0 = visible form, 1 = window relative to parent, 2 = child window of parent
        At3d_SetParent(IntPtr.Zero) 'or else AV
        ' vbNullChar terminates the ASCII bytes, so native code reading from the first byte finds
        ' where the caption ends.
        At3d_SetCaption(New System.Text.ASCIIEncoding().GetBytes("DLL (at3d)" & vbNullChar)(0))
        ' The flag values come from the new instance's fields, so its defaults set the DLL's
        ' initial state.
        At3d_WriteFlag(78, at3dData.useOglFlag) 'ON=use OpenGL for screen display, OFF=use our internal drawing algorithm
        At3d_WriteFlag(88, at3dData.twoSidedLightingFlag)
        At3d_WriteFlag(89, at3dData.cullBackFacesFlag)
        At3d_WriteFlag(82, at3dData.displayTexturesFlag)
        At3d_WriteFlag(121, at3dData.defaultTextureFlag) 'OFF=not seem the OpenGL compressed textures on a 3D file save
        At3d_WriteFlag(84, at3dData.oglReplaceFlag)
        At3d_WriteFlag(85, at3dData.useWhiteBaseFlag)
        At3d_WriteFlag(110, at3dData.textureNameMatchFlag)
        At3d_WriteFlag(109, at3dData.saveTexturePathFlag)
        At3d_WriteFlag(158, at3dData.partialTexturePathFlag)
        At3d_WriteFlag(181, at3dData.originRotateFlag)
        At3d_WriteFlag(182, at3dData.drawObjectAxesFlag)
        At3d_WriteFlag(135, at3dData.useFilmstripFlag)
        At3d_WriteFlag(137, at3dData.filmstripTimerFlag)
        At3d_WriteFlag(179, at3dData.editSnapKeepRelativeFlag)
    End If
End Sub

''' <summary>
''' Returns True only when the DLL stop call reports nonzero; the caller's reference is cleared in
''' that case. Nothing in returns False with nothing changed. Data whose dllOpen is 0 is cleared but
''' still returns False. A failed stop keeps the data, so the call can be retried.
''' </summary>
Public Shared Function DeInitAt3D(ByRef at3dData As CAt3dData, caller As String) As Boolean
    Logger.Instance.Write("DeInitAt3D caller=" & caller)

    If at3dData Is Nothing Then
        Logger.Instance.Write("DeInitAt3D data is nothing, caller=" & caller & " Deinit FAILED.")
        Return False
    End If

    If at3dData.dllOpen = 0 Then
        Logger.Instance.Write("DeInitAt3D dll not open, caller=" & caller)
        at3dData = Nothing
        Logger.Instance.Write("DeInitAt3D reset data, caller=" & caller)
        Return False
    End If

    If (At3d_Stop() <> 0) Then
        Logger.Instance.Write("DeInitAt3D dll stopped successfully, caller=" & caller)
        Logger.Instance.Write("DeInitAt3D reset data, caller=" & caller)
        at3dData = Nothing
        Return True
    Else
        Logger.Instance.Write("DeInitAt3D dll NOT stopped successfully, caller=" & caller)
        Return False
    End If
End Function

''' <summary>
''' Records the level and data and resets the round counter, then starts the first analysis with a
''' parameter tied to the level. All later work happens in the event handlers.
''' </summary>
Public Sub PerformOptimization(value As TypeLibrary.Compression, at3dData As CAt3dData)
    _compressionValue = value
    _at3dData = at3dData
    _reductionRound = 1
    Select Case value
        Case TypeLibrary.Compression.none
            _optimizer.Analyse(Nothing, 0, at3dData)
        Case TypeLibrary.Compression.low
            _optimizer.Analyse(Nothing, 2, at3dData)
        Case TypeLibrary.Compression.moderate
            _optimizer.Analyse(Nothing, 6, at3dData)
        Case TypeLibrary.Compression.aggresive
            _optimizer.Analyse(Nothing, 10, at3dData)
        Case Else
            ' Any value outside the four named levels is replaced by one picked from the scene.
            ' DefaultCompression returns only named levels, so this recursion runs once at most.
            PerformOptimization(DefaultCompression(), at3dData)
    End Select
End Sub

''' <summary>
''' Applies one uniform factor by passing the first of three equal values. SaveFile uses it to scale
''' by 0.001 before an export and by 1000 after it.
''' </summary>
Public Shared Sub ScaleScene(factor As Double)
    Dim factors As Double() = {factor, factor, factor}
    At3d_ScaleObject(factors(0))
End Sub

''' <summary>
''' Returns none below 50000 polygons. From 50000 to 99999 it returns low with fewer than 500 layers
''' and moderate otherwise. From 100000 up it always returns aggressive. Example: 80000 polygons and
''' 600 layers gives moderate.
''' </summary>
Private Function DefaultCompression() As TypeLibrary.Compression
    Dim polygons = Services.PolygonCount()
    Dim layerTotal As Long = Services.getLayers().Count

    If polygons < 50000 Then
        Return TypeLibrary.Compression.none
    Else
        If polygons < 100000 Then
            If layerTotal < 500 Then
                Return TypeLibrary.Compression.low
            Else
                Return TypeLibrary.Compression.moderate
            End If
        Else
            If (polygons < 100000) Then
                If (layerTotal > 1000) Then
                    Return TypeLibrary.Compression.aggresive
                Else
                    Return TypeLibrary.Compression.moderate
                End If

            End If
        End If
    End If
    Return TypeLibrary.Compression.aggresive
End Function

Public Shared ReadOnly Property PolygonCount As Long
    Get
        Return Services.PolygonCount()
    End Get
End Property

Private Shared ReadOnly Property SceneBounds(at3dData As CAt3dData) As XYZ
    Get
        Return Services.SceneBounds(at3dData)
    End Get
End Property

''' <summary>
''' Asks the DLL for the count directly, while Layers walks the DLL's layer iterator.
''' </summary>
Public Shared ReadOnly Property LayerCount As Integer
    Get
        Return At3d_LayerCount()
    End Get
End Property

''' <summary>
''' Walks the DLL's layer iterator, starting from 0. Each call takes the previous iterator value,
''' writes the layer name into the 80-byte buffer and returns the next value; 0 ends the walk. The
''' layer index is the iterator minus one, so iterator 1 gives index 0.
''' </summary>
Public Shared ReadOnly Property Layers As List(Of ILayer)
    Get
        Dim layerTotal As Long = At3d_LayerCount()
        Dim nextLayerIterator = 0
        Dim bufferSize As Short = 80
        Dim layerBuffer(bufferSize - 1) As Byte
        Dim parentLayerBuffer(bufferSize - 1) As Byte
        Dim layerList As New List(Of ILayer)
        Dim currentLayer As ILayer
        Dim asciiEncoder = New System.Text.ASCIIEncoding()

        ' The layer count only bounds the walk; the Exit For on a zero iterator usually ends it
        ' first.
        For i As Long = 0 To layerTotal
            ' Zeroing the final byte keeps a terminator at the buffer's end before each DLL call.
            layerBuffer(bufferSize - 1) = Nothing
            nextLayerIterator = At3d_GetNextLayer(nextLayerIterator, layerBuffer(0))
            If nextLayerIterator <> 0 Then
                currentLayer = New Layer(nextLayerIterator - 1, layerBuffer)
                At3d_GetLayerParent(layerBuffer(0), parentLayerBuffer(0))
                ' All 80 bytes are decoded, so trailing zero bytes become part of ParentName.
                currentLayer.ParentName = asciiEncoder.GetString(parentLayerBuffer)
                layerList.Add(currentLayer)
            Else
                Exit For
            End If

        Next
        currentLayer = Nothing
        Return layerList
    End Get
End Property

''' <summary>
''' Computes vertex normals for a layer only when ten times its share of all polygons exceeds 1% of
''' its size from SizeOfLayer. Example: a layer with 50 of 1000 polygons gives 10 * 50 / 1000 = 0.5,
''' which passes when its size is below 50. A scene with no polygons is skipped, which avoids
''' dividing by zero.
''' </summary>
Public Shared Sub MakeSmoothVertexNormals(ByRef at3dData As CAt3dData)
    Dim iterator As Integer

    Dim bounds = SceneBounds(at3dData)
    Dim totalPolygons = Manager.PolygonCount
    For Each currentLayer In Layers
        iterator += 1
        If totalPolygons > 0 Then
            If ((10 * currentLayer.PolygonCountOriginal) / totalPolygons > (0.01 * Services.SizeOfLayer(currentLayer, bounds))) Then
                At3d_VertNormCalculate(currentLayer.LayerName(0))
            End If
        End If
    Next
End Sub

''' <summary>
''' Returns silently when the file does not exist. Otherwise it picks the input type from the
''' extension, pushes the read-related flags, forces texture name matching on, and reads a copy made
''' by CorrectSpecialFileName. inName records that corrected path. When no corrected copy exists, an
''' empty string becomes both the read path and inName.
''' </summary>
Public Shared Sub ReadFile(fileName As String, ByRef at3dData As CAt3dData, Optional textureSearchPrompt As Boolean = True, Optional scale As Double = 1.0, Optional askForOverwriteSpecialFilename As Boolean = True)
    Dim inType As At3d_InType

    If Not System.IO.File.Exists(fileName) Then
        Return
    End If
    inType = getFileTypeFlag(fileName)

    At3d_WriteFlag(134, at3dData.removeVerticesFlag)
    At3d_WriteFlag(77, at3dData.removeFacesFlag)
    At3d_WriteFlag(91, at3dData.showReadMessagesFlag)

    At3d_WriteFlag(203, at3dData.vrmlByChiefArchitectFlag)
    At3d_WriteFlag(87, textureSearchPrompt) 'ON=prompt ON=prompt for textures on VRML read with missing textures, OFF=use this flag
    At3d_WriteFlag(93, 0) 'OFF = Do not want RealityServer API to write textures on 3D file save
    at3dData.textureNameMatchFlag = 1
    At3d_WriteFlag(110, at3dData.textureNameMatchFlag)

    fileName = CorrectSpecialFileName(fileName, askForOverwriteSpecialFilename)
    ' Uses the system's default ANSI encoding here, not ASCII, and terminates with a null char.
    ' scale is passed to the read unchanged.
    Dim result = At3d_Read(inType, System.Text.Encoding.Default.GetBytes(fileName & vbNullChar)(0), scale)
    at3dData.inName = fileName
    Logger.Instance.Write("ReadFile " & fileName & " result=" & result)
End Sub

''' <summary>
''' Passes the bare file name to a helper that may rewrite it. If the path differs, the original is
''' copied there. An existing target is overwritten without a prompt when askForOverwrite is False;
''' otherwise the user chooses. Copy failures are swallowed. Returns the new path if that file
''' exists; when nothing changed, that is the original path.
''' </summary>
Private Shared Function CorrectSpecialFileName(FullFileName As String, Optional askForOverwrite As Boolean = True) As String
    If System.IO.File.Exists(FullFileName) Then


        Dim OldFileNameOnly As String = System.IO.Path.GetFileName(FullFileName)
        Dim OldFullPath As String = System.IO.Path.GetDirectoryName(FullFileName)
        Dim NewFileNameOnly As String = OldFileNameOnly
        Valvato.Core.Strings.ReplaceUmlaute(NewFileNameOnly, False)

        Dim NewFullPath As String = System.IO.Path.Combine(OldFullPath, NewFileNameOnly)
        Dim IsOverwriteOk As Boolean = False
        If FullFileName <> NewFullPath Then
            If System.IO.File.Exists(NewFullPath) Then
                'show file exists dialog
                If Not askForOverwrite Then
                    IsOverwriteOk = True
                Else
                    Dim answer As MsgBoxResult = MsgBox("Overwrite " & NewFullPath & " ?", vbYesNo + MsgBoxStyle.Exclamation, "File already exists")
                    ' Answering No makes the copy throw on the existing target. The exception is
                    ' swallowed, and the old target is still returned below.
                    IsOverwriteOk = answer = MsgBoxResult.Yes
                End If
            End If
            Try
                System.IO.File.Copy(FullFileName, NewFullPath, IsOverwriteOk)
            Catch ex As Exception
            End Try
        End If
        If System.IO.File.Exists(NewFullPath) Then
            Return NewFullPath
        End If
    End If
    ' Reached only when the input file itself does not exist.
    Return ""
End Function

''' <summary>
''' Settles the output format and path. An empty filename opens a save dialog seeded from inName; a
''' named file gets its format index from the extension. It then applies export flags, writes, and
''' undoes any unit scaling. Nothing data is only logged.
''' </summary>
Public Shared Sub SaveFile(filename As String, ByRef at3dData As CAt3dData, Optional preferVrml2 As Boolean = True)
    If at3dData Is Nothing Then
        Logger.Instance.Write("SaveFile: empty data")
        Return
    End If

    Dim convertToM As Boolean
    ' Preselects the last entry labelled "VRML 2". Only the dialog path keeps this choice, because
    ' a given filename overrides outIndex below.
    For i = 0 To at3dData.outCount - 1
        If (at3dData.outLabel(i) = "VRML 2") Then at3dData.outIndex = i
    Next
    If filename.Length = 0 Then
        Dim InitialFolder = System.IO.Path.GetDirectoryName(at3dData.inName)
        Dim Filter As String = at3dData.outLabel(at3dData.outIndex)
        Filter = Filter & "|" & "*" + at3dData.outExt(at3dData.outIndex)
        Dim saveDialog = New SaveFileDialog
        saveDialog.InitialDirectory = InitialFolder
        saveDialog.Filter = Filter
        saveDialog.FilterIndex = 1
        saveDialog.FileName = System.IO.Path.GetFileNameWithoutExtension(at3dData.inName) + at3dData.outExt(at3dData.outIndex)
        saveDialog.CheckPathExists = True
        saveDialog.OverwritePrompt = True
        saveDialog.RestoreDirectory = True
        ' outName falls back to inName until the dialog returns OK. Cancelling exits without
        ' writing.
        at3dData.outName = at3dData.inName
        If saveDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        Else
            at3dData.outName = saveDialog.FileName
        End If
    Else
        at3dData.outIndex = Services.OutIndexFromFileName(filename, preferVrml2)
        at3dData.outName = filename
    End If

    ' -1 means the extension matched no output format, so nothing is written.
    If at3dData.outIndex = -1 Then
        Logger.Instance.Write("SaveFile: outIndex unknown")
        Exit Sub
    End If

    'File type specific export options
    If Not at3dData.inName Is Nothing AndAlso System.IO.Path.GetExtension(at3dData.inName).ToLower() = ".dxf" AndAlso Not at3dData.outName Is Nothing Then
        ' Scales only DXF input that is saved as .wrl or .obj. convertToM records that the scene
        ' must be scaled back after the write.
        If System.IO.Path.GetExtension(at3dData.outName).ToLower() = ".wrl" OrElse System.IO.Path.GetExtension(at3dData.outName).ToLower() = ".obj" Then
            ScaleScene(0.001) 'mm -> m (transformation 1000 is required, but 1000 was pre-applied at import)
            convertToM = True
        End If
    End If

    ' Set file options which apply to all file types
    at3dData.noIndentFlag = 1 'ON=no indent on exported files - applies to VRML / X3D exports
    ' These fields are set on the data object before WriteFile, alongside the flags written
    ' straight to the DLL below.
    at3dData.bufferWriteFlag = 1
    at3dData.save2DFlag = 1 'ON=save with current 2D status
    at3dData.relocateTexturesFlag = 1 'Relocate textures on a file save - VRML only so far
    at3dData.saveTexturePathFlag = 1 '2=only writes name when saved from a directory different to the load directory (like at3dConvert).
    at3dData.uvFlag = 1 'ON=store UV mapping coords on save

    ' Flags written directly to the DLL stay set after this call; nothing here resets them.
    At3d_WriteFlag(192, 1) 'ON=relocate textures on a file save, OFF=do not relocate
    At3d_WriteFlag(212, 1) 'Relocate auxiliary files on a save
    At3d_WriteFlag(151, 6) '6 = Remove the directory path at start of the filename on save, for any file type (specific to an option on at3d.utl on a file save)
    At3d_WriteFlag(161, 1) 'Side specific texture loading, for multi-texture use (was flag 62 old code, but no longer used, and changed at user request - Version_2.2)
    At3d_WriteFlag(72, 0) 'OFF=store UV mapping coords from UV min/max, ON=store UV mapping coords from vertex data always (If textures are corrupted on a save try writing this flag OFF - v4.0.088+ ).
    At3d_WriteFlag(74, at3dData.uvFlag) 'ON=store UV mapping coords on save
    At3d_WriteFlag(109, at3dData.saveTexturePathFlag) '2=only writes name when saved from a directory different to the load directory (like at3dConvert).
    At3d_WriteFlag(12, 1) 'ON=Allow object names to upper case on save (to fix an AutoDesk issue - applies to VRML / 3DS).
    At3d_WriteFlag(13, 1) 'ON=Allow texture names to lower case on save (to fix an AutoDesk issue - applies to VRML / 3DS).

    Logger.Instance.Write("SaveFile: Calling WriteFile " & filename)
    ' Runs only after outName and outIndex have both been settled above.
    at3dData.WriteFile()

    Dim imagetype = at3dData.outType(at3dData.outIndex)

    'Reset file specific export options
    If convertToM Then
        ' Multiplies by 1000, matching the 0.001 applied before the export, so the scene in memory
        ' is back in millimetres.
        Manager.ScaleScene(1000) 'm -> mm
        convertToM = False
    End If
End Sub

' @param            layers      List of type Layer
'
' Method to set the sides of the layer to display as double sided
Public Shared Sub MakeDoubleSided(layers As List(Of ILayer))
    ' Uses a two-element array in which element 1 carries each layer's material. Both elements get
    ' doubleSided set before the material is sent back. If the transfer start returns a value
    ' below zero, nothing is changed, and the transfer is closed only when it opened.
    Dim data() As CAt3dData.Data_3D
    If layers Is Nothing Then Exit Sub
    data = Nothing
    ReDim data(Math.Max(0, 1))

    'Transfer the data into and out of the DLL and turn double sided on
    If At3d_TransferFrom_Start(1) > -1 Then
        For Each currentLayer In layers
            ' The name has to be set before fetching, because the material is looked up by this
            ' name.
            data(1).name = New System.Text.ASCIIEncoding().GetString(currentLayer.LayerName)
            Services.Transfer_Material_FromDll(1, data)
            data(1).doubleSided = 1
            data(0).doubleSided = 1
            Services.Transfer_Material_ToDll(1, data)
        Next

        At3d_TransferFrom_Stop()
    End If
End Sub

Public Shared Sub SetBackground(rgbValue As Color)
    ' Scales each 0–255 channel to 0–1, so 255 gives 1.0 and 128 gives about 0.502. The red field
    ' is passed as the first of the three values.
    Dim backgroundColor As New CAt3dData.RGB(CSng(rgbValue.R / 255), CSng(rgbValue.G / 255), CSng(rgbValue.B / 255))
    At3d_SetColorMap(272, backgroundColor.red)
End Sub


Public Shared Sub MergeLayers()
    ' Merges only when at least two layers exist, while MergeAllLayers merges unconditionally.
    If LayerCount >= 2 Then
        At3d_MergeObjects(2)
    End If
End Sub

Public Shared Sub MergeAllLayers()
    At3d_MergeObjects(1)
End Sub

Public Shared Sub CenterXYZ0()
    At3d_SetObject_XYCenter_Z0()
End Sub

Public Shared Sub MergeAndCenter()
    ' Merges first, so the centring applies to the merged result.
    MergeLayers()
    CenterXYZ0()
End Sub

Public Shared Sub ViewFront()
    At3d_ViewFront()
End Sub


''' <summary>
''' Each value selects one rotation call in Rotate; a value outside this list does nothing there.
''' </summary>
Public Enum RotationFlag
    RotateObjectX_180 = 0
    RotateObjectX_90Plus = 1
    RotateObjectX_90Minus = 2
    RotateObjectY_90Plus = 3
    RotateObjectY_90Minus = 4
    RotateObjectZ_90Plus = 5
    RotateObjectZ_90Minus = 6
End Enum

''' <summary>
''' Moves the camera to one of six positions and then sets the projection type as an integer. A
''' position outside the six leaves the camera where it is but still changes the type.
''' </summary>
Public Shared Sub View(position As TypeLibrary.ViewPosition, [type] As TypeLibrary.ViewType, ByRef at3dData As CAt3dData)
    Select Case position
        Case TypeLibrary.ViewPosition.top
            At3d_ViewTop()
            Exit Select
        Case TypeLibrary.ViewPosition.bottom
            At3d_ViewBottom()
            Exit Select
        Case TypeLibrary.ViewPosition.left
            At3d_ViewLeft()
            Exit Select
        Case TypeLibrary.ViewPosition.right
            At3d_ViewRight()
            Exit Select
        Case TypeLibrary.ViewPosition.front
            At3d_ViewFront()
            Exit Select
        Case TypeLibrary.ViewPosition.back
            At3d_ViewBack()
            Exit Select
    End Select
    At3d_ViewType(CInt([type]))

    Dim distance As Double
    Dim InitialCameraDistance = CShort(At3d_GetCameraInitialDistance(distance))
    Dim bounds = SceneBounds(at3dData)
    Dim mX As Double
    If bounds.X > bounds.Z Then mX = bounds.X Else mX = bounds.Z
    Dim mY = bounds.Y
End Sub

Public Shared Sub PanCameraFromCurrentViewPoint(dxPixel As Integer, dyPixel As Integer)
    At3d_PanCamera(1, dxPixel, dyPixel)
End Sub

Public Shared Sub Size(width As Integer, height As Integer)
    At3d_Size(width, height)
End Sub

Public Shared Sub Show()
    At3d_Show()
End Sub

''' <summary>
''' Hides the window, then sizes the view to the primary screen's full bounds.
''' </summary>
Public Shared Sub HideAndMaximize()
    At3d_Hide()
    Maximize()
End Sub

Public Shared Sub Maximize()
    Size(Windows.Forms.Screen.PrimaryScreen.Bounds.Width, Windows.Forms.Screen.PrimaryScreen.Bounds.Height)
End Sub

Public Shared Sub Rotate(flag As RotationFlag)
    Select Case flag
        Case RotationFlag.RotateObjectX_180
            At3d_RotateObjectX_180()
            Exit Select
        Case RotationFlag.RotateObjectX_90Plus
            At3d_RotateObjectX_90Plus()
            Exit Select
        Case RotationFlag.RotateObjectX_90Minus
            At3d_RotateObjectX_90Minus()
            Exit Select
        Case RotationFlag.RotateObjectY_90Plus
            At3d_RotateObjectY_90Plus()
            Exit Select
        Case RotationFlag.RotateObjectY_90Minus
            At3d_RotateObjectY_90Minus()
            Exit Select
        Case RotationFlag.RotateObjectZ_90Plus
            At3d_RotateObjectZ_90Plus()
            Exit Select
        Case RotationFlag.RotateObjectZ_90Minus
            At3d_RotateObjectZ_90Minus()
            Exit Select
    End Select
End Sub

Public Shared Sub ZoomIn()
    At3d_ZoomIn()
End Sub

Public Shared Sub ZoomOut()
    At3d_ZoomOut()
End Sub

Public Shared Sub SetParent(value As IntPtr)
    At3d_SetParent(value)
End Sub

''' <summary>
''' Writes flag 78 with state and flag 120 with its inverse, so turning one on turns the other off.
''' True converts to 1 and False to 0.
''' </summary>
Public Shared Sub ToggleOpenGLAndDrawing(state As Boolean)
    At3d_WriteFlag(78, Convert.ToInt16(state))
    At3d_WriteFlag(120, Convert.ToInt16(Not state))
End Sub

Public Shared Sub ToggleAskingForMissingTextures(state As Boolean)
    At3d_WriteFlag(87, Convert.ToInt16(state)) 'ON=prompt for textures on VRML read with missing textures, OFF=use this flag
End Sub

''' <summary>
''' For each layer, copies the name into a fresh zeroed 80-byte buffer and reads its specular
''' colour, specular value and shininess. Only a shininess of 0 is replaced with 0.3 and written
''' back. With no layers the array is empty and the loop does not run. A name longer than 80 bytes
''' makes GetBytes throw.
''' </summary>
Public Shared Sub SetMaterialShininess()
    Dim ascii = New System.Text.ASCIIEncoding()
    Dim dll() As CAt3dData.Data_3D = Nothing
    Dim allLayers = Services.getLayers()

    Dim count As Long = allLayers.Count
    ReDim dll(count - 1)

    For i As Long = 0 To count - 1
        dll(Convert.ToInt32(i)).name = ascii.GetString(allLayers.Item(Convert.ToInt32(i)).LayerName)
        Dim layerBuffer(79) As Byte
        ascii.GetBytes(dll(Convert.ToInt32(i)).name, 0, dll(Convert.ToInt32(i)).name.Length, layerBuffer, 0)
        At3d_GetMaterial_F3(layerBuffer(0), 5, dll(Convert.ToInt32(i)).specularRGB.red)
        At3d_GetMaterial_F1(layerBuffer(0), 4, dll(Convert.ToInt32(i)).specular1)
        At3d_GetMaterial_F1(layerBuffer(0), 8, dll(Convert.ToInt32(i)).shininess)
        If dll(Convert.ToInt32(i)).shininess = 0 Then
            dll(Convert.ToInt32(i)).shininess = 0.3
            At3d_SetMaterial_F1(layerBuffer(0), 8, dll(Convert.ToInt32(i)).shininess)
        End If
    Next
End Sub

Public Shared Sub ParallelView()
    At3d_ViewType(TypeLibrary.ViewType.parallel)
End Sub

''' <summary>
''' Applies the initial camera distance and switches back to perspective, undoing ParallelView and
''' any zoom.
''' </summary>
Public Shared Sub RestoreView()
    Dim distance As Double
    At3d_GetCameraInitialDistance(distance)
    At3d_SetCameraDistance(distance)
    At3d_ViewType(TypeLibrary.ViewType.perspective)
End Sub

Private Shared Function getFileTypeFlag(fileName As String) As At3d_InType
    Dim result As At3d_InType
    Dim fileInfo As New System.IO.FileInfo(fileName)
    Dim ext = fileInfo.Extension.ToLower()
    ' FileInfo.Extension keeps the dot; lowered, ".OBJ" matches like ".obj". An unlisted extension
    ' such as ".dae" falls to Case Else.
    Select Case ext
        Case "wrl", ".wrl"
            result = At3d_InType.INTYPE_VRML
            Exit Select
        Case "3ds", "asc", "prj", ".3ds", ".asc", ".prj"
            result = At3d_InType.INTYPE_3DSTUDIO
            Exit Select
        Case "dxf", ".dxf"
            result = At3d_InType.INTYPE_DXF
            Exit Select
        Case "lwo", ".lwo"
            result = At3d_InType.INTYPE_LIGHTWAVE
            Exit Select
        Case "rtg", ".rtg"
            result = At3d_InType.INTYPE_MAYA_RTG
            Exit Select
        Case "dem", ".dem"
            result = At3d_InType.INTYPE_MICRODEM
            Exit Select
        Case "stl", ".stl"
            result = At3d_InType.INTYPE_STEREOLITHOGRAPHY
            Exit Select
        Case "obj", ".obj"
            result = At3d_InType.INTYPE_WAVEFRONT
            Exit Select
        Case "x3d", ".x3d"
            result = At3d_InType.INTYPE_X3D
            Exit Select

        ' Both branches pick VRML, so a file with any unlisted extension is read as VRML.
        Case Else
            Dim inName As String = fileName.Trim()
            If inName.EndsWith("wrl") Then
                result = At3d_InType.INTYPE_VRML
            Else
                result = At3d_InType.INTYPE_VRML
            End If
            Exit Select
    End Select

    Return result
End Function

''' <summary>
''' Deletes every small layer the optimizer reported, ignoring deletion errors. Moderate then reruns
''' the analysis until it reaches round 2, and aggressive until round 3; each rerun ends here and
''' resumes when the event fires again. Example for aggressive: analysis 10, then 15, then 15, then
''' reduce 2, and the Done handler adds reduce 1.
''' </summary>
Private Sub _optimizer_SmallLayersChanged(count As Long) Handles _optimizer.SmallLayersChanged

    For Each smallLayer In _optimizer.smallLayers
        Try
            At3d_DeleteLayer(smallLayer.LayerName(0))
        Catch ex As Exception

        End Try
    Next
    Select Case _compressionValue
        Case TypeLibrary.Compression.moderate
            If _reductionRound < 2 Then
                _reductionRound += 1
                _optimizer.Analyse(Nothing, 6, _at3dData)
                Exit Sub
            End If
            Exit Select
        Case TypeLibrary.Compression.aggresive
            If _reductionRound < 3 Then
                _reductionRound += 1
                _optimizer.Analyse(Nothing, 15, _at3dData)
                Exit Sub
            End If
            Exit Select
    End Select
    ' Reduction starts on a new Reducer with the round counter reset to 1, so the Done handler can
    ' tell its first pass from its second.
    _reducer = New Reducer
    _reductionRound = 1
    Select Case _compressionValue
        Case TypeLibrary.Compression.none
            _reducer.ReducePolygons(0, 0, _at3dData)
            Exit Select
        Case TypeLibrary.Compression.low
            _reducer.ReducePolygons(50, 0, _at3dData)
            Exit Select
        Case TypeLibrary.Compression.moderate
            _reducer.ReducePolygons(10, 0, _at3dData)
            Exit Select
        Case TypeLibrary.Compression.aggresive
            _reducer.ReducePolygons(2, 0, _at3dData)
            Exit Select
    End Select
End Sub

Private Sub _optimizer_UpdateStatus(message As String, progress As Double) Handles _optimizer.UpdateStatus
    RaiseEvent UpdateStatus(message, progress)
End Sub

''' <summary>
''' Runs a second pass only for moderate (5) and aggressive (1) after round 1. Every other case
''' raises Done with the current polygon count and shows the DLL window.
''' </summary>
Private Sub _reducer_Done() Handles _reducer.Done
    If _reductionRound = 1 Then
        Select Case _compressionValue
            Case TypeLibrary.Compression.moderate
                _reductionRound += 1
                _reducer.ReducePolygons(5, 0, _at3dData)
                Exit Sub

            Case TypeLibrary.Compression.aggresive
                _reductionRound += 1
                _reducer.ReducePolygons(1, 0, _at3dData)
                Exit Sub
        End Select
    End If
    RaiseEvent Done(Services.PolygonCount())
    At3d_Show()
End Sub

Private Sub _reducer_UpdateStatus(message As String, progress As Double) Handles _reducer.UpdateStatus
    RaiseEvent UpdateStatus(message, progress)
End Sub
''' <summary>
''' Both options default to False, so a call with no arguments changes nothing. Polygons deletes
''' every layer whose face count, recalculated first, is above zero.
''' </summary>
Public Shared Sub RemoveLayersWithAttributes(Optional Lines As Boolean = False, Optional Polygons As Boolean = False)

    If Lines Then
        At3d_Erase_All_Lines()
    End If
    If Polygons Then
        Dim allLayers As List(Of ILayer) = Services.getLayers()
        For Each currentLayer As ILayer In allLayers
            currentLayer.CalcSizeAndFaceCount()
            If currentLayer.FaceCount > 0 Then
                At3d_DeleteLayer(currentLayer.LayerName(0))
            End If
        Next
    End If
End Sub

''' <summary>
''' Rotates the camera about X first, then makes the object rotation call that takes no arguments,
''' then recentres.
''' </summary>
Public Shared Sub RotateAroundXAxisAndCenter(degrees As Single)
    At3d_RotateCamera(0, degrees, 0, 0)
    At3d_RotateObjectXYZ()
    CenterXYZ0()
End Sub

''' <summary>
''' Tries to allocate width × height × 4 bytes. On OutOfMemoryException it scales both sides by 0.75
''' and retries. Example: 4000 × 4000 needs 64,000,000 bytes, and a failure retries at 3000 × 3000.
''' Any other exception, including an Integer overflow of the product, ends the loop with arrayValue
''' left Nothing.
''' </summary>
Private Shared Sub RetrieveLargestPossbileResolution(ByRef arrayValue As Byte(), ByRef width As Integer, ByRef height As Integer)
    'Get the largest array possible
    Do
        Try
            arrayValue = New Byte((width * height * 4) - 1) {} 'rgba
        Catch ex As OutOfMemoryException
            arrayValue = Nothing
            width = width * 0.75
            height = height * 0.75
        Catch ex As Exception
            Exit Do
        End Try
    Loop While (arrayValue Is Nothing)
End Sub

''' <summary>
''' Returns True at the first pixel whose RGB differs from the background. Alpha is read but never
''' compared.
''' </summary>
Private Shared Function ScanArrayForObject(rgbaArray As Byte(), width As Integer, myBackGround As Color, minX As Integer, maxX As Integer, minY As Integer, maxY As Integer) As Boolean
    Dim X, Y, pixelPos As Integer
    Dim red, green, blue, alpha As Byte
    Dim myPixel As Color
    For Y = minY To maxY
        pixelPos = Y * (width * 4)
        For X = minX To maxX
            red = rgbaArray(pixelPos)
            green = rgbaArray(pixelPos + 1)
            blue = rgbaArray(pixelPos + 2)
            alpha = rgbaArray(pixelPos + 3)
            pixelPos += 4

            myPixel = Color.FromArgb(alpha, red, green, blue)
            If (myPixel.R <> myBackGround.R OrElse myPixel.G <> myBackGround.G OrElse myPixel.B <> myBackGround.B) Then
                Return True
            End If
        Next
    Next
    Return False
End Function

''' <summary>
''' A 100 × 100 light-grey bitmap, returned when the snapshot fails and used as the crop target
''' until a real one is created.
''' </summary>
Private Shared Function FailbackImage() As Bitmap
    Dim bm = New Bitmap(100, 100)
    Using gr As Graphics = Graphics.FromImage(bm)
        gr.Clear(Color.LightGray)
    End Using

    Return bm
End Function

''' <summary>
''' Switches to a top parallel view on a black background and takes a snapshot. The RGBA rows are
''' copied into a 24-bpp bitmap with a vertical flip, and the box around non-background pixels is
''' tracked along the way. The result is that box cropped, with black made transparent.
''' </summary>
Public Shared Function RetrieveCurrentPicture(data As CAt3dData, initialWidthAndHeightPixel As Integer) As Bitmap
    Dim watch = New Stopwatch
    watch.Start()
    Dim myBackGround As Color = Color.Black

    View(TypeLibrary.ViewPosition.top, TypeLibrary.ViewType.parallel, data) 'Otherwise the realityserver server api can not draw the image

    SetBackground(myBackGround)

    Dim width, height As Integer
    width = initialWidthAndHeightPixel
    height = initialWidthAndHeightPixel

    'Retrieve the current OGL image into an array of bytes
    Dim byteArrayOfPic() As Byte = {}
    RetrieveLargestPossbileResolution(byteArrayOfPic, width, height)
    Dim retVal As Integer
    Dim rounds As Integer = 0
    Do
        rounds += 1
        Try
            ' Halves the requested size after each failure, up to ten tries, for example 1024 to
            ' 512 to 256. The buffer keeps its first allocated size, so each smaller request fits.
            ' A thrown call leaves retVal at its earlier value.
            retVal = At3d_Get_OGL_Snapshot(byteArrayOfPic(0), width, height)
        Catch ex As Exception

        End Try
        If retVal < 1 Then
            width = CInt(width / 2)
            height = CInt(height / 2)
        Else
            Exit Do
        End If
    Loop While ((retVal < 1) AndAlso rounds < 10)
    If (retVal < 1) Then
        Return FailbackImage()
    End If

    'Create a bitmap from the pixels
    Dim rowWidth As Integer = (((3 * width) + 3) \ 4) * 4
    Dim bm As New Bitmap(width, height, rowWidth, PixelFormat.Format24bppRgb, Nothing)

    'take booundaries of image, so we can later create a new image
    Dim minX, maxX, minY, maxY, X, Y, pixelPos As Integer
    ' Min starts at the full size and max at 0, so the first object pixel sets all four bounds. If
    ' no pixel differs from the background, the crop size comes out non-positive and the new
    ' Bitmap below throws, so the fallback image stays.
    minX = bm.Width
    maxX = 0
    minY = bm.Height
    maxY = 0

    Dim white As Color = Color.White
    Dim lockedBitmap As LockBitmap = New LockBitmap(bm)
    lockedBitmap.LockBits()

    For Y = 0 To height - 1
        ' Source rows are packed at 4 bytes per pixel without padding: width 512 and Y 2 start at
        ' byte 4096.
        pixelPos = Y * (width * 4)
        For X = 0 To width - 1

            Dim red, green, blue, alpha As Byte
            red = byteArrayOfPic(pixelPos)
            green = byteArrayOfPic(pixelPos + 1)
            blue = byteArrayOfPic(pixelPos + 2)
            alpha = byteArrayOfPic(pixelPos + 3)
            pixelPos += 4

            Dim pixelColor = Color.FromArgb(alpha, red, green, blue)

            'Write only color if no background color
            If (pixelColor.R <> myBackGround.R OrElse pixelColor.G <> myBackGround.G OrElse pixelColor.B <> myBackGround.B) Then

                ' Pure white object pixels are stored as grey 100,100,100; the bounds are still
                ' tracked for them.
                If pixelColor.R = white.R AndAlso pixelColor.G = white.G AndAlso pixelColor.B = white.B Then
                    pixelColor = Color.FromArgb(100, 100, 100)
                End If

                minX = (Math.Min(minX, X))
                maxX = (Math.Max(maxX, X))
                minY = (Math.Min(minY, Y))
                maxY = (Math.Max(maxY, Y))
            End If

            ' Writes source row 0 to the bitmap's bottom row. Background pixels are written too,
            ' and become transparent later.
            lockedBitmap.SetPixel(X, height - 1 - Y, pixelColor)
        Next
    Next
    lockedBitmap.UnlockBits()

    'Now crop the original near of the object
    'Save croppedImage and new rec 
    Dim newRec As New Rectangle(New Point(minX, minY), New Size(maxX - minX + 1, maxY - minY + 1))
    Dim croppedImage = FailbackImage()
    Try
        croppedImage = New Bitmap(newRec.Width, newRec.Height)
    Catch
    End Try

    Using croppedGraphics As Graphics = Graphics.FromImage(croppedImage)
        croppedGraphics.DrawImage(bm,
                                     New Rectangle(0, 0, newRec.Width, newRec.Height),
                                     newRec, GraphicsUnit.Pixel)
        bm.Dispose()
    End Using

    ' Turns the black background transparent, together with any object pixel that is exactly
    ' black.
    croppedImage.MakeTransparent(Color.Black)

    watch.Stop()
    Console.WriteLine("RetrieveCurrentPicture overall ms=" & watch.ElapsedMilliseconds)
    Return croppedImage
End Function

''' <summary>
''' Throws when the data or its inName is missing. Extents are absolute differences, multiplied by
''' 1000 for .wrl, .dae and .obj inputs and by 1 otherwise. Example: an .obj with X from -0.5 to 1.5
''' gives 2 × 1000 = 2000.
''' </summary>
Public Shared Function CurrentSceneBoundsInMm(data As CAt3dData) As XYZ
    If data Is Nothing OrElse data.inName Is Nothing Then Throw New ArgumentNullException("data/data.inName")

    Dim factor As Integer = 1
    Dim result As XYZ
    Dim ext As String = System.IO.Path.GetExtension(data.inName).ToLower()
    If ext = ".wrl" OrElse ext = ".dae" OrElse ext = ".obj" Then
        factor = 1000
    End If

    At3d_GetObjectMinMax(data.objectMinMax.minX)
    result.X = Math.Abs(data.objectMinMax.maxX - data.objectMinMax.minX) * factor
    result.Y = Math.Abs(data.objectMinMax.maxY - data.objectMinMax.minY) * factor
    result.Z = Math.Abs(data.objectMinMax.maxZ - data.objectMinMax.minZ) * factor
    Return result
End Function

Public Shared Event ConversionProgress(percent As Integer)

' @param            inNames     List of String input filenames to be converted
' @param            outNames    List of String output filenames to be converted
' @return           String      Errormessage
' 
' converts a list of files by given filenames. Different than in at3dConvert, meshlab scripts are
' also applied to the specific projects to avoid flaws in the transformation.
' If you pass an ascit file you - like e.g. in at3dConvert - need to check for tracker/flight directory
' as well (which is currently not done by this method).
Public Shared Function ConvertByFileExtension(inNames As List(Of String), outNames As List(Of String)) As String

    If inNames Is Nothing OrElse outNames Is Nothing Then Throw New ArgumentException("innames/outnames is empty")
    If inNames.Count <> outNames.Count Then Throw New ArgumentException("number of innames does not match number of outnames")
    If inNames.Count = 0 Then Return ""

    ' A trimmed name under four characters, such as "a.b", is rejected.
    If inNames(0).Trim.Length < 4 Then Throw New ArgumentException("file type not given")

    ' Only the first pair's extensions decide the mode, and that mode is applied to every file in
    ' the batch.
    Dim inExt As String = System.IO.Path.GetExtension(inNames(0))
    Dim outExt As String = System.IO.Path.GetExtension(outNames(0))
    Dim isVRML As Boolean = inExt.ToLower = ".wrl"
    Dim isOBJ As Boolean = outExt.ToLower = ".obj"
    Dim toVRML As Boolean = outExt.ToLower = ".wrl"
    ' True only for an .obj input paired with a .wrl output.
    Dim toOBJ As Boolean = inExt.ToLower = ".obj" And toVRML
    Dim isVRMLtoOBJ As Boolean = isVRML And isOBJ


    Dim allerror As String = ""

    ' InitAt3D takes this variable ByRef and replaces it with another fresh instance.
    Dim at3dData As New CAt3dData
    InitAt3D(at3dData, System.Reflection.MethodBase.GetCurrentMethod.Name)

    ' Start the DLL without opening a window
    At3d_WriteFlag(120, 1)

    ' Set once for the whole batch, which is why ApplyVrmlToObjTransformationAndSave is called
    ' below with writeFlags False.
    If isOBJ Then
        At3d_WriteFlag(156, 1)
        At3d_WriteFlag(158, 1)
        at3dData.vnormFlag = 1
        At3d_WriteFlag(264, 0)
    End If

    If toOBJ Then
        at3dData.vnormFlag = 1
        at3dData.relocateTexturesFlag = 0
    End If

    Dim fileIndex As Integer
    For Each inFile In inNames
        ' The scene is cleared before every file, and fileLoaded stays 0 until the read returns.
        ' ReadFile returns silently for a missing input, so that file adds nothing to allerror.
        at3dData.fileLoaded = 0
        At3d_Clear()

        Try
            ReadFile(inNames(fileIndex), at3dData, True, 1, False)
        Catch ex As Exception
            allerror &= inNames(fileIndex) & ": " & ex.ToString() & vbNewLine
            ' fileIndex advances on both paths, so inNames(fileIndex) and outNames(fileIndex) stay on
            ' the same pair as inFile.
            fileIndex += 1
            Continue For
        End Try
        at3dData.fileLoaded = 1

        ' isVRMLtoOBJ and toOBJ each add a rotation before saving; every other pairing is saved as
        ' read.
        If isVRMLtoOBJ Then
            allerror &= ApplyVrmlToObjTransformationAndSave(at3dData, outNames(fileIndex), False)
        ElseIf toOBJ Then
            allerror &= ApplObjToVrmlTransformationAndSave(at3dData, outNames(fileIndex))
        Else
            Try
                SaveFile(outNames(fileIndex), at3dData)
            Catch ex As Exception
                Logger.Instance.Write(ex.ToString())
                allerror &= outNames(fileIndex) & ": " & ex.ToString() & vbNewLine
            End Try
        End If
        ' Reported before fileIndex advances, so four files give 0, 25, 50 and 75.
        RaiseEvent ConversionProgress(CInt(fileIndex / inNames.Count * 100))
        fileIndex += 1
    Next

    ' Turns off the flag set before the loop, then stops the DLL; the stop result is not checked.
    At3d_WriteFlag(120, 0)
    DeInitAt3D(at3dData, System.Reflection.MethodBase.GetCurrentMethod.Name)

    Return allerror
End Function

''' <summary>
''' Rotates the scene +90° about X and saves it; the rotation stays in the scene afterwards. Only if
''' the file was written are its faces repaired and alpha maps added. Exceptions from the save are
''' returned as text rather than thrown.
''' </summary>
Public Shared Function ApplyVrmlToObjTransformationAndSave(data As CAt3dData, savePath As String, Optional writeFlags As Boolean = True) As String
    'set vnorm flag (yet to test)
    If writeFlags Then
        At3d_WriteFlag(156, 1) 'turn material on export obj on
        At3d_WriteFlag(158, 1) 'sets all vertex colors to 100%
        data.vnormFlag = 1 'make smooth vertex normals on / off
    End If
    Dim allerror As String = ""

    At3d_WriteFlag(181, 1) 'Has to be turned on, so that it does not rotate 180 degree around x behind!
    At3d_RotateObjectX_90Plus()
    Try
        SaveFile(savePath, data)
    Catch ex As Exception
        allerror = savePath & ": " & ex.ToString() & vbNewLine
    End Try

    If IO.File.Exists(savePath) Then
        FixInvalidLineFaces(savePath)
        GenerateObjAlphaMap(savePath)
    End If

    Return allerror
End Function

''' <summary>
''' Applies the opposite rotation (-90° about X) and saves, with no file post-processing.
''' </summary>
Public Shared Function ApplObjToVrmlTransformationAndSave(data As CAt3dData, savePath As String) As String
    Dim allerror As String = ""

    At3d_WriteFlag(181, 1) 'Has to be turned on, so that it does not rotate 180 degree around x behind!
    At3d_RotateObjectX_90Minus()
    Try
        SaveFile(savePath, data)
    Catch ex As Exception
        allerror = savePath & ": " & ex.ToString() & vbNewLine
    End Try

    Return allerror
End Function

''' <summary>
''' Reads the .mtl file with the same base name. Each map_Kd line whose .gif or .png texture exists
''' next to the .mtl gets a grey alpha image and a map_d line after it. Returns without writing when
''' no alpha image was made.
''' </summary>
Private Shared Sub GenerateObjAlphaMap(objFilePath As String)

    If Not IO.File.Exists(objFilePath) Then Return

    Dim mtlFilePath As String = IO.Path.ChangeExtension(objFilePath, ".mtl")
    If Not IO.File.Exists(mtlFilePath) Then Return

    Dim mtlFile As String = Valvato.Core.IO.File.ReadTextFile(mtlFilePath, Nothing)


    Dim mtlLines As String() = mtlFile.Split(vbCrLf)

    Dim alphaMaps As New Dictionary(Of String, Tuple(Of String, String))
    For Each line As String In mtlLines
        'remove newlines
        line = line.Replace(vbLf, "")
        ' Lines shorter than "map_Kd " (7 characters) after trimming are skipped. The prefix must
        ' match case-sensitively from column 0, with exactly one space.
        If line.Trim.Length < "map_Kd ".Length Then
            Continue For
        End If
        If line.Substring(0, "map_Kd ".Length) <> "map_Kd " Then
            Continue For
        End If
        'remove map_Kd
        Dim texName As String = line.Substring("map_Kd ".Length)

        Dim texFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(mtlFilePath), texName)

        If Not IO.File.Exists(texFile) Then
            Continue For
        End If

        Dim ext As String = IO.Path.GetExtension(texFile).ToLower()

        If ext <> ".gif" AndAlso ext <> ".png" Then
            Continue For
        End If
        Dim texAlphaFile As String = DetectAlphaAndCreateMapD(texFile)

        ' Each texture name is handled once. The alpha file keeps the texture's relative folder,
        ' so "tex/leaf.png" maps to "tex\leaf-alpha.png" with Windows separators.
        If Not String.IsNullOrWhiteSpace(texAlphaFile) AndAlso Not alphaMaps.ContainsKey(texName) Then
            alphaMaps.Add(texName, Tuple.Create(texName, IO.Path.Combine(IO.Path.GetDirectoryName(texName), IO.Path.GetFileName(texAlphaFile))))
        End If
    Next

    If alphaMaps.Values.Count = 0 Then
        Return
    End If

    For Each alphaMap In alphaMaps.Values
        'assuming there is only one map_Kd statement in the file
        mtlFile = mtlFile.Replace(alphaMap.Item1, alphaMap.Item1 & vbCrLf & "map_d " & alphaMap.Item2)
    Next


    Valvato.Core.IO.File.WriteTextFile(mtlFilePath, mtlFile, Nothing)
End Sub

''' <summary>
''' Rewrites an OBJ file line by line into a temporary "_fix.obj" and drops empty lines. A face with
''' exactly four corners, where the first two match and the last two match, becomes a line: "f 3/1
''' 3/1 7/2 7/2" turns into "l 3/1 7/2". The temporary file then replaces the original, and copy or
''' delete failures are ignored.
''' </summary>
Private Shared Sub FixInvalidLineFaces(inputFile As String)
    Dim fi = New System.IO.FileInfo(inputFile)
    ' An empty file is left untouched, with no temporary file created.
    If fi.Length = 0 Then
        Return
    End If

    Dim outputFile As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(inputFile), System.IO.Path.GetFileNameWithoutExtension(inputFile) & "_fix.obj")

    Using writer As New System.IO.StreamWriter(outputFile)
        Using reader As New System.IO.StreamReader(inputFile)

            While Not reader.EndOfStream
                Dim line As String = reader.ReadLine()
                If String.IsNullOrEmpty(line) Then
                    Continue While
                End If

                If line.StartsWith("f ") Then
                    Dim lineStripped As String = line.Substring(2)
                    ' Splits on single spaces, so a double or trailing space changes the corner
                    ' count and leaves the face unchanged.
                    Dim corners As String() = lineStripped.Split(" "c)
                    If corners.Length = 4 Then
                        If corners(0) = corners(1) AndAlso corners(2) = corners(3) Then
                            line = "l " & corners(0) & " " & corners(2)
                        End If
                    End If
                End If
                ' Every line is written ending in vbNewLine, whatever endings the input used.
                writer.Write(line & vbNewLine)
            End While
        End Using
    End Using
    Try
        System.IO.File.Copy(outputFile, inputFile, True)
    Catch ex As Exception

    End Try
    Try
        System.IO.File.Delete(outputFile)
    Catch ex As Exception

    End Try
End Sub

''' <summary>
''' Builds an opaque grey image whose level equals each source pixel's alpha, so alpha 128 becomes
''' 128,128,128. It is saved as "name-alpha" with the same extension only when some pixel has alpha
''' below 255. Returns that path if the file exists afterwards; a fully opaque texture or a load
''' failure gives "".
''' </summary>
Private Shared Function DetectAlphaAndCreateMapD(texturePath As String) As String
    Dim my_bitmap As System.Drawing.Bitmap
    Try
        my_bitmap = New System.Drawing.Bitmap(texturePath)
    Catch ex As Exception
        Return ""
    End Try
    Dim my_bitmap_original As New Bitmap(my_bitmap)
    Dim my_bitmap_returned = New Bitmap(my_bitmap.Width, my_bitmap.Height)
    Dim my_bitmap_white = New Bitmap(my_bitmap_returned)
    Dim needToCreateAlpha As Boolean

    For i As Integer = 0 To my_bitmap_original.Width - 1
        For j As Integer = 0 To my_bitmap_original.Height - 1
            Dim pixel As Color = my_bitmap_original.GetPixel(i, j)

            If pixel.A < 255 Then needToCreateAlpha = True
            my_bitmap_returned.SetPixel(i, j, Color.FromArgb(255, pixel.A, pixel.A, pixel.A))
        Next
    Next
    my_bitmap.Dispose()
    Dim resultPath As String = ""
    If needToCreateAlpha Then
        resultPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(texturePath), System.IO.Path.GetFileNameWithoutExtension(texturePath) & "-alpha" & IO.Path.GetExtension(texturePath))
        Try
            my_bitmap_returned.Save(resultPath)
        Catch
        End Try
    End If
    my_bitmap_returned.Dispose()
    If IO.File.Exists(resultPath) Then
        Return resultPath
    End If

    Return ""
End Function

''' <summary>
''' Copies the pixels of a bitmap into Pixels between LockBits and UnlockBits. UnlockBits writes
''' them back and must follow every LockBits. Pixels holds Stride*Height bytes, each row padded to a
''' multiple of four, so 10x10 at 24 bpp is 320 bytes.
''' </summary>
Public Class LockBitmap
    Private source As Bitmap = Nothing
    ''' <summary>
    ''' Points at the locked bitmap memory. It is valid only between LockBits and UnlockBits, which
    ''' copy Pixels to and from it.
    ''' </summary>
    Private Iptr As IntPtr = IntPtr.Zero
    Private bitmapData As BitmapData = Nothing
    Private m_Pixels As Byte()
    Private m_Depth As Integer
    Private m_Width As Integer
    Private m_Height As Integer

    ''' <summary>
    ''' UnlockBits copies Pixels.Length bytes back, so a replacement array must keep the locked
    ''' size.
    ''' </summary>
    Public Property Pixels() As Byte()
        Get
            Return m_Pixels
        End Get
        Set(value As Byte())
            m_Pixels = value
        End Set
    End Property

    Public Property Depth() As Integer
        Get
            Return m_Depth
        End Get
        Private Set(value As Integer)
            m_Depth = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return m_Width
        End Get
        Private Set(value As Integer)
            m_Width = value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return m_Height
        End Get
        Private Set(value As Integer)
            m_Height = value
        End Set
    End Property

    Public Sub New(source As Bitmap)
        Me.source = source
    End Sub

    ''' <summary>
    ''' Rejects depths other than 8, 24 and 32. It then locks the whole image in its own pixel
    ''' format and copies Stride × Height bytes into Pixels.
    ''' </summary>
    Public Sub LockBits()
        Try
            Width = source.Width
            Height = source.Height
            Dim rect As New Rectangle(0, 0, Width, Height)
            Depth = Image.GetPixelFormatSize(source.PixelFormat)
            If Depth <> 8 AndAlso Depth <> 24 AndAlso Depth <> 32 Then
                Throw New ArgumentException("Only 8, 24 and 32 bpp images are supported.")
            End If
            bitmapData = source.LockBits(rect, ImageLockMode.ReadWrite, source.PixelFormat)
            Pixels = New Byte(bitmapData.Stride * Height - 1) {}
            Iptr = bitmapData.Scan0
            Marshal.Copy(Iptr, Pixels, 0, Pixels.Length)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies the edited bytes back before unlocking; edits made after this call do not reach the
    ''' bitmap.
    ''' </summary>
    Public Sub UnlockBits()
        Try
            Marshal.Copy(Pixels, 0, Iptr, Pixels.Length)
            source.UnlockBits(bitmapData)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The byte offset is y × Stride + x × bytes per pixel; at 24 bpp with stride 32, pixel (2, 1)
    ''' starts at 32 + 6 = 38. Bytes are stored B, G, R, then A for 32 bpp. An offset too close to
    ''' the end throws.
    ''' </summary>
    Public Function GetPixel(x As Integer, y As Integer) As Color
        Dim clr As Color = Color.Empty
        Dim cCount As Integer = Depth \ 8
        Dim i As Integer = (y * bitmapData.Stride) + (x * cCount)
        If i > Pixels.Length - cCount Then
            Throw New IndexOutOfRangeException()
        End If
        If Depth = 32 Then
            Dim b As Byte = Pixels(i)
            Dim g As Byte = Pixels(i + 1)
            Dim r As Byte = Pixels(i + 2)
            Dim a As Byte = Pixels(i + 3)
            clr = Color.FromArgb(a, r, g, b)
        End If
        If Depth = 24 Then
            Dim b As Byte = Pixels(i)
            Dim g As Byte = Pixels(i + 1)
            Dim r As Byte = Pixels(i + 2)
            clr = Color.FromArgb(r, g, b)
        End If
        If Depth = 8 Then
            Dim c As Byte = Pixels(i)
            clr = Color.FromArgb(c, c, c)
        End If
        Return clr
    End Function

    ''' <summary>
    ''' Uses the same offset as GetPixel but without a bounds check. At 8 bpp only the blue channel
    ''' is stored, and at 24 bpp alpha is dropped.
    ''' </summary>
    Public Sub SetPixel(x As Integer, y As Integer, color As Color)
        Dim cCount As Integer = Depth \ 8
        Dim i As Integer = (y * bitmapData.Stride) + (x * cCount)
        If Depth = 32 Then
            Pixels(i) = color.B
            Pixels(i + 1) = color.G
            Pixels(i + 2) = color.R
            Pixels(i + 3) = color.A
        End If
        If Depth = 24 Then
            Pixels(i) = color.B
            Pixels(i + 1) = color.G
            Pixels(i + 2) = color.R
        End If
        If Depth = 8 Then
            Pixels(i) = color.B
        End If
    End Sub
End Class

End Class
