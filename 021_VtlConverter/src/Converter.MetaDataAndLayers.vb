' Converts a legacy Visio-based layout into the newer file set in an output directory and tidies
' the in-memory layout objects along the way. DXF and image assets are handed to CreateMaster, and
' the floorspace footprint, Layout Explorer hierarchy and metadata are each written as indented
' DataContract XML. The hierarchy and metadata writers first read the legacy file of the same name
' and then overwrite it, so that read happens inside each method before its write. FfpPolygonList
' and ValidLayoutObjects are shared state that callers fill before or during conversion. Layer
' names are sanitized and mirrored into an Eyeshot model, and RemoveNullValues replaces missing or
' placeholder property values with defaults.
Imports System.IO
Imports System.Xml
Imports Valvato.Core
Imports Valvato.Properties
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.Touch.BasicObject
Imports Valvato.Vistable.TypeLibrary.LayoutDocument
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.Touch.UserCell
Imports Valvato.Vistable.visTABLEtouch.Infrastructure
Imports devDept.Eyeshot
Imports devDept.Graphics
Imports System.Linq
Imports Microsoft.Office.Interop
Imports Valvato.Vistable.Touch.UserCell.Wall
Imports Valvato.Vistable.Touch.BasicObject.DxfObject
Imports System.Drawing
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports Valvato.Vistable.UI.Wpf.LayoutExplorer

Partial Public Class Converter

#Region "CP"

    ''' <summary>
    ''' Requires vlo to implement IDxfObject, or the CType casts throw; the DXF is copied before the
    ''' object's file list is cleared, so a failed lookup or copy leaves the object as it was.
    ''' </summary>
    Private Sub RelocateDxfAssets(vlo As ILayoutObject, page As Visio.Page, tmpDir As String)

        If CType(vlo, IDxfObject).IsConversionBusy Then
            Return
        End If

        Dim files As New List(Of String)
        Dim shp = ShapeFromLo(vlo, page, True)
        ' Visio's Shapes collection is 1-based, so this guard ensures Shapes(2), the second
        ' sub-shape that holds the DXF reference, exists.
        If shp Is Nothing OrElse shp.Shapes.Count < 2 Then
            Return
        End If

        ' A missing path or a file that no longer exists ends the method without touching the
        ' object.
        Dim dxfFilePath As String = ReadVrmlFromShapeService.Deserialize(shp.Shapes(2))
        If dxfFilePath Is Nothing Then
            Return
        End If
        If Not File.Exists(dxfFilePath) Then
            Return
        End If

        ' ensure temp dir
        Dim dxfTmpDir As String = Path.Combine(Path.GetTempPath(), vlo.Guid.ToString(), Path.GetFileName(dxfFilePath))
        Directory.CreateDirectory(Path.GetDirectoryName(dxfTmpDir))

        ' copy dxf file -> override existing (can it exist in temp dir)
        Try
            ' A copy failure is only logged; the File.Exists check below then decides, so a copy
            ' left in the guid folder by an earlier run is still used.
            File.Copy(dxfFilePath, dxfTmpDir, True)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
        If File.Exists(dxfTmpDir) Then
            files.Add(dxfTmpDir)
        End If

        If files.Count = 0 Then
            Return
        End If

        ' The object's own list is cleared only once a replacement file exists, and CreateMaster
        ' receives the temp copy together with tmpDir.
        CType(vlo, IDxfObject).Files.Clear()
        CreateMaster(vlo, files, tmpDir)

    End Sub

    ''' <summary>
    ''' Unlike the DXF path, the image is passed to CreateMaster from where the legacy proxy points,
    ''' without a temp copy; vlo must implement IImage and its Proxy ILegacyVisioProxy.
    ''' </summary>
    Private Sub RelocateImageAssets(vlo As ILayoutObject, page As Visio.Page, tmpDir As String)

        Dim files As New List(Of String)

        Dim imgFilePath As String = CType(vlo.Proxy, ILegacyVisioProxy).ImagePath
        ' File.Exists returns False for a Nothing or empty path, so an object without an image
        ' path simply returns.
        If File.Exists(imgFilePath) Then
            files.Add(imgFilePath)
        End If


        If files.Count = 0 Then
            Return
        End If

        CType(vlo, IImage).Files.Clear()
        CreateMaster(vlo, files, tmpDir)


    End Sub

#End Region

#Region "LE Conversion"

