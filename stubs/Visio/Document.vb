' Stand-in for Microsoft.Office.Interop.Visio: the application (InvisibleApp), its documents and
' settings. A document is saved and opened in a plain XML form of this stand-in (.vsd/.vss can't be read).
Imports System.Runtime.InteropServices

Public Class Application
    ''' <summary>The system clipboard, shared by all instances as Windows shares it.</summary>
    Friend Shared ReadOnly Clipboard As New List(Of Shape)

    Public Sub New()
        Documents = New Documents(Me)
    End Sub

    Public ReadOnly Property Documents As Documents
    Public ReadOnly Property Settings As New ApplicationSettings
    Public ReadOnly Property Addons As New Addons(Me)
    Public Property AlertResponse As Short
    Public Property EventsEnabled As Short = -1
    Public Property AutoRecoverInterval As Integer
    Public Property UndoEnabled As Boolean = True
    Public Property ShowChanges As Boolean = True
    Public Property Visible As Boolean

    Public ReadOnly Property Version As String
        Get
            ' Fixed in this stub; Visio reports the version of the running installation.
            Return "16.0"
        End Get
    End Property

    ''' <summary>The major version that Version states (16 for "16.0").</summary>
    Public ReadOnly Property TypelibMinorVersion As Short
        Get
            ' This stub gives the major part of Version, where Visio gives the minor version of
            ' its type library.
            Return CShort(Version.Split("."c)(0))
        End Get
    End Property

    ''' <summary>The last opened or added document that is not a docked stencil.</summary>
    Public ReadOnly Property ActiveDocument As Document
        Get
            Return Documents.List.LastOrDefault(Function(d) Not d.Docked)
        End Get
    End Property

    Public ReadOnly Property ActivePage As Page
        Get
            Dim d = ActiveDocument
            If d Is Nothing OrElse d.Pages.Count = 0 Then Throw New COMException("No active page.", &H86DB0BBC)
            ' Always the first page of ActiveDocument here; Visio gives the page shown in the
            ' active window.
            Return d.Pages(1)
        End Get
    End Property

    ''' <summary>Runs a command; only 1671 (new drawing) is known.</summary>
    Public Sub DoCmd(commandID As Short)
        ' Any command other than 1671 throws here, while Visio runs it.
        If commandID <> 1671 Then Throw New NotSupportedException("DoCmd " & commandID)
        Documents.Add("")
    End Sub

    Public Sub Quit()
        For Each d In Documents.List.ToList()
            d.Close()
        Next
    End Sub
End Class

Public Class InvisibleApp
    Inherits Application
End Class

Public Class InvisibleAppClass
    Inherits InvisibleApp
End Class

