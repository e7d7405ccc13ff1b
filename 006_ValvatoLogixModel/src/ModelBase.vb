' Base class for model objects, providing change notification, selection state and dirty tracking
' against the owning Document. Subclasses call one of two RaisePropertyChanged overloads: the
' one-argument form only notifies and marks the document dirty, while the three-argument form also
' records an undo/redo entry.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization

''' <summary>
''' IsReference lets the data contract serializer write shared references, such as the common
''' Document, once and restore them as single objects.
''' </summary>
<DataContract(IsReference:=True)>
Public MustInherit Class ModelBase
    Implements INotifyPropertyChanged
    Implements IExtensibleDataObject

#Region "Properties"

    Private _Document As Document
    <DataMember()>
    Public Property Document() As Document
        Get
            Return _Document
        End Get
        Set(value As Document)
            _Document = value
        End Set
    End Property

    ''' <summary>
    ''' Holds members unknown to this contract during deserialization, so they are written back when
    ''' the object is serialized again.
    ''' </summary>
    Public Property ExtensionData() As ExtensionDataObject _
        Implements IExtensibleDataObject.ExtensionData

    <IgnoreDataMember>
    Private _isSelected As Boolean = False

    <IgnoreDataMember>
    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            _isSelected = value
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

#End Region

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub RaisePropertyChanged(ByVal [property] As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs([property])) '#New for manual notifications

        ' Changes to selection or preview, and an empty property name, notify listeners without
        ' marking the document dirty.
        If Not Document Is Nothing Then
            Select Case [property]

                Case "PreviewImage" ' wird bei Serialisierung nicht abgespeichert.
                Case "IsSelected" 'wäre sinnlos und störend

                Case Else
                    If [property].Length > 0 Then
                        Document.IsDirty = True
                    End If

            End Select
        End If

    End Sub

    Protected Overridable Sub RaisePropertyChanged(ByVal [property] As String, oldValue As Object, newValue As Object)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs([property])) '#New for manual notifications


        If Not Document Is Nothing Then

            ' Without an undo journal, the change is neither recorded nor marks the document
            ' dirty.
            If Not Document.UndoRedoJournal Is Nothing Then
                Document.UndoRedoJournal.AddUndoRedoEntry(Me, [property], oldValue, newValue)
                Document.IsDirty = True
            End If

        End If

    End Sub


End Class
