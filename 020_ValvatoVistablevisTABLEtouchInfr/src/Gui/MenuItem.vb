' Holds one menu entry for binding: a label, a target view name, a sort position, an icon, a
' visibility flag and the command to run. Name, Visibility and Command are written through the
' base class's SetProperty, so bindings are told when they change. Position, ViewName and Icon
' assign their fields directly and raise no change notification, so a later change to them only
' appears once a binding reads them again.
Imports Valvato.Vistable.TypeLibrary
Imports System.Windows.Media.Imaging
Imports Prism.Mvvm
Imports System.Windows.Input

Namespace Gui
    Public Class MenuItem

		Inherits BindableBase
		Implements IMenuItem


        Private _name As String
        Private _Position As Int32
        Private _ViewName As String
        Private _Icon As BitmapImage
		''' <summary>
		''' Starts as True, so an item is shown unless the five-argument constructor is given False.
		''' </summary>
		Private _visibility As Boolean = True

		Private _command As ICommand

        ''' <summary>
        ''' Sets each value through its property setter, so the notifying ones raise change events
        ''' even during construction; Command is left Nothing.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal viewName As String, ByVal position As Int32, ByVal icon As BitmapImage)
            Me.Name = name
            Me.ViewName = viewName
            Me.Position = position
            Me.Icon = icon
            Me.Visibility = True
        End Sub

        Public Sub New(ByVal name As String, ByVal viewName As String, ByVal position As Int32, ByVal icon As BitmapImage, visibility As Boolean)
            Me.Name = name
            Me.ViewName = viewName
            Me.Position = position
            Me.Icon = icon
            Me.Visibility = visibility
        End Sub

        Public Property Name() As String Implements IMenuItem.Name
            Get
                Return Me._name
            End Get
            Set(ByVal value As String)
                SetProperty(Of String)(_name, value)
            End Set
        End Property

        Public Property Position() As Integer Implements IMenuItem.Position
            Get
                Return Me._Position
            End Get
            Set(ByVal value As Integer)
                ' Plain assignment: unlike Name, a new position raises no PropertyChanged.
                Me._Position = value
            End Set
        End Property

        Public Property ViewName() As String Implements IMenuItem.ViewName
            Get
                Return Me._ViewName
            End Get
            Set(ByVal value As String)
                Me._ViewName = value
            End Set
        End Property

        Public Property Icon() As BitmapImage Implements IMenuItem.Icon
            Get
                Return Me._Icon
            End Get
            Set(ByVal value As BitmapImage)
                Me._Icon = value
            End Set
        End Property


		Public Property Visibility() As Boolean Implements IMenuItem.Visibility
			Get
				Return Me._visibility
			End Get
			Set(ByVal value As Boolean)
				SetProperty(Of Boolean)(_visibility, value)
			End Set
		End Property

		Public Property Command As ICommand Implements IMenuItem.Command
			Get
				Return Me._command
			End Get
			Set(value As ICommand)
				SetProperty(Of ICommand)(_command, value)
			End Set
		End Property
	End Class
End Namespace
