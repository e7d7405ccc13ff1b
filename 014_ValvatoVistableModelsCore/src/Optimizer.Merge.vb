Imports System.Drawing
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Graphics

Partial Public NotInheritable Class Optimizer

    ''' <summary>
    ''' Merges the meshes of an entity list into one mesh per colour, so a block is drawn with as
    ''' few entities as it has colours. Other entities are kept as they are, in their order; the
    ''' merged mesh of a colour takes the place of that colour's first mesh.
    ''' </summary>
    ''' <param name="entities">Entities of a block.</param>
    ''' <param name="materials">Materials of the viewport.</param>
    ''' <param name="createMaterials">True: each merged mesh gets a material of its colour, added to materials when missing.</param>
    ''' <returns>The new entity list; the given meshes stay unchanged.</returns>
    Public Shared Function MergeEntities(entities As EntityList, materials As MaterialKeyedCollection, createMaterials As Boolean) As EntityList
        Dim result As New EntityList
        Dim merged As New Dictionary(Of Color, Mesh)

        For Each ent In entities
            Dim m = TryCast(ent, Mesh)
            If m Is Nothing Then
                result.Add(ent)
            ElseIf merged.ContainsKey(m.Color) Then
                merged(m.Color).MergeWith(m)
            Else
                Dim first = DirectCast(m.Clone(), Mesh)
                merged.Add(m.Color, first)
                result.Add(first)
            End If
        Next

        If createMaterials Then
            For Each kv In merged
                Dim name = "merged_" & kv.Key.ToArgb().ToString("X8")
                If Not materials.Contains(name) Then materials.Add(New Material(name, kv.Key))
                kv.Value.MaterialName = name
            Next
        End If

        Return result
    End Function

End Class
