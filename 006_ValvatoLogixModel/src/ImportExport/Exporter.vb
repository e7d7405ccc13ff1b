' Writes a document's production program to an Excel workbook with two sheets. The first sheet has
' one row per product line with its name, quantity and colour. The second has one row per
' transport, including a spreadsheet formula for the calculated transport count. Transport rows
' are not written in stored order: GetGraphOrderedTransports walks each product line's operation
' graph from its start operations, and GetTransports recurses through successors, appending each
' transport once to a shared list so that rows follow the material flow. Before the workbook is
' handed to ExcelExporter, Export checks that every transport was reached.
Imports System.IO
Imports System.Xml.Serialization
Imports Valvato.Logix.Model.Localization
Imports Valvato.OpenXml

Namespace ImportExport

    Public Class Exporter

        ''' <summary>
        ''' The product-family sheet name is also embedded in the VLOOKUP formula of the transport
        ''' sheet, so the lookup only resolves while both use this same value.
        ''' </summary>
        Public Shared ProductionProgramSheetName = Strings.exportProductFamiliesSheet


        Public Shared DataSheetName = Strings.exportTransportsSheet


        ''' <summary>
        ''' Exportiert die Produktfamilien und die Transporte des Produktionsprogrammes in eine Excel-Datei.
        ''' </summary>
        Friend Sub Export(ByVal file As String, logixDocument As Document)

            Dim excelWorkbook As New ExcelWorkbook()


            Dim productFamily As New ExcelSheet
            productFamily.SheetName = ProductionProgramSheetName
            ' Column order matters: the transport formula looks up column 2 of A2:B999 on this
            ' sheet, so name must stay in A and quantity in B.
            productFamily.Headers.AddRange(
                New String() {
                    Strings.exportName,
                    Strings.exportQty,
                    Strings.exportColor
                }
            )

            For Each pl In logixDocument.ProductionProgram.ProductLines
                productFamily.DataRows.Add(
                    New List(Of IExcelCell) From {
                        New ExcelCell(pl.Name),
                        New ExcelCell(CStr(pl.Quantity)),
                        New ExcelCell("", pl.ColorHTML.Substring(1))
                    }
                )
            Next

            excelWorkbook.Worksheets.Add(productFamily)


            Dim dataPoints As New ExcelSheet
            dataPoints.SheetName = DataSheetName

            ' Headlines
            If If(Strings.Culture, Globalization.CultureInfo.CurrentUICulture).TwoLetterISOLanguageName = "en" Then
                dataPoints.Headers.AddRange(
                    New String() {
                        "Source",
                        "Sink",
                        "Operation-Source",
                        "Operation-Sink",
                        "Product",
                        "Part",
                        "Container",
                        "Parts/Container",
                        "Containers/Transport",
                        "Qty/Product",
                        "Qty Transports (calculated)",
                        "Qty Transports (custom)",
                        "Conveyance"
                    }
                )
            Else
                dataPoints.Headers.AddRange(
                    New String() {
                        "Quelle",
                        "Senke",
                        "Op-Quelle",
                        "Op-Senke",
                        "Produktfamilie",
                        "Teil-Nr./-Bezeichnung",
                        "Behälter",
                        "Teile/Behälter",
                        "Behälter/Transport",
                        "Transportierte Menge/Produkt",
                        "Anzahl Transporte (berechnet)",
                        "Anzahl Transporte (manuell)",
                        "Transportmittel"
                    }
                )
            End If

            ' Column K formula: it looks up the product family (E) on the first sheet to get its
            ' quantity, multiplies by Qty/Product (J), and divides by Containers/Transport (I) and
            ' Parts/Container (H). For quantity 1000, 2 per product, 4 containers per transport
            ' and 50 parts per container, this gives 1000*2/4/50 = 10. The same text, with its §
            ' markers, is placed in every row.
            Dim formula As String = "=VLOOKUP(E§,'" & ProductionProgramSheetName & "'!$A$2:$B$999,2,FALSE)*J§/I§/H§"
            Dim cellNumber As Integer

            For Each productLine As ProductLine In logixDocument.ProductionProgram.ProductLines
                If Not GetGraphOrderedTransports(productLine) Is Nothing Then
                    For Each transport As Transport In GetGraphOrderedTransports(productLine)

                        cellNumber += 1

                        Dim row As New List(Of String)

                        Dim sourceResourceName As String = ""
                        Dim sinkResourceName As String = ""
                        ' Source and sink operations may have no resource; the resource columns
                        ' are then left empty.
                        If Not (transport.Source.Resource Is Nothing) Then
                            sourceResourceName = transport.Source.Resource.Name
                        End If
                        If Not (transport.Sink.Resource Is Nothing) Then
                            sinkResourceName = transport.Sink.Resource.Name
                        End If
                        row.AddRange(New String() {sourceResourceName, sinkResourceName, transport.Source.Name, transport.Sink.Name})

                        row.AddRange(New String() {
                                         productLine.Name,
                                         transport.Item.Name,
                                         If(transport.LoadCarrier Is Nothing, "", transport.LoadCarrier.Name),
                                         CStr(transport.ItemsPerContainer),
                                         CStr(transport.ContainersPerTransport),
                                         CStr(transport.QtyPerProduct)
                                     })

                        ' Negative quantities are clamped to zero in the model itself, not only in
                        ' the exported cell.
                        If transport.Quantity < 0 Then
                            transport.Quantity = 0
                        End If

                        ' Column L holds the manual count only for transports not marked as
                        ' calculated; for calculated ones it is left empty.
                        row.AddRange(New String() {formula, CStr(If(transport.IsCalculated, "", transport.Quantity)), transport.TransportType.Identifier})

                        dataPoints.DataRows.Add(ExcelCell.FromString(row))

                    Next
                End If
            Next

            Dim dataPointsWritten = dataPoints.DataRows.Count
            ' This catches transports the graph walk missed. If a transport lies outside
            ' everything reachable within the 20 retries, or a product line has transports but no
            ' operations, fewer rows than transports are collected and the export aborts before
            ' any file is written.
            If dataPointsWritten < logixDocument.ProductionProgram.ProductLines.Sum(Function(pl) pl.Transports.Count) Then Throw New Exception("Anzahl exportierter Zeilen ist zu niedrig")

            excelWorkbook.Worksheets.Add(dataPoints)

            Dim excelExporter As New ExcelExporter

            excelExporter.WriteExcelFile(file, excelWorkbook)

        End Sub

        ''' <summary>
        ''' Finds all start operations (those without any incoming transports).
        ''' Then follows each path from all start operations to all end operations, 
        ''' accordingly also the transports.
        ''' Falls back to the first operation if there is no start point,
        '''   and continues from the source of a transport not yet reached (at most 20 times)
        '''   if there is no path to be found
        ''' </summary>
        ''' <returns>Sorted list of transports</returns>
        Private Function GetGraphOrderedTransports(productLine As ProductLine) As List(Of Transport)

            Dim result As New List(Of Transport)

            If productLine Is Nothing OrElse
                productLine.Operations Is Nothing OrElse
                productLine.Operations.Count < 1 OrElse
                productLine.Transports Is Nothing OrElse
                productLine.Transports.Count < 1 Then
                Return result
            End If

            ' find start points
            Dim startPoints As IEnumerable(Of Operation) = productLine.Operations.Except(From t As Transport In productLine.Transports Select t.Sink)
            ' When every operation has an incoming transport, as in a closed loop, the walk starts
            ' from the first operation instead.
            If startPoints.Count = 0 Then
                Try
                    startPoints = {productLine.Operations.First()}
                Catch ex As InvalidOperationException
                    'Modell ist leer
                    Return result
                Catch ex As Exception
                    Throw New Exception("Unable to query operations for product family, see inner exception.", ex)
                End Try
            End If

            GetTransports(startPoints, result)

            Dim counter As Integer = 0
            ' Each pass restarts from the source of the first transport not yet collected; for
            ' example, a second chain not connected to any start operation is picked up in one
            ' pass. After 20 passes the loop ends even if transports remain, and the row check in
            ' Export then reports them.
            Do While result.Count < productLine.Transports.Count AndAlso counter < 20 ' falls der weg nicht gefunden werden kann
                counter += 1
                Dim t As Transport = productLine.Transports.Except(result).FirstOrDefault
                If Not t Is Nothing Then
                    GetTransports({t.Source}, result)
                End If
            Loop

            Return result

        End Function

        ''' <summary>
        ''' Depth-first walk: for each operation it appends the outgoing transports not yet in
        ''' result, then recurses into the operation's successors. An operation whose transports are
        ''' all already present adds nothing and is not descended, which stops the recursion on
        ''' cycles and on repeated successors.
        ''' </summary>
        Private Sub GetTransports(ops As IEnumerable(Of Operation), ByRef result As List(Of Transport))

            For Each op As Operation In ops
                ' GetTransportsOut returns a deferred query, so Count and the loop below each
                ' re-scan the product line's transports.
                Dim transportsToAdd As IEnumerable(Of Transport) = op.GetTransportsOut

                If transportsToAdd.Count > 0 Then

                    ' Neue Transports auf Liste setzen
                    Dim anythingAdded As Boolean = False
                    For Each transport As Transport In transportsToAdd
                        If result.Contains(transport) = False Then
                            result.Add(transport)
                            anythingAdded = True
                        End If
                    Next

                    ' Wenn etwas in diesem Schritt hinzugefügt ist, gehe zu den Nachfolgern
                    If anythingAdded Then
                        GetTransports(op.GetSuccessors, result)
                    End If

                End If
            Next

        End Sub

    End Class

End Namespace
