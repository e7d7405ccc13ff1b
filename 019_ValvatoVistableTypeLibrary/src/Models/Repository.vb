' Models a folder that holds libraries. The path is stored without trailing backslashes. The
' libraries sit in a replaceable observable collection that also serves as the hierarchy children.
' Caption is recomputed on every read from live file-system checks: the folder's existence is
' tested first, and only an existing folder is then classified as network, the shared
' application-data models folder, or a plain path. Display labels follow the current thread's
' culture, German for "de" and English otherwise.
Namespace Models

    Public Class Repository
        Inherits HierarchyElementBase

        Implements IRepository

        Private _basePath As String
        Private _libraries As New ObjectModel.ObservableCollection(Of ILibrary)

        ''' <summary>
        ''' A null path throws here. All trailing backslashes are removed, so "D:\lib\\" becomes
        ''' "D:\lib" and a drive root "C:\" becomes "C:".
        ''' </summary>
        Public Sub New(ByVal path As String)
            ' ベースパスの末尾の"\"を除外
            _basePath = path.TrimEnd("\"c)
        End Sub

        Public ReadOnly Property BasePath() As String Implements IRepository.BasePath
            Get
                Return _basePath
            End Get
        End Property

        Public ReadOnly Property IsNetwork As Boolean Implements IRepository.IsNetwork
            Get
                ' Any failure counts as not networked; a relative base path has an empty root,
                ' which DriveInfo rejects, so it yields False.
                Try
                    Dim info As New IO.DriveInfo(IO.Path.GetPathRoot(BasePath))
                    Return info.DriveType = IO.DriveType.Network
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

        Public Property Libraries() As ObjectModel.ObservableCollection(Of ILibrary) Implements IRepository.Libraries
            Get
                Return _libraries
            End Get
            Set(ByVal value As ObjectModel.ObservableCollection(Of ILibrary))
                _libraries = value
            End Set
        End Property

        Public ReadOnly Property Available As Boolean Implements IRepository.Available
            Get
                ' Checked against the disk on each read, so a folder removed later reports False
                ' without any event being raised.
                Return New IO.DirectoryInfo(BasePath).Exists
            End Get
        End Property

#Region "IRepository メンバ"

        Public Overrides Function ToString() As String
            Return "Repository: " & BasePath
        End Function

        Public Overrides ReadOnly Property Caption As String
            Get
                ' A folder that does not exist always shows the not-available label, even on a
                ' network drive.
                If Available Then
                    If IsNetwork Then
                        Return BasePath
                    ElseIf BasePath.ToLower.TrimEnd("\"c) = (IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "visTABLE\models\")).ToLower.TrimEnd("\"c) Then
                        Return MyLibLabel
                    Else
                        Return BasePath
                    End If
                Else
                    Return NotAvailLabel
                End If
            End Get
        End Property

        Public ReadOnly Property Children() As System.Collections.Generic.IEnumerable(Of IHierarchyElement)
            Get
                Return Libraries
            End Get
        End Property

        Private ReadOnly Property NetworkLabel As String
            Get
                ' Only the two-letter language counts, so "de-AT" and "de-CH" both get German.
                Select Case Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName
                    Case "de"
                        Return "Netzwerk"
                    Case Else
                        Return "Network"
                End Select
            End Get
        End Property

        Private ReadOnly Property MyLibLabel As String
            Get
                Select Case Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName
                    Case "de"
                        Return "Meine Bibliothek"
                    Case Else
                        Return "My library"
                End Select
            End Get
        End Property

        Private ReadOnly Property LocalLabel As String
            Get
                Select Case Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName
                    Case "de"
                        Return "Lokal"
                    Case Else
                        Return "Local"
                End Select
            End Get
        End Property

        Private ReadOnly Property NotAvailLabel As String
            Get
                Select Case Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName
                    Case "de"
                        Return "Nicht verfügbar"
                    Case Else
                        Return "Not available"
                End Select
            End Get
        End Property

#End Region

    End Class

End Namespace
