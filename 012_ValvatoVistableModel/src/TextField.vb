' TextField is a 3D layout object that holds a text and an optional font size. Both values mirror
' an engine proxy whenever UseProxy is true: getters re-read the proxy, setters write both the
' field and the proxy, and RetrieveDataFromProxy refreshes both fields in one step.
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

<DataContract(IsReference:=True), KnownType(GetType(PositionLayoutObjectBase))>
Public Class TextField
    Inherits PositionDimension3DLayoutObjectBase
    Implements ITextField

#Region "Constructor"
    Public Sub New(Optional proxy As IEngineProxy = Nothing)
        MyBase.New(proxy)
    End Sub
    Public Sub New(id As Guid, Optional proxy As IEngineProxy = Nothing)
        MyBase.New(id, "TextField", proxy)
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' The private fields are the serialized members, so serialization neither calls the proxy nor
    ''' applies the blank-text default. Name, ShowAreaLabel and ShowLabel have no DataMember and are
    ''' not serialized.
    ''' </summary>
    <DataMember(Name:="Text")>
    Private _text As String

    <DataMember(Name:="FontSize")>
    Private _fontSize As Nullable(Of Decimal)

    Public Property Text As String Implements ITextField.Text
        Get
            If UseProxy Then _text = Proxy.Text
            Return _text
        End Get
        Set(value As String)
            ' Null, empty or whitespace-only input is stored as the literal "Text", and that same
            ' value is pushed to the proxy.
            If String.IsNullOrWhiteSpace(value) Then value = "Text"
            _text = value
            If (UseProxy) Then Proxy.Text = value
        End Set
    End Property

    Public Property FontSize As Decimal? Implements ITextField.FontSize
        Get
            If UseProxy Then _fontSize = Proxy.FontSize
            Return _fontSize
        End Get
        Set(value As Decimal?)
            _fontSize = value
            If (UseProxy) Then Proxy.FontSize = value
        End Set
    End Property

    Public Property Name As String Implements ITextField.Name

    Public Property ShowAreaLabel As Nullable(Of Boolean) Implements ITextField.ShowAreaLabel

    Public Property ShowLabel As Nullable(Of Boolean) Implements ITextField.ShowLabel

#End Region

#Region "Methods"
    Public Sub DecreaseFontSize() Implements ITextField.DecreaseFontSize
        ' Dividing by 1.5 undoes IncreaseFontSize, so 18 becomes 12 and 12 becomes 18 again. A
        ' size of Nothing stays Nothing, because nullable arithmetic yields Nothing.
        FontSize = FontSize / 1.5
    End Sub

    Public Sub IncreaseFontSize() Implements ITextField.IncreaseFontSize
        FontSize = FontSize * 1.5
    End Sub

    Public Sub EqualizeFontSize() Implements ITextField.EqualizeFontSize
    End Sub

    Public Overrides Sub RetrieveDataFromProxy()
        MyBase.RetrieveDataFromProxy()

        If UseProxy Then
            _text = Proxy.Text
            _fontSize = Proxy.FontSize
        End If
    End Sub

    Public Overrides Sub RetrieveLegacyDataFromProxy()
        MyBase.RetrieveLegacyDataFromProxy()

        Dim legacyProxy = CType(MyBase.Proxy, ILegacyVisioProxy)
    End Sub
#End Region

End Class
