' Loads and saves a layout's objects as XML with DataContractSerializer, and keeps them in a
' Guid-keyed collection that can also build objects on demand from Visio shapes. BasicLayout reads
' its XML entry from the directory given at construction, or from a string. It first tries the
' current contract and, only when that fails, reads again through the nested LegacyXmlReader,
' which presents older element names and namespaces as current ones. After either read, UseProxy
' is cleared on each deserialized object and that collection replaces this instance's.
' BasicKeyedLayoutObjectCollection resolves a Visio object by its UID: first its non-persisting
' cache, then its keyed items, otherwise it creates, fills and stores a new layout object.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.Touch.BasicObject.Experimental

Namespace LayoutObjectTypes

    ''' <summary>
    ''' Stellt die Binärdaten der Datei und die Metadaten für einen Grundriss dar.
    ''' </summary>
    <DataContract(IsReference:=True, Name:="Layout")>
    <KnownType(GetType(PhysicalLayoutObject))>
    <KnownType(GetType(Image))>
    <KnownType(GetType(Model.TextField))>
    <KnownType(GetType(NetworkNode))>
    <KnownType(GetType(FileAsset))>
    <KnownType(GetType(Polygon))>
    <KnownType(GetType(DxfObject))>
    <KnownType(GetType(LayoutCamera))>
    <KnownType(GetType(Measurement))>
    <KnownType(GetType(LayerForVisTableBasicObject))>
    Public Class BasicLayout
        Implements ILayout

        ''' <summary>
        ''' File name the layout XML is stored under; Load and Save combine it with the directory
        ''' passed to the path constructor, so it is used as a plain file inside that directory.
        ''' </summary>
        Public Const XmlZipEntryName As String = "LayoutData.v1.xml"
        ''' <summary>
        ''' The selection, name, file name and path fields are not data members, so Save does not
        ''' write them and the load methods do not restore them.
        ''' </summary>
        Dim _selection As ISelection
        Dim _path As String
        Dim _name As String
        Dim _filename As String
        ''' <summary>
        ''' The only data member of the contract, so it alone is written by Save and restored on
        ''' load; every load path replaces it with a new collection rather than merging into the old
        ''' one.
        ''' </summary>
        <DataMember(Name:="Objects")>
        Dim _objects As BasicKeyedLayoutObjectCollection

        ''' <summary>
        ''' Only this constructor sets _path; an instance built with the parameterless constructor
        ''' has no directory for Load and Save to combine with the entry name.
        ''' </summary>
        Sub New(path As String)
            Me._path = path
        End Sub

        ''' <summary>
        ''' required by the serialisation mechanism
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Enables deserializing legacy xml entries
        ''' </summary>
        ''' <param name="value"></param>
        Public Sub DeserializeFromContent(value As String)
            Dim dcs As DataContractSerializer
            ' The string is encoded to UTF-8 bytes and read back through a StreamReader, so XML
            ' text is parsed from an in-memory stream exactly as Deserialize parses a file.
            Using ms = New MemoryStream((System.Text.Encoding.UTF8.GetBytes(value)))
                Using sr = New StreamReader(ms)
                    Dim fullContent As BasicLayout
                    ' Arguments: no extra known types (the KnownType attributes on the class
                    ' supply them), no limit on object graph size, extension data kept, and object
                    ' references preserved, so an object referenced from several places is written
                    ' once and restored as one shared instance; Serialize uses the same settings
                    ' so data round-trips.
                    dcs = New DataContractSerializer(GetType(BasicLayout), Nothing, Integer.MaxValue, False, True, Nothing)
                    Dim xrd = System.Xml.XmlReader.Create(sr)
                    Try
                        ' True makes the serializer verify the root element name and namespace
                        ' against the Layout contract; content written with older names or
                        ' namespaces fails here with a SerializationException.
                        fullContent = dcs.ReadObject(xrd, True)
                    Catch ex As SerializationException
                        ' The fallback wraps the same reader in LegacyXmlReader, which reports
                        ' renamed elements and rewritten namespaces so that older content matches
                        ' the current contracts.
                        Dim lxr = New LegacyXmlReader(xrd)
                        fullContent = dcs.ReadObject(lxr)
                    End Try
                    ' UseProxy is cleared on every loaded object before the collection is taken
                    ' over.
                    For Each lo As ILayoutObject In fullContent.Objects
                        lo.UseProxy = False
                    Next
                    ' Only the collection is kept from the temporary instance built by the
                    ' serializer; nothing else from it is copied.
                    _objects = fullContent.Objects
                    sr.Close()
                End Using
            End Using
        End Sub

        ReadOnly Property AreaTypes As ObservableCollection(Of String) Implements ILayout.AreaTypes
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        ReadOnly Property Layers As ObservableCollection(Of ILayer) Implements ILayout.Layers
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        ReadOnly Property Name As String Implements ILayout.Name
            Get
                Return _name
            End Get
        End Property

        ReadOnly Property FileName As String Implements ILayout.FileName
            Get
                Return _filename
            End Get
        End Property

        ReadOnly Property OverallObjectCount As Integer Implements ILayout.OverallObjectCount
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        ReadOnly Property Selection As ISelection Implements ILayout.Selection
            Get
                Return _selection
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing until Load or one of the deserializing methods has run, because neither
        ''' constructor creates the collection.
        ''' </summary>
        ReadOnly Property Objects As ILayoutObjectCollection Implements ILayout.Objects
            Get
                Return _objects
            End Get
        End Property

        Public Sub AddAreaType(name As String) Implements ILayout.AddAreaType
            Throw New NotSupportedException()
        End Sub

        Public Function AddLayer(name As String) As ILayer Implements ILayout.AddLayer
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' A missing file is not an error: the layout starts with an empty collection, so a fresh
        ''' directory can be loaded, filled and saved later.
        ''' </summary>
        Public Sub Load() Implements ILayout.Load
            If File.Exists(Path.Combine(_path, XmlZipEntryName)) Then
                Deserialize(Path.Combine(_path, XmlZipEntryName))
            Else
                _objects = New BasicKeyedLayoutObjectCollection
            End If
        End Sub

        Public Sub Save() Implements ILayout.Save
            ' Writes this whole instance, and through it the Objects collection, replacing any
            ' existing file at that path.
            Serialize(Path.Combine(_path, XmlZipEntryName))
        End Sub

        ''' <summary>
        ''' performs an xml deserialization from
        ''' </summary>
        ''' <param name="fullFilePath">full file path</param>
        Protected Sub Deserialize(fullFilePath As String)
            Dim dcs As DataContractSerializer
            Using sr = New StreamReader(fullFilePath)
                Dim fullContent As BasicLayout
                ' Same serializer settings as Serialize and DeserializeFromContent, so a file
                ' written by Save reads back here with shared references intact.
                dcs = New DataContractSerializer(GetType(BasicLayout), Nothing, Integer.MaxValue, False, True, Nothing)
                Dim xrd = System.Xml.XmlReader.Create(sr)
                Try
                    ' Same two-stage read as DeserializeFromContent: a strict current-contract
                    ' read first, and the legacy renaming reader only after a
                    ' SerializationException.
                    fullContent = dcs.ReadObject(xrd, True)
                Catch ex As SerializationException
                    Dim lxr = New LegacyXmlReader(xrd)
                    fullContent = dcs.ReadObject(lxr)
                End Try
                ' ToList iterates a copy of the items, and each loaded object has UseProxy cleared
                ' before the collection is adopted.
                fullContent.Objects.ToList.ForEach(Sub(i)
                                                       i.UseProxy = False
                                                   End Sub)
                _objects = fullContent.Objects
                sr.Close()
            End Using

        End Sub

        ''' <summary>
        ''' performs an xml serialization to
        ''' </summary>
        ''' <param name="path">full file path</param>
        Protected Sub Serialize(path As String)
            Dim dcs = New DataContractSerializer(GetType(BasicLayout), Nothing, Integer.MaxValue, False, True, Nothing)
            ' Indent only formats the output; element order and the serializer's reference ids are
            ' unaffected by it.
            Using xw = XmlWriter.Create(path, New XmlWriterSettings With {.Indent = True})
                dcs.WriteObject(xw, Me)
            End Using
        End Sub

        ''' <summary>
        ''' Decorator over another XmlReader that forwards every member unchanged except LocalName,
        ''' NamespaceURI and LookupNamespace, which translate older names into the ones the current
        ''' data contracts expect.
        ''' </summary>
        Private Class LegacyXmlReader
            Inherits XmlReader
            Private inner As XmlReader

            Public Sub New(inner As XmlReader)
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

            Public Overrides ReadOnly Property LocalName As String
                Get
                    ' Renames underscore-prefixed field names to data member names, e.g. "_posZ"
                    ' becomes "PosZ". "_zHeight" keeps its lower-case start as "zHeight", and
                    ' "_X", "_Y" and "_Z" just lose the underscore. Any other name, including
                    ' current ones, passes through unchanged, so current-format nodes read the
                    ' same as without the wrapper.
                    Select Case inner.LocalName
                        Case "_objects"
                            Return "Objects"
                        Case "_guid"
                            Return "Guid"
                        Case "_headOfGroup"
                            Return "HeadOfGroup"
                        Case "_isLocked"
                            Return "IsLocked"
                        Case "_visTabletype"
                            Return "VistableType"
                        Case "_posZ"
                            Return "PosZ"
                        Case "_shadow"
                            Return "Shadow"
                        Case "_transparent"
                            Return "Transparent"
                        Case "_visible"
                            Return "Visible"
                        Case "_zHeight"
                            Return "zHeight"
                        Case "_areaType"
                            Return "AreaType"
                        Case "_files"
                            Return "Files"
                        Case "_attributes"
                            Return "Attributes"
                        Case "_flowPointInRelative"
                            Return "FlowPointInRelative"
                        Case "_flowPointOutRelative"
                            Return "FlowPointOutRelative"
                        Case "_isCollisionObject"
                            Return "IsCollisionObject"
                        Case "_isFlowObject"
                            Return "IsFlowObject"
                        Case "_X", "_Y", "_Z"
                            Return inner.LocalName.Replace("_", "")
                        Case Else
                            Return inner.LocalName
                    End Select
                End Get
            End Property

            Public Overrides ReadOnly Property NamespaceURI As String
                Get
                    ' The order of the replacements matters. The Infrastructure namespace is first
                    ' rewritten to the TypeLibrary one so the later steps map it onward. The
                    ' longer ".Structures", ".Primitives" and ".LayoutObjectTypes" namespaces must be replaced
                    ' before their shorter prefixes. Otherwise the shorter rule would fire first
                    ' and leave a trailing suffix.
                    Return inner.NamespaceURI.Replace("Valvato.Vistable.visTABLEtouch.Infrastructure", "Valvato.Vistable.TypeLibrary").
                    Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary.Structures", "http://schemas.valvato.de/vistable/typeLibrary/structures").
                    Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary.Primitives", "http://schemas.valvato.de/vistable/typeLibrary/primitives").
                    Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary", "http://schemas.valvato.de/vistable/typeLibrary").
                    Replace("http://schemas.datacontract.org/2004/07/visTABLEtouch.NET.LayoutObjectTypes", "http://schemas.valvato.de/vistable/v1/model").
                    Replace("http://schemas.datacontract.org/2004/07/visTABLEtouch.NET", "http://schemas.valvato.de/vistable/v1/model")
                End Get
            End Property

            Public Overrides ReadOnly Property NameTable As XmlNameTable
                Get
                    Return inner.NameTable
                End Get
            End Property

            Public Overrides ReadOnly Property NodeType As XmlNodeType
                Get
                    Return inner.NodeType
                End Get
            End Property

            Public Overrides ReadOnly Property Prefix As String
                Get
                    Return inner.Prefix
                End Get
            End Property

            Public Overrides ReadOnly Property ReadState As ReadState
                Get
                    Return inner.ReadState
                End Get
            End Property

            Public Overrides ReadOnly Property Value As String
                Get
                    Return inner.Value
                End Get
            End Property

            ''' <summary>
            ''' Closing the wrapper closes the wrapped reader as well.
            ''' </summary>
            Public Overrides Sub Close()
                inner.Close()
            End Sub

            Public Overrides Sub ResolveEntity()
                inner.ResolveEntity()
            End Sub

            Public Overrides Function GetAttribute(i As Integer) As String
                Return inner.GetAttribute(i)
            End Function

            ''' <summary>
            ''' Lookups by name, here and in MoveToAttribute, pass the given name to the inner
            ''' reader untranslated, so they match names as stored in the XML, not the renamed ones
            ''' LocalName reports.
            ''' </summary>
            Public Overrides Function GetAttribute(name As String) As String
                Return inner.GetAttribute(name)
            End Function

            Public Overrides Function GetAttribute(name As String, namespaceURI As String) As String
                Return inner.GetAttribute(name, namespaceURI)
            End Function

            Public Overrides Function LookupNamespace(prefix As String) As String
                ' Applies the same replacement chain, in the same order, as NamespaceURI, so
                ' namespaces resolved from a prefix, such as those in xsi:type values, agree with
                ' the rewritten element namespaces.
                Return inner.LookupNamespace(prefix).Replace("Valvato.Vistable.visTABLEtouch.Infrastructure", "Valvato.Vistable.TypeLibrary").
                    Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary.Structures", "http://schemas.valvato.de/vistable/typeLibrary/structures").
                    Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary.Primitives", "http://schemas.valvato.de/vistable/typeLibrary/primitives").
                    Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary", "http://schemas.valvato.de/vistable/typeLibrary").
                    Replace("http://schemas.datacontract.org/2004/07/visTABLEtouch.NET.LayoutObjectTypes", "http://schemas.valvato.de/vistable/v1/model").
                    Replace("http://schemas.datacontract.org/2004/07/visTABLEtouch.NET", "http://schemas.valvato.de/vistable/v1/model")
            End Function

            Public Overrides Function MoveToAttribute(name As String) As Boolean
                Return inner.MoveToAttribute(name)
            End Function

            Public Overrides Function MoveToAttribute(name As String, ns As String) As Boolean
                Return inner.MoveToAttribute(name, ns)
            End Function

            Public Overrides Function MoveToElement() As Boolean
                Return inner.MoveToElement()
            End Function

            Public Overrides Function MoveToFirstAttribute() As Boolean
                Return inner.MoveToFirstAttribute()
            End Function

            Public Overrides Function MoveToNextAttribute() As Boolean
                Return inner.MoveToNextAttribute()
            End Function

            ''' <summary>
            ''' Reading is forwarded untouched; renaming happens per node as the serializer queries
            ''' names, not by rewriting the underlying stream.
            ''' </summary>
            Public Overrides Function Read() As Boolean
                Return inner.Read()
            End Function

            Public Overrides Function ReadAttributeValue() As Boolean
                Return inner.ReadAttributeValue()
            End Function
        End Class
    End Class


    ''' <summary>
    ''' Sammlungsobjekt für Layout-Objekte, in der diese auch nach ihrem Visio-Bezeichner abgerufen werden können
    ''' </summary>
    Public Class BasicKeyedLayoutObjectCollection
        Inherits KeyedCollection(Of Guid, ILayoutObject)
        Implements ILayoutObjectCollection
        'Enthält alle Layoutobjekte, die nicht in der Visio-Datei gespeichert werden
        Private nonPersistingLayouObjects As Dictionary(Of Guid, ILayoutObject) = New Dictionary(Of Guid, ILayoutObject)

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Vistable Touch uses the VisioGuid to interacts with the objects.. So it is possible to get a layoutObject with this method too -
        ''' NOTE that when you want to get the layout objects by an Vistable Guid, you have to use the array accessor with an Guid parameter (like you are used to) cause this is a member of the KeyedCollection base class.
        ''' </summary>
        ''' <param name="vto"></param>
        ''' <returns></returns>
        Default Public Overloads ReadOnly Property Item(vto As IVisioVisTABLEBasicObject) As ILayoutObject
            Get
                Dim lo As ILayoutObject = Nothing
                Dim objectGuid As Guid
                Try
                    ' An unparsable UID yields Nothing rather than an exception, so callers must
                    ' handle a Nothing result.
                    objectGuid = Guid.Parse(vto.UID)
                Catch e As FormatException
                    'ignore
                    Return Nothing
                End Try
                ' The non-persisting cache is checked first, so a shape created earlier as
                ' non-persisting is returned again instead of being recreated.
                If nonPersistingLayouObjects.ContainsKey(objectGuid) Then
                    Return nonPersistingLayouObjects(objectGuid)
                Else
                    If Me.Contains(objectGuid) Then
                        'Bei Konsolidierung eines Layouts kann es passieren, dass ein 
                        'Objekt in der Sammlung bereits bereinigt ist, aber noch nicht überschrieben ist,
                        'dann wird das bereinigte Objekt zurückgegeben 
                        Return MyBase.Item(objectGuid)
                    Else
                        'Falls der Sammlung kein Objekt bekannt ist, wird hier auf Basis des 
                        'Visio-Typen ein Vistable-Objekt angelegt und zurück gegeben 
                        Dim loc As ILayoutObject = Nothing
                        'HINWEIS Objekte, die KEine UserAttributes aus Visio ziehen (z.B. BALKEN, DXF, MODULMASTER
                        Dim persisting As Boolean = True

                        ' Every object created below reads the shape through this read-only proxy
                        ' wrapper rather than through vto directly.
                        Dim vtoProxy = New ReadonlyVisioEngineProxy(vto)
                        ' Chooses the layout type from the Visio object type string. For example,
                        ' "Polygon" gives a Polygon stored in the keyed items, while "modulMaster"
                        ' and any unlisted type give a PhysicalLayoutObject kept only in the
                        ' non-persisting dictionary.
                        Select Case vto.ObjectType
                            Case "Kamera"
                                loc = New LayoutCamera(vtoProxy)
                            Case "Dxf"
                                loc = New DxfObject(vtoProxy)
                            Case "External"
                                loc = New PhysicalLayoutObject(vtoProxy)
                            Case "Flaeche", "Unbekannt", "Kreis" 'Datenstruktur und Dekoelemente
                                loc = New PhysicalLayoutObject(vtoProxy)
                            Case "Image"
                                loc = New Image(vtoProxy)
                            Case "modulMaster"
                                'dieser Eintrag wird für abgeleitete Module auch mehr gebraucht
                                persisting = False
                                loc = New PhysicalLayoutObject(vtoProxy)
                            Case "KNOTEN", "KANTE"
                                'Startpositionierung wird durch laden der UserAttrubute erfolgen
                                loc = New NetworkNode(vtoProxy)
                            ' For this type the object is returned at once: no data is retrieved
                            ' from the proxy and it is stored nowhere, so every lookup builds a
                            ' new instance.
                            Case "Gruppe"
                                persisting = False 'laut pm
                                'dieser Eintrag wird für abgeleitete Module auch mehr gebraucht
                                Return New PhysicalLayoutObject(vtoProxy)
                            Case "Polygon"
                                loc = New Polygon(vtoProxy)
                            Case "TextField"
                                loc = New Model.TextField(vtoProxy)

                            Case "PermanentMeasure"
                                loc = New Measurement(vtoProxy)

                            Case Else
                                'some other vis object (like arrow or line or roomSeperator) 
                                persisting = False
                                loc = New PhysicalLayoutObject(vtoProxy)
                        End Select
                        If loc IsNot Nothing Then

                            ' General data is pulled from the proxy before legacy data; the cast
                            ' requires every type created above to derive from LayoutObjectBase.
                            loc.RetrieveDataFromProxy()
                            CType(loc, LayoutObjectBase).RetrieveLegacyDataFromProxy()

                            ' File-asset types receive one FileAsset built from the proxy's 3D
                            ' file path, which needs the proxy to implement ILegacyVisioProxy.
                            If TypeOf loc Is IFileAssetType Then
                                CType(loc, IFileAssetType).Files.Add(New FileAsset(CType(loc.Proxy, ILegacyVisioProxy).PathTo3DFile))
                            End If

                            If persisting Then
                                Try
                                    ' Add keys the item by its Guid through GetKeyForItem; a
                                    ' duplicate key raises ArgumentException, which is swallowed,
                                    ' and the newly built object is still returned.
                                    Me.Add(loc)
                                Catch e As ArgumentException
                                    'ignore - guid already in collection
                                End Try
                            Else
                                ' Keyed by the object's own Guid, not the parsed UID; a later
                                ' lookup finds it here only when the two match.
                                nonPersistingLayouObjects.Add(loc.Guid, loc)
                            End If
                            lo = loc
                        End If

                    End If
                End If
                Return lo
            End Get

        End Property

        ''' <summary>
        ''' Key extraction for the KeyedCollection base: the Guid indexer, Contains, Add and
        ''' duplicate detection all use the object's Guid.
        ''' </summary>
        Protected Overloads Overrides Function GetKeyForItem(item As ILayoutObject) As Guid
            Return item.Guid
        End Function
    End Class
End Namespace
