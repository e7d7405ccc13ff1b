' Two nested helpers of Converter let older saved data be loaded with the current types.
' LegacyXmlReader wraps another XmlReader, held in inner, and forwards every call to it. While
' doing so it renames underscore-prefixed legacy element and attribute names and rewrites old data
' contract namespaces to the current ones. The renaming happens inside the property getters as
' each node is read, so no state is kept between nodes. DummyProxy is an IEngineProxy that only
' reports the object type it was built with, and it stores or silently drops everything else.
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.Threading
Imports System.Windows
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports devDept.Geometry
Imports Valvato.Logix.Model
Imports Valvato.Vistable.BasicObjectProperties
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.Touch.BasicObject
Imports Valvato.Vistable.Touch.UserCell
Imports Valvato.Vistable.UI.Wpf.LayoutExplorer
Imports Valvato.Vistable.visTABLEtouch.Infrastructure
Imports Prism.Events

Partial Public Class Converter
    Partial Private Class LegacyXmlReader
        Inherits System.Xml.XmlReader

        ''' <summary>
        ''' Maps the legacy field names to the current property names. For example, "_posZ" becomes
        ''' "PosZ", while "_zHeight" becomes "zHeight" and keeps its lowercase z. Any name not
        ''' listed passes through unchanged, including underscore names such as "_other". The
        ''' mapping applies to whatever node inner is on, so attributes are renamed as well as
        ''' elements.
        ''' </summary>
        Public Overrides ReadOnly Property LocalName As String
            Get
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
                    Case "_networkName"
                        Return "NetworkName"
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
                    ' Only these three single-letter names reach this branch, so removing the
                    ' underscore leaves just "X", "Y" or "Z".
                    Case "_X", "_Y", "_Z"
                        Return inner.LocalName.Replace("_", "")
                    Case Else
                        Return inner.LocalName
                End Select
            End Get
        End Property

        Public Overrides ReadOnly Property NamespaceURI As String
            Get
                ' The order of the replacements matters. The infrastructure namespace is first
                ' folded into the type library name, so the later type library replacement carries
                ' it to the same target. The Structures and Primitives URIs are rewritten before
                ' the shorter type library URI they start with. If that order were swapped, the
                ' general rule would match first and leave a mangled ".Structures" suffix. The
                ' LayoutObjectTypes URI is likewise handled before its shorter prefix.
                Return inner.NamespaceURI.Replace("Valvato.Vistable.visTABLEtouch.Infrastructure", "Valvato.Vistable.TypeLibrary").Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary.Structures", "http://schemas.valvato.de/vistable/typeLibrary/structures").Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary.Primitives", "http://schemas.valvato.de/vistable/typeLibrary/primitives").Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary", "http://schemas.valvato.de/vistable/typeLibrary").Replace("http://schemas.datacontract.org/2004/07/visTABLEtouch.NET.LayoutObjectTypes", "http://schemas.valvato.de/vistable/v1/model").Replace("http://schemas.datacontract.org/2004/07/visTABLEtouch.NET", "http://schemas.valvato.de/vistable/v1/model")
            End Get
        End Property

        Public Overrides ReadOnly Property NameTable As Xml.XmlNameTable
            Get
                ' The name table, node type, prefix, read state and value are all passed through
                ' unchanged. Text content and attribute values are therefore never rewritten; only
                ' names and namespaces are.
                Return inner.NameTable
            End Get
        End Property

        Public Overrides ReadOnly Property NodeType As Xml.XmlNodeType
            Get
                Return inner.NodeType
            End Get
        End Property

        Public Overrides ReadOnly Property Prefix As String
            Get
                Return inner.Prefix
            End Get
        End Property

        Public Overrides ReadOnly Property ReadState As Xml.ReadState
            Get
                Return inner.ReadState
            End Get
        End Property

        Public Overrides ReadOnly Property Value As String
            Get
                Return inner.Value
            End Get
        End Property

        Public Overrides Sub Close
            inner.Close
        End Sub

        Public Overrides Sub ResolveEntity
            inner.ResolveEntity
        End Sub

        ''' <summary>
        ''' Attribute lookups hand the caller's name straight to inner. They match against the names
        ''' in the underlying document, not against the renamed names that LocalName reports.
        ''' </summary>
        Public Overrides Function GetAttribute(i As Integer) As String
            Return inner.GetAttribute(i)
        End Function

        Public Overrides Function GetAttribute(name As String) As String
            Return inner.GetAttribute(name)
        End Function

        ''' <summary>
        ''' The namespace argument is also not translated back. It is compared against the namespace
        ''' URIs as they appear in the source document.
        ''' </summary>
        Public Overrides Function GetAttribute(name As String, namespaceURI As String) As String
            Return inner.GetAttribute(name, namespaceURI)
        End Function

        Public Overrides Function LookupNamespace(prefix As String) As String
            ' Uses the same replacement chain as NamespaceURI so that resolving a prefix agrees
            ' with the namespace reported on nodes. When the prefix is unknown, the
            ' null-conditional operator returns Nothing for the whole chain without calling
            ' Replace.
            Return inner.LookupNamespace(prefix)?.Replace("Valvato.Vistable.visTABLEtouch.Infrastructure", "Valvato.Vistable.TypeLibrary").Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary.Structures", "http://schemas.valvato.de/vistable/typeLibrary/structures").Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary.Primitives", "http://schemas.valvato.de/vistable/typeLibrary/primitives").Replace("http://schemas.datacontract.org/2004/07/Valvato.Vistable.TypeLibrary", "http://schemas.valvato.de/vistable/typeLibrary").Replace("http://schemas.datacontract.org/2004/07/visTABLEtouch.NET.LayoutObjectTypes", "http://schemas.valvato.de/vistable/v1/model").Replace("http://schemas.datacontract.org/2004/07/visTABLEtouch.NET", "http://schemas.valvato.de/vistable/v1/model")
        End Function

        ''' <summary>
        ''' Attribute navigation follows inner directly. After any move, LocalName and NamespaceURI
        ''' report the renamed values for the new position.
        ''' </summary>
        Public Overrides Function MoveToAttribute(name As String) As Boolean
            Return inner.MoveToAttribute(name)
        End Function

        Public Overrides Function MoveToAttribute(name As String, ns As String) As Boolean
            Return inner.MoveToAttribute(name, ns)
        End Function

        Public Overrides Function MoveToElement() As Boolean
            Return inner.MoveToElement
        End Function

        Public Overrides Function MoveToFirstAttribute() As Boolean
            Return inner.MoveToFirstAttribute()
        End Function

        Public Overrides Function MoveToNextAttribute() As Boolean
            Return inner.MoveToNextAttribute
        End Function

        ''' <summary>
        ''' Only advances inner. All renaming is computed on demand by the property getters for the
        ''' node that inner is currently on.
        ''' </summary>
        Public Overrides Function Read() As Boolean
            Return inner.Read
        End Function

        Public Overrides Function ReadAttributeValue() As Boolean
            Return inner.ReadAttributeValue
        End Function
    End Class

    ''' <summary>
    ''' Stands in for an engine proxy where only an object type string is needed. Writes are kept in
    ''' plain auto-properties or discarded, and no member triggers any further behaviour.
    ''' </summary>
    Private Class DummyProxy
        Implements IEngineProxy

        ''' <summary>
        ''' Set once in the constructor; it is the only value this class reports that was supplied
        ''' from outside.
        ''' </summary>
        Private _objectType As String

        Public Sub New(objectType As String)
            _objectType = objectType
        End Sub

        ''' <summary>
        ''' The getter has no Return, so it yields the default Guid value.
        ''' </summary>
        Public ReadOnly Property [Guid] As Guid Implements IEngineProxy.Guid
            Get

            End Get
        End Property

        Public ReadOnly Property VistableType As String Implements IEngineProxy.VistableType
            Get
                Return _objectType
            End Get
        End Property

        ''' <summary>
        ''' The assigned layout object is discarded and cannot be read back.
        ''' </summary>
        Public WriteOnly Property LayoutObject As LayoutObjectTypes.ILayoutObject Implements IEngineProxy.LayoutObject
            Set(value As LayoutObjectTypes.ILayoutObject)

            End Set
        End Property

        ''' <summary>
        ''' These auto-properties just keep whatever is assigned. Nothing reacts to the changes.
        ''' </summary>
        Public Property Color2D As String Implements IEngineProxy.Color2D

        Public Property Layer As ILayer Implements IEngineProxy.Layer

        Public Property PosX As Integer Implements IEngineProxy.PosX

        Public Property PosY As Integer Implements IEngineProxy.PosY

        Public Property PosZ As Integer Implements IEngineProxy.PosZ

        Public Property Angle As Double Implements IEngineProxy.Angle

        Public Property Width As Integer Implements IEngineProxy.Width

        Public Property Length As Integer Implements IEngineProxy.Length

        Public Property zHeight As Integer Implements IEngineProxy.zHeight

        ''' <summary>
        ''' This read-only auto-property is never assigned in the constructor, so it stays at zero.
        ''' </summary>
        Public ReadOnly Property Area As Decimal Implements IEngineProxy.Area

        Public Property IsAreaLocked As Boolean Implements IEngineProxy.IsAreaLocked

        ''' <summary>
        ''' This is also never assigned, so it stays False.
        ''' </summary>
        Public ReadOnly Property IsFlowMember As Boolean Implements IEngineProxy.IsFlowMember

        Public Property Name As String Implements IEngineProxy.Name

        Public Property FontSize As Decimal Implements IEngineProxy.FontSize

        Public Property ShowAreaLabel As Boolean Implements IEngineProxy.ShowAreaLabel

        Public Property ShowLabel As Boolean Implements IEngineProxy.ShowLabel

        ''' <summary>
        ''' Transparent, Shadow and Visible are write-only, and their setters drop the value.
        ''' </summary>
        Public WriteOnly Property Transparent As Boolean Implements IEngineProxy.Transparent
            Set(value As Boolean)

            End Set
        End Property

        Public WriteOnly Property Shadow As Boolean Implements IEngineProxy.Shadow
            Set(value As Boolean)

            End Set
        End Property

        Public WriteOnly Property Visible As Boolean Implements IEngineProxy.Visible
            Set(value As Boolean)

            End Set
        End Property

        Public Property Text As String Implements IEngineProxy.Text

        Public Property Notify3D As Boolean Implements IEngineProxy.Notify3D

        ''' <summary>
        ''' Lock, Unlock, AreaTypeChanged, Delete and AttributesChanged have empty bodies, so
        ''' calling them has no effect on the proxy.
        ''' </summary>
        Public Sub Lock Implements IEngineProxy.Lock

        End Sub

        Public Sub Unlock Implements IEngineProxy.Unlock

        End Sub

        Public Sub AreaTypeChanged Implements IEngineProxy.AreaTypeChanged

        End Sub

        Public Sub Delete Implements IEngineProxy.Delete

        End Sub

        Public Sub AttributesChanged Implements IEngineProxy.AttributesChanged

        End Sub

    End Class

End Class
