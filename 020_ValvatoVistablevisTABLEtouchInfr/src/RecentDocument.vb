' Describes one recent document and supplies a preview picture for it without blocking the caller.
' Reading PreviewPicturePath returns a cached picture if one exists under the temp folder;
' otherwise it starts a BackgroundWorker and returns a placeholder. The worker extracts the
' preview from the document archive through VtlUnzipper and swaps in the placeholder when the
' picture is unreadable or all black. The completion handler then sets PreviewPicturePath, which
' notifies bindings, and copies the chosen picture into the cache so the next read finds it there.
Imports System.Drawing
Imports Valvato.Vistable.TypeLibrary
Imports System.ComponentModel
Imports Prism.Mvvm

Public Class RecentDocument
	Inherits BindableBase
	Implements IRecentDocument

	Public Property FilePath As String Implements IRecentDocument.FilePath
	Public Property Description As String Implements IRecentDocument.Description
	Public Property FileName As String Implements IRecentDocument.FileName
	Public Property LastChange As DateTime Implements IRecentDocument.LastChange
	Private WithEvents bgw As BackgroundWorker

	Public Sub New()

	End Sub

	Public Sub New(path As String, desc As String)
		Me.FilePath = path
		' Only non-empty paths are inspected; I/O, argument and access errors are swallowed,
		' leaving FileName or LastChange unset.
		If path IsNot Nothing AndAlso path.Length >= 1 Then
			Try
				Me.FileName = IO.Path.GetFileName(path)
				Me.LastChange = IO.File.GetLastWriteTime(path)
			Catch ex1 As IO.IOException
			Catch ex2 As ArgumentException
			Catch ex3 As UnauthorizedAccessException
			Catch ex As Exception
				Throw ex
			End Try
		End If
		Me.Description = desc

	End Sub


	Public Property PreviewPicturePath As String Implements IRecentDocument.PreviewPicturePath
		Get
			'' erst versuchen, das bild aus dem Cache Path zu holen
			Dim cachedPicture = Me.CachePath(FilePath)
			' A cache hit updates the field without raising a change notification.
			If IO.File.Exists(cachedPicture) Then
				If _previewPicturePath <> cachedPicture Then
					_previewPicturePath = cachedPicture
				End If
				Return _previewPicturePath
			End If
			'' wenn nicht da im Cache, ist guter Zeitpunkt, um das aus der vtl zu holen
			bgw = New BackgroundWorker
			Dim task As New WorkerTask With {.VtlPath = Me.FilePath}
			bgw.RunWorkerAsync(task)
			' On the first read the field is still empty, so the placeholder is returned until the
			' worker finishes.
			If IO.File.Exists(_previewPicturePath) = False Then
				Return MakeDummyPicture()
			Else
				Return _previewPicturePath
			End If
		End Get
		Set(ByVal value As String)
			SetProperty(_previewPicturePath, value)
		End Set

	End Property

	Private _previewPicturePath As String = ""

	Private Function MakeDummyPicture() As String
		Dim dummyPath = IO.Path.Combine(IO.Path.GetTempPath, "visTABLEtouch", "dummy.png")
		If IO.Directory.Exists(IO.Path.GetDirectoryName(dummyPath)) = False Then
			Try
				IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(dummyPath))
			Catch ex As Exception
			End Try
		End If
		If IO.File.Exists(dummyPath) = False Then
			Try
				' Written only once; later calls reuse the file, and a failed write still returns
				' the path.
				My.Resources.newLayout.Save(dummyPath, Imaging.ImageFormat.Png)
			Catch ex As Exception
			End Try
		End If
		Return dummyPath
	End Function

	'' ist ausreichend weit raus als Sub, damit die Anwendung darauf warten kann
	Private Sub bgw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgw.DoWork
		Dim unzipper As New VtlUnzipper
		Dim task As WorkerTask = e.Argument
		Dim unzipResult As VtlUnzipper.UnzipVtlPartResult = unzipper.UnzipVtlPart(task.VtlPath, VtlUnzipper.UnzipVtlPartAction.doPreviewPicture)

		If unzipResult.UnzipError = False Then
			Dim thumbnail As Bitmap = Nothing
			Try
				' Scaling to 5 by 5 gives 25 pixels to test cheaply for an all-black picture.
				thumbnail = New Bitmap(Image.FromFile(unzipResult.PreviewPicturePath), New Size(5, 5))
			Catch ex As Exception
				task.PicturePath = MakeDummyPicture()
				e.Result = task
				Return
			End Try


			Dim isEmptyPicture As Boolean = True
			For x As Integer = 0 To 4
				For y As Integer = 0 To 4
					Dim c As Color = thumbnail.GetPixel(x, y)
					' Any sample with a non-zero colour channel means the picture has content;
					' both loops stop at the first such pixel.
					If c.R <> 0 OrElse c.G <> 0 OrElse c.B <> 0 Then
						isEmptyPicture = False
						Exit For
					End If
				Next
				If isEmptyPicture = False Then
					Exit For
				End If
			Next

			If isEmptyPicture Then
				' try to remove the empty cache file to be overwritten by dummy 
				Try
					' Removing any cached copy lets the completion handler, which copies only when
					' no cache file exists, store the placeholder in its place.
					IO.File.Delete(CachePath(task.VtlPath))
				Catch ex As Exception
				End Try
				task.PicturePath = MakeDummyPicture()
			Else
				task.PicturePath = unzipResult.PreviewPicturePath
			End If
		Else
			task.PicturePath = MakeDummyPicture()
		End If
		e.Result = task

	End Sub

	Private Sub bgw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgw.RunWorkerCompleted
		Dim task As WorkerTask = e.Result
		Me.PreviewPicturePath = task.PicturePath

		Dim cacheFile = Me.CachePath(task.VtlPath)
		' The placeholder is cached too, so a document without a usable preview shows it from the
		' cache on later reads.
		If IO.File.Exists(task.PicturePath) AndAlso IO.File.Exists(cacheFile) = False Then
			Try
				If IO.Directory.Exists(IO.Path.GetDirectoryName(cacheFile)) = False Then
					IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(cacheFile))
				End If
			Catch ex As Exception
			End Try
			Try
				IO.File.Copy(task.PicturePath, cacheFile)
			Catch ex As Exception
			End Try
		End If
	End Sub

	''' <summary>
	''' Carries the archive path into the worker and the chosen picture path back to the completion
	''' handler.
	''' </summary>
	Private Class WorkerTask
		Public Property VtlPath As String = ""
		Public Property PicturePath As String = ""
	End Class


	Private Function CachePath(vtlPath As String) As String
		Return IO.Path.Combine(IO.Path.GetTempPath, "visTABLEtouch", "document-preview", Valvato.Core.IO.File.FileHashFromAttributes(vtlPath) & ".jpg")
	End Function


End Class
