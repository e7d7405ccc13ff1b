Imports System.Windows
Imports Microsoft.Win32

Namespace IO
    Public Module FileDialog

        ''' <summary>
        ''' opens a file dialog and gets one selected file
        ''' </summary>
        ''' <param name="filter">wpf dialog filter, example: "All supported bitmaps (*.jpg;*.jpeg;*.png;*.gif;*.bmp)|*.jpg;*.jpeg;*.png;*.gif;*.bmp"</param>
        ''' <param name="initialDirectory">initial selected dir</param>
        ''' <param name="ownerWindow">wpf owner window which starts the file dialog</param>
        ''' <param name="title">title of dialog</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OpenFile(Optional filter As String = "*.*", Optional initialDirectory As String = Nothing, Optional ownerWindow As Window = Nothing, Optional title As String = "") As String

            Dim result = ""
            Dim dlg As New OpenFileDialog()

            ' title must not be Nothing; its default is empty.
            If title.Length > 0 Then
                dlg.Title = title
            End If

            ' "*.*" marks the no-filter case; it is not in the description|pattern form the Filter
            ' property requires. An invalid filter string is ignored, and the dialog then shows
            ' all files.
            If filter <> "*.*" Then
                Try
                    dlg.Filter = filter
                Catch
                End Try
            End If

            ' Only an existing directory is applied. GetFullPath resolves a relative one against
            ' the current directory.
            If Not initialDirectory Is Nothing Then
                If System.IO.Directory.Exists(initialDirectory) = True Then
                    dlg.InitialDirectory = System.IO.Path.GetFullPath(initialDirectory)
                End If
            End If

            If ownerWindow IsNot Nothing Then
                ' ShowDialog returns a nullable Boolean. Nothing, like False, means the user
                ' cancelled, and the result stays "".
                If dlg.ShowDialog(ownerWindow) Then
                    result = dlg.FileName
                End If
            Else
                If dlg.ShowDialog Then
                    result = dlg.FileName
                End If
            End If


            Return result
        End Function

        ''' <summary>
        ''' opens a file dialog and gets multiple selected files
        ''' </summary>
        ''' <param name="filter">wpf dialog filter, example: "All supported bitmaps (*.jpg;*.jpeg;*.png;*.gif;*.bmp)|*.jpg;*.jpeg;*.png;*.gif;*.bmp"</param>
        ''' <param name="initialDirectory">initial selected dir</param>
        ''' <param name="ownerWindow">wpf owner window which starts the file dialog</param>
        ''' <param name="title">title of dialog</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OpenFileMulti(Optional filter As String = "*.*", Optional initialDirectory As String = Nothing, Optional ownerWindow As Window = Nothing, Optional title As String = "") As List(Of String)

            Dim result As New List(Of String)
            Dim dlg As New OpenFileDialog()
            dlg.Multiselect = True
            If title.Length > 0 Then
                dlg.Title = title
            End If

            If filter <> "*.*" Then
                Try
                    dlg.Filter = filter
                Catch
                End Try
            End If

            If Not initialDirectory Is Nothing Then
                If System.IO.Directory.Exists(initialDirectory) = True Then
                    dlg.InitialDirectory = System.IO.Path.GetFullPath(initialDirectory)
                End If
            End If

            If ownerWindow IsNot Nothing Then
                If dlg.ShowDialog(ownerWindow) Then
                    ' On cancel the returned list stays empty.
                    result = dlg.FileNames.ToList
                End If
            Else
                If dlg.ShowDialog Then
                    result = dlg.FileNames.ToList
                End If
            End If


            Return result
        End Function

        ''' <summary>
        ''' Saves a file
        ''' </summary>
        ''' <param name="filter">wpf dialog filter, example: "All supported bitmaps (*.jpg;*.jpeg;*.png;*.gif;*.bmp)|*.jpg;*.jpeg;*.png;*.gif;*.bmp"</param>
        ''' <param name="initialDirectory">initial selected dir</param>
        ''' <param name="Title">title of dialog</param>
        ''' <param name="initialFileName"></param>
        ''' <param name="defaultExtension"></param>
        ''' <param name="ownerWindow">wpf owner window which starts the file dialog</param>
        ''' <param name="selectedFilter">selected filter of dialog</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SaveFile(Optional filter As String = "*.*", Optional initialDirectory As String = "c:\", Optional Title As String = "", Optional initialFileName As String = "", Optional defaultExtension As String = "", Optional ownerWindow As Window = Nothing, Optional ByRef selectedFilter As String = "") As String


            Dim result = ""
            Dim dlg As New SaveFileDialog()


            If Title.Length > 0 Then
                dlg.Title = Title
            End If

            If filter <> "*.*" Then
                Try
                    dlg.Filter = filter
                Catch
                End Try
            End If
            ' The default c:\ is used only if it exists.
            If initialDirectory <> "" Then
                If System.IO.Directory.Exists(initialDirectory) = True Then
                    dlg.InitialDirectory = System.IO.Path.GetFullPath(initialDirectory)
                End If
            End If
            If initialFileName <> "" Then dlg.FileName = initialFileName
            ' DefaultExt is added when the entered name has no extension.
            If defaultExtension <> "" Then dlg.DefaultExt = defaultExtension
            If ownerWindow IsNot Nothing Then
                ' selectedFilter is assigned only when the user confirms the dialog.
                If dlg.ShowDialog(ownerWindow) Then
                    ' With no filter set, Split yields one empty string, so selectedFilter becomes
                    ' "".
                    Dim strings As String() = Split(dlg.Filter, "|")
                    ' Filter alternates description and pattern, and FilterIndex starts at 1, so
                    ' the description sits at (index - 1) * 2. With "Text|*.txt|All|*.*" and index
                    ' 2 this is strings(2) = "All".
                    selectedFilter = strings((dlg.FilterIndex - 1) * 2)
                    result = dlg.FileName
                End If
            Else
                If dlg.ShowDialog Then
                    Dim strings As String() = Split(dlg.Filter, "|")
                    selectedFilter = strings((dlg.FilterIndex - 1) * 2)
                    result = dlg.FileName
                End If
            End If


            Return result
        End Function
    End Module
End Namespace
