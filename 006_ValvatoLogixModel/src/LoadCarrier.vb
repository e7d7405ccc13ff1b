' Represents a named load carrier in a document. Constructing one registers it in the document's
' load-carrier autocomplete journal, and renaming passes the old and new values so the change
' enters the undo journal.
Imports System.Xml.Serialization
Imports System.Runtime.Serialization


<DataContract(Name:="LoadCarrier")>
Public Class LoadCarrier
    Inherits ModelBase

    Sub New(document As Document, name As String)
        Me.Document = document
        Me.Name = name

        Me.Document.AutoCompleteJournalLoadCarrier.Add(New AutoCompleteEntryLoadCarrier(Me))
    End Sub

#Region "Properties"

    <OptionalField> Dim _name As String

    <DataMember()> Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            Dim oldValue As String = _name
            _name = value
            RaisePropertyChanged("Name", oldValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Collects the transports of all product lines whose LoadCarrier equals this instance by
    ''' Equals, scanning the whole production program on each call.
    ''' </summary>
    Private Function GetRelatedTransports() As IList(Of Transport)

        Dim transports As New List(Of Transport)

        For Each pl As ProductLine In
            Me.Document.ProductionProgram.ProductLines

            For Each t As Transport In pl.Transports
                If Me.Equals(t.LoadCarrier) Then
                    transports.Add(t)
                End If
            Next
        Next

        Return transports

    End Function

#End Region

End Class
