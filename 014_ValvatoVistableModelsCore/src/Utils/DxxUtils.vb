' Prepares entities read from an Autodesk file for use and filters out those that are not worth
' keeping. SetupReader clears line type names, renames a conflicting "Standard" layer and gives
' unnamed text styles a font. GetValidEntities drops points and zero-length lines.
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Namespace Utils
Public NotInheritable Class DxxUtils

    Public Shared Sub SetupReader(ra As ReadAutodesk)

        For Each b As Block In ra.Blocks
            For Each e As Entity In b.Entities

                e.LineTypeName = Nothing
            Next
        Next
        For Each e As devDept.Eyeshot.Entities.Entity In ra.Entities

            e.LineTypeName = Nothing
        Next

        For Each ln In ra.Layers
            ln.LineTypeName = Nothing
        Next

        'rename layer standard until it has no match

        For Each ln In ra.Layers

            ' Only the first "Standard" layer is renamed, with underscores appended until the name
            ' is unused, e.g. "Standard__" when "Standard_" already exists.
            If ln.Name = "Standard" Then

                Dim prefix As String = ln.Name & "_"
                Do While (ra.Layers.Any(Function(lny) lny.Name = prefix))
                    prefix &= "_"
                Loop

                ln.Name = prefix
                Exit For
            End If

        Next


        For Each ts In ra.TextStyles

            ' Text styles with no font family fall back to Tahoma, and the font file reference is
            ' cleared along with it.
            If String.IsNullOrWhiteSpace(ts.FontFamilyName) Then
                ts.FontFamilyName = "Tahoma"
                ts.FileName = Nothing
            End If

        Next

    End Sub

    Public Shared Function GetValidEntities(ra As ReadAutodesk) As Entity()
        Dim ret As New List(Of Entity)

        For Each e As Entity In ra.Entities

            If TypeOf e Is Point Then

                'ignore
                Continue For

            ElseIf TypeOf e Is Line Then
                ' Exact comparison with zero keeps lines of tiny nonzero length.
                If Not CType(e, Line).Length.Equals(0) Then
                    ret.Add(e)
                End If

            Else

                ret.Add(e)

            End If

        Next

        Return ret.ToArray

    End Function
End Class
End Namespace
