Imports System.IO
Imports Valvato
Imports System.Data.SqlClient
Imports System.Collections.ObjectModel
Imports Valvato.Vistable.TypeLibrary
Imports System.Runtime.Serialization
Imports Valvato.Core
Imports System.Xml
Imports Valvato.Core.IO
Imports Valvato.Core.Logging

Public Class DocumentProviderService
    Implements IDocumentProviderService
    ''' <summary>
    ''' Archives whose entry has another name are treated as holding no planning data, and opening
    ''' them starts a new document.
    ''' </summary>
    Public Const XML_ZIPENTRYNAME As String = "platin_v1.xml"

    Dim knownTypeList As New List(Of Type)
    ''' <summary>
    ''' Assigning through Document rather than _document runs the post-deserialization init.
    ''' </summary>
    Private _document As Document
    Public Property Document As Document Implements IDocumentProviderService.Document
        Get
            Return _document
        End Get
        Set(value As Document)
            _document = value
            ' An AutoCompleteJournal of Nothing marks a document that has not been initialized
            ' yet. A Nothing document is stored without init, as CloseDocument relies on.
            If (_document IsNot Nothing AndAlso _document.AutoCompleteJournal Is Nothing) Then
                'in case of deserialization the collection is not initialized:
                _document.InitAfterDeserialized()
            End If
        End Set
    End Property
    Private _LoggingService As ILoggingService
    Private Property Logger As ILoggingService
        Get
            Return _LoggingService
        End Get
        Set(value As ILoggingService)
            _LoggingService = value
        End Set
    End Property

    ''' <summary>
    ''' Only appears in log lines, so an empty value just leaves the session blank.
    ''' </summary>
    Public Property EndPointAddressShort As String = "" Implements IDocumentProviderService.EndPointAddressShort

    Public Sub New(ByVal loggingService As ILoggingService)
        Logger = loggingService

        knownTypeList.Add(GetType(ProductionProgram))
        knownTypeList.Add(GetType(ProductLine))
    End Sub

    Public Sub New()
        Logger = New LoggingService()

        knownTypeList.Add(GetType(ProductionProgram))
        knownTypeList.Add(GetType(ProductLine))
    End Sub


    Public Sub NewDocument() Implements IDocumentProviderService.NewDocument
        Me.Document = New Document()

        ' The default transport types of the new document are kept for the new program.
        Dim defaultTransportTypes As ObservableCollection(Of TransportType) = Me.Document.ProductionProgram.TransportTypeList

        Me.Document.ProductionProgram = New ProductionProgram(Me.Document) With {.Name = Localization.Strings.newProductionProgram, .Duration = Valvato.Localization.Strings.year}

        Me.Document.ProductionProgram.TransportTypeList = defaultTransportTypes

        ' The setup above marks the document dirty, so this must come last or a fresh document
        ' would count as unsaved.
        Me.Document.IsDirty = False
    End Sub

    Public Sub OpenDocument(ByVal fullFilePath As String, resources As List(Of Resource)) Implements IDocumentProviderService.OpenDocument

        Try
            Logger.WriteToLogFile("DocumentProviderService.OpenDocument: " & fullFilePath & " Session=" & EndPointAddressShort, "DocumentProviderService.OpenDocument")
        Catch ex As Exception

        End Try

        'check if the archive contains the .platin_v1.xml entry (current version)
        'the entry is extracted to a temp file first

        Dim contentList As New List(Of String)
        Try
            ' If listing fails, contentList stays empty and the archive is handled as having no
            ' data.
            contentList = Zip.ContentList(fullFilePath)
        Catch ex As Exception
            Logger.WriteToLogFile("DocumentProviderService.OpenDocument Zip.ContentList failed: " & ex.ToString(), "DocumentProviderService.OpenDocument")
        End Try

        If (Not contentList.Contains(XML_ZIPENTRYNAME)) Then
            'found no data => new document
            Logger.WriteToLogFile("DocumentProviderService.OpenDocument: no logix data found => new document", "DocumentProviderService.OpenDocument")
            NewDocument()
        Else
            'there is at least one xml file
            'extract into temp file first

            Dim entryExtractionTargetFile As String = Path.GetTempFileName()
            Try
                Zip.DecompressOneEntry(fullFilePath, Path.GetDirectoryName(entryExtractionTargetFile), XML_ZIPENTRYNAME, Path.GetFileName(entryExtractionTargetFile))
            Catch ex As Exception
                Logger.WriteToLogFile("DocumentProviderService.OpenDocument DecompressEntry failed: " & ex.ToString(), "DocumentProviderService.OpenDocument")
            End Try

            'in case of reading error during decompression the entry file won't exist
            If (System.IO.File.Exists(Path.Combine(entryExtractionTargetFile))) Then
                ' Deserialize returns Nothing on any read error, so Document can be Nothing after
                ' this.
                Document = Deserialize(Path.Combine(entryExtractionTargetFile))
            End If

            'in case this document is to be combined with resources, then resources must be added before Me.Document.IsDirty=False
            '"at background" document will be stored again if dirty flag goes to true
            If (Document IsNot Nothing) Then
                ' Runs even when the setter has already initialized the document.
                Document.InitAfterDeserialized()
                If (resources IsNot Nothing) Then
                    If (resources.Count > 0) Then
                        DocumentMaintenance.RecoverLostResourceNames(Document, resources)
                    End If
                End If
                Document.IsDirty = False
            End If

            'safe copy of deserialized file
            Dim visTABLEtouchBackupPath As String = ""
            Dim visTABLEtouchBackupFile As String = ""
            Try
                visTABLEtouchBackupPath = Path.Combine(Path.GetTempPath(), "visTABLEtouch\logixDataBackup")
                If (Not Directory.Exists(visTABLEtouchBackupPath)) Then
                    Directory.CreateDirectory(visTABLEtouchBackupPath)
                End If
                ' A GUID name keeps repeated opens and saves from overwriting earlier backups.
                visTABLEtouchBackupFile = Path.Combine(visTABLEtouchBackupPath, Valvato.Core.Strings.NewGuid() & ".xml")
            Catch ex As Exception
                'Backup did not work. This is just in case we need to analyse the data. We can live with that, open the file as new file and continue.
                visTABLEtouchBackupFile = Path.GetTempFileName()
            End Try
            Try
                ' Must run before the extracted entry is deleted below, because that file is the
                ' copy source.
                System.IO.File.Copy(entryExtractionTargetFile, visTABLEtouchBackupFile)
            Catch ex As Exception
            End Try
            If (System.IO.File.Exists(visTABLEtouchBackupFile)) Then
                Try
                    Valvato.Core.IO.File.WriteTextToFile(Path.Combine(PublicSettingsProperty.Settings.LoggingPath, "logixDataBackup.log"), Date.Now.ToString & " OpenDoc: " & fullFilePath & " => " & visTABLEtouchBackupFile & vbCrLf)
                Catch ex As Exception
                End Try
            End If

            Try
                System.IO.File.Delete(entryExtractionTargetFile)
            Catch ex As Exception
            End Try
        End If

        'after completed open process: always update file path
        If (Document IsNot Nothing) Then
            ' Also runs when a new document was started, so a later save writes back into this
            ' archive.
            Document.FullFilePath = fullFilePath
        End If
    End Sub

    ''' <summary>
    ''' Throws when Document is Nothing, because Document is used outside any Try from here on.
    ''' </summary>
    Public Overridable Sub SaveDocument(ByVal isSavedFromVistableGui As Boolean) Implements IDocumentProviderService.SaveDocument
        'NOTE: Document.FullFilePath will be used!
        'does not allow to save file at another location

        Try
            Logger.WriteToLogFile("DocumentProviderService.SaveDocument BEGIN Session=" & EndPointAddressShort, "DocumentProviderService.SaveDocument")
        Catch ex As Exception

        End Try

        Try
            Logger.WriteToLogFile("DocumentProviderService.SaveDocument Path=" & Document.FullFilePath, "DocumentProviderService.SaveDocument")
        Catch ex As Exception

        End Try

        Document.IsSavedFromVistableGui = isSavedFromVistableGui

        ' Safety backup of the data before saving
        Dim visTABLEtouchBackupPath As String = ""
        Dim visTABLEtouchBackupFile As String = ""
        Try
            visTABLEtouchBackupPath = Path.Combine(Path.GetTempPath(), "visTABLEtouch\logixDataBackup")
            If (Not Directory.Exists(visTABLEtouchBackupPath)) Then
                Directory.CreateDirectory(visTABLEtouchBackupPath)
            End If
            visTABLEtouchBackupFile = Path.Combine(visTABLEtouchBackupPath, Valvato.Core.Strings.NewGuid() & ".xml")
        Catch ex As Exception
            'Backup did not work. This is just in case we need to analyse the data. We can live with that, open the file as new file and continue.
            visTABLEtouchBackupFile = Path.GetTempFileName()
        End Try

        Try
            ' The same file is both the kept backup and the source for the zip entry, so it is
            ' written before any check that can abort the save.
            Me.Serialize(visTABLEtouchBackupFile)
        Catch ex As Exception
            Try
                Logger.WriteToLogFile("Me.Serialize failed.", "DocumentProviderService.SaveDocument")
            Catch
            End Try

            Throw New Exception("Me.Serialize failed.", ex)
        End Try

        ' Checked after serializing so the backup exists even when the save is refused.
        If (Document.FullFilePath.Length < 1) Then
            Try
                Logger.WriteToLogFile("Document file path not set.", "DocumentProviderService.SaveDocument")
            Catch
            End Try
            Throw New Exception("Document file path not set.")
        End If

        'Added safety backup with time stamp before overwriting the original zip file
        Try
            Valvato.Core.IO.File.WriteTextToFile(Path.Combine(PublicSettingsProperty.Settings.LoggingPath, "logixDataBackup.log"), Date.Now.ToString & " SaveDoc: " & Document.FullFilePath & " => " & visTABLEtouchBackupFile & vbCrLf)
        Catch ex As Exception
        End Try

        Dim content As String = ""
        Try
            content = Document.ContentDetails
            Logger.WriteToLogFile("Details before zipping: " & content, "DocumentProviderService.SaveDocument")
        Catch ex As Exception
            Logger.WriteToLogFile("Content before exception. " & ex.ToString, "DocumentProviderService.SaveDocument")
        End Try

        Dim saveResult As Boolean = False
        Try
            ' Only the planning entry is replaced. Any other archive content is left to the Zip
            ' helper.
            saveResult = Zip.AddAndReplaceOneEntry(Document.FullFilePath, visTABLEtouchBackupFile, XML_ZIPENTRYNAME)
        Catch ex As Exception
            saveResult = False
            Try
                Logger.WriteToLogFile("Valvato.Core.IO.Zip.AddAndReplaceOneEntry failed.", "DocumentProviderService.SaveDocument")
            Catch
            End Try
            Throw New Exception("Valvato.Core.IO.Zip.AddAndReplaceOneEntry failed.", ex)
        End Try
        ' A False result is treated like an exception, so callers only see success when the entry
        ' was written.
        If (Not saveResult) Then
            Try
                Logger.WriteToLogFile("Valvato.Core.IO.Zip.AddAndReplaceOneEntry failed (saveResult=False).", "DocumentProviderService.SaveDocument")
            Catch
            End Try
            Throw New Exception("Valvato.Core.IO.Zip.AddAndReplaceOneEntry failed (saveResult=False).")
        End If

        ' Reached only after the archive update succeeded. On every failure path the document
        ' stays dirty.
        Document.IsDirty = False
        Try
            Logger.WriteToLogFile("DocumentProviderService.SaveDocument DONE: " & Document.FullFilePath & " Session=" & EndPointAddressShort, "DocumentProviderService.SaveDocument")
        Catch ex As Exception

        End Try
    End Sub


    Public Sub CloseDocument() Implements IDocumentProviderService.CloseDocument
        Me.Document = Nothing
    End Sub

    Private Function Deserialize(fullFilePath As String) As Document Implements IDocumentProviderService.Deserialize
        Dim deserializedDocument As Document = Nothing
        Using tr As New StreamReader(fullFilePath)
            ' Passing True as the fifth argument preserves object references, so shared objects
            ' and cycles come back as single instances. Serialize must keep the same settings or
            ' saved files will not read back.
            Dim serializer As New DataContractSerializer(GetType(Document), Nothing, Int32.MaxValue, False, True, Nothing)
            Try
                ' Every exception is swallowed, so a corrupt entry gives Nothing instead of an
                ' error.
                deserializedDocument = CType(serializer.ReadObject(tr.BaseStream), Document)
            Catch ex As SerializationException
            Catch ex As Exception
                'we must handle all other deserialization errors here before .vmp file will
                'finally enter a corrupt state

            End Try
            tr.Close()
        End Using
        Return deserializedDocument
    End Function

    Private Sub Serialize(path As String) Implements IDocumentProviderService.Serialize
        'now only needed for serialization in regular operation:
        Dim serializer As New DataContractSerializer(GetType(Document), Nothing, Int32.MaxValue, False, True, Nothing)

        Dim settings As New XmlWriterSettings
        settings.Indent = True
        ' Disposing the writer flushes it, so the file is complete before SaveDocument passes it
        ' to the zip step.
        Using writer As XmlWriter = XmlWriter.Create(path, settings)
            serializer.WriteObject(writer, Me.Document)
        End Using


    End Sub
End Class