#Region "Userfriendly XML"

    ''' <summary>
    ''' Callers fill this before ConvertToNewFfpData, where each polygon becomes one ReferenceArea
    ''' in the written file.
    ''' </summary>
    Public Property FfpPolygonList As New List(Of IPolygon)

    Private ReadOnly Property FfpFile As String
        Get
            Return "FloorspaceFootprint.xml"
        End Get

    End Property


    ''' <summary>
    ''' Overwrites FloorspaceFootprint.xml in outputdir with the current FfpPolygonList contents.
    ''' </summary>
    Public Sub ConvertToNewFfpData(outputdir As String)
        Dim ser As New Runtime.Serialization.DataContractSerializer(GetType(FloorspaceFootprintData))

        Dim refAreas = New List(Of ReferenceArea)
        ' An empty list writes a file with no reference areas.
        For Each p In FfpPolygonList
            Dim ra = New ReferenceArea(p)
            refAreas.Add(ra)
        Next


        Dim ffpData = New FloorspaceFootprintData With {.ReferenceAreas = refAreas}

        Dim outputFile As String = Path.Combine(outputdir, FfpFile)

        Dim xs As New Xml.XmlWriterSettings
        xs.Indent = True
        ' XmlWriter.Create sits outside the Try, so a missing directory or locked file throws to
        ' the caller; only serialization errors are logged and swallowed.
        Using w As Xml.XmlWriter = Xml.XmlWriter.Create(outputFile, xs)
            Try
                ser.WriteObject(w, ffpData)
            Catch ex As Exception
                Log(ex.ToString)
            End Try
        End Using
    End Sub

    Private ReadOnly Property DataFile As String
        Get
            Return "LayoutExplorerData.xml"
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when LayoutExplorerData.xml is absent; otherwise the whole file is read into
    ''' a string for LEDataProvider, and parse errors are not caught here.
    ''' </summary>
    Public Function GetLegacyLEData(outputdir As String) As TreeViewModel
        Dim dataFilePath As String = Path.Combine(outputdir, DataFile)
        If Not File.Exists(dataFilePath) Then
            Return Nothing
        End If
        Dim treeModel As TreeViewModel = Nothing

        Using fs As FileStream = File.OpenRead(dataFilePath)
            Using sr As New StreamReader(fs)
                Dim prov = New LEDataProvider
                treeModel = prov.Deserialize(sr.ReadToEnd)
            End Using
        End Using

        Return treeModel

    End Function


    ''' <summary>
    ''' Reads the legacy tree from the same file it overwrites at the end, so when ignoreVersion is
    ''' True or no legacy file exists, only an empty "Layout" root with Guid.Empty is written.
    ''' </summary>
    Public Sub ConvertToNewLEData(outputdir As String, los As List(Of ILayoutObject), ignoreVersion As Boolean)

        Dim treeModel = GetLegacyLEData(outputdir)

        Dim root = New LEHierarchyElement("Layout", New List(Of IHierarchyElement), Guid.Empty)

        If Not ignoreVersion AndAlso treeModel IsNot Nothing Then
            For Each obj In treeModel
                ' Top-level nodes with this ValueString are skipped together with their whole
                ' subtree.
                If obj.ValueString <> "Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaType" Then
                    ' At top level every kept node is traversed, group or not, whereas Traverse
                    ' below descends only into children flagged IsAGroup.
                    Dim g As LEHierarchyElement = BuildGroup(obj, root, los)
                    If g Is Nothing Then
                    Else
                        Traverse(obj, g, los)
                    End If
                End If

            Next
        End If


        Dim ser As New Runtime.Serialization.DataContractSerializer(GetType(LEHierarchyElement))

        Dim outputFile As String = Path.Combine(outputdir, DataFile)

        Dim xs As New Xml.XmlWriterSettings
        xs.Indent = True
        Using w As Xml.XmlWriter = Xml.XmlWriter.Create(outputFile, xs)
            Try
                ser.WriteObject(w, root)
            Catch ex As Exception
                Log(ex.ToString)
            End Try
        End Using


    End Sub

    ''' <summary>
    ''' Links the new element in both directions, Parent and parent's Children, and returns Nothing
    ''' only for a non-group node whose Guid matches no object in los.
    ''' </summary>
    Private Function BuildGroup(tovm As TreeObjectViewModel, ByRef parent As LEHierarchyElement, los As List(Of ILayoutObject)) As LEHierarchyElement
        Dim el As LEHierarchyElement = GetHierarchyElement(tovm, los)
        If el Is Nothing Then
            Return Nothing
        End If

        el.Parent = parent
        parent.Children.Add(el)

        Return el

    End Function

    ''' <summary>
    ''' Depth-first walk: every child is offered to BuildGroup, but recursion continues only through
    ''' groups, so children of a non-group node are not visited.
    ''' </summary>
    Private Sub Traverse(tovm As TreeObjectViewModel, ByRef parent As LEHierarchyElement, los As List(Of ILayoutObject))

        For Each child In tovm.Children
            Dim grp As LEHierarchyElement = BuildGroup(child, parent, los)
            If grp IsNot Nothing Then
                If child.IsAGroup Then
                    Traverse(child, grp, los)
                End If
            End If

        Next

    End Sub


    ''' <summary>
    ''' Groups always produce an element with their caption and Guid.Empty, so only leaf entries can
    ''' be dropped.
    ''' </summary>
    Private Function GetHierarchyElement(tovm As TreeObjectViewModel, los As List(Of ILayoutObject)) As LEHierarchyElement
        If tovm.IsAGroup Then
            Return New LEHierarchyElement(tovm.Caption, New List(Of IHierarchyElement), Guid.Empty)
        End If

        ' Matching is by string, so tovm.GUID must be in the lowercase hyphenated form Guid.ToString
        ' produces. Entries that match no collected object are dropped, while groups are kept even
        ' when empty.
        If los.Where(Function(lo) lo.Guid.ToString = tovm.GUID).FirstOrDefault Is Nothing Then
            Return Nothing
        End If

        ' Reached only after tovm.GUID matched a Guid.ToString result, so Guid.Parse here gets a
        ' well-formed value.
        Return New LEHierarchyElement(tovm.Caption, New List(Of IHierarchyElement), Guid.Parse(tovm.GUID))

    End Function

#End Region

#Region "Meta Data"

    Private ReadOnly Property MetaFile As String
        Get
            Return "MetaData.xml"
        End Get
    End Property

    ''' <summary>
    ''' Missing file and failed deserialization both return Nothing, so callers cannot tell them
    ''' apart.
    ''' </summary>
    Public Function GetLegacyMetaData(outputdir As String) As IMetaData

        Dim metaDataFile As String = Path.Combine(outputdir, MetaFile)
        If Not File.Exists(metaDataFile) Then
            Return Nothing
        End If

        Using fs As FileStream = File.OpenRead(metaDataFile)
            Using sr As New StreamReader(fs)

                ' Arguments are no known types, an unlimited object graph, extension data kept,
                ' and preserveObjectReferences True, which lets the reader resolve id/ref
                ' attributes in the legacy XML.
                Dim codeDeserializer As New Runtime.Serialization.DataContractSerializer(GetType(Valvato.Vistable.TypeLibrary.LayoutDocument.MetaData), Nothing, Integer.MaxValue, False, True, Nothing)
                Dim s As XmlReader = XmlReader.Create(sr)
                Dim o As Valvato.Vistable.TypeLibrary.LayoutDocument.MetaData = Nothing
                Try
                    ' The True argument makes ReadObject check the root element name, so a file
                    ' for another contract throws and is logged.
                    o = CType(codeDeserializer.ReadObject(s, True), Valvato.Vistable.TypeLibrary.LayoutDocument.MetaData)
                Catch ex As Exception
                    Log(ex.ToString)
                    Return Nothing
                End Try

                Return o
            End Using
        End Using

    End Function

    ''' <summary>
    ''' With ignoreVersion a default MetaData is used instead of Nothing, so the fallback values
    ''' 1000 and "" below apply only when the legacy file is missing or unreadable.
    ''' </summary>
    Public Sub ConvertToNewMetaData(outputdir As String, page As Visio.Page, inkList As List(Of List(Of Position)), ignoreVersion As Boolean)

        Dim legacyMetaData As IMetaData
        If Not ignoreVersion Then
            legacyMetaData = GetLegacyMetaData(outputdir)
        Else
            legacyMetaData = New Valvato.Vistable.TypeLibrary.LayoutDocument.MetaData
        End If


        Dim newMetaData = New MetaData
        newMetaData.Additional = New Dictionary(Of String, String)
        If legacyMetaData IsNot Nothing AndAlso legacyMetaData.Additional IsNot Nothing Then
            For Each a In legacyMetaData.Additional
                ' Dictionary.Add throws on a duplicate key, so two legacy Additional entries with
                ' the same Name abort the conversion.
                newMetaData.Additional.Add(a.Name, a.Value)
            Next
        End If


        ' Page cells are read in Visio internal units, and the InternalToMm result is divided by
        ' 1000, so 2500 becomes 2.5.
        newMetaData.GridSpacing = CType(Units.InternalToMm((page.PageSheet.Cells("xgridspacing").ResultIU)) / 1000, Single)

        ' copyright = true -> is edu layout
        newMetaData.IsEduLayout = page.PageSheet.Cells("copyright").FormulaU.Contains("1")

        Dim pageWidth As Double = Units.InternalToMm(page.PageSheet.Cells("pagewidth").ResultIU) / 1000
        Dim pageHeight As Double = Units.InternalToMm(page.PageSheet.Cells("pageheight").ResultIU) / 1000
        ' Width and height get the same division as the grid spacing, so LayoutSize and
        ' GridSpacing share units.
        newMetaData.LayoutSize = New Cartesian3Dimension(pageWidth, pageHeight)

        If Not legacyMetaData Is Nothing Then
            newMetaData.MaxArrowWidth = legacyMetaData.MaxArrowWidth
            newMetaData.Notes = legacyMetaData.Notes
            newMetaData.Title = legacyMetaData.Title
        Else
            newMetaData.MaxArrowWidth = 1000
            newMetaData.Notes = ""
            newMetaData.Title = ""
        End If

        ' The version is fixed rather than copied from the legacy data, and InkShapes takes the
        ' caller's list object itself.
        newMetaData.Version = New Version(2, 9, 999)
        newMetaData.InkShapes = inkList


        Dim ser As New Runtime.Serialization.DataContractSerializer(GetType(MetaData))

        ' This overwrites the MetaData.xml that GetLegacyMetaData read above.
        Dim outputFile As String = Path.Combine(outputdir, MetaFile)

        Dim xs As New Xml.XmlWriterSettings
        xs.Indent = True
        Using w As Xml.XmlWriter = Xml.XmlWriter.Create(outputFile, xs)
            Try
                ser.WriteObject(w, newMetaData)
            Catch ex As Exception
                Log(ex.ToString)
            End Try
        End Using

    End Sub

#End Region


#Region "Dependencies"

    ''' <summary>
    ''' Keyed by the layout object's Guid; AddToValidLayoutObjects is the checked way to add
    ''' entries.
    ''' </summary>
    Public Property ValidLayoutObjects As New Dictionary(Of Guid, ILayoutObject)
    Public Sub AddToValidLayoutObjects(lo As ILayoutObject)

        ' Select Case True runs only the first matching branch, so an object implementing both
        ' IDxfObject and IImage is checked as DXF only.
        Select Case True

            Case TypeOf lo Is IDxfObject
                If CType(lo, IDxfObject).MasterId.Equals(Guid.Empty) Then
                    Throw New ArgumentException(lo.Guid.ToString & " empty master id")
                End If


            Case TypeOf lo Is IImage
                If CType(lo, IImage).MasterId.Equals(Guid.Empty) Then
                    Throw New ArgumentException(lo.Guid.ToString & " empty master id")
                End If


        End Select

        ' The master id checks run first, so a DXF or image object with an empty master id throws
        ' for that reason even when its Guid is already collected.
        If ValidLayoutObjects.ContainsKey(lo.Guid) Then
            Throw New ArgumentException(lo.Guid.ToString & " already collected!")
        End If

        ' For other physical objects an empty master id is only logged, and the object is still
        ' collected.
        If TypeOf lo Is IPhysicalLayoutObject Then
            If CType(lo, IPhysicalLayoutObject).MasterId.Equals(Guid.Empty) Then
                Log("Warning: empty master id: " + lo.AsNamedType.Name)
            End If
        End If

        ValidLayoutObjects.Add(lo.Guid, lo)

        If TypeOf lo Is INamedType Then
            Log("valid layout object collected: " + CType(lo, INamedType).Name + " " + lo.Guid.ToString)
        Else
            Log("valid layout object collected: " + lo.Guid.ToString)
        End If

    End Sub

#End Region

#Region "Layer"

    ' Obwohl INamedType.Name auch verwendet werden kann, wird Layer ILayer benötigt, um die Eigenschaften Visible und Locked einzulesen
    Private Sub TransferLayerProperties(vpl As devDept.Eyeshot.Model, visioLayers As List(Of ILayer))

        ' Einlesen und anlegen der Layer
        For Each visioLayer In visioLayers

            Dim eyeshotLayer As devDept.Eyeshot.Layer = AddAndReturnESLayer(vpl, visioLayer.Name)

            If eyeshotLayer IsNot Nothing Then
                eyeshotLayer.Locked = visioLayer.IsLocked ' Layer sperren
                eyeshotLayer.Visible = visioLayer.IsVisible ' Layer unsichtbar machen
            End If

        Next

    End Sub

    Public Function AddAndReturnESLayer(vpl As devDept.Eyeshot.Model, value As String) As devDept.Eyeshot.Layer

        Dim eyeshotLayer As devDept.Eyeshot.Layer = Nothing
        ' Sanitizing first makes the lookup and the add use the same key.
        value = FixLayerName(value)

        If vpl.Layers.Contains(value) Then
            ' Name zu ändern würde ein Überschreiben des Layers erzwingen
            eyeshotLayer = vpl.Layers.Item(value)
            eyeshotLayer.Name = ""
            eyeshotLayer.Name = value
        Else
            vpl.Layers.Add(value)
            ' Relies on Add appending to the end of the collection, so Last is the layer just
            ' created.
            eyeshotLayer = vpl.Layers.Last
        End If

        Return eyeshotLayer

    End Function

    ''' <summary>
    ''' Blank or Nothing names become "layer"; otherwise each UTF-16 code unit outside every allowed
    ''' range becomes "_", and the result is trimmed. Example: "a*b" keeps 97 for "a" in 97..126,
    ''' while 42 for "*" falls between the pairs 35..41 and 43..43 and is replaced, giving "a_b".
    ''' </summary>
    Public Function FixLayerName(value As String) As String

        If value Is Nothing OrElse value.Trim.Length = 0 Then
            Return "layer"
        End If

        ' Read as consecutive pairs of inclusive lower and upper bounds; the Step 2 loop below
        ' depends on the array having an even length.
        Dim allowedUnicodes As Integer() = {0, 0,
                                            32, 33,
                                            35, 41,
                                            43, 43,
                                            45, 46,
                                            48, 57,
                                            64, 91,
                                            93, 95,
                                            97, 126,
                                            160, 1806,
                                            1808, 6154,
                                            6159, 8203,
                                            8208, 8233,
                                            8239, 8297,
                                            8304, 8318,
                                            8320, 8449,
                                            8451, 8454,
                                            8456, 8457,
                                            8468, 8468,
                                            8470, 8472,
                                            8478, 8483,
                                            8485, 8485,
                                            8487, 8487,
                                            8489, 8489,
                                            8494, 8494,
                                            8498, 8498,
                                            8506, 8543,
                                            8580, 65278,
                                            65280, 65528,
                                            65532, 65535,
                                            65535, 65535}


        ' Replace swaps every occurrence of the character for one "_", so the string length and
        ' the remaining indices stay valid while the loop runs.
        For index As Integer = 0 To value.Length - 1

            Dim curChar As String = value.Substring(index, 1)

            Dim curCode As Integer = AscW(curChar)

            Dim isAllowed As Boolean = False

            For curArray As Integer = 0 To allowedUnicodes.Length - 1 Step 2
                Dim range0 As Integer = allowedUnicodes(curArray)
                Dim range1 As Integer = allowedUnicodes(curArray + 1)

                If curCode < range0 OrElse curCode > range1 Then
                    Continue For
                End If

                isAllowed = True
                Exit For

            Next

            If isAllowed = False Then
                value = value.Replace(curChar, "_")
            End If
        Next

        Return value.Trim

    End Function

    Public ReadOnly Property MeasurementLayerName3x As String
        Get
            Return "valvato_vistable_measurement"
        End Get
    End Property

    Public Property DwgFileName As String


