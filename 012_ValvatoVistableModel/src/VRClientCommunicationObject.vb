' VRClientCommunicationObject is a message envelope that pairs a Commands value with a payload
' object and travels as XML produced by DataContractSerializer. SerializeForTransfer turns an
' instance into that XML followed by a form-feed character, and BuildUp turns received XML back
' into an instance. Because DTO is typed Object, the KnownType list on the class lets the
' serializer write and read the concrete payload types.
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Messages3D
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports System.IO
Imports System.Runtime.Serialization

''' <summary>
''' Each concrete type that can appear in DTO, or be reached from it, must be listed here, because
''' the serializer rejects data-contract types it does not know.
''' </summary>
<DataContract(),
KnownType(GetType(VRDTOObjectScale)),
KnownType(GetType(VRDTOGenericAdd)),
KnownType(GetType(VRDTOObjectZMove)),
KnownType(GetType(VRDTOCamera3DPositionRotationPitch)),
KnownType(GetType(VRDTOCameraFieldOfView)),
KnownType(GetType(VRDTOCameraInitialization)),
KnownType(GetType(VRDTOCameraPitch)),
KnownType(GetType(VRDTOCameraZMove)),
KnownType(GetType(VRDTOObjectRename)),
KnownType(GetType(VRDTOObjectRemove)),
KnownType(GetType(VRDTOObjectColor)),
KnownType(GetType(VRDTOObjectMove2DRotate)),
KnownType(GetType(VRDTOObjectDuplicate)),
KnownType(GetType(VRDTOObjectVisibility)),
KnownType(GetType(VRDTOObjectSelect)),
KnownType(GetType(VRDTOObjectDeselect)),
KnownType(GetType(VRDTOObjectShadowVisibility)),
KnownType(GetType(VRDTOGridSetup)),
KnownType(GetType(VRDTOInitialization)),
KnownType(GetType(VRDTOObjectTextProperties)),
KnownType(GetType(VRDTOObjectDxfLayerVisibility)),
KnownType(GetType(VRDTOArrayProxy)),
KnownType(GetType(VRDTOTrackingShot)),
KnownType(GetType(VRDTOTrackingShotCancel)),
KnownType(GetType(VRDTORevTrackingShotFinished)),
KnownType(GetType(VRDTOObjectTransparency)),
KnownType(GetType(VRDTOFlows)),
KnownType(GetType(VRDTOLayerAdd)),
KnownType(GetType(VRDTOLayerRemove)),
KnownType(GetType(VRDTOLayerVisibility)),
KnownType(GetType(VRDTOLayerLock)),
KnownType(GetType(VRDTOLayerRename)),
KnownType(GetType(VRDTOObjectTransferToLayer)),
KnownType(GetType(VRDTORevCameraPositionRotationPitch)),
KnownType(GetType(VRDTORevObjectPick)),
KnownType(GetType(VRDTORevObjectZMove)),
KnownType(GetType(LayerConfiguration)),
KnownType(GetType(PhysicalLayoutObject)),
KnownType(GetType(TextField)),
KnownType(GetType(FileAsset)),
KnownType(GetType(Polygon)),
KnownType(GetType(TextField)),
KnownType(GetType(DxfObject)),
KnownType(GetType(LayoutCamera)),
KnownType(GetType(Measurement))>
Public Class VRClientCommunicationObject
    Private _Command As Commands
    <DataMember()>
    Public Property Command() As Commands
        Get
            Return _Command
        End Get
        Set(value As Commands)
            _Command = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object so one envelope fits every command; its runtime type must be one of the
    ''' KnownType entries above.
    ''' </summary>
    Private _DTO As Object
    <DataMember()>
    Public Property DTO() As Object
        Get
            Return _DTO
        End Get
        Set(value As Object)
            _DTO = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Shared Function BuildUp(content As String) As VRClientCommunicationObject
        Return Deserialize(content)
    End Function

    ''' <summary>
    ''' Serializes with the runtime type of Me into a memory stream, then rewinds it and reads the
    ''' whole stream back as text through a reader opened on that same stream.
    ''' </summary>
    Private Function Serialize() As String
        Using stream As New IO.MemoryStream
            Using sr As New IO.StreamReader(stream)
                ' take care for the type passed to this serializer instance
                ' => this should be your (most probably) Base-Type!
                Dim contractser As New DataContractSerializer(Me.GetType)

                ' serialize object to MemoryStream...
                contractser.WriteObject(stream, Me)

                ' jump to beginning of stream
                stream.Position = 0

                ' finally read serialized object from MemoryStram
                Return sr.ReadToEnd
            End Using
        End Using
    End Function

    Private Shared Function Deserialize(content As String) As VRClientCommunicationObject
        Using stream As New IO.MemoryStream()
            Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(content)
            stream.Write(data, 0, data.Length)
            ' The string was written as UTF-8 bytes, which leaves the stream at its end. Rewinding
            ' to 0 is needed, otherwise ReadObject would find no data.
            stream.Position = 0

            ' the serializer to de-serialize object is defined with
            ' the expected type of object
            ' => if you want to have different types... specify the
            '    base type here and define derived types using KnownType attributes!
            '    otherwise your DataContractSerializer instance will fail!
            Dim contractser As New DataContractSerializer(GetType(VRClientCommunicationObject))

            ' de-serialize object from stream into defined type
            Return CType(contractser.ReadObject(stream), VRClientCommunicationObject)
        End Using
    End Function

    ''' <summary>
    ''' IgnoreDataMember marks this property as not part of the serialized data.
    ''' </summary>
    <IgnoreDataMember()>
    Public ReadOnly Property SerializeForTransfer() As String
        Get
            ' Appends a form-feed character after the XML text.
            Return Serialize() + vbFormFeed
        End Get
    End Property

End Class
