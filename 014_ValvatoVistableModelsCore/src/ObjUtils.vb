Imports System.IO
''' <summary>
''' Finds the MTL file and texture files of an OBJ model and copies them together.
''' </summary>
Public NotInheritable Class ObjUtils

    ''' <summary>
    ''' Dieser Code geht davon aus, dass nur eine MTL-file pro objdatei gibt und nur edamit berücksichtigt wird
    ''' </summary>
    ''' <param name="objFileName"></param>
    ''' <returns>erstes Item davon ist die gefundene mtlfile, 2tes sind die Texturdateien dazu</returns>
    Public Shared Function GetFiles(objFileName As String) As Tuple(Of String, List(Of String))
        'Durchgang 1 OBJ-Datei nach mtl-file durchsuchen
        'Durchgang 2 mtl-file nach Texturdateien durchsuchen

        If (Not File.Exists(objFileName)) Then
            Return Tuple.Create("", New List(Of String))
        End If

        Dim mtlFile As String = "", mapFiles As New List(Of String)

        ' Only the first mtllib line counts; further material libraries are ignored.
        Dim mtlFileName = GetMtlFile(objFileName)
        If File.Exists(mtlFileName) Then 'Durchgang 1
            mtlFile = mtlFileName
            mapFiles = GetTextures(mtlFileName) 'Durchgang 2
        End If

        Return Tuple.Create(mtlFile, mapFiles)


    End Function

    ''' <summary>
    ''' returns cleaned mtllib filename from obj file if found or ""
    ''' </summary>
    ''' <param name="objFileName"></param>
    ''' <returns></returns>
    Public Shared Function GetMtlFile(objFileName As String) As String
        If (Not File.Exists(objFileName)) Then Return ""
        Dim mtllibFile As String = ""

        Using sr As New StreamReader(objFileName)
            While Not sr.EndOfStream
                Dim line = sr.ReadLine
                If Not String.IsNullOrEmpty(line) Then
                    Dim index As Integer = line.IndexOf("mtllib ")
                    If index > -1 Then
                        ' The rest of the line is taken as the name, so a name containing spaces
                        ' stays whole.
                        mtllibFile = line.Substring(index + Len("mtllib ")).Trim
                        Exit While
                    End If
                End If
            End While
        End Using

        Try 'makes path absolute
            ' Resolved relative to the OBJ folder, while an absolute mtllib path is kept as is.
            ' Without an mtllib line this yields the folder itself, which fails the file check
            ' below.
            mtllibFile = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(objFileName), mtllibFile))
        Catch ex As Exception
        End Try

        If File.Exists(mtllibFile) Then
            Return mtllibFile
        End If

        Return ""

    End Function

    ''' <summary>
    ''' returns cleaned texture filename from mtllibfile, returns only those which are existing. returns empty list, if no file found
    ''' </summary>
    ''' <param name="mtlFileName"></param>
    ''' <returns></returns>
    Public Shared Function GetTextures(mtlFileName As String) As List(Of String)
        If Not File.Exists(mtlFileName) Then Return New List(Of String)

        ' The trailing space requires an argument after the keyword.
        Dim mtlToSearch As New List(Of String)({"map_Ka ", "map_Kd ", "map_Ks ", "map_Ns ", "map_d ", "disp ", "decal ", "bump ", "refl "})
        Dim search = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Dim foundFiles As List(Of String)

        Dim mtlDir = Path.GetDirectoryName(mtlFileName)

        Using sr As New StreamReader(mtlFileName)
            While Not sr.EndOfStream
                Dim line = sr.ReadLine
                If Not String.IsNullOrEmpty(line) Then
                    For Each mtlFilter In mtlToSearch
                        If line.IndexOf(mtlFilter) > -1 Then
                            Dim tokens = line.Split(" ")
                            tokens = tokens.Where(Function(v) v.Trim.Length > 0).ToArray ' leere einträger löschen'
                            Dim textureFileName As String = ""
                            Try
                                ' The last token is the file name, which skips options written
                                ' before it. The path keeps its case; the duplicate check below
                                ' ignores case.
                                textureFileName = Path.GetFullPath(Path.Combine(mtlDir, tokens.Last))
                            Catch ex As Exception

                            End Try
                            ' A texture used by several maps or materials is listed once.
                            If Not search.ContainsKey(textureFileName) Then search.Add(textureFileName, textureFileName)
                        End If

                    Next

                End If
            End While
        End Using


        ' Entries are already absolute, so Combine returns them unchanged. Names that failed to
        ' resolve are dropped here.
        foundFiles = search.Values.Where(Function(r) File.Exists(Path.Combine(mtlDir, r))).ToList

        Return foundFiles
    End Function


    Shared Function CopyObjWithFilesToDir(objFilePath As String, targetDir As String) As Boolean 'relativ oder absolut
        If (Not File.Exists(objFilePath)) Then Return False

        Try
            Directory.CreateDirectory(targetDir)
        Catch ex As Exception
            Return False
        End Try

        'kopiere objfile'

        Try
            File.Copy(objFilePath, IO.Path.Combine(targetDir, Path.GetFileName(objFilePath)), True)
        Catch ex As Exception
            Return False
        End Try

        Dim mtlAndTextureFiles = GetFiles(objFilePath)
        ' An OBJ without a usable MTL counts as fully copied.
        If mtlAndTextureFiles.Item1 = "" Then Return True

        Dim mtlFile = mtlAndTextureFiles.Item1
        Dim baseDir = Path.GetDirectoryName(objFilePath)

        Dim success As Boolean = True
        ' And rather than AndAlso, so every file is still attempted after a failure.
        success = success And CopyWithStructure(baseDir, mtlFile, targetDir)

        For Each texFile In mtlAndTextureFiles.Item2
            success = success And CopyWithStructure(baseDir, texFile, targetDir)
        Next

        Return success

    End Function

    ''' <summary>
    ''' Copies a file that lies in baseDir or below it, recreating its subfolder under targetDir.
    ''' For example, C:\m\tex\a.png with baseDir C:\m goes to targetDir\tex\a.png.
    ''' </summary>
    Private Shared Function CopyWithStructure(baseDir As String, filePath As String, targetDir As String) As Boolean
        Dim targetFile As String = ""
        Dim currentDir = Path.GetFullPath(Path.GetDirectoryName(filePath))
        Dim realTargetDir As String = ""

        baseDir = Path.GetFullPath(baseDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        ' The appended separator keeps C:\m2 from counting as inside C:\m.
        If Not (String.Equals(currentDir, baseDir, StringComparison.OrdinalIgnoreCase) OrElse
                currentDir.StartsWith(baseDir & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)) Then
            Return False
        End If

        If (currentDir.Length > baseDir.Length) Then
            Dim relPath = currentDir.Substring(baseDir.Length)
            ' relPath begins with a separator, so concatenation is used. Combining with a rooted
            ' second path would discard targetDir.
            realTargetDir = Path.Combine(targetDir & relPath)
            Try
                Directory.CreateDirectory(realTargetDir)
            Catch ex As Exception
                Return False
            End Try
        ElseIf currentDir.Length = baseDir.Length Then
            'ordner existieren bereits, nicht erstellen'
            realTargetDir = targetDir
        Else
            Throw New ArgumentException()
        End If

        targetFile = IO.Path.Combine(realTargetDir, Path.GetFileName(filePath))
        Try
            File.Copy(filePath, targetFile, True)
        Catch ex As Exception
            Return False
        End Try

        Return File.Exists(targetFile)
    End Function

End Class
