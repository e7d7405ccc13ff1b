''' <summary>
''' Extracts one part of a package into its own temp folder. Most failures are reported through
''' UnzipError and ErrorDescription instead of being thrown.
''' </summary>
Friend Class VtlUnzipper

	Friend Class UnzipVtlPartResult
		Public Property LayoutPath As String = ""
		Public Property PreviewPicturePath As String = ""
		Public Property DatabasePath As String = ""
		Public Property UnzipError As Boolean = False
		Public Property ErrorDescription As String = ""
	End Class

	Friend Enum UnzipVtlPartAction
		doLayout = 1
		doPreviewPicture = 2
		doDatabase = 3
	End Enum

	''' <summary>
	''' decompresses a single file within a structured visTABLEtouch package
	''' </summary>
	''' <param name="path">full file system path to package file (*.vtl)</param>
	''' <param name="uAction">defines kind of file to be extracted</param>
	''' <returns>decompressed file is decompressed to tmp folder</returns>
	Friend Function UnzipVtlPart(path As String, uAction As UnzipVtlPartAction) As UnzipVtlPartResult
		Dim res As UnzipVtlPartResult = New UnzipVtlPartResult
		' Any non-empty text is an error, and extraction is not attempted.
		Dim ErrStr = Valvato.Core.IO.Zip.VerifyArchive(path, True)	 ' kann check schon
		If ErrStr.Length > 0 Then
			res.ErrorDescription = ErrStr
			res.UnzipError = True
			Return res
		End If
		UnzipHelper(path, uAction, res)
		Return res
	End Function

	''' <summary>
	''' Every extension is four characters including the dot, matching the fixed four-character
	''' suffix check in UnzipHelper. A longer extension would never match.
	''' </summary>
	Private Function ExtensionWithDotFromUnzipAction(uAction As UnzipVtlPartAction) As String
		Select Case uAction
			Case UnzipVtlPartAction.doDatabase
				Return ".mdb"
			Case UnzipVtlPartAction.doLayout
				Return ".vsd"
			Case UnzipVtlPartAction.doPreviewPicture
				Return ".jpg"
			Case Else
				Return ""
		End Select
	End Function

	Private Sub UnzipHelper(path As String, action As UnzipVtlPartAction, ByRef result As UnzipVtlPartResult)
		Dim ContentList As New List(Of String)
		Try
			' If listing fails, the list stays empty and the result becomes "file not found in
			' archive".
			ContentList = Valvato.Core.IO.Zip.ContentList(path)
		Catch ex As Exception
		End Try
		Dim entryName = ""
		Dim iLocated As Boolean = False
		Dim ext As String = ExtensionWithDotFromUnzipAction(action)
		For Each item As String In ContentList
			' The first entry whose last four characters match, ignoring case, is taken, even if
			' it sits in a subfolder.
			If item.Length > 3 AndAlso item.Substring(item.Length - 4).ToLower = ext.ToLower Then
				iLocated = True
				entryName = item
				Exit For
			End If
		Next
		If iLocated = False Then
			result.ErrorDescription = "file not found in archive"
			result.UnzipError = True
			Return
		End If
		' unzip file
		' create tmp dir
		Dim TmpPath As String = IO.Path.Combine(IO.Path.GetTempPath, "visTABLEtouch", "unzip", Valvato.Core.Strings.NewGuid)
		' delete
		If IO.Directory.Exists(TmpPath) = True Then
			Try
				' A non-recursive delete fails on a non-empty folder; the existence checks below
				' decide the outcome.
				IO.Directory.Delete(TmpPath)
			Catch ex As Exception
				'exception ignorieren, er wird später behandelt
			End Try
		End If
		' create
		If IO.Directory.Exists(TmpPath) = False Then
			Try
				IO.Directory.CreateDirectory(TmpPath)
			Catch ex As Exception
				'exception ignorieren, er wird später behandelt.
			End Try
		End If
		If IO.Directory.Exists(TmpPath) = False Then
			result.ErrorDescription = "temporary unpack path could not be created"
			result.UnzipError = True
			Return
		End If

		' extract file
		Dim exception_thrown As Boolean = False
		Try
			exception_thrown = Not Valvato.Core.IO.Zip.DecompressOneEntry(path, TmpPath, entryName, "")
		Catch
			exception_thrown = True
		End Try
		If exception_thrown = True Then
			result.ErrorDescription = "error decompressing one entry"
			result.UnzipError = True
			Return
		End If
		' The extracted file is expected at the entry name with every backslash removed. For
		' example, "pics\preview.jpg" becomes "picspreview.jpg" directly in TmpPath.
		Dim extractedPath = IO.Path.Combine(TmpPath, entryName.Replace("\", ""))
		If IO.File.Exists(extractedPath) Then
			Select Case action
				Case UnzipVtlPartAction.doDatabase
					result.DatabasePath = extractedPath
				Case UnzipVtlPartAction.doLayout
					result.LayoutPath = extractedPath
				Case UnzipVtlPartAction.doPreviewPicture
					result.PreviewPicturePath = extractedPath
				Case Else
					result.UnzipError = True
					result.ErrorDescription = "wrong unzip action"
			End Select
		Else
			result.UnzipError = True
			result.ErrorDescription = "uncompressed file does not exist anymore"
		End If
	End Sub

End Class