#End Region

    ''' <summary>
    ''' With a master the 2D drawing path is combined with master.BasePath; without one the object's
    ''' own stored path is returned unchanged, and "" means no CadDrawing2D asset was found.
    ''' </summary>
    Private Function Get2DAssetFile(repoProvider As RepositoryProviderService, plo As Valvato.Vistable.Model.PhysicalLayoutObject) As String
        Dim master As IMaster = repoProvider.GetMaster(plo)

        Dim fi2D As IFileAsset
        If master Is Nothing Then
            fi2D = plo.Files.FirstOrDefault(Function(fi As IFileAsset) fi.Type = FileAssetTypes.CadDrawing2D)
            If fi2D IsNot Nothing Then
                Return fi2D.Path
            End If
            Return ""
        End If

        ' The master must implement IFileAssetType, or this CType throws InvalidCastException.
        fi2D = CType(master, IFileAssetType).Files.FirstOrDefault(Function(fi As IFileAsset) fi.Type = FileAssetTypes.CadDrawing2D)
        If fi2D Is Nothing Then
            Return ""
        End If
        Return Path.Combine(master.BasePath, fi2D.Path)


    End Function

    ''' <summary>
    ''' Builds a "Path|Type" key, for example "a.dxf|CadDrawing2D"; if either part throws, such as
    ''' on a Nothing path, that part is left empty and the separator is kept.
    ''' </summary>
    Private Function GetFileAssetHash(fa As IFileAsset) As String
        Dim hash As String = ""
        Try
            hash += fa.Path.ToString
        Catch ex As Exception

        End Try
        hash += "|"
        Try
            hash += fa.Type.ToString
        Catch ex As Exception

        End Try

        Return hash
    End Function

    ''' <summary>
    ''' An object whose HeadOfGroup is its own Guid heads a group; if no other object shares that
    ''' head, the group is dissolved by clearing HeadOfGroup to Guid.Empty.
    ''' </summary>
    Private Sub ResetHeadOfGroup(los As ILayoutObjectCollection)

        For Each en In los
            If en.HeadOfGroup = en.Guid Then
                Dim g = los.Where(Function(e) e.HeadOfGroup = en.HeadOfGroup)
                If g IsNot Nothing Then
                    If g.Count < 2 Then
                        en.HeadOfGroup = Guid.Empty
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Who loaded the legacy data at the beginning then it is possible that there are null values. For example: if locked is null, this would cause null pointer exceptions
    ''' </summary>
    ''' <param name="los"></param>
    Private Sub RemoveNullValues(los As ILayoutObjectCollection)

        ' layout objects
        For Each en As ILayoutObject In los.OfType(Of ILayoutObject)
            ' An unset nullable lock state is replaced with False.
            If Not (en.IsLocked(Nothing).HasValue AndAlso en.IsLocked(Nothing).HasValue) Then
                en.IsLocked(Nothing) = False
            End If
            If en.Color2D Is Nothing Then
                en.Color2D = "#FFFFFFFF" ' white
            End If
        Next

        ' Attributes
        For Each en As IAttributeType In los.OfType(Of IAttributeType)
            If en.Attributes Is Nothing Then
                en.Attributes = New Dictionary(Of String, ILayoutObjectAttribute)
            End If
        Next

        ' Resources Type (Resources)
        For Each en As IResourceType In los.OfType(Of IResourceType)
            If String.IsNullOrWhiteSpace(en.AreaType) Then
                ' Resources without an area type get the fixed value "Unbestimmt".
                en.AreaType = "Unbestimmt"
            End If
            ' Flow point Z values are forced to 0 for every resource, not only for missing ones.
            en.FlowPointInRelative(Nothing).Z = 0
            en.FlowPointOutRelative(Nothing).Z = 0
        Next

        ' PosZ
        For Each en As IPositionType In los.OfType(Of IPositionType)
            Dim z As Integer = en.PosZ
            ' Integer.MinValue is treated as the missing-value marker for PosZ.
            If z.Equals(Integer.MinValue) Then
                en.PosZ = 0
            End If
        Next

        ' zHeight
        For Each en As IDimensionType In los.OfType(Of IDimensionType)
            ' Any negative height is replaced with 10.
            If en.zHeight < 0 Then
                en.zHeight = 10
            End If
        Next

        ' Visible, Shadow, Transparent
        For Each en As I3DType In los.OfType(Of I3DType)

            If en.Visible.Equals(Nothing) Then
                en.Visible = True
            End If

            If en.Shadow.Equals(Nothing) Then
                en.Shadow = False
            End If

            If en.Transparent.Equals(Nothing) Then
                en.Transparent = False
            End If

        Next

        ' Name
        For Each en As INamedType In los.OfType(Of INamedType)
            ' Text fields keep their names unchanged, even when blank.
            If TypeOf en Is LayoutObjectTypes.ITextField Then
                Continue For
            End If

            If Not String.IsNullOrWhiteSpace(en.Name) Then
                en.Name = en.Name.Trim
                Continue For
            End If
            ' Other blank names fall back to the object's Guid string, which needs each named type
            ' to also implement ILayoutObject, or the cast throws.
            en.Name = CType(en, ILayoutObject).Guid.ToString
        Next

    End Sub

#End Region

End Class
