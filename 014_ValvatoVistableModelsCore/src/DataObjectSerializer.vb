' Keeps a file-backed cache of hashes that identify a master by its GUID, angle, width, length
' and, when present, its Visio binary asset, and it extracts Visio shape data from a clipboard
' data object. The cache is an XML-serialized list of strings in the app data folder.
' EnforceCacheEntry rewrites that file, and CacheEntryIsValid either rereads it or uses the
' snapshot loaded by ReadCacheOnce. ClipFormat maps a Visio application version to the clipboard
' format name that SerializeToArray searches for.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Interop
Imports System.Xml.Serialization
Imports Valvato.Core
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives

Public Class DataObjectSerializer

#Region "ClipFormat Section, GUID and its separator"

    Private Shared _GuidSeparator As String = "|"

    ''' <summary>
    ''' Replace , split etc. !
    ''' </summary>
    ''' <value>
    ''' The <see cref="string"/>.
    ''' </value>
    Shared ReadOnly Property GuidSeparator As String
        Get
            Return _GuidSeparator
        End Get
    End Property

    Private Shared _TaskCommand As String = "-task"

    ''' <summary>
    ''' Replace , split etc. !
    ''' </summary>
    ''' <value>
    ''' The <see cref="string"/>.
    ''' </value>
    Shared ReadOnly Property TaskCommand As String
        Get
            Return _TaskCommand
        End Get
    End Property

#End Region

#Region "Cache Management"

    Private Shared ReadOnly Property CacheFile As String = Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "atvccache.xml")
    ''' <summary>
    ''' Snapshot filled only by ReadCacheOnce; EnforceCacheEntry never updates it, so it can lag
    ''' behind the file until ReadCacheOnce runs again.
    ''' </summary>
    Private Shared _currentCacheItems As New List(Of String)

    Public Shared Function CacheEntryIsValid(value As Master, Optional readFromInternalDataStructure As Boolean = False) As Boolean

        If Not readFromInternalDataStructure Then
            ' Rereads and deserializes the cache file on every call, so a missing file means no
            ' master is valid.
            Return CurrentCacheItems().Contains(MasterHash(value))
        Else
            Return _currentCacheItems.Contains(MasterHash(value))
        End If

    End Function

    Public Shared Sub ReadCacheOnce()
        _currentCacheItems = CurrentCacheItems()

    End Sub

    Private Shared Function CurrentCacheItems() As List(Of String)

        ' A missing file yields an empty list rather than an error, so the first EnforceCacheEntry
        ' starts a fresh cache.
        If File.Exists(CacheFile) Then

            Dim ret As New List(Of String)

            Dim serializer = New XmlSerializer(ret.GetType)
            Using sr = File.OpenRead(CacheFile)

                Dim buffer = DirectCast(serializer.Deserialize(sr), List(Of String))
                ret.AddRange(buffer)

            End Using

            Return ret

        Else
            Return New List(Of String)
        End If

    End Function

    Public Shared Function MasterHash(value As IMaster) As String
        Dim ret As String = value.Guid.ToString & "_"
        ' Invariant culture keeps the decimal separator fixed, e.g. angle 90, width 1.5, length 2
        ' give "<guid>_90_1.5_2" on any machine.
        ret &= value.Angle.ToString(Globalization.CultureInfo.InvariantCulture) & "_"
        ret &= value.Width.ToString(Globalization.CultureInfo.InvariantCulture) & "_"
        ret &= value.Length.ToString(Globalization.CultureInfo.InvariantCulture)

        'also, hash asset
        Dim visioBinaryAsset = FileAsset.GetAsset(value, FileAssetTypes.VisioBinary)

        If visioBinaryAsset IsNot Nothing Then
            ' The cast requires value to be a Master whenever it has a VisioBinary asset; the
            ' asset path is resolved against that master's BasePath.
            Dim completeVisioAssetFileName = Path.Combine(DirectCast(value, Master).BasePath, visioBinaryAsset.Path)
            ret &= Global.Valvato.Core.IO.File.FileHashFromAttributes(completeVisioAssetFileName)
        End If

        'replace invalid chars in this hash
        Dim invalidChars = New String(Path.GetInvalidFileNameChars) & New String(Path.GetInvalidPathChars)
        Dim expr = New Regex(String.Format("[{0}]", Regex.Escape(invalidChars)))
        ' Every character invalid in a file name or path becomes "-", so the hash is usable as a
        ' file name.
        ret = expr.Replace(ret, "-")


        Return ret

    End Function

    Public Shared Sub EnforceCacheEntry(value As IMaster)
        Dim cacheItems As List(Of String) = CurrentCacheItems()
        Dim hash As String = MasterHash(value)

        ' Duplicates are never written; the file is only touched when the hash is new.
        If cacheItems.Contains(hash) Then
            ' nop
        Else
            cacheItems.Add(hash)

            Dim serializer = New XmlSerializer(cacheItems.GetType)
            Using sr = File.OpenWrite(CacheFile)
                serializer.Serialize(sr, cacheItems)
            End Using

        End If

    End Sub

#End Region

#Region ". Serializer"

    Public Shared Function SerializeToArray(value As DataObject, ByVal visioApplicationVersion As Int16) As Byte()

        Dim expectedFormat As String = ClipFormat(visioApplicationVersion)

        For Each actualFormat As String In value.GetFormats(False)
            ' An unsupported version gives an empty expected format, so no format matches and the
            ' function returns Nothing; otherwise the first format whose name contains the
            ' expected one wins.
            If expectedFormat <> "" AndAlso actualFormat.Contains(expectedFormat) Then

                Using oms As MemoryStream = value.GetData(actualFormat)

                    ' A matching format with no data is skipped and the search continues with the
                    ' next format.
                    If oms IsNot Nothing Then
                        Return oms.ToArray
                    End If

                End Using

            End If
        Next

        Return Nothing

    End Function

#End Region

    Public Shared Function ClipFormat(ByVal visioApplicationVersion As Int16) As String

        Dim ret As String = ""

        ' Versions 15 and 16 share one format name, and any other version yields an empty string.
        Select Case visioApplicationVersion
            Case 14
                ret = "Visio 11.0 Shapes"
            Case 15, 16
                ret = "Visio 15.0 Shapes"
        End Select

        Return ret

    End Function

    ''' <summary>
    ''' Uses the same version groups as ClipFormat, with an empty string for unsupported versions.
    ''' </summary>
    Public Shared Function VisioAssetFileName(ByVal visioApplicationVersion As Int16) As String

        Select Case visioApplicationVersion
            Case 14
                Return "visioAsset.binl"
            Case 15, 16
                Return "visioAsset.bin"
            Case Else
                Return ""
        End Select

    End Function

End Class
