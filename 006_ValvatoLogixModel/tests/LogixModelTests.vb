Imports System.Globalization
Imports System.Threading
Imports Valvato.Core
Imports Valvato.Core.Logging
Imports Valvato.Logix.Model
Imports Valvato.Logix.Model.ImportExport
Imports Valvato.OpenXml

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds its own document through DocumentProviderService and checks the model end to
''' end: save and open, undo, transport types, and the table, matrix and workbook imports and
''' exports.
''' </summary>
Public Class LogixModelTests

    ''' <summary>
    ''' xUnit makes a new instance for every test, so each test writes its files into a fresh folder
    ''' of its own under the temp path.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "logixtests_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The settings paths and cultures set here are global. The assembly's CollectionBehavior runs
    ''' the tests one at a time, so no other test changes them mid-run.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        PublicSettingsProperty.Settings.VttAppDataPath = dir
        PublicSettingsProperty.Settings.LoggingPath = dir
        ' Fixing en-US on both the settings and the thread keeps number parsing and formatting the
        ' same on any machine. A test that switches the thread culture is reset by the next test's
        ' constructor.
        PublicSettingsProperty.Settings.CultureInfo = New CultureInfo("en-US")
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
    End Sub

    ''' <summary>The host's log; LoggingService itself needs an entry assembly, which a test runner's domain lacks.</summary>
    Private Class ListLog
        Implements ILoggingService
        ''' <summary>
        ''' Discards every message, so the service can be built without LoggingService.
        ''' </summary>
        Public Sub WriteToLogFile(description As String, source As String) Implements ILoggingService.WriteToLogFile
        End Sub
    End Class

    ''' <summary>
    ''' Every caller gets a service whose Document is a new, empty document ready for edits.
    ''' </summary>
    Private Function NewService() As DocumentProviderService
        Dim svc As New DocumentProviderService(New ListLog())
        svc.NewDocument()
        Return svc
    End Function

    ''' <summary>Line "P" (quantity 100): Saw -A-> Drill -B-> Paint -C-, two transports.</summary>
    Private Function AddLine(doc As Document) As ProductLine
        ' Operations are named by the first letter of their resource (S, D, P). Both transports
        ' get a fresh LoadCarrier named Box, so the document holds two carriers with the same
        ' caption.
        Dim pl As New ProductLine With {.Document = doc, .Name = "P", .Quantity = 100}
        doc.ProductionProgram.ProductLines.Add(pl)
        For Each n In {"Saw", "Drill", "Paint"}
            pl.Operations.Add(New Operation(doc, n.Substring(0, 1)) With {.Resource = New Resource With {.Name = n, .GUID = Guid.NewGuid(), .Document = doc}})
        Next
        For i = 0 To 1
            ' For i = 0 this is Saw to Drill carrying Part0, and for i = 1 it is Drill to Paint
            ' carrying Part1. Each ConveyedItem adds itself to the document's autocomplete journal
            ' as it is created.
            Dim t As New Transport(pl.Operations(i), pl.Operations(i + 1), pl, New ConveyedItem(doc, "Part" & i), New LoadCarrier(doc, "Box")) With {.Document = doc}
            pl.Transports.Add(t)
        Next
        Return pl
    End Function

    <Fact>
    Public Sub Document_SavesIntoLayoutZipAndOpensBackWithResourceNames()
        Dim svc = NewService()
        Dim pl = AddLine(svc.Document)
        ' The host list keeps the resource's name and GUID, then the document's copy loses its
        ' name. Opening must bring "Saw" back by matching GUIDs, as
        ' DocumentMaintenance.RecoverLostResourceNames does.
        Dim lost = pl.Operations(0).Resource
        Dim hostResources As New List(Of Resource) From {New Resource With {.Name = lost.Name, .GUID = lost.GUID}}
        lost.Name = ""
        svc.Document.FullFilePath = Path.Combine(dir, "layout.zip")
        svc.SaveDocument(True)
        ' The saved file is a zip whose entry list must include the XML entry named by the
        ' service.
        Assert.Contains(DocumentProviderService.XML_ZIPENTRYNAME, Valvato.Core.IO.Zip.ContentList(svc.Document.FullFilePath))

        Dim opened As New DocumentProviderService(New ListLog())
        opened.OpenDocument(svc.Document.FullFilePath, hostResources)
        Dim line = opened.Document.ProductionProgram.ProductLines.Single()
        Assert.Equal("P", line.Name)
        Assert.Equal(2, line.Transports.Count)
        Assert.Equal("Saw", line.Operations(0).Resource.Name)
        ' Assert.Same rather than Equal: after opening, the transport's Sink must be the very
        ' operation object in the line's list, so links come back as shared references.
        Assert.Same(line.Operations(1), line.Transports(0).Sink)
        Assert.True(opened.Document.IsSavedFromVistableGui)
        ' A freshly opened document counts as unchanged.
        Assert.False(opened.Document.IsDirty)
        ' autocomplete journals are seeded from the loaded program
        Assert.Equal({"Part0", "Part1"}, opened.Document.AutoCompleteJournal.GetItems(Of ConveyedItem)().Select(Function(c) c.Name).ToArray())
        ' Both carriers are named Box, so the first entry's caption is Box whichever carrier comes
        ' first.
        Assert.Equal("Box", opened.Document.AutoCompleteJournalLoadCarrier.GetAutoCompleteEntries(Of LoadCarrier)().First().Caption)
    End Sub

    <Fact>
    Public Sub LegacyDocument_LineWithoutTransportsLoads_AndUnmatchedTypesShareOneUnknown()
        Dim doc = NewService().Document
        Dim pl = AddLine(doc)
        ' Setting Type to CustomTransport, clearing TransportType and emptying the type list
        ' imitates a file that knows only the legacy enum.
        For Each t In pl.Transports
            t.Type = Valvato.Vistable.Infrastructure.Transportation.TransportationTypeEnum.CustomTransport
            t.TransportType = Nothing
        Next
        doc.ProductionProgram.TransportTypeList.Clear()
        ' This line's Transports is Nothing, which lines built by AddLine never have.
        doc.ProductionProgram.ProductLines.Add(New ProductLine With {.Document = doc, .Name = "Empty", .Transports = Nothing})
        doc.InitAfterDeserialized()
        ' Both transports must end up on one shared "Unknown" type, not one type each.
        Assert.Equal(1, doc.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "Unknown").Count())
        ' ContentDetails lists each line with its counts of operations and transports, and the
        ' line without a transport list reports zero for both.
        Assert.Contains("Empty[Op=0 ; T=0]", doc.ContentDetails)
    End Sub

    <Fact>
    Public Sub Transport_QuantityIsCalculatedUnlessSetByHand_AndOperationsKnowNeighbours()
        Dim doc = NewService().Document
        Dim pl = AddLine(doc)
        Dim t = pl.Transports(0)
        ' Worked example: line quantity 100 × 2 per product / (10 items per container × 4
        ' containers per transport) = 5.
        t.QtyPerProduct = 2 : t.ItemsPerContainer = 10 : t.ContainersPerTransport = 4
        Assert.Equal(5.0, t.Quantity)
        ' While IsCalculated is set, a quantity written by hand is ignored and the computed 5
        ' stays.
        t.Quantity = 99
        Assert.Equal(5.0, t.Quantity)
        t.IsCalculated = False
        t.Quantity = 50
        ' After switching to hand entry, the expected 100 equals the hand-set 50 scaled by the
        ' line quantity's change from 100 to 200 (50 × 200 / 100). The formula would give 10.
        pl.Quantity = 200
        Assert.Equal(100.0, t.Quantity)
        ' With zero items per container the computed quantity is 0, not an error or infinity.
        t.ItemsPerContainer = 0
        t.IsCalculated = True
        Assert.Equal(0.0, t.Quantity)

        ' Neighbours come from the transports: Drill's only predecessor is Saw and its only
        ' successor is Paint, while Saw, the first operation, has no predecessor.
        Assert.Equal({pl.Operations(0)}, pl.Operations(1).GetPredecessors().ToArray())
        Assert.Equal({pl.Operations(2)}, pl.Operations(1).GetSuccessors().ToArray())
        Assert.Empty(pl.Operations(0).GetPredecessors())
    End Sub

    <Fact>
    Public Sub TransportTypes_DefaultsDeleteAndReplace()
        Dim doc = NewService().Document
        Dim types = doc.ProductionProgram.TransportTypeList
        ' A new document already holds ten system transport types, and creating the defaults again
        ' adds none.
        Assert.Equal(10, types.Count)
        Assert.True(types.All(Function(x) x.IsSystemInternalTransportType))
        doc.CreateDefaultTransportTypes()
        Assert.Equal(10, types.Count)

        Dim pl = AddLine(doc)
        Dim agv As New TransportType("AGV")
        ' Assigning a type that is not yet in the list adds it to the program's list.
        pl.Transports(0).TransportType = agv
        Assert.Contains(agv, types)
        Dim stapler = types.First(Function(x) x.Identifier = "Stapler")
        ' System types such as Stapler cannot be deleted, and the call reports false.
        Assert.False(doc.ProductionProgram.DeleteTransportType(stapler))

        Dim agv2 As New TransportType("AGV2")
        ' Replacing moves the transport using agv over to agv2 and drops agv from the list.
        Assert.True(doc.ProductionProgram.ReplaceTransportType(agv, agv2))
        Assert.Same(agv2, pl.Transports(0).TransportType)
        Assert.DoesNotContain(agv, types)
        ' A replacement with an empty identifier is refused.
        Assert.False(doc.ProductionProgram.ReplaceTransportType(agv2, New TransportType("")))

        ' Deleting a user type that is in use sets its transports back to "Sonstige".
        Assert.True(doc.ProductionProgram.DeleteTransportType(agv2))
        Assert.Equal("Sonstige", pl.Transports(0).TransportType.Identifier)
        Assert.DoesNotContain(agv2, types)
    End Sub

    <Fact>
    Public Sub UndoRedo_RecordsEditsAndChangeSets()
        Dim doc = NewService().Document
        Dim pl = AddLine(doc)
        ' Clearing IsDirty first shows that the two quantity edits alone make the document dirty
        ' again.
        doc.IsDirty = False
        Assert.False(doc.IsDirty)
        pl.Quantity = 5
        pl.Quantity = 7
        Assert.True(doc.IsDirty)
        doc.UndoRedoJournal.Undo(1)
        Assert.Equal(5, pl.Quantity)
        doc.UndoRedoJournal.Redo(1)
        Assert.Equal(7, pl.Quantity)
        ' Asking for five undos with only two steps recorded stops at the start: the quantity goes
        ' back to 100 and no undo action is left.
        doc.UndoRedoJournal.Undo(5)
        Assert.Equal(100, pl.Quantity)
        Assert.Equal(0, doc.UndoRedoJournal.ExecutableUndoActions())

        ' renaming a line renames its conveyed item of the same name; both are undone as one step
        Dim item As New ConveyedItem(doc, "P")
        ' The conveyed item shares the line's name "P", which ties it to the rename that follows.
        doc.IsDirty = False
        pl.Name = "Q"
        Assert.Equal("Q", item.Name)
        ' The line rename and the item rename it triggers count as a single undo step.
        Assert.Equal(1, doc.UndoRedoJournal.ExecutableUndoActions())
        doc.UndoRedoJournal.Undo(1)
        Assert.Equal("P", pl.Name)
        Assert.Equal("P", item.Name)
    End Sub

    <Fact>
    Public Sub UndoRedo_NestedChangeSetsCloseAsOneStep()
        Dim doc = NewService().Document
        Dim pl = AddLine(doc)
        ' Change sets nest. The inner EndChangeSet closes nothing on its own, and the outer one
        ' records the edit as one step, so a single Undo restores 100.
        doc.UndoRedoJournal.BeginChangeSet()
        doc.UndoRedoJournal.BeginChangeSet()
        pl.Quantity = 5
        doc.UndoRedoJournal.EndChangeSet()
        doc.UndoRedoJournal.EndChangeSet()
        doc.UndoRedoJournal.Undo(1)
        Assert.Equal(100, pl.Quantity)
    End Sub

    <Fact>
    Public Sub UndoRedo_UndoesResourceChangeOfOperation()
        Dim doc = NewService().Document
        Dim op = AddLine(doc).Operations(0)
        Dim saw = op.Resource
        doc.IsDirty = False
        ' Undo must put back the same Resource object, not an equal copy.
        op.Resource = New Resource With {.Name = "Lathe", .GUID = Guid.NewGuid(), .Document = doc}
        doc.UndoRedoJournal.Undo(1)
        Assert.Same(saw, op.Resource)
    End Sub

    <Fact>
    Public Sub TransportType_ShowsDisplayNameSetUnderAnotherThreadCulture()
        ' The thread culture stays de-DE only until the next test's constructor sets en-US again.
        ' The display name set here must read back unchanged under it.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Dim agv As New TransportType("AGV") With {.HumanReadableIdentifier = "Shuttle"}
        Assert.Equal("Shuttle", agv.HumanReadableIdentifier)
    End Sub

    <Fact>
    Public Sub ImportTable_ReadsCsvWithWeightHeaderAndNamesBadRow()
        Dim doc = NewService().Document
        Dim file = Path.Combine(dir, "flow.csv")
        ' The rows are a header with the unit "[kg]", a valid row with decimal comma 2,5 and type
        ' Stapler, a row with quantity "x" and no type, and a row with a single column.
        System.IO.File.WriteAllLines(file, {"source;sink;qty [kg];type", "Saw;Drill;2,5;Stapler", "Drill;Paint;x;", "Paint"})
        Dim log = doc.ImportTable(file, Nothing)
        Dim pl = doc.ProductionProgram.ProductLines.Single()
        ' The line takes its name from the file name without its extension.
        Assert.Equal("flow", pl.Name)
        ' The "[kg]" in the quantity header selects the weight unit.
        Assert.Equal(Valvato.Vistable.TypeLibrary.IntensityBaseUnitEnum.IntensityBaseUnit.Weight, pl.IntensityBaseUnit)
        Assert.Equal(2, pl.Transports.Count)
        Assert.Equal(2.5, pl.Transports(0).Quantity)
        Assert.Equal("Stapler", pl.Transports(0).TransportType.Identifier)
        ' The row with quantity "x" still becomes a transport, typed "Sonstige" because its type
        ' cell is empty, while the one-column row yields none.
        Assert.Equal("Sonstige", pl.Transports(1).TransportType.Identifier)
        ' The bad value is logged with its row counted from the header line as row 1.
        Assert.Contains("x(Row: 3)", log)
        ' The log pairs the figure 4 with 2, the number of transports imported.
        Assert.Contains("4" & Localization.Strings.ImportXlsxDatasetFound & "2", log)
        ' a file with a unit is refused once the document has product lines
        Assert.Equal(Localization.Strings.cancelNotEmpty, doc.ImportTable(file, Nothing))
    End Sub

    <Fact>
    Public Sub ImportTable_ReadsXlsxAndImportMatrixReadsSquareMatrix()
        Dim doc = NewService().Document
        Dim sheet As New ExcelSheet With {.SheetName = "flow"}
        sheet.Headers.AddRange({"Source", "Sink", "Qty", "Conveyance"})
        ' "forklift" is an English alias that must map to the identifier Stapler.
        sheet.DataRows.Add(ExcelCell.FromString({"Saw", "Drill", "4", "forklift"}))
        Dim xlsx = Path.Combine(dir, "table.xlsx")
        Call New ExcelExporter().WriteExcelFile(xlsx, sheet)
        doc.ImportTable(xlsx, Nothing)
        Dim t = doc.ProductionProgram.ProductLines.Single().Transports.Single()
        Assert.Equal("Stapler", t.TransportType.Identifier)
        Assert.Equal(4.0, t.Quantity)

        Dim csv = Path.Combine(dir, "matrix.csv")
        ' In the matrix, the row label is the source and the column label the sink. The diagonal 9
        ' and cells with 0 or nothing give no transport, leaving A to B 5, B to C 3 and C to A 1.
        System.IO.File.WriteAllLines(csv, {";A;B;C", "A;9;5;0", "B;0;0;3", "C;1;;0"})
        doc.ImportMatrix(csv, Nothing)
        ' The document already holds the line from table.xlsx, so the matrix line is picked by its
        ' name, which comes from the file name.
        Dim m = doc.ProductionProgram.ProductLines.Single(Function(p) p.Name = "matrix")
        Assert.Equal({"A>B:5", "B>C:3", "C>A:1"}, m.Transports.Select(Function(x) x.Source.Resource.Name & ">" & x.Sink.Resource.Name & ":" & x.Quantity).ToArray())
    End Sub

    <Fact>
    Public Sub Export_WritesBothSheets_AndImportFoGReadsThemBack()
        Dim doc = NewService().Document
        Dim pl = AddLine(doc)
        ' A hand-set quantity of 7 must survive export and re-import without being recalculated.
        pl.Transports(1).IsCalculated = False
        pl.Transports(1).Quantity = 7
        ' With Culture cleared, the resource strings follow the thread's UI culture, for the
        ' export and for the sheet-name assertion alike.
        Localization.Strings.Culture = Nothing
        Dim file = Path.Combine(dir, "export.xlsx")
        ' An empty string from Export means it ran without error.
        Assert.Equal("", doc.Export(file))

        Dim book = New ExcelImporter().ReadExcelFile(file)
        Assert.Equal({Exporter.ProductionProgramSheetName, Exporter.DataSheetName}, book.Worksheets.Select(Function(s) s.SheetName).ToArray())
        Assert.Equal("P", book.Worksheets(0).DataRows(0)(0).Value)
        ' Data row columns 0, 1, 5 and 6 carry the source resource, sink resource, conveyed item
        ' and load carrier.
        Assert.Equal({"Saw", "Drill", "Part0", "Box"}, book.Worksheets(1).DataRows(0).Where(Function(c, i) i = 0 OrElse i = 1 OrElse i = 5 OrElse i = 6).Select(Function(c) c.Value).ToArray())

        Dim target = NewService().Document
        Dim log = target.ImportFoG(file, Nothing)
        Dim line = target.ProductionProgram.ProductLines.Single()
        ' Reading back restores the line quantity of 100 from the program sheet.
        Assert.Equal(100, line.Quantity)
        Assert.Equal(2, line.Transports.Count)
        ' The comparison uses six decimal places, so rounding in the workbook does not fail the
        ' test.
        Assert.Equal(7.0, line.Transports(1).Quantity, 6)
        Assert.Contains("2" & Localization.Strings.ImportXlsxDatasetFound & "0", log)
    End Sub

    <Fact>
    Public Sub ImportFoG_SumsRowsThatNameTheTypeByItsDisplayText()
        Dim book As New ExcelWorkbook()
        book.Worksheets.Add(New ExcelSheet With {.SheetName = Exporter.ProductionProgramSheetName})
        Dim flows As New ExcelSheet With {.SheetName = Exporter.DataSheetName}
        ' The two rows differ only in their quantity column (2 and 3), and the last column names
        ' the type by its display text "forklift".
        flows.DataRows.Add(ExcelCell.FromString({"Saw", "Drill", "A", "B", "P", "Part", "Box", "1", "1", "1", "", "2", "forklift"}))
        flows.DataRows.Add(ExcelCell.FromString({"Saw", "Drill", "A", "B", "P", "Part", "Box", "1", "1", "1", "", "3", "forklift"}))
        book.Worksheets.Add(flows)
        Dim file = Path.Combine(dir, "twice.xlsx")
        Call New ExcelExporter().WriteExcelFile(file, book)
        Dim doc = NewService().Document
        doc.ImportFoG(file, Nothing)
        ' Matching rows merge into one transport whose quantity is their sum, 2 + 3 = 5.
        Assert.Equal(5.0, doc.ProductionProgram.ProductLines.Single().Transports.Single().Quantity)
    End Sub

    <Fact>
    Public Sub ImportFilePreparse_RefusesFilePastRowLimit()
        Dim file = Path.Combine(dir, "big.csv")
        ' 10001 identical rows are past the limit, and the message embeds the actual count between
        ' its two localized parts.
        System.IO.File.WriteAllLines(file, Enumerable.Range(0, 10001).Select(Function(i) "a;b;1;x"))
        Dim message As String = Nothing
        Assert.False(New Importer().ImportFilePreparse(file, message))
        Assert.Equal(Localization.Strings.tooLargeRowsCount1 & "10001" & Localization.Strings.tooLargeRowsCount2, message)
        ' A missing file is refused too, by returning false rather than throwing.
        Assert.False(New Importer().ImportFilePreparse(Path.Combine(dir, "missing.csv"), message))

        ' a two-sheet workbook is recognised by the German name of its transports sheet, too
        Dim book As New ExcelWorkbook()
        ' The workbook is recognised by its two sheet names, here the German ones.
        For Each name In {"1. Produktfamilien", "2. Materialbewegungen"}
            Dim sheet As New ExcelSheet With {.SheetName = name}
            sheet.Headers.AddRange({"a", "b"})
            sheet.DataRows.Add(ExcelCell.FromString({"Saw", "Drill"}))
            book.Worksheets.Add(sheet)
        Next
        Dim xlsx = Path.Combine(dir, "flow.xlsx")
        Call New ExcelExporter().WriteExcelFile(xlsx, book)
        Assert.True(New Importer().ImportFilePreparse(xlsx, message))
        ' Renaming the transports sheet makes the file unrecognised, and the message names the
        ' sheet that was expected.
        book.Worksheets(1).SheetName = "Sheet2"
        Call New ExcelExporter().WriteExcelFile(xlsx, book)
        Assert.False(New Importer().ImportFilePreparse(xlsx, message))
        Assert.Contains("2. Materialbewegungen", message)
    End Sub

End Class
