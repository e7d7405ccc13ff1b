' Holds the collection of views and the last view in one serializable object. The known-type entry
' lets the serializer handle the concrete View behind IView, and IsReference keeps a LastView that
' is also in Views as one shared object.
Imports Valvato.Vistable.TypeLibrary
Imports System.Runtime.Serialization
Imports System.Collections.ObjectModel

' Class just to store the Last view. This is not done with the ViewService so far.
<DataContract(IsReference:=True, Name:="ViewDataService", Namespace:="http://schemas.valvato.de/vistable/v1")>
<KnownType(GetType(Valvato.Vistable.TypeLibrary.View))>
Public Class ViewDataService

    Private _Views As ObservableCollection(Of IView)
    Private _LastView As IView

    <DataMember()>
    Public Property Views() As ObservableCollection(Of IView)
        Get
            Return _Views
        End Get
        Set(value As ObservableCollection(Of IView))
            _Views = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing checks that this view belongs to Views, and it may be Nothing.
    ''' </summary>
    <DataMember()>
    Public Property LastView() As IView
        Get
            Return _LastView
        End Get
        Set(value As IView)
            _LastView = value
        End Set
    End Property
End Class
