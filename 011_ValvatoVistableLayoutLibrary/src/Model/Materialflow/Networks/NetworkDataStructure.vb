' Mutable list of networks behind INetworkDataStructure. Callers can replace the list through the
' property or set it to Nothing, and Add recreates a missing list before inserting.
Namespace Model.Materialflow.Networks
    Public Class NetworkDataStructure
        Implements INetworkDataStructure

        Private _networks As New List(Of Network)

        Sub New()
            Me._networks = New List(Of Network)
        End Sub

        Public Property Networks As List(Of Network) Implements INetworkDataStructure.Networks
            Get
                Return _networks
            End Get
            Set(value As List(Of Network))
                _networks = value
            End Set
        End Property

        Public Sub Add(network As INetwork) Implements INetworkDataStructure.Add
            ' Networks can only be Nothing here after a caller has assigned Nothing to the
            ' property.
            If Me.Networks Is Nothing Then
                Try
                    Me.Networks = New List(Of Network)
                Catch ex As Exception

                End Try
            End If
            Try
                ' The INetwork is narrowed to Network on insertion, so other INetwork
                ' implementations cause an InvalidCastException. Throw without an argument passes
                ' that exception on with its original stack trace.
                Me.Networks.Add(network)
            Catch ex As Exception
                Throw

            End Try

        End Sub
    End Class
End Namespace
