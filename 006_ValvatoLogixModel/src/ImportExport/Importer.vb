' Builds product lines of transports in a document from spreadsheet files in three layouts: one
' transport per row (ImportTable), a source-by-sink quantity table (ImportMatrix), and a workbook
' with a product family sheet plus a transports sheet (ImportFoG). Each layout turns its cells
' into ImportExportRowDTO objects and hands them to ProcessDTO. ProcessDTO resolves or creates
' resources, operations, conveyed items, load carriers and transport types, and links them into a
' ProductLine. Resources are cached by name in an instance field, so rows from any import on the
' same instance share them. ImportFilePreparse separately counts rows and distinct resource names
' against configurable limits and returns False to refuse a file.
Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Threading
Imports Valvato.Core
Imports Valvato.Core.IO
Imports Valvato.Localization
Imports Valvato.Logix.Model.Localization
Imports Valvato.OpenXml
Imports Valvato.Vistable.Infrastructure.Transportation
Imports Valvato.Vistable.TypeLibrary

Namespace ImportExport
''' <summary>
''' The resources dictionary persists across calls, so resources created by one import are found
''' again by name in later imports on the same instance; addedProductLines, by contrast, is cleared
''' at the start of each import method.
''' </summary>
Public Class Importer

    ''' <summary>
    ''' Treats two resources as equal when their Name strings are equal; the list constructor uses
    ''' it to drop resources whose names repeat before they are keyed by name.
    ''' </summary>
    Public Class RessourceByNameComparer
        Implements IEqualityComparer(Of Resource)

        Public Overloads Function Equals(x As Resource, y As Resource) As Boolean Implements IEqualityComparer(Of Resource).Equals

            ' Unlike GetHashCode, which tolerates null, comparing a null resource or one without a
            ' name throws NotImplementedException, so Distinct fails when such an entry meets
            ' another entry with the same hash.
            If x Is Nothing OrElse y Is Nothing Then
                Throw New NotImplementedException
            End If

            If x.Name Is Nothing OrElse y.Name Is Nothing Then
                Throw New NotImplementedException
            End If

            Return x.Name = y.Name
        End Function

        Public Overloads Function GetHashCode(obj As Resource) As Integer Implements IEqualityComparer(Of Resource).GetHashCode

            ' Null or unnamed resources all hash to 0, so two of them reach Equals, which throws
            ' for them.
            If obj Is Nothing OrElse obj.Name Is Nothing Then
                Return 0
            End If

            Return obj.Name.GetHashCode
        End Function

    End Class

    Private Class AggregationData
        Property Source As String
        Property Sink As String
        Property Intensity As Double
        Property TransportType As String

    End Class

    ''' <summary>
    ''' Layout chosen by ImportFilePreparse: Tabelle for a CSV or a single-sheet workbook,
    ''' Warenstrom for a multi-sheet workbook with a transports sheet; it decides which row and
    ''' resource limits apply.
    ''' </summary>
    Private Enum ImportFormat As Integer
        Warenstrom = 0
        Tabelle = 1
    End Enum
    ''' <summary>
    ''' Product lines being built by the current import, keyed by name. Every import method clears
    ''' it first; only ImportFoG fills it, and afterwards it moves the entries that received
    ''' transports into the document.
    ''' </summary>
    Dim addedProductLines As New Dictionary(Of String, ProductLine)
    ''' <summary>
    ''' Name-keyed cache consulted and extended by ProcessDTO. Keys are the trimmed source and sink
    ''' names from the rows, compared with the dictionary's default string comparer, so names
    ''' differing only in case become separate resources.
    ''' </summary>
    Private resources As Dictionary(Of String, Resource)

    ''' <summary>
    ''' Index 0 (en-US) and index 1 (de-DE) are used to fetch both language variants of the
    ''' transports sheet name.
    ''' </summary>
    Private ReadOnly Property SupportedCultures As String() = {"en-US", "de-DE"}

    Public Sub New()
        resources = New Dictionary(Of String, Resource)
    End Sub

    ''' <summary>
    ''' Seeds the resource cache from existing resources so imported rows reuse them by name instead
    ''' of creating new ones. A null or empty list gives an empty cache.
    ''' </summary>
    Public Sub New(resources As List(Of Resource))

        If resources IsNot Nothing AndAlso resources.Count > 0 Then
            ' Assigns to the parameter, not the field. Distinct keeps the first resource of each
            ' name, so ToDictionary below never meets a duplicate key; a resource that is null or
            ' has a null name still makes construction throw, either in the comparer or in
            ' ToDictionary.
            resources = resources.Distinct(New RessourceByNameComparer()).ToList

            Me.resources = resources.ToDictionary(Function(res) res.Name, Function(res) res)
        Else
            Me.resources = New Dictionary(Of String, Resource)
        End If
    End Sub

    ''' <summary>
    ''' Imports Data from A to B - Format File
    ''' </summary>
    Friend Function ImportTable(file As String, logixDocument As Document, Optional overwrite As Boolean = True) As String

        ' ImportTable reads one transport per row: source in column 0, sink in column 1, quantity
        ' in column 2 and transport type in column 3. rowcount is 1-based and is the number
        ' reported for errors; addedRows counts rows that got past parsing.
        Dim rowcount As Integer = 0
        Dim addedRows As Integer = 0

        Dim errorLineList As New List(Of String)
        ' Collects the text ImportTable returns: per-row parse and exception messages followed by
        ' one summary line.
        Dim errorlog As New StringWriter
        Dim productLineName As String

        'clean up
        addedProductLines.Clear()

        Dim excelReader As New ExcelImporter
        Dim importSheet As IExcelSheet = Nothing
        ' Stays NA unless the quantity column title names a unit; a recognised unit is copied onto
        ' the new product line as its IntensityBaseUnit.
        Dim intensityBaseUnit As Vistable.TypeLibrary.IntensityBaseUnitEnum.IntensityBaseUnit = IntensityBaseUnitEnum.IntensityBaseUnit.NA
        Select Case System.IO.Path.GetExtension(file).ToUpper
            Case ".XLSX"
                ' Only the first worksheet is read. Headers.Item(2) is the third column title, the
                ' quantity column; e.g. "Intensity [kg]" gives Weight, "Volume [m³]" gives Volume,
                ' and anything else leaves NA.
                importSheet = excelReader.ReadExcelFile(file).Worksheets.First
                If importSheet IsNot Nothing Then
                    If importSheet.Headers IsNot Nothing Then
                        If importSheet.Headers.Count > 2 Then
                            Dim headerString As String = importSheet.Headers.Item(2)
                            If Not String.IsNullOrWhiteSpace(headerString) Then
                                If headerString.Contains("[kg]") Then
                                    intensityBaseUnit = IntensityBaseUnitEnum.IntensityBaseUnit.Weight
                                ElseIf headerString.Contains("[m3]") OrElse headerString.Contains("[m³]") Then
                                    intensityBaseUnit = IntensityBaseUnitEnum.IntensityBaseUnit.Volume
                                End If
                            End If
                            ' When a unit was recognised, the import is refused with
                            ' cancelNotEmpty if the document already holds any product line,
                            ' before anything is changed.
                            If Not intensityBaseUnit = IntensityBaseUnitEnum.IntensityBaseUnit.NA Then
                                If logixDocument.ProductionProgram.ProductLines.Count > 0 Then
                                    Return Valvato.Logix.Model.Localization.Strings.cancelNotEmpty
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A missing first sheet returns an empty string and changes nothing.
                    Return ""
                End If
            Case ".CSV"
                ' The CSV is split on ';'. The checks below treat row 0 of DataRows as the title
                ' row.
                importSheet = excelReader.ReadCsvFile(file, False, ";"c)

                If importSheet Is Nothing Then
                    Return ""

                End If

                ' Rejects files whose first two titles match a different layout (a name column
                ' followed by an x position in millimetres), in English wording here and German
                ' wording below. Any exception, such as a row with fewer than two cells or a
                ' Nothing value, just skips that check.
                Try
                    If importSheet.DataRows(0)(0).Value.Contains("#Name") AndAlso
                   importSheet.DataRows(0)(1).Value.Contains("x[mm]") Then
                        'checked: wrong file
                        Return Valvato.Logix.Model.Localization.Strings.cancelWrongDataFormat
                    End If
                Catch ex As Exception
                End Try

                Try
                    If importSheet.DataRows(0)(0).Value.Contains("Bezeichnung") AndAlso
                   importSheet.DataRows(0)(1).Value.Contains("Position X [mm]") Then
                        'checked: wrong file
                        Return Valvato.Logix.Model.Localization.Strings.cancelWrongDataFormat
                    End If
                Catch ex As Exception
                End Try

                ' Same unit detection as for XLSX, read from the third cell of the first row; an
                ' exception here leaves the unit NA and the import continues.
                Try
                    Dim csvHeaderVal As String = importSheet.DataRows(0)(2).Value

                    If Not String.IsNullOrWhiteSpace(csvHeaderVal) Then
                        If csvHeaderVal.Contains("[kg]") Then
                            intensityBaseUnit = IntensityBaseUnitEnum.IntensityBaseUnit.Weight
                        ElseIf csvHeaderVal.Contains("[m3]") OrElse csvHeaderVal.Contains("[m³]") Then
                            intensityBaseUnit = IntensityBaseUnitEnum.IntensityBaseUnit.Volume
                        End If
                    End If

                    If Not intensityBaseUnit = IntensityBaseUnitEnum.IntensityBaseUnit.NA Then
                        If logixDocument.ProductionProgram.ProductLines.Count > 0 Then
                            Return Valvato.Logix.Model.Localization.Strings.cancelNotEmpty
                        End If
                    End If
                Catch ex As Exception
                End Try
            Case Else
        End Select

        'No Import if Filename=ProductLine already exists
        productLineName = Path.GetFileNameWithoutExtension(file)
        ' With overwrite off, an existing product line named like the file's base name (e.g. "Line
        ' A" from "Line A.csv") stops the import with an empty message and no changes.
        If Not overwrite AndAlso logixDocument.ProductionProgram.ProductLines.Any(Function(pl) pl.Name = productLineName) Then
            Return ""
        End If

        ' Built detached from the document and added to its product lines only after every row has
        ' been processed; QuantityNotSpecified marks its quantity of 1 as a placeholder.
        Dim importProductLine As New ProductLine() With {
            .Document = logixDocument,
            .Name = productLineName,
            .Quantity = 1,
            .QuantityNotSpecified = True,
            .IntensityBaseUnit = intensityBaseUnit}


        ' The title row passes through this loop like any other row; it is recognised only by
        ' failing the quantity parse as row 1.
        For Each row As List(Of IExcelCell) In importSheet.DataRows
            rowcount += 1

            ' Rows with fewer than four cells are recorded as errors without any log text, since
            ' columns 0 to 3 are all read below.
            If row.Count < 4 Then
                errorLineList.Add(CStr(rowcount))
            Else
                Dim dto As New ImportExportRowDTO
                Try
                    'set values
                    dto.Source = row(0).Value.Trim
                    dto.Sink = row(1).Value.Trim
                    dto.ProductLine = productLineName
                    dto.ContainersPerTransport = 1
                    dto.ConveyedItemName = ""
                    dto.ItemsPerContainer = 1
                    dto.LoadCarrierName = ""
                    dto.QtyPerProduct = 1
                    dto.SinkOpName = ""
                    dto.SourceOpName = ""
                    dto.TransportationType = row(3).Value.Trim
                    ' An empty transport type falls back to "others" when the current thread
                    ' culture name contains "en-", otherwise to the converter's localized text for
                    ' NotSpecified, and to "Sonstige" if the converter throws.
                    If dto.TransportationType.Length < 1 Then
                        If Not String.IsNullOrEmpty(Thread.CurrentThread.CurrentCulture.Name) AndAlso Thread.CurrentThread.CurrentCulture.Name.Contains("en-") Then
                            dto.TransportationType = "others"
                        Else
                            Dim converter As New TransportationTypeEnumStringToLocalizedStringConverter
                            Try
                                dto.TransportationType = converter.Convert(TransportationTypeEnum.NotSpecified, Nothing, Nothing, Nothing)
                            Catch ex As Exception
                                dto.TransportationType = "Sonstige"
                            End Try

                        End If
                    End If


                    Try
                        ' Commas become points before the invariant parse, so "12,5" and "12.5"
                        ' both give 12.5.
                        dto.ManualTransportQuantity = Double.Parse(row(2).Value.Trim.Replace(",", "."), CultureInfo.InvariantCulture)
                    Catch exp As Exception
                        dto.ManualTransportQuantity = 0
                        ' A failed parse in row 1 is taken as the title row and skipped without
                        ' counting it as an error or as added. In later rows it is recorded as an
                        ' error with quantity 0, logged only for non-blank text, and the row is
                        ' still processed with that 0.
                        If rowcount > 1 Then
                            errorLineList.Add(CStr(rowcount))
                            If Not row(2).Value = "" Then
                                errorlog.WriteLine("Error Parsing ManualTransportQuantity cell content: " & row(2).Value & "(Row: " & CStr(rowcount) & ")")
                            End If
                        Else
                            Continue For
                        End If
                    End Try

                    ' A negative quantity is recorded as an error and skips ProcessDTO, yet still
                    ' reaches the addedRows increment below.
                    If dto.ManualTransportQuantity < 0 Then
                        errorLineList.Add(CStr(rowcount))
                    Else
                        ProcessDTO(dto, logixDocument, importProductLine)
                    End If
                    addedRows += 1
                Catch ex As Exception
                    errorLineList.Add(CStr(rowcount))
                    errorlog.WriteLine(ex.Message.ToString)
                    Continue For
                End Try

            End If

        Next

        ' With errors, the summary gives rowcount (all rows, title row included) and the error
        ' count; e.g. 11 rows with 2 errors give "11" + found text + "2" + errors text. Without
        ' errors it reports addedRows instead.
        If errorLineList.Count > 0 Then
            'Return Errormessage
            errorlog.WriteLine(CStr(rowcount) + Valvato.Logix.Model.Localization.Strings.ImportXlsxDatasetFound + CStr(errorLineList.Count) + Valvato.Logix.Model.Localization.Strings.ImportXlsxDatasetErrors)
        Else
            errorlog.WriteLine(CStr(addedRows) + Valvato.Logix.Model.Localization.Strings.ImportXlsxAllDataImported)
        End If

        ' Any exception during the lookup leaves exisitingProductLine Nothing, so the new line is
        ' added without removing anything.
        Dim exisitingProductLine As ProductLine = Nothing
        Try
            exisitingProductLine = logixDocument.ProductionProgram.ProductLines.FirstOrDefault(Function(i) i.Name = productLineName)
        Catch ex As Exception
        End Try
        ' Overwrite replaces the product line of the same name; without overwrite an existing name
        ' was already rejected above, so the Add below runs only when none exists.
        If overwrite Then
            If exisitingProductLine IsNot Nothing Then
                logixDocument.ProductionProgram.ProductLines.Remove(exisitingProductLine)
            End If
            logixDocument.ProductionProgram.ProductLines.Add(importProductLine)
        Else
            If exisitingProductLine Is Nothing Then
                logixDocument.ProductionProgram.ProductLines.Add(importProductLine)
            End If
        End If

        ' The document is marked dirty even when no row was imported.
        logixDocument.IsDirty = True
        Return errorlog.ToString
    End Function


    ''' <summary>
    ''' ImportMatrix reads a quantity table: row 0 lists sink names from column 1 on, column 0 of
    ''' each later row gives the source name, and each cell holds the quantity from that source to
    ''' that sink. For example, header ["", A, B] and row ["A", "", "5"] yield one transport from A
    ''' to B with quantity 5.
    ''' </summary>
    Friend Function ImportMatrix(file As String, logixDocument As Document, Optional overwrite As Boolean = True) As String

        Dim errorlog As New StringWriter
        'clean up
        addedProductLines.Clear()

        Dim excelReader As New ExcelImporter
        Dim dataTable As IExcelSheet
        Select Case System.IO.Path.GetExtension(file).ToUpper
            Case ".XLSX"
                dataTable = excelReader.ReadExcelFile(file).Worksheets.First
            Case ".CSV"
                ' Any other extension returns "invalid file". A workbook contributes only its
                ' first sheet, with no unit detection and no format checks.
                dataTable = excelReader.ReadCsvFile(file, False, ";")
            Case Else
                Return "invalid file"
        End Select

        'No Import if Filename=ProductLine already exists
        Dim productLineName As String = Path.GetFileNameWithoutExtension(file)
        If Not overwrite AndAlso logixDocument.ProductionProgram.ProductLines.Any(Function(pl) pl.Name = productLineName) Then
            Return ""
        End If

        Dim errorLineList As New List(Of String)
        Dim importProductLine As New ProductLine With {
            .Document = logixDocument,
            .Name = productLineName,
            .Quantity = 1,
            .QuantityNotSpecified = True}

        'first line header
        Dim headerRow = dataTable.DataRows(0)

        ' i starts at 1 to skip the header row; cell (i, i) is skipped as the diagonal, which
        ' relies on rows and columns listing the resources in the same order.
        For i = 1 To dataTable.DataRows.Count - 1
            Dim dataRow = dataTable.DataRows(i)

            Dim sourceName As String = dataRow(0).Value.Trim

            For j = 1 To dataRow.Count - 1
                If i = j Then
                    Continue For
                End If
                Dim transportQuantity As Double = Double.NaN
                Try
                    ' An empty or non-numeric cell keeps NaN and records row i, with a log line
                    ' only for non-blank text. NaN and 0 both mean no transport, so those cells
                    ' create nothing.
                    transportQuantity = Double.Parse(dataRow(j).Value.Trim.Replace(",", "."), CultureInfo.InvariantCulture)
                Catch exp As Exception
                    errorLineList.Add(CStr(i))
                    If Not dataRow(j).Value.Trim = "" Then
                        errorlog.WriteLine("Error Parsing ManualTransportQuantity cell content: " & dataRow(j).Value & "(Row: " & CStr(i) & ")")
                    End If
                End Try

                If Double.IsNaN(transportQuantity) OrElse transportQuantity.Equals(0) Then
                    'non existent transport
                    Continue For
                End If

                Dim dto As New ImportExportRowDTO
                Try
                    'set values
                    dto.Source = sourceName
                    ' The sink name comes from the header cell of column j, so a data row longer
                    ' than the header throws here; the catch then records row i and logs the
                    ' message.
                    dto.Sink = headerRow(j).Value.Trim
                    dto.ProductLine = productLineName
                    dto.ManualTransportQuantity = transportQuantity
                    dto.ContainersPerTransport = 1
                    dto.ConveyedItemName = ""
                    dto.ItemsPerContainer = 1
                    dto.LoadCarrierName = ""
                    dto.QtyPerProduct = 1
                    dto.SinkOpName = ""
                    dto.SourceOpName = ""
                    ' The transport type is always the fixed text "Sonstige"; ProcessDTO matches
                    ' it against existing types by identifier or display text, or creates a type
                    ' with that identifier.
                    dto.TransportationType = "Sonstige"

                    ' All cells feed the same importProductLine, so a repeated source-sink pair
                    ' reaches ProcessDTO's merge path and adds its quantity to the earlier manual
                    ' transport.
                    ProcessDTO(dto, logixDocument, importProductLine)

                Catch ex As Exception
                    errorLineList.Add(CStr(i))
                    errorlog.WriteLine(ex.Message.ToString)
                    Continue For
                End Try
            Next
        Next

        Dim exisitingProductLine As ProductLine = Nothing
        Try
            exisitingProductLine = logixDocument.ProductionProgram.ProductLines.FirstOrDefault(Function(i) i.Name = productLineName)
        Catch ex As Exception
        End Try
        ' Same replace-or-add rule as ImportTable; the document is marked dirty however many cells
        ' produced transports.
        If overwrite Then
            If exisitingProductLine IsNot Nothing Then
                logixDocument.ProductionProgram.ProductLines.Remove(exisitingProductLine)
            End If
            logixDocument.ProductionProgram.ProductLines.Add(importProductLine)
        Else
            If exisitingProductLine Is Nothing Then
                logixDocument.ProductionProgram.ProductLines.Add(importProductLine)
            End If
        End If


        logixDocument.IsDirty = True
        Return errorlog.ToString

    End Function

    ''' <summary>
    ''' ImportFoG reads a workbook whose first sheet lists product families (name, quantity, and
    ''' colour from the background of column 2). A transports sheet, found by its localized name,
    ''' lists one transport per row with its family in column 4. Only families that end up with at
    ''' least one transport are written to the document.
    ''' </summary>
    Friend Function ImportFoG(file As String, logixDocument As Document, Optional overwrite As Boolean = True) As String

        'Import Produktfamilien
        'Import Waarentransporte

        Dim rowcount As Integer = 1


        Dim errorLineList As New List(Of String)
        'clean up
        addedProductLines.Clear()

        Dim existingProductLineCount As Integer = logixDocument.ProductionProgram.ProductLines.Count

        Dim errorlog As New StringWriter

        Dim excelReader As New ExcelImporter
        ' The file is read as a workbook whatever its extension.
        Dim dataTable As IExcelWorkbook = excelReader.ReadExcelFile(file)
        ' rowcount starts at 1 and is raised before each row, so the first row handled is reported
        ' as row 2.
        For Each row As List(Of IExcelCell) In dataTable.Worksheets(0).DataRows
            rowcount += 1
            Try
                ' The background text loses its "#", then its first two hex digits are skipped and
                ' the next three pairs give red, green and blue; e.g. "FF3366CC" gives (51, 102,
                ' 204). A missing or short colour, or an unparsable quantity, throws, and the row
                ' is logged with the exception and skipped.
                Dim bgcolor As String = row(2).Background.Replace("#", "")
                Dim pl As New ProductLine With {
                    .Document = logixDocument,
                    .Name = row(0).Value,
                    .Quantity = Double.Parse(row(1).Value, CultureInfo.InvariantCulture),
                    .QuantityNotSpecified = False,
                    .ColorRGB = New Tuple(Of Integer, Integer, Integer)(Integer.Parse(bgcolor.Substring(2, 2), NumberStyles.HexNumber),
                                                                        Integer.Parse(bgcolor.Substring(4, 2), NumberStyles.HexNumber),
                                                                        Integer.Parse(bgcolor.Substring(6, 2), NumberStyles.HexNumber))
                }
                'prevent white product line colors
                If pl.ColorRGB.Item1 = 255 AndAlso pl.ColorRGB.Item2 = 255 AndAlso pl.ColorRGB.Item3 = 255 Then
                    ' Pure white (255, 255, 255) is replaced with black.
                    pl.ColorRGB = New Tuple(Of Integer, Integer, Integer)(0, 0, 0)
                End If
                'Add to Dictionary in order to proof if the name is already in the list
                If Not addedProductLines.ContainsKey(pl.Name) Then
                    Try
                        ' The first row with a given name defines the family; later rows with that
                        ' name are never stored.
                        addedProductLines.Add(pl.Name, pl)
                    Catch ae As ArgumentException
                        errorlog.WriteLine("Fehler in Tabellenblatt 'Produktfamilien'. Zeile " + CStr(rowcount) + " (Produktfamilie bereits enthalten)")
                        Continue For
                    Catch ex As Exception
                        Continue For
                    End Try
                Else
                    ' A repeat with a different quantity is logged as an error, a repeat with the
                    ' same quantity is ignored silently, and in both cases the first entry is
                    ' kept.
                    If addedProductLines(pl.Name).Quantity <> pl.Quantity Then
                        'there is a name twice but with diffrent quantity
                        errorlog.WriteLine("Fehler in Tabellenblatt 'Produktfamilien'. Zeile " + CStr(rowcount) + " (Produktfamilie bereits enthalten)")
                        '2 times the same (Quantity) shouldn't create errors

                    End If
                    'pl allready created no need to set another time. in case of double name with different value: take the first one
                    Continue For
                End If

            Catch ex As Exception
                errorlog.WriteLine("Fehler in Tabellenblatt 'Produktfamilien'. Zeile " + CStr(rowcount) + vbNewLine + ex.ToString)
                Continue For
            End Try

        Next


        ' Numbering restarts for the transports sheet, so its first row is again reported as 2.
        rowcount = 1
        Dim dataSheet As IExcelSheet = Nothing
        Dim supportedSheets As New List(Of String)
        ' Both language variants of the transports sheet name are collected by switching the
        ' resource culture. Afterwards Strings.Culture is set back to its previous value.
        Dim uiculture = Valvato.Logix.Model.Localization.Strings.Culture
        Valvato.Logix.Model.Localization.Strings.Culture = New CultureInfo(SupportedCultures(0))
        supportedSheets.Add(Valvato.Logix.Model.Localization.Strings.exportTransportsSheet)
        Valvato.Logix.Model.Localization.Strings.Culture = New CultureInfo(SupportedCultures(1))
        supportedSheets.Add(Valvato.Logix.Model.Localization.Strings.exportTransportsSheet)
        Valvato.Logix.Model.Localization.Strings.Culture = uiculture

        'search for supported sheet
        For i = 1 To dataTable.Worksheets.Count - 1 'first sheet is already checked
            ' The first sheet is excluded from the search because it holds the product families;
            ' the first later sheet whose name matches either language variant is used.
            If supportedSheets.Contains(dataTable.Worksheets(i).SheetName) Then
                dataSheet = dataTable.Worksheets(i)
                Exit For
            End If
        Next
        'no supportedsheet found
        If dataSheet Is Nothing Then
            ' Without a transports sheet the warning counts as one error entry, so the summary
            ' reports 0 rows and 1 error. The collected first-sheet families then have no
            ' transports and are not written.
            errorLineList.Add(Valvato.Logix.Model.Localization.Strings.warningNoData)
            errorlog.WriteLine(Valvato.Logix.Model.Localization.Strings.warningNoData)
        Else
            For Each row As List(Of IExcelCell) In dataSheet.DataRows
                rowcount += 1
                Dim dto As New ImportExportRowDTO

                ' A row with no cells is recorded and logged with its number. Rows shorter than 13
                ' cells fail at the first missing index and are caught below as a failed row
                ' without a log line.
                If row.Count < 1 Then
                    errorLineList.Add(CStr(rowcount))
                    errorlog.WriteLine(Valvato.Logix.Model.Localization.Strings.warningNoDataInRow + CStr(rowcount))
                Else
                    Try
                        'set values
                        dto.Source = row(0).Value.Trim                        'Von
                        dto.Sink = row(1).Value.Trim                        'Nach
                        dto.SourceOpName = row(2).Value.Trim                        'Quell-Ortsbez.
                        dto.SinkOpName = row(3).Value.Trim                        'Ziel-Ortsbez.
                        dto.ProductLine = row(4).Value.Trim                        'Produktfamilie
                        dto.ConveyedItemName = row(5).Value.Trim                        'Materialbezeichnung
                        dto.LoadCarrierName = row(6).Value.Trim                        'Transporthilfsmittel
                        ' An empty load carrier name gets the same fallback text as an empty
                        ' transport type: "others" under an en- culture, otherwise the converter's
                        ' NotSpecified text, else "Sonstige".
                        If dto.LoadCarrierName.Length < 1 Then
                            If Not String.IsNullOrEmpty(Thread.CurrentThread.CurrentCulture.Name) AndAlso Thread.CurrentThread.CurrentCulture.Name.Contains("en-") Then
                                dto.LoadCarrierName = "others"
                            Else
                                Dim converter As New TransportationTypeEnumStringToLocalizedStringConverter
                                Try
                                    dto.LoadCarrierName = converter.Convert(TransportationTypeEnum.NotSpecified, Nothing, Nothing, Nothing)
                                Catch ex As Exception
                                    dto.LoadCarrierName = "Sonstige"
                                End Try

                            End If

                        End If

                        'set to default value if cell is empty
                        If Not row(7).Value Is Nothing AndAlso row(7).Value.Length > 0 Then
                            ' Items per container and containers per transport default to 0 when
                            ' the cell is empty or unparsable, with a log line only for non-empty
                            ' text that failed.
                            Try
                                dto.ItemsPerContainer = Double.Parse(row(7).Value.Replace(",", "."), CultureInfo.InvariantCulture)            'Menge RGFPTF
                            Catch exp As Exception
                                dto.ItemsPerContainer = 0
                                If Not row(7).Value = "" Then
                                    errorlog.WriteLine("Error Parsing ItemsPerContainer cell content: " & row(7).Value & "(Row: " & CStr(rowcount) & ")")
                                End If
                            End Try
                        Else
                            dto.ItemsPerContainer = 0
                        End If

                        If Not row(8).Value Is Nothing AndAlso row(8).Value.Length > 0 Then
                            Try
                                dto.ContainersPerTransport = Double.Parse(row(8).Value.Replace(",", "."), CultureInfo.InvariantCulture)            'RGFPro Transport
                            Catch exp As Exception
                                dto.ContainersPerTransport = 0
                                If Not row(8).Value = "" Then
                                    errorlog.WriteLine("Error Parsing ContainersPerTransport cell content: " & row(8).Value & "(Row: " & CStr(rowcount) & ")")
                                End If
                            End Try
                        Else
                            dto.ContainersPerTransport = 0
                        End If

                        'add add productline
                        If dto.ProductLine IsNot Nothing AndAlso
                            dto.ProductLine.Trim.Length > 0 AndAlso Not addedProductLines.ContainsKey(dto.ProductLine) Then
                            ' A family named in a row but absent from the first sheet is created
                            ' with quantity 1 and reported in the log. An empty family name
                            ' creates nothing, so the dictionary lookup passed to ProcessDTO below
                            ' throws and the row counts as failed.
                            Try
                                Dim pl As New ProductLine() With {.Document = logixDocument,
                                                                .Name = dto.ProductLine,
                                                                .Quantity = 1
                                    }
                                addedProductLines.Add(pl.Name, pl)
                                errorlog.WriteLine(Valvato.Logix.Model.Localization.Strings.createdProductFamiliyMessage + vbNewLine + pl.Name)
                            Catch ex As Exception
                                errorlog.WriteLine(Valvato.Logix.Model.Localization.Strings.errorCreatingProductFamily)
                            End Try

                        End If

                        Try
                            ' Quantity per product defaults to 0 on failure. The fixed transport
                            ' quantity below defaults to NaN instead, which ProcessDTO reads as
                            ' not given and leaves the transport's IsCalculated and Quantity
                            ' untouched.
                            dto.QtyPerProduct = Double.Parse(row(9).Value.Replace(",", "."), CultureInfo.InvariantCulture)              'Menge
                        Catch exp As Exception
                            dto.QtyPerProduct = 0
                            If Not row(9).Value = "" Then
                                errorlog.WriteLine("Error Parsing QtyPerProduct cell content: " & row(9).Value & "(Row: " & CStr(rowcount) & ")")
                            End If
                        End Try

                        Try
                            dto.ManualTransportQuantity = Double.Parse(row(11).Value.Replace(",", "."), CultureInfo.InvariantCulture)              'fixer Transportintensit
                        Catch exp As Exception
                            dto.ManualTransportQuantity = Double.NaN
                            If Not row(11).Value = "" Then
                                errorlog.WriteLine("Error Parsing ManualTransportQuantity cell content: " & row(11).Value & "(Row: " & CStr(rowcount) & ")")
                            End If
                        End Try

                        dto.TransportationType = row(12).Value.Trim                        'Transportart => Sonstige
                        If dto.TransportationType.Length < 1 Then
                            If Not String.IsNullOrEmpty(Thread.CurrentThread.CurrentCulture.Name) AndAlso Thread.CurrentThread.CurrentCulture.Name.Contains("en-") Then
                                dto.TransportationType = "others"
                            Else
                                Dim converter As New TransportationTypeEnumStringToLocalizedStringConverter
                                Try
                                    dto.TransportationType = converter.Convert(TransportationTypeEnum.NotSpecified, Nothing, Nothing, Nothing)
                                Catch ex As Exception
                                    dto.TransportationType = "Sonstige"
                                End Try

                            End If
                        End If


                        ' Rows of the same family all go into one ProductLine object from
                        ' addedProductLines, so ProcessDTO finds that family's earlier transports
                        ' and merges with them or chains after them.
                        ProcessDTO(dto, logixDocument, addedProductLines(dto.ProductLine))

                    Catch ex As Exception
                        ' Failed rows are counted but not logged one by one; their numbers are
                        ' listed in the errorLineMessage line after the summary.
                        errorLineList.Add(CStr(rowcount))
                        Continue For
                    End Try
                End If
            Next
        End If
        ' rowcount started at 1, so rowcount - 1 is the number of transport rows read; e.g. 20
        ' rows leave rowcount at 21, giving 20.
        errorlog.WriteLine(CStr(rowcount - 1) + Valvato.Logix.Model.Localization.Strings.ImportXlsxDatasetFound + CStr(errorLineList.Count) + Valvato.Logix.Model.Localization.Strings.ImportXlsxDatasetErrors)
        If errorLineList.Count > 0 Then
            errorlog.WriteLine(Valvato.Logix.Model.Localization.Strings.errorLineMessage + String.Join(", ", errorLineList))
        End If
        If addedProductLines.Count > 0 Then
            For Each pl In addedProductLines.Values
                ' Families without a transport, including first-sheet families no row used, are
                ' left out of the document.
                If pl.Transports.Count < 1 Then
                    'abort in case no transports has been found
                Else
                    Dim exisitingProductLine As ProductLine = Nothing

                    Try
                        exisitingProductLine = logixDocument.ProductionProgram.ProductLines.FirstOrDefault(Function(i) i.Name = pl.Name)
                    Catch ex As Exception
                    End Try
                    If overwrite Then
                        If exisitingProductLine IsNot Nothing Then
                            ' Each change to ProductLines here is made while holding the
                            ' document's _synclockProductLines lock.
                            SyncLock logixDocument.ProductionProgram._synclockProductLines
                                logixDocument.ProductionProgram.ProductLines.Remove(exisitingProductLine)
                            End SyncLock
                        End If
                        SyncLock logixDocument.ProductionProgram._synclockProductLines
                            logixDocument.ProductionProgram.ProductLines.Add(pl)
                        End SyncLock
                    Else
                        If exisitingProductLine Is Nothing Then
                            SyncLock logixDocument.ProductionProgram._synclockProductLines
                                logixDocument.ProductionProgram.ProductLines.Add(pl)
                            End SyncLock
                        End If
                    End If
                End If
            Next
            ' IsDirty is set whenever any family was collected, even if none had transports and
            ' nothing was written.
            logixDocument.IsDirty = True
        End If

        Return errorlog.ToString

    End Function

    ''' <summary>
    ''' ProcessDTO turns one row into a transport on productLine. It resolves the source and sink
    ''' resources from the cache, then finds the last transport between the same resources and
    ''' operation names. It then creates a new transport, chains one after a calculated match, or
    ''' adds the row's quantity to a manual match. New and chained transports then take operation
    ''' names, item, load carrier, counts and transport type from the row.
    ''' </summary>
    Public Sub ProcessDTO(rowDTO As ImportExportRowDTO, ByRef doc As Document, ByRef productLine As ProductLine)

        Dim sourceResource As Resource = Nothing
        Dim sinkResource As Resource = Nothing
        ' Add sourceResource if not exists
        Try
            ' An unknown name creates and caches a resource with a fresh GUID. An empty name
            ' leaves the resource Nothing, and the call then throws at the GUID comparison below,
            ' after the source operation may already exist. A Nothing name throws at this lookup
            ' itself. The import methods record either case as a failed row.
            sourceResource = resources.Item(rowDTO.Source)
        Catch exp As KeyNotFoundException
            If Not String.IsNullOrEmpty(rowDTO.Source) Then
                sourceResource = New Resource With {.Name = rowDTO.Source, .GUID = Guid.NewGuid(), .Document = doc}
                resources.Add(rowDTO.Source, sourceResource)
            End If
        End Try


        ' Add sinkResource if not exists
        Try
            sinkResource = resources.Item(rowDTO.Sink)
        Catch exp As KeyNotFoundException
            If Not String.IsNullOrEmpty(rowDTO.Sink) Then
                sinkResource = New Resource With {.Name = rowDTO.Sink, .GUID = Guid.NewGuid(), .Document = doc}
                resources.Add(rowDTO.Sink, sinkResource)
            End If
        End Try

        'Find possibly existing Transport with the given Properties
        Dim transport As Transport = Nothing
        Try
            ' LastOrDefault picks the most recent match, so after chaining further rows attach to
            ' the newest transport of the pair. Any exception, such as a transport whose source
            ' has no resource, counts as no match.
            transport = productLine.Transports.Where(Function(t) t.Source.Resource.Name = sourceResource.Name _
                                 AndAlso t.Sink.Resource.Name = sinkResource.Name _
                    AndAlso t.Source.Name = rowDTO.SourceOpName _
                    AndAlso t.Sink.Name = rowDTO.SinkOpName).LastOrDefault
        Catch ex As Exception
        End Try

        ' Start or End of production program -> Trivial case
        ' Ausgangsknoten oder Endknoten -> Dummy/Trivial Case
        If transport Is Nothing Then
            Dim source As Operation = GetOrCreateOperation(sourceResource, productLine, rowDTO.SourceOpName)
            Dim sink As Operation = Nothing
            ' A transport from a resource to itself needs a distinct sink operation, so the sink
            ' is named after the next operation number; e.g. with 4 operations after the source,
            ' the sink is looked up or created as "5".
            If sourceResource.GUID = sinkResource.GUID Then
                sink = GetOrCreateOperation(sourceResource, productLine, productLine.Operations.Count + 1)
            Else
                sink = GetOrCreateOperation(sinkResource, productLine, rowDTO.SinkOpName)
            End If
            transport = New Transport(source, sink, productLine)
            productLine.Transports.Add(transport)
            ' Verschmelzung zweier Transports -> Nicht mehr möglich, hinzugefügte Einträge bekommen einen neuen Folgeknoten
        Else
            ' A match whose transport type differs (compared case-insensitively with both
            ' identifier and display text), or whose conveyed item or load carrier name differs,
            ' gets a parallel transport. Its source is a new operation on the same source
            ' resource, numbered Operations.Count + 1.
            If (Not String.Equals(transport.TransportType.Identifier, rowDTO.TransportationType, StringComparison.OrdinalIgnoreCase) AndAlso
                Not String.Equals(transport.TransportType.HumanReadableIdentifier, rowDTO.TransportationType, StringComparison.OrdinalIgnoreCase)) OrElse
                transport.Item.Name <> rowDTO.ConveyedItemName OrElse
                transport.LoadCarrier.Name <> rowDTO.LoadCarrierName Then
                Dim source As Operation = New Operation(doc, CStr(productLine.Operations.Count + 1)) With {
                    .Resource = sourceResource
                }
                productLine.Operations.Add(source)
                transport = New Transport(source, GetOrCreateOperation(sinkResource, productLine, rowDTO.SinkOpName), productLine)
                productLine.Transports.Add(transport)

                ' Addition one transport allready existing
            Else
                ' An exact match that was calculated gets a new transport chained after it, from
                ' its sink operation to a new sink operation on the sink resource; only an exact
                ' manual match is merged.
                If transport.IsCalculated Then
                    ' Wenn an dieser Stelle bereits ein berechneter bestehender Eintrag mit selber Ressource steht, muss ein neuer Folgeknotren eingefügt werden
                    ' -> Annahme, dass es nie zwei direkt aufeinanderfolgende Einträge geben kann, von denen der erste manuel ist, folgen keine Fehler
                    Dim source As Operation = transport.Sink
                    Dim sink As Operation = New Operation(doc, CStr(productLine.Operations.Count + 1)) With {
                        .Resource = sinkResource
                    }
                    productLine.Operations.Add(sink)
                    transport = New Transport(source, sink, productLine)
                    productLine.Transports.Add(transport)
                Else
                    ' Merging adds the row's quantity, e.g. 10 + 5 = 15, and returns at once, so
                    ' none of the row's other values are applied. A NaN quantity leaves the match
                    ' unchanged.
                    If Not Double.IsNaN(rowDTO.ManualTransportQuantity) Then
                        transport.Quantity += rowDTO.ManualTransportQuantity
                    End If

                    Exit Sub
                End If
            End If
        End If
        ' Operation names are overwritten only by non-blank row values, so a blank name keeps the
        ' generated number.
        If Not String.IsNullOrWhiteSpace(rowDTO.SourceOpName) Then
            transport.Source.Name = rowDTO.SourceOpName
        End If
        If Not String.IsNullOrWhiteSpace(rowDTO.SinkOpName) Then
            transport.Sink.Name = rowDTO.SinkOpName
        End If
        ' aktuelles dokument dem Transport zweisen
        transport.Document = doc

        ' Assign the new values from within the dto to the transport or throw an Argument exception if something important is missing
        Dim conveyedItem As ConveyedItem = Nothing
        Try
            ' The first journal entry with that caption is reused. When none exists,
            ' FirstOrDefault gives Nothing and reading .Item throws into the empty catch, which
            ' leads to a new ConveyedItem. The load carrier below is resolved the same way.
            conveyedItem =
                (From entry In doc.AutoCompleteJournal.GetAutoCompleteEntries(Of ConveyedItem)()
                 Where entry.Caption = rowDTO.ConveyedItemName).FirstOrDefault.Item
        Catch ex As Exception
        End Try
        If conveyedItem Is Nothing Then
            conveyedItem = New ConveyedItem(doc, rowDTO.ConveyedItemName)
        End If

        Dim loadCarrier As LoadCarrier = Nothing
        Try
            loadCarrier =
            (From entry In doc.AutoCompleteJournalLoadCarrier.GetAutoCompleteEntries(Of LoadCarrier)()
             Where entry.Caption = rowDTO.LoadCarrierName).FirstOrDefault.Item
        Catch ex As Exception
        End Try

        If loadCarrier Is Nothing Then
            loadCarrier = New LoadCarrier(doc, rowDTO.LoadCarrierName)
        End If

        ' Counts are copied as given, including the 0 defaults ImportFoG uses for empty cells and
        ' the fixed 1 values of the other imports.
        transport.ItemsPerContainer = rowDTO.ItemsPerContainer
        transport.ContainersPerTransport = rowDTO.ContainersPerTransport
        transport.QtyPerProduct = rowDTO.QtyPerProduct

        ' Only a present, non-negative quantity makes the transport manual with that quantity; NaN
        ' or a negative value leaves IsCalculated and Quantity as they were.
        If Not Double.IsNaN(rowDTO.ManualTransportQuantity) AndAlso rowDTO.ManualTransportQuantity >= 0 Then
            transport.IsCalculated = False
            transport.Quantity = rowDTO.ManualTransportQuantity
        End If

        transport.Item = conveyedItem
        transport.LoadCarrier = loadCarrier

        ' add/get the transporttype
        Dim transportType As TransportType = Nothing
        ' Types are matched first by Identifier, then by HumanReadableIdentifier, both compared
        ' after ToLower. First throws when nothing matches, and so does a TransportTypeList that
        ' is Nothing; the catch turns either into Nothing.
        Try
            ' try find the TransportType:
            ' first try to find was in the list of systemwide existing transporttypes
            transportType =
                (From item In transport.Document.ProductionProgram.TransportTypeList
                 Where item.Identifier.ToLower = rowDTO.TransportationType.ToLower
                 Select item).First
        Catch ex As Exception
            transportType = Nothing
        End Try
        ' second try to find a matching transporttype by human readable identifier -> it doesn't matter if the strings in dto.transportationtype are in current .netculture or not.
        If transportType Is Nothing Then
            Try
                transportType =
                    (From item In transport.Document.ProductionProgram.TransportTypeList
                     Where item.HumanReadableIdentifier.ToLower = rowDTO.TransportationType.ToLower
                     Select item).First
            Catch ex As Exception
                transportType = Nothing
            End Try
        End If

        ' if nothing is found create a new transportType
        If transportType Is Nothing Then

            ' A new type uses the row's text as its identifier, gets its own cost object, and is
            ' appended to the document's list, so later rows find it by identifier.
            transportType = New TransportType(rowDTO.TransportationType)

            'lokalisierung
            If rowDTO.TransportationType = "N/A" Then
                ' "N/A" gets display texts for both supported languages, and the display culture
                ' only decides which one is the primary text. Add throws on a duplicate key, and
                ' that is ignored.
                Dim ourCulture As CultureInfo
                Try
                    ourCulture = PublicSettingsProperty.Settings.CultureInfo
                Catch ex As Exception
                    ourCulture = New CultureInfo("en-US", False)
                End Try

                ' The test for "de" runs before the test for "en"; a culture whose name contains
                ' neither leaves HumanReadableIdentifier unchanged here. If the settings culture
                ' can't be read, en-US is used.
                If ourCulture.Name.ToLower.Contains("de") Then
                    transportType.HumanReadableIdentifier = "nicht spezifiziert"
                ElseIf ourCulture.Name.ToLower.Contains("en") Then
                    transportType.HumanReadableIdentifier = "unspecified"
                End If

                Try
                    transportType.HumanReadableIdentifierLanguageSpecific.Add("en", "unspecified")
                Catch ex As Exception
                End Try

                Try
                    transportType.HumanReadableIdentifierLanguageSpecific.Add("de", "nicht spezifiziert")
                Catch ex As Exception
                End Try
            End If

            transportType.Document = transport.Document
            transportType.Costs = New TransportationTypeCost() With {
                    .Document = transport.Document
                    }

            ' If ProductionProgram is Nothing, both lookups above already failed inside their
            ' catches, and this throw is what reaches the caller.
            If transport.Document.ProductionProgram Is Nothing Then
                Throw New NullReferenceException("ProductionProgram is nothing for the given document. ")
            End If

            ' auto repair in case transporttypes on document-level is nothing:
            If transport.Document.ProductionProgram.TransportTypeList Is Nothing Then
                Try
                    transport.Document.ProductionProgram.TransportTypeList = New System.Collections.ObjectModel.ObservableCollection(Of TransportType)()
                Catch ex As Exception
                End Try

            End If

            Try
                transport.Document.ProductionProgram.TransportTypeList.Add(transportType)
            Catch ex As Exception
                ' An Add failure is rethrown with context; the caller then records the row as
                ' failed, although the transport was already created and partly filled.
                Throw New Exception("unable to add TransportType to Document.ProductionProgram: " & ex.Message, ex)
            End Try

        End If
        transport.TransportType = transportType
    End Sub

    ''' <summary>
    ''' GetOrCreateOperation returns the last operation of productLine on the same resource (matched
    ''' by GUID) with the given name, and creates and appends one when none exists. An empty name
    ''' becomes the next operation number, e.g. "4" when 3 operations exist. A Nothing resource
    ''' always produces a new operation that has no resource.
    ''' </summary>
    Private Function GetOrCreateOperation(res As Resource, productLine As ProductLine, Optional name As String = "") As Operation
        Dim operation As Operation = Nothing

        ' Assign some not existing name if given name is empty
        Dim nameString As String = If(name = "", CStr(productLine.Operations.Count + 1), name)

        If res Is Nothing Then
            'create a new operation no matter if it exists
            Dim possibleoperation = New Operation(productLine.Document, nameString)
            productLine.Operations.Add(possibleoperation)
            operation = possibleoperation
        Else
            Dim possibleoperation As Operation = Nothing
            ' Last throws when nothing matches; the empty catch keeps possibleoperation Nothing,
            ' so the branch below creates one.
            Try
                ' always try to find an operation to assign to a transport
                possibleoperation = productLine.Operations.
                            Where(Function(op) op.Resource IsNot Nothing AndAlso op.Resource.GUID = res.GUID AndAlso op.Name = nameString).
                            Select(Function(op) op).Last
            Catch ex As Exception
            End Try
            If possibleoperation Is Nothing Then
                ' if no operation could be found create a new one and set add it to the list
                possibleoperation = New Operation(productLine.Document, nameString)
                possibleoperation.Resource = res
                productLine.Operations.Add(possibleoperation)
            End If
            operation = possibleoperation
        End If
        Return operation
    End Function

    ''' <summary>
    ''' ImportFilePreparse picks the layout and compares the row count and the number of distinct
    ''' source and sink names with limits. In the borderline ranges it asks the user by message box.
    ''' It returns True to go ahead. A False result does not always come with errorMessage set; a
    ''' missing file or an unknown extension sets none.
    ''' </summary>
    Public Function ImportFilePreparse(file As String, ByRef errorMessage As String) As Boolean


        If Not System.IO.File.Exists(file) Then
            Return (False)
        End If

        'Standard Settings
        Dim maxRowCount As Integer = 10000
        Dim maxRowCountLight As Integer = 5000
        'Material List
        Dim minRSCountHierarchy As Integer = 50
        Dim maxRSCountHierarchy As Integer = 100

        'Limits from Settings or Standard Limits
        Dim importLimits As String() = {}
        ' Limits can come from a text file in the application data folder. Its first four lines
        ' give, in order, the light row limit, the row limit, and the lower and upper resource
        ' limits.
        Dim cfgName As String = Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "valvato.vistable.materialflow.import.cfg")
        If System.IO.File.Exists(cfgName) Then
            Try
                importLimits = Valvato.Core.IO.File.ReadTextFile(cfgName, Nothing).Split(vbNewLine)
            Catch ex As Exception
            End Try
        End If

        ' The defaults are set again here, so any limit the config fails to supply keeps its
        ' default.
        maxRowCountLight = 5000
        maxRowCount = 10000
        minRSCountHierarchy = 50
        maxRSCountHierarchy = 100
        ' Each line is converted implicitly to Integer, in order. A non-numeric line or a missing
        ' fourth line throws, and the catch keeps the values assigned before it.
        If importLimits.Count() >= 3 Then
            Try
                maxRowCountLight = importLimits(0)
                maxRowCount = importLimits(1)
                minRSCountHierarchy = importLimits(2)
                maxRSCountHierarchy = importLimits(3)

            Catch ex As Exception
            End Try
        End If


        Dim excelReader As New ExcelImporter

        'getting Worksheet from ExcelImporter
        Dim dataTable As IExcelSheet = Nothing
        Dim fileFormat As ImportFormat

        'find the XLSX/CSV Workbook and add the sheet with the right format
        Select Case Path.GetExtension(file).ToUpper
            Case ".XLSX"
                Dim excelsheets As List(Of IExcelSheet) = excelReader.ReadExcelFile(file).Worksheets

                ' One sheet means the Tabelle layout. More sheets mean Warenstrom, whose
                ' transports sheet must match a localized name after the first sheet; if none
                ' does, the German message below is set.
                Select Case excelsheets.Count
                    Case 0  'cancel Import
                        Return False
                    Case 1  'Import Sheet with automatic transport type
                        dataTable = excelsheets.First
                        fileFormat = ImportFormat.Tabelle
                    Case Else   'Search for selected sheet for input
                        fileFormat = ImportFormat.Warenstrom
                        'find Sheet for input
                        Dim supportedSheets As New List(Of String)
                        Dim uiculture = Valvato.Logix.Model.Localization.Strings.Culture
                        Valvato.Logix.Model.Localization.Strings.Culture = New CultureInfo(SupportedCultures(0))
                        supportedSheets.Add(Valvato.Logix.Model.Localization.Strings.exportTransportsSheet)
                        Valvato.Logix.Model.Localization.Strings.Culture = New CultureInfo(SupportedCultures(1))
                        supportedSheets.Add(Valvato.Logix.Model.Localization.Strings.exportTransportsSheet)
                        Valvato.Logix.Model.Localization.Strings.Culture = uiculture

                        For z = 1 To excelsheets.Count - 1 'first sheet is already checked
                            If supportedSheets.Contains(excelsheets(z).SheetName) Then
                                dataTable = excelsheets(z)
                                Exit For
                            End If
                        Next

                        If dataTable Is Nothing Then
                            errorMessage = "Die Datei ist ungültig. Bitte prüfen Sie die Namen der Tabellenblätter:" & vbNewLine & vbNewLine _
                        & "Tabellenblatt 1: ""1. Produktfamilien""" & vbNewLine _
                        & "Tabellenblatt 2: ""2. Materialbewegungen"""
                            Return False
                        End If

                End Select
                excelsheets = Nothing

            Case ".CSV"
                fileFormat = ImportFormat.Tabelle
                Try
                    ' A malformed CSV line sets a message and leads to False below; any other read
                    ' error is rethrown wrapped in an exception with an empty message.
                    dataTable = excelReader.ReadCsvFile(file, False, ";")
                Catch ex As FileIO.MalformedLineException

                    dataTable = Nothing
                    errorMessage = "Error importing file: malFormedLineException" & vbNewLine _
        & "Please check the conent of this file. Maybe you're missing some obsolete lines." & vbNewLine _
        & ex.Message
                Catch ex As Exception

                    'ReadCsvFile uses VisualBasic.FileIO.TextFieldParser
                    Throw New Exception("", ex)
                End Try
            Case Else
        End Select


        ' An unknown extension also ends here, with no errorMessage.
        If dataTable Is Nothing Then
            Return False
        End If

        'Prefetch Rowcount and number of resources
        'die Spalte 1+2 der Datenblöcke haben keine Leerzeilen im Bereich Header-Spaltentitel -> Datenblock 
        'Spalte1+2 RREF =COUNTIF($A:$A,A1)=0
        ' Spalte1 RREF =COUNTIF($A:$A,A1)
        ' Spalte2 RREF =COUNTIF($B:$B,B1)
        ' Spalte3 RREF =COUNTIF($A:$XFD,$A1)
        'Materialhierarchie limit
        ' Spalte4 &JZ+KA = RREF =COUNTIF($E:$E,E1) ohne Überschriften

        Dim foundResources As New Dictionary(Of String, Boolean)

        Dim importRowCount As Integer = dataTable.DataRows.Count
        ' With the default limits 5000 and 10000, a Warenstrom file of 7000 rows is refused. A
        ' Tabelle file of 7000 rows asks the user, with No as the default button, and one of 12000
        ' rows is refused.
        If importRowCount > maxRowCountLight Then
            Select Case fileFormat
                Case ImportFormat.Warenstrom
                    errorMessage = Valvato.Logix.Model.Localization.Strings.tooLargeRowsCount1 + CStr(importRowCount) + Valvato.Logix.Model.Localization.Strings.tooLargeTransportCount2
                    Return False
                Case ImportFormat.Tabelle
                    If importRowCount <= maxRowCount Then
                        If MsgBox(Valvato.Logix.Model.Localization.Strings.tooLargeRowsCount1 + CStr(importRowCount) + Valvato.Logix.Model.Localization.Strings.tooLargeRowsCount2 + vbNewLine + Valvato.Logix.Model.Localization.Strings.retryAnyway, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then Return False
                    Else
                        errorMessage = Valvato.Logix.Model.Localization.Strings.tooLargeRowsCount1 + CStr(importRowCount) + Valvato.Logix.Model.Localization.Strings.tooLargeRowsCount2
                        Return False
                    End If
            End Select

        End If

        Dim rowcount As Integer = 0
        ' Counts distinct names from columns 0 and 1 of rows where both are non-empty; a missing
        ' cell or a Nothing value counts as empty. Every row is scanned, a title row included.
        For Each row As List(Of IExcelCell) In dataTable.DataRows
            rowcount += 1

            Dim sourceName As String = ""
            Try
                sourceName = row(0).Value.Trim
            Catch ex As Exception
            End Try
            Dim sinkName As String = ""
            Try
                sinkName = row(1).Value.Trim
            Catch ex As Exception
            End Try
            If sourceName.Length <> 0 AndAlso sinkName.Length <> 0 Then
                If Not foundResources.ContainsKey(sourceName) Then
                    foundResources.Add(sourceName, True)
                End If
                If Not foundResources.ContainsKey(sinkName) Then
                    foundResources.Add(sinkName, True)
                End If
            End If

        Next
        ' With a debugger attached, the resource and row counts are shown in a message box.
        If Debugger.IsAttached Then
            MsgBox("ressourcen=" & CStr(foundResources.Count()) & " zeilen= " & CStr(importRowCount))
        End If

        ' Warenstrom asks only above the upper limit and never refuses; Tabelle asks between the
        ' limits and refuses above the upper one. With 50 and 100, 75 names ask in Tabelle and
        ' pass in Warenstrom, while 120 ask in Warenstrom and are refused in Tabelle.
        Select Case fileFormat
            Case ImportFormat.Warenstrom
                'Answer question for resources more than maxRSCountHierarchy
                If foundResources.Count > maxRSCountHierarchy Then
                    If MsgBox(Valvato.Logix.Model.Localization.Strings.resourcesCountHierarchy + vbNewLine + Valvato.Logix.Model.Localization.Strings.retryAnyway, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then Return False
                End If
            Case ImportFormat.Tabelle
                'minRSCountHierarchy contains the min limit for RS number, the import start seems impossible with more RS. minRSCountHierarchy < RS <maxRSCountHierarchy > Ask question
                'MaxRSCountHierarchy contains the max limit for RS number, the import start without graphical hierarchy. RS > maxRSCountHierarchy
                If foundResources.Count > minRSCountHierarchy Then
                    If foundResources.Count <= maxRSCountHierarchy Then
                        If MsgBox(Valvato.Logix.Model.Localization.Strings.resourcesCountHierarchy + vbNewLine + Valvato.Logix.Model.Localization.Strings.retryAnyway, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then Return False
                    Else
                        errorMessage = Valvato.Logix.Model.Localization.Strings.tooLargeRessourcesCount1 + CStr(foundResources.Count()) + Valvato.Logix.Model.Localization.Strings.tooLargeRessourcesCount2
                        Return False
                    End If
                End If
        End Select

        Return True
    End Function

End Class
End Namespace
