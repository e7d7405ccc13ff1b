' Serializable document metadata: a title, notes, a version, additional entries and a maximum
' arrow width, each reached through the IMetaData interface and written under the DataMember names
' given here.
Imports System.Runtime.Serialization

Namespace LayoutDocument
    <DataContract(Name:="MetaData")>
    Public Class MetaData
        Implements IMetaData


        <DataMember(Name:="Additional")>
        Public Property Additional As System.Collections.Generic.List(Of IMetaData.AdditionalMetaData) Implements IMetaData.Additional

        <DataMember(Name:="Notes")>
        Public Property Notes As String Implements IMetaData.Notes

        ''' <summary>
        ''' The backing field has no DataMember attribute, so the title is serialized only through
        ''' this property.
        ''' </summary>
        <DataMember(Name:="Title")>
        Public Property Title() As String Implements IMetaData.Title
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                _title = value
            End Set
        End Property

        <DataMember(Name:="Version")>
        Public Property Version As IMetaData.VersionClass Implements IMetaData.Version

        Private _maxArrowWidth As Long = 0
        <DataMember(Name:="MaxArrowWidth")>
        Public Property MaxArrowWidth() As Long Implements IMetaData.MaxArrowWidth
            Get
                Return _maxArrowWidth
            End Get
            Set(ByVal value As Long)
                If (value < 0) Then
                    Throw New ArgumentOutOfRangeException("arrow width cannot be negative.")
                End If

                _maxArrowWidth = value
            End Set
        End Property

        Private _title
    End Class
End Namespace
