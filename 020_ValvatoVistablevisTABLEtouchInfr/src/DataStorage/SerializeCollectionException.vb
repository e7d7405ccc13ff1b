Namespace DataStorage

    Public Class SerializeCollectionException
        Inherits Exception

        ''' <summary>
        ''' Entries stay in the order added. An entry's exception can be Nothing, because the
        ''' manager records a service's LastException as it is.
        ''' </summary>
        Private _exceptions As IList(Of Tuple(Of Exception, IStorageService)) = New Generic.List(Of Tuple(Of Exception, IStorageService))

        Public Sub AddException(ex As Exception, source As IStorageService)
            _exceptions.Add(New Tuple(Of Exception, IStorageService)(ex, source))
        End Sub

        Public ReadOnly Property Exceptions As IList(Of Tuple(Of Exception, IStorageService))
            Get
                Return _exceptions
            End Get
        End Property

        ''' <summary>
        ''' Gives some more detail about the inner (hidden) exception
        ''' </summary>
        ''' <value></value>
        ''' <returns>
        ''' If no exceptions were collected this property will return Nothing,
        ''' otherwise it returns an exception summarizing the collected exceptions
        ''' </returns>
        ''' <remarks></remarks>
        Public ReadOnly Property InnerException As Object
            Get
                ' Each read builds a new summary holding only the count, for example "Catched 3
                ' exceptions…". The base InnerException is hidden only for callers typed as this
                ' class.
                If _exceptions IsNot Nothing AndAlso _exceptions.Count > 0 Then
                    Return New Exception("Catched " & _exceptions.Count & " exceptions during serialization. You can go through the Exceptions Property, to get the exception and source for each exception occured during serialization.")
                Else : Return Nothing
                End If
            End Get
        End Property


    End Class

End Namespace
