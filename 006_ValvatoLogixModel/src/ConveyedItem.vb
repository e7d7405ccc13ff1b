Imports System.Runtime.Serialization

''' <summary>
''' The item a transport conveys. Like a load carrier, every new item adds an autocomplete entry
''' to its document, so later imports and edits find it by name.
''' </summary>
<DataContract(Name:="ConveyedItem")>
Public Class ConveyedItem
    Inherits ModelBase

    Sub New(document As Document, name As String)
        Me.Document = document
        Me.Name = name

        Me.Document.AutoCompleteJournal.Add(New AutoCompleteEntryConveyedItem(Me))
    End Sub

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

End Class
