' Prepares an Eyeshot model for DWG export and converts the converter's side files. SaveDwg first
' adds a layer for each layer name used by the valid layout objects and copies the given layer
' settings onto the model. It then hides the safety layer and removes layers that nothing uses,
' and only after that writes the file. CheckSync checks that entities and layout objects match in
' both directions by guid. ConvertToNewViewData rewrites the saved views with converted cameras,
' and the utility members share one in-memory log buffer, _content, which is written to disk on
' request.
Imports System.Runtime.Serialization
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities

Imports Valvato.Core
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports CameraConfiguration = Valvato.Vistable.TypeLibrary.CameraConfiguration
Imports View = Valvato.Vistable.TypeLibrary.IView


Partial Public Class Converter

    Private Sub SaveDwg(vpl As Model, dwg As String, layers As List(Of ILayer), layersRenamedByVisioExport As List(Of String), layoutObjects As ILayoutObjectCollection, outputdir As String)

        ' add layers which do not yet exist in the cad model
        For Each l In ValidLayoutObjects.Values.GroupBy(Function(lo) lo.Layer.Name)
            AddAndReturnESLayer(vpl, l.Key)
        Next

        TransferLayerProperties(vpl, layers)

        ' This runs after TransferLayerProperties, so the purple colour and hidden state win over
        ' anything the transfer set for this layer.
        If vpl.Layers.Contains("valvato_vistable_safety") Then
            vpl.Layers("valvato_vistable_safety").Color = Drawing.Color.Purple
            vpl.Layers("valvato_vistable_safety").Visible = False
        End If

        ' cleanup layers
        Dim reserverdNames As New List(Of String)(
            {"Kamera", "Geloescht", "Netzbelastung", "Markup", "Materialfluss", "Bemaßung", "Netz", "xxx_tmp", "Sichtbare Kanten",
             "x_FloorSpaceFootPrint", "Objekte", "Beschriftung", "Sicherheitsabstand (SA)", "Sicherheitsabstand (AP)",
             "Sichtbare Kanten"})
        reserverdNames.AddRange(layersRenamedByVisioExport)
        Dim layerNamesToKeep As New List(Of String)
        For Each l As ILayer In layers
            layerNamesToKeep.Add(l.Name)
        Next
        ' Layers named in the given layer list survive cleanup even when no entity uses them.
        CleanUpLayers(vpl, reserverdNames, layerNamesToKeep)

        ' Writing comes after cleanup, so deleted layers do not reach the output file.
        WriteAutodeskHelper(vpl, dwg, layoutObjects, outputdir)

        Try
            ' The output is opened in its associated application only under a debugger, and a
            ' failure to open it never stops the save.
            If Debugger.IsAttached Then Process.Start(dwg)
        Catch ex As Exception
            ' ignore
        End Try

    End Sub

    ''' <summary>
    ''' Returns False at the first mismatch and puts a message in fail; fail is left untouched when
    ''' the result is True. Entities are checked first, then layout objects, so an orphan entity is
    ''' reported before a layout object that has no entity.
    ''' </summary>
    Private Function CheckSync(entities() As Entity, layoutObjects As ILayoutObjectCollection, ByRef fail As String) As Boolean

        ' check all visible layoutobjects have entities and that all entities have layoutobjects
        For Each e As Entity In entities

            ' The type is compared for exact equality, so a subclass of BlockReference or
            ' LinearDim falls to Case Else and counts as unsupported.
            Select Case e.[GetType]
                Case GetType(BlockReference)
                    Dim b As BlockReference = CType(e, BlockReference)

                    Dim found As Boolean = False
                    If b.Attributes.ContainsKey(VTT_GUID) Then
                        Dim parsedGuid As Guid
                        ' A VTT_GUID attribute whose text is not a guid leaves found False, and
                        ' the entity is reported as having no layout object.
                        If Guid.TryParse(b.Attributes.Item(VTT_GUID).Value, parsedGuid) Then
                            If (Not layoutObjects.Any(Function(x) x.Guid = parsedGuid)) Then
                                fail = ("layout object not found: " & parsedGuid.ToString())
                                Return False
                            End If
                            found = True
                        End If
                    End If

                    If (Not found) Then
                        fail = "layout object not found, entity=" & e.ToString
                        Return False
                    End If

                Case GetType(LinearDim)

                    Dim found As Boolean = False
                    If e.AutodeskProperties.XData IsNot Nothing Then
                        ' The guid is read from the XData entry straight after the 1001
                        ' application-name entry whose value is VTT_GUID.
                        Dim index = e.AutodeskProperties.XData.IndexOf(New KeyValuePair(Of Short, Object)(1001, VTT_GUID)) + 1
                        Dim kvp = e.AutodeskProperties.XData.Item(index)

                        Dim parsedGuid As Guid
                        If Guid.TryParse(CStr(kvp.Value), parsedGuid) Then
                            If (Not layoutObjects.Any(Function(x) x.Guid = parsedGuid)) Then
                                fail = "layout object not found: " & parsedGuid.ToString()
                                Return False
                            End If
                            found = True
                        End If
                    End If

                    If found = False Then
                        fail = "layout object not found, entity=" & e.ToString
                        Return False
                    End If

                Case Else
                    fail = "unsupported entity: " & e.[GetType].ToString
                    Return False

            End Select

        Next

        For Each lo As ILayoutObject In layoutObjects
            ' Select Case True takes the first TypeOf that matches; DXF objects, images and
            ' network objects need no entity, so their cases are empty.
            Select Case True
                Case TypeOf lo Is IDxfObject
                Case TypeOf lo Is IImage
                Case TypeOf lo Is INetworkObject
                Case TypeOf lo Is IMeasurement
                    ' A measurement only counts as matched when a dimension's XData holds a
                    ' 1000 entry whose value is this object's guid, as DrawDimensionings writes it.
                    If (Not entities.OfType(Of LinearDim)().Any(Function(x) x.AutodeskProperties.XData.Contains(New KeyValuePair(Of Short, Object)(1000, lo.Guid.ToString)))) Then
                        fail = "entity not found for: " & lo.Guid.ToString()
                        Return False
                    End If
                Case Else
                    ' Other layout objects need a block reference whose VTT_GUID attribute text
                    ' equals the guid string in its default lowercase hyphenated form.
                    If (Not entities.OfType(Of BlockReference)().Any(Function(x) x.Attributes.ContainsKey(VTT_GUID) AndAlso x.Attributes.Item(VTT_GUID).Value = lo.Guid.ToString())) Then
                        fail = "entity not found for: " & lo.Guid.ToString()
                        Return False
                    End If
            End Select
        Next

        Return True

    End Function

    ''' <summary>
    ''' Deletion is decided only by the three fixed names, the names used in blocks or entities, and
    ''' namesToKeep; the names list is only written to the log.
    ''' </summary>
    Private Sub CleanUpLayers(vpl As Model, names As List(Of String), namesToKeep As List(Of String))

        Dim usedNames As List(Of String) = UsedLayerNames(vpl)

        names.ForEach(Sub(name) Log("layername: " & name))

        ' Layers are collected first and removed afterwards, because removing inside the loop
        ' would change the collection being enumerated.
        Dim unusedLayers As New List(Of Layer)
        For Each existingLayer As Layer In vpl.Layers
            Select Case existingLayer.Name
                Case "0", "Default", "valvato_vistable_safety"
                Case Else
                    If usedNames.Contains(existingLayer.Name) Then Continue For
                    If namesToKeep.Contains(existingLayer.Name) Then Continue For
                    unusedLayers.Add(existingLayer)
            End Select
        Next

        For Each unusedLayer In unusedLayers
            Log("Deleting layer: " & unusedLayer.Name)
            vpl.Layers.Remove(unusedLayer)
        Next
    End Sub

    ''' <summary>
    ''' Collects the distinct layer names used by block definitions and model entities, in order of
    ''' first appearance; a block counts even when nothing references it.
    ''' </summary>
    Private Function UsedLayerNames(vpl As Model) As List(Of String)
        Dim result As New List(Of String)

        'get all layers used by blocks
        For Each block In vpl.Blocks
            For Each entGroup In block.Entities.GroupBy(Function(ent) ent.LayerName)
                If Not result.Contains(entGroup.Key) Then
                    result.Add(entGroup.Key)
                End If
            Next
        Next

        'get all layers from entities
        For Each entGroup In vpl.Entities.GroupBy(Function(ent) ent.LayerName)
            If Not result.Contains(entGroup.Key) Then
                result.Add(entGroup.Key)
            End If
        Next

        Return result
    End Function

    Private ReadOnly Property ViewDataFile As String
        Get
            Return "ViewDataService.xml"
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the file is missing or cannot be deserialized; the error is written to
    ''' the log.
    ''' </summary>
    Public Function GetLegacyViewData(outputdir As String) As ViewDataService
        Dim fileName As String = System.IO.Path.Combine(outputdir, ViewDataFile)
        If Not System.IO.File.Exists(fileName) Then Return Nothing
        Using fs As System.IO.FileStream = System.IO.File.OpenRead(fileName)
            Using sr As New System.IO.StreamReader(fs)
                ' These arguments keep extension data and set preserveObjectReferences to True, so
                ' the reader accepts XML that uses shared object ids.
                Dim dcs As New DataContractSerializer(GetType(ViewDataService),
                                                      Nothing, Integer.MaxValue, False, True, Nothing)

                Dim xmlreader As Xml.XmlReader = Xml.XmlReader.Create(sr)

                Dim vds As ViewDataService = Nothing
                Try
                    vds = DirectCast(dcs.ReadObject(xmlreader, True), ViewDataService)
                Catch ex As Exception
                    Log(ex.ToString)
                    Return Nothing
                End Try
                Return vds
            End Using
        End Using

    End Function

    Public Sub ConvertToNewViewData(outputdir As String)

        Dim data As ViewDataService = GetLegacyViewData(outputdir)
        ' The file is rewritten, with an empty ViewDataService when there is no legacy file. A
        ' legacy file that cannot be read is kept as it is, so its saved views are not lost.
        If data Is Nothing AndAlso System.IO.File.Exists(System.IO.Path.Combine(outputdir, ViewDataFile)) Then Return
        Dim newData As New ViewDataService()

        If data IsNot Nothing Then
            newData.LastView = data.LastView
            ' The legacy view objects are reused, so ConvertCamera changes them in place.
            newData.Views = data.Views
        End If

        If Not newData.Views Is Nothing Then
            For Each currentView As View In newData.Views
                ConvertCamera(currentView.CameraConfiguration)
            Next

        End If

        If Not newData.LastView Is Nothing Then
            ConvertCamera(newData.LastView.CameraConfiguration)
        End If

        ' The serializer is built with default settings, unlike the reader in GetLegacyViewData.
        Dim dcs As New System.Runtime.Serialization.DataContractSerializer(GetType(ViewDataService))
        Dim fileName As String = System.IO.Path.Combine(outputdir, ViewDataFile)
        Dim xws As New Xml.XmlWriterSettings
        xws.Indent = True

        ' XmlWriter.Create replaces any existing file at this path.
        Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(fileName, xws)
            Try
                dcs.WriteObject(writer, newData)
            Catch ex As Exception
                Log(ex.ToString)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Each call flips the pitch sign and mirrors the rotation, e.g. 30 becomes 150 and 270 becomes
    ''' -90 and then 270. A second call restores the original values, so each legacy file must be
    ''' converted only once.
    ''' </summary>
    Private Sub ConvertCamera(ByRef config As CameraConfiguration)
        config.Pitch = config.Pitch * -1
        config.Rotation = 180 - config.Rotation
        If (config.Rotation < 0) Then config.Rotation = config.Rotation + 360
    End Sub


    ''' <summary>
    ''' Plain holder for one shape's id, position, font size, size and angle, all set through the
    ''' constructor.
    ''' </summary>
    Public Class ShapeProperties

        Public Sub New(id As Short, pinx As Double, piny As Double, fontsize As Double, width As Double, height As Double, angle As Double)
            Me.Id = id
            Me.PinX = pinx
            Me.PinY = piny
            Me.FontSize = fontsize
            Me.Width = width
            Me.Height = height
            Me.Angle = angle
        End Sub

        Public Property Id As Short
        Public Property PinX As Double
        Public Property PinY As Double
        Public Property FontSize As Double
        Public Property Width As Double
        Public Property Height As Double
        Public Property Angle As Double
    End Class

    ''' <summary>
    ''' IsReference makes a shared instance serialize once with an id, and the fixed name and
    ''' namespace set the element names the XML must use.
    ''' </summary>
    <DataContract(IsReference:=True, Name:="FloorspaceFootprintData", [Namespace]:="http://schemas.valvato.de/vistable/typeLibrary")>
    Public Class FloorspaceFootprintData
        <DataMember(Name:="ReferenceAreas")>
        Public Property ReferenceAreas As List(Of ReferenceArea)
    End Class

    Private Class LEDataProvider
        Inherits Valvato.Vistable.UI.Wpf.LayoutExplorer.BasicLayoutExplorerDataProvider

        ''' <summary>
        ''' Each provider gets its own new EventAggregator, so its events are not shared with other
        ''' aggregators.
        ''' </summary>
        Public Sub New()
            MyBase.New(New Prism.Events.EventAggregator())
        End Sub
    End Class

    Partial Private Class LegacyXmlReader
        Inherits Xml.XmlReader

        ''' <summary>
        ''' Wrapped reader that the overrides below pass their values through from unchanged.
        ''' </summary>
        Private inner As Xml.XmlReader

        Public Sub New(inner As Xml.XmlReader)
            Me.inner = inner
        End Sub

        Public Overrides ReadOnly Property AttributeCount As Integer
            Get
                Return inner.AttributeCount
            End Get
        End Property

        Public Overrides ReadOnly Property BaseURI As String
            Get
                Return inner.BaseURI
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return inner.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property EOF As Boolean
            Get
                Return inner.EOF
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmptyElement As Boolean
            Get
                Return inner.IsEmptyElement
            End Get
        End Property
    End Class

#Region "utility"


    ''' <summary>
    ''' Appends a timestamped line to _content; nothing reaches disk until WritePartialLog or
    ''' WriteAndShowLog runs.
    ''' </summary>
    Public Sub Log(value As String)
        _content &= DateTime.Now.ToString & ": " & value & vbCrLf
    End Sub

    Private ReadOnly Property LoggingPath As String
        Get
            ' Each read builds a new name from a random five-character guid prefix, so two reads
            ' give two different files.
            Return System.IO.Path.Combine(PublicSettingsProperty.Settings.LoggingPath, "vtlconverter_" & Guid.NewGuid().ToString().Substring(0, 5) & ".log")
        End Get
    End Property

    Public Sub WritePartialLog(outputDir As String)
        Try
            ' The partial log keeps a fixed name in the output folder, so each call overwrites the
            ' previous one.
            Valvato.Core.IO.File.WriteTextFile(System.IO.Path.Combine(outputDir, "vtlconverter-partial.log"), _content)
        Catch ex As Exception
            ' ignore
        End Try
    End Sub

    Public Sub WriteAndShowLog(ignoreVersion As Boolean)
        ' The path is read once, so the file written and the file opened in Notepad are the same.
        Dim p = LoggingPath
        Try
            Valvato.Core.IO.File.WriteTextFile(p, _content)
        Catch ex As Exception
            ' ignore
        End Try

        ' Notepad opens when a debugger is attached, or when ignoreVersion is False and the exit
        ' code is neither 0 nor 2, e.g. ignoreVersion False with exit code 1.
        If ignoreVersion = False OrElse Debugger.IsAttached Then
            If (System.Environment.ExitCode = 0 OrElse System.Environment.ExitCode = 2) AndAlso Not Debugger.IsAttached Then
                ' dont show log
            Else
                Try
                    Process.Start("notepad.exe", p)
                Catch ex As Exception
                    ' ignore
                End Try
            End If
        End If
    End Sub

    Public Sub ReportProgress(value As Integer)
        If Debugger.IsAttached Then
            ' Values outside 0 to 100 stop the debugger but are still printed below.
            If value < 0 Then Debugger.Break()
            If value > 100 Then Debugger.Break()
        End If

        ' Only changes are printed, so reporting 40 twice in a row writes one line.
        If value <> _lastValue Then
            _lastValue = value
            Console.WriteLine(value)
        End If

    End Sub

    Friend Function HexToColor(value As String) As Drawing.Color
        Try
            ' The hex text is read as AARRGGBB, and eight digits can come out negative, e.g.
            ' FFFF0000 gives -65536 and then opaque red. Six digits such as FF0000 leave alpha at
            ' 0, and text that cannot be parsed gives white.
            Dim color As Integer = Convert.ToInt32(value.Replace("#", ""), 16)
            Return Drawing.Color.FromArgb(color)
        Catch ex As Exception
            Return Drawing.Color.White
        End Try
    End Function

    Private Function Win32ToHex(color As Long) As String
        Try
            ' FromWin32 reads the value as 0x00BBGGRR, so 255 gives opaque red and is returned as
            ' #FFFF0000, a form HexToColor reads back. A value too large for CInt ends up in the
            ' catch and returns opaque white.
            Dim result As Drawing.Color = Drawing.ColorTranslator.FromWin32(CInt(color))
            Return String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", result.A, result.R, result.G, result.B)
        Catch ex As Exception
            Return "#FFFFFFFF"
        End Try

    End Function

#End Region

End Class