Public Class ApplicationSettings
    Friend RasterWidth, RasterHeight As Double
    Public Property RasterExportQuality As Integer = 100

    ''' <summary>
    ''' Empty in this stub: every argument is ignored, so raster exports never take a custom
    ''' resolution, unlike Visio.
    ''' </summary>
    Public Sub SetRasterExportResolution(resolution As VisRasterExportResolution, Optional width As Double = 0, Optional height As Double = 0, Optional resolutionUnits As VisRasterExportResolutionUnits = 0)
    End Sub

    ''' <summary>The pixel size of raster exports (otherwise 96 pixels per inch of the shapes).</summary>
    Public Sub SetRasterExportSize(size As VisRasterExportSize, Optional width As Double = 0, Optional height As Double = 0, Optional sizeUnits As VisRasterExportSizeUnits = 0)
        ' Only the width and height are kept; size and sizeUnits are ignored, so they always count
        ' as pixels.
        RasterWidth = width : RasterHeight = height
    End Sub
End Class

Public Class Addons
    Private ReadOnly _app As Application
    Friend Sub New(app As Application)
        _app = app
    End Sub
    Default Public ReadOnly Property Item(nameOrIndex As Object) As Addon
        Get
            Return New Addon(_app, CStr(nameOrIndex))
        End Get
    End Property
End Class

''' <summary>An add-on; only "Export to AutoCAD DWG" runs: it exports the active page (and its document's masters) to the file given.</summary>
Public Class Addon
    Private ReadOnly _app As Application
    Friend Sub New(app As Application, name As String)
        _app = app : Me.Name = name
    End Sub
    Public ReadOnly Property Name As String
    Public Sub Run(argString As String)
        If Name <> "Export to AutoCAD DWG" Then Throw New COMException("Add-on not found: " & Name, &H86DB03F0)
        _app.ActivePage.Export(argString)
    End Sub
End Class

Public Class Style
    Private ReadOnly _sheet As New Shape(Nothing, VisShapeTypes.visTypeShape)
    Public ReadOnly Property Cells(localeSpecificCellName As String) As Cell
        Get
            Return _sheet.Cells(localeSpecificCellName)
        End Get
    End Property
End Class

Public Class Document
    Private ReadOnly _styles As New Dictionary(Of String, Style)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(app As Application)
        Application = app
        Pages = New Pages(Me)
        Masters = New Masters(Me)
        DocumentSheet = New Shape(Me, VisShapeTypes.visTypeDoc)
    End Sub

    Public ReadOnly Property Application As Application
    Public ReadOnly Property Pages As Pages
    Public ReadOnly Property Masters As Masters
    Public ReadOnly Property DocumentSheet As Shape
    Public ReadOnly Property Colors As New Colors
    Public Property Saved As Boolean = True
    Public Property Title As String = ""
    Public Property FullName As String = ""
    Friend Property Docked As Boolean

    Public ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileName(FullName)
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            Dim d = IO.Path.GetDirectoryName(FullName)
            Return If(String.IsNullOrEmpty(d), "", d & IO.Path.DirectorySeparatorChar)
        End Get
    End Property

    Public ReadOnly Property Styles(nameOrIndex As Object) As Style
        Get
            Dim key = CStr(nameOrIndex)
            If Not _styles.ContainsKey(key) Then _styles(key) = New Style()
            Return _styles(key)
        End Get
    End Property

    Public Function SaveAs(fileName As String) As Integer
        ' This stub always writes its own XML form, whatever the extension, while Visio picks the
        ' file format from the extension.
        DocumentXml.Save(Me, fileName)
        FullName = IO.Path.GetFullPath(fileName)
        Saved = True
        Return 0
    End Function

    Public Sub Save()
        SaveAs(FullName)
    End Sub

    ''' <summary>Closes the document, discarding unsaved changes.</summary>
    Public Sub Close()
        Application.Documents.List.Remove(Me)
    End Sub
End Class

Public Class Documents
    Inherits VisioCollection(Of Document)
    Private ReadOnly _app As Application

    Friend Sub New(app As Application)
        _app = app
    End Sub

    Default Public ReadOnly Property Item(nameOrIndex As Object) As Document
        Get
            Return ItemBy(nameOrIndex, Function(n) List.FirstOrDefault(Function(x) String.Equals(x.Name, n, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(x.FullName, n, StringComparison.OrdinalIgnoreCase)))
        End Get
    End Property

    ''' <summary>A new drawing with one page (the template is not read).</summary>
    Public Function Add(fileName As String) As Document
        Dim d As New Document(_app)
        ' The template in fileName is not opened here, unlike Visio; the new drawing always gets
        ' one empty page.
        d.Pages.Add()
        List.Add(d)
        Return d
    End Function

    Public Function AddEx(fileName As String, Optional measurementSystem As VisMeasurementSystem = 0, Optional flags As Object = Nothing, Optional langID As Object = Nothing) As Document
        ' The measurement system, flags and language are ignored here, unlike Visio.
        Return Add(fileName)
    End Function

    Public Function Open(fileName As String) As Document
        Return OpenEx(fileName, 0)
    End Function

    ''' <summary>Opens a document saved by this stand-in; visOpenDocked keeps it from becoming the active document.</summary>
    Public Function OpenEx(fileName As String, flags As Short) As Document
        ' Only visOpenDocked is honoured; visOpenRO and the other flags have no effect here,
        ' unlike Visio.
        Dim d As New Document(_app) With {.FullName = IO.Path.GetFullPath(fileName), .Docked = (flags And VisOpenSaveArgs.visOpenDocked) <> 0}
        DocumentXml.Load(d, fileName)
        List.Add(d)
        Return d
    End Function
End Class
