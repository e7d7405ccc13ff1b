' Reduces and reports on the contents of an Eyeshot viewport layout. OptimizeScene merges the
' entities inside blocks, then regenerates and redraws the scene, while the two GetStats overloads
' build a text report. The per-type counts live in shared dictionaries. The entity-array GetStats
' resets them on each call before the recursive CountEntites fills them, so CountEntites relies on
' that reset having run first.
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports devDept.Graphics
Imports System.Diagnostics
Imports System.Text

Partial Public NotInheritable Class Optimizer

    Shared blockCount As Dictionary(Of String, Integer)

    Public Shared Sub OptimizeScene(vpl As ViewportLayout)

        Dim sw = New Stopwatch()
        sw.Start()

        For Each b In vpl.Blocks

            ' Only blocks in which no entity names a material are merged, and the merged list
            ' replaces the block's entities. Regen then rebuilds the graphics after the change.
            If Not b.Entities.Any(Function(entity) entity.MaterialName <> "") Then
                b.Entities = Optimizer.MergeEntities(b.Entities, vpl.Materials, True)
            End If

        Next

        vpl.Entities.Regen(Nothing)

        vpl.Invalidate()

        sw.Stop()

    End Sub

    Public Shared Function GetStats(vpl As ViewportLayout) As String

        Dim s = New StringBuilder()

        s.Append(Optimizer.GetStats(vpl.Entities.ToArray(), vpl.Blocks))

        Dim entCount, vertCount, triCount As Integer
        vpl.Entities.GetStats(vpl.Blocks, entCount, vertCount, triCount)

        s.AppendLine("Vertices: " & vertCount)
        s.AppendLine("Triangles: " & triCount)
        s.AppendLine("Materials: " & vpl.Materials.Count)

        Return s.ToString()

    End Function

    Public Shared Function GetStats(entityList As Entity(), blocks As BlockKeyedCollection) As String

        Dim s = New StringBuilder()

        blockCount = New Dictionary(Of String, Integer)()
        typeCount = New Dictionary(Of Type, Integer)()
        Dim allEntityCount As Integer = 0
        For Each [ent] In entityList
            allEntityCount += CountEntites([ent], blocks)
        Next
        s.AppendLine("Overall Entities: " & allEntityCount)

        For Each entCount In typeCount
            s.AppendLine(entCount.Key.ToString() & ": " & entCount.Value)
        Next

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Count base entities in entity or its sub entites if it is
    ''' instance of class BlockReference.
    ''' </summary>
    ''' 
    ''' <param name="ent">An entity probably block reference.</param>
    ''' <param name="blocks"></param>
    ''' 
    ''' <returns>Number of base entities in entity.</returns>
    Private Shared Function CountEntites(ent As Entity, ByRef blocks As BlockKeyedCollection) As Integer
        ' Starts at 1 for the entity itself and adds the recursive count of its block's entities,
        ' so a reference to a block of two lines returns 3. A block referenced twice is counted
        ' twice.
        Dim result As Integer = 1

        If Not typeCount.ContainsKey(ent.GetType()) Then
            typeCount.Add(ent.GetType(), 1)
        Else
            typeCount([ent].GetType()) += 1
        End If

        If TypeOf [ent] Is BlockReference Then
            Dim bRef As BlockReference = DirectCast([ent], BlockReference)
            For Each blockEntity In blocks(bRef.BlockName).Entities
                result += CountEntites(blockEntity, blocks)
            Next
        End If
        Return result
    End Function

    Private Shared typeCount As Dictionary(Of Type, Integer)
End Class
