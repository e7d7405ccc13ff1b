' Stand-in for Prism's BindableBase and Prism.Regions.NavigationResult (Prism is not served here).
' Written from the project's callers.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace Prism.Mvvm

    ''' <summary>Base of bindable objects: SetProperty stores a value and raises PropertyChanged.</summary>
    Public MustInherit Class BindableBase
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>Stores the value and raises PropertyChanged when it differs; returns whether it changed.</summary>
        Protected Overridable Function SetProperty(Of T)(ByRef storage As T, value As T, <CallerMemberName> Optional propertyName As String = Nothing) As Boolean
            If EqualityComparer(Of T).Default.Equals(storage, value) Then Return False
            storage = value
            RaisePropertyChanged(propertyName)
            Return True
        End Function

        ''' <summary>Raises PropertyChanged for the named property.</summary>
        Protected Sub RaisePropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace

Namespace Prism.Regions

    ''' <summary>The outcome of a navigation request, handed to its callback.</summary>
    Public Class NavigationResult
    End Class

End Namespace
