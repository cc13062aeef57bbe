' Builds a printable PDF of a CFDI v3.3 invoice in memory and returns its bytes. PrintCFDIPDF lays
' everything out inside one single-column table, adding in order a header block, one table per
' concepto, a totals block and a stamp block with the QR code. The helper functions at the top
' each return a borderless, zero-padding iText Cell, either holding text or wrapping a nested
' table, and every section is built from them. GenerarQRCode and ImageToByte turn the verification
' query into an image that createImageCell embeds. No state is kept between calls; each call
' builds its own writer, document and stream.
Imports iText.Layout
Imports iText.Layout.Element
Imports iText.Layout.Borders
Imports iText.Layout.Properties
Imports iText.Kernel.Pdf
Imports iText.Kernel.Font
Imports iText.IO.Image

Module PrintPDFService

    ''' <summary>
    ''' Builds a text cell in Helvetica. Callers place these in label/value pairs, so one blank cell
    ''' must still come back for empty input to keep each value in the column next to its label.
    ''' </summary>
    Function getNormalCell(input As String, size As Single, Optional rowSpan As Integer = 1, Optional colSpan As Integer = 1) As iText.Layout.Element.Cell
        ' Null or empty text still yields a borderless blank cell with the requested spans. For
        ' example, an empty Folio keeps the next label in the first column, and the totals table
        ' uses this path for its spacer column.
        If String.IsNullOrEmpty(input) Then
            Return (New Cell(rowSpan, colSpan)).SetPadding(0).SetMargin(0).SetBorder(Border.NO_BORDER)
        End If

        Dim font = iText.Kernel.Font.PdfFontFactory.CreateFont("Helvetica")
        Dim cell = (New iText.Layout.Element.Cell(rowSpan, colSpan)).Add(New iText.Layout.Element.Paragraph(input).SetFont(font))
        cell.SetHorizontalAlignment(Properties.HorizontalAlignment.LEFT)
        ' A size of zero or less keeps iText's inherited font size and colour. Margin, padding and
        ' border are cleared either way.
        If size > 0 Then
            cell.SetFontSize(size)
            cell.SetFontColor(iText.Kernel.Colors.ColorConstants.BLACK)
        End If
        cell.SetMargin(0)
        cell.SetPadding(0)
        cell.SetBorder(Border.NO_BORDER)


        Return cell
    End Function

    ''' <summary>
    ''' Header cell with a shaded background and, when size is positive, bold text. primary chooses
    ''' light gray; otherwise the lighter custom gray is used.
    ''' </summary>
    Function getHeaderCell(input As String, size As Single, Optional primary As Boolean = True, Optional rowSpan As Integer = 1, Optional colSpan As Integer = 1) As iText.Layout.Element.Cell
        If String.IsNullOrEmpty(input) Then
            Return (New Cell(rowSpan, colSpan)).SetMargin(0).SetPadding(0).SetBorder(Border.NO_BORDER)
        End If

        Dim font = iText.Kernel.Font.PdfFontFactory.CreateFont("Helvetica")
        Dim cell = (New iText.Layout.Element.Cell(rowSpan, colSpan)).Add(New iText.Layout.Element.Paragraph(input).SetFont(font))
        ' Near-white RGB gray used as the background for secondary headers, such as the tax
        ' sub-table headers.
        Dim secondColor = New iText.Kernel.Colors.DeviceRgb(240, 240, 240)
        cell.SetHorizontalAlignment(Properties.HorizontalAlignment.LEFT)
        If size > 0 Then
            cell.SetFontSize(size)
            If primary Then
                cell.SetFontColor(iText.Kernel.Colors.ColorConstants.BLACK)
            Else
                cell.SetFontColor(iText.Kernel.Colors.ColorConstants.BLACK)
            End If

            cell.SetBold()
        End If
        ' The final SetBorder in the Return line replaces this solid border, so the returned
        ' header cell prints without a border; the background shading is what sets it apart.
        cell.SetBorder(New iText.Layout.Borders.SolidBorder(iText.Kernel.Colors.ColorConstants.BLACK, 1))
        If primary Then
            cell.SetBackgroundColor(iText.Kernel.Colors.ColorConstants.LIGHT_GRAY)
        Else
            cell.SetBackgroundColor(secondColor)
        End If

        Return cell.SetPadding(0).SetMargin(0).SetBorder(Border.NO_BORDER)
    End Function

    ''' <summary>
    ''' Grid cell with explicit spans. Unlike getNormalCell, margin, padding and border are only
    ''' cleared when size is positive; with size zero or less the cell keeps iText's default cell
    ''' border and padding.
    ''' </summary>
    Function getGridCell(input As String, size As Single, Optional rowSpan As Integer = 1, Optional colSpan As Integer = 1) As iText.Layout.Element.Cell
        If String.IsNullOrEmpty(input) Then
            Return (New Cell(rowSpan, colSpan)).SetMargin(0).SetPadding(0).SetBorder(Border.NO_BORDER)
        End If

        Dim font = iText.Kernel.Font.PdfFontFactory.CreateFont("Helvetica")
        Dim cell = (New iText.Layout.Element.Cell(rowSpan, colSpan)).Add(New iText.Layout.Element.Paragraph(input).SetFont(font))
        cell.SetHorizontalAlignment(Properties.HorizontalAlignment.LEFT)
        If size > 0 Then
            cell.SetFontSize(size)
            cell.SetFontColor(iText.Kernel.Colors.ColorConstants.BLACK)
            cell.SetMargin(0)
            cell.SetPadding(0)
            cell.SetBorder(Border.NO_BORDER)
        End If

        Return cell
    End Function

    ''' <summary>
    ''' Two-argument overload without spans. VB overload resolution prefers a candidate that needs
    ''' no optional arguments, so every getGridCell(text, size) call in this module binds here
    ''' rather than to the version above.
    ''' </summary>
    Function getGridCell(input As String, size As Single) As iText.Layout.Element.Cell
        If String.IsNullOrEmpty(input) Then
            Return (New Cell()).SetPadding(0).SetMargin(0).SetBorder(Border.NO_BORDER)
        End If

        Dim font = iText.Kernel.Font.PdfFontFactory.CreateFont("Helvetica")
        Dim cell = (New iText.Layout.Element.Cell()).Add(New iText.Layout.Element.Paragraph(input).SetFont(font))
        cell.SetHorizontalAlignment(Properties.HorizontalAlignment.LEFT)
        If size > 0 Then
            cell.SetFontSize(size)
            cell.SetFontColor(iText.Kernel.Colors.ColorConstants.BLACK)
            cell.SetPadding(0)
            cell.SetMargin(0)
            cell.SetBorder(Border.NO_BORDER)
        End If

        Return cell
    End Function

    ''' <summary>
    ''' Wraps a nested table in a borderless, unpadded cell so sections stack inside their parent
    ''' table without extra lines or gaps. A Nothing table gives Nothing back instead of a cell.
    ''' </summary>
    Function createTableCell(table As iText.Layout.Element.Table, Optional rowspan As Integer = 1, Optional colspan As Integer = 1) As iText.Layout.Element.Cell
        If (table IsNot Nothing) Then
            Return (New Cell(rowspan, colspan).Add(table)).SetPadding(0).SetMargin(0).SetBorder(Border.NO_BORDER)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Turns encoded image bytes into a cell holding the image. Any failure while decoding or
    ''' building the image is caught, and an empty default cell is returned, so the stamp block is
    ''' still laid out.
    ''' </summary>
    Function createImageCell(bytearray As Byte()) As iText.Layout.Element.Cell
        Dim cell As Cell
        Try
            Dim imgLogo As New Image(ImageDataFactory.Create(bytearray))
            ' Width is fixed at 130 points, and iText scales the height to keep the image's aspect
            ' ratio.
            Dim cellimgLogo = (New Cell()).Add(imgLogo.SetWidth(UnitValue.CreatePointValue(130)))
            cellimgLogo.SetBorder(Nothing)
            cell = cellimgLogo
        Catch ex As Exception
            cell = (New Cell())
        End Try

        Return cell
    End Function

    ''' <summary>
    ''' Generate a PDF with the downloaded CFDI XML information
    ''' </summary>
    Function PrintCFDIPDF(comprobante As Mictlanix.CFDv33.Comprobante) As Byte()
        Dim timbre As New Mictlanix.CFDv33.TimbreFiscalDigital
        ' A CFDI without a TimbreFiscalDigital complement has no stamp. These placeholder values
        ' let the stamp fields, the UUID cell and the QR query still be filled. The UUID becomes
        ' the all-zero GUID.
        If Not comprobante.Complemento.Any(Function(c) c.GetType() = GetType(Mictlanix.CFDv33.TimbreFiscalDigital)) Then
            timbre.FechaTimbrado = Date.Now
            timbre.Leyenda = "Comprobante no timbrado"
            timbre.NoCertificadoSAT = "00000000000000000000"
            timbre.RfcProvCertif = "XAXX000000AAA"
            timbre.SelloCFD = String.Empty
            timbre.SelloSAT = String.Empty
            timbre.UUID = Guid.Empty.ToString

        Else
            ' Only an exact TimbreFiscalDigital type matches; subclasses are skipped. If several
            ' are present, the last one wins.
            For Each row In comprobante.Complemento
                If row.GetType() = GetType(Mictlanix.CFDv33.TimbreFiscalDigital) Then
                    timbre = row
                End If
            Next
        End If

        ' The MemoryStream gets the PDF bytes through the writer, PdfDocument and layout Document
        ' chain. It is read only after the document is closed at the end, so the output is
        ' complete.
        Dim stream As New IO.MemoryStream
        Dim writer As New PdfWriter(stream)
        Dim pdf As New PdfDocument(writer)
        Dim document As New Document(pdf)


        ''''Contenedor principal
        Dim principal = New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {100}))

        '''''CFDI - Cabecera
        Dim cabTable = New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {50, 50}))
        ' Two columns at 30/70 percent. Cells fill left to right, so each pair of AddCell calls
        ' below forms one row, with a bold label followed by its value.
        Dim fiscalTable = New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {30, 70}))


        fiscalTable.AddCell(getNormalCell("RFC emisor: ", 8, 1, 1).SetBold())
        fiscalTable.AddCell(getNormalCell(comprobante.Emisor.Rfc, 8, 1, 1))

        fiscalTable.AddCell(getNormalCell("Nombre emisor: ", 8, 1, 1).SetBold())
        fiscalTable.AddCell(getNormalCell(comprobante.Emisor.Nombre, 8, 1, 1))

        fiscalTable.AddCell(getNormalCell("Folio: ", 8, 1, 1).SetBold())
        fiscalTable.AddCell(getNormalCell(comprobante.Folio, 8, 1, 1))

        fiscalTable.AddCell(getNormalCell("RFC receptor: ", 8, 1, 1).SetBold())
        fiscalTable.AddCell(getNormalCell(comprobante.Receptor.Rfc, 8, 1, 1))

        fiscalTable.AddCell(getNormalCell("Nombre receptor: ", 8, 1, 1).SetBold())
        fiscalTable.AddCell(getNormalCell(comprobante.Receptor.Nombre, 8, 1, 1))

        fiscalTable.AddCell(getNormalCell("Uso CFDI: ", 8, 1, 1).SetBold())
        ' Catalog codes such as UsoCFDI pass through TranslateCFDICatalogsToLegible to get
        ' readable text before they are printed.
        fiscalTable.AddCell(getNormalCell(TranslateCFDICatalogsToLegible.TranslateUSOCFDIToLegible(comprobante.Receptor.UsoCFDI), 8, 1, 1))

        ' Certificate and stamp details shown beside fiscalTable. The UUID comes from timbre,
        ' which is the all-zero GUID string when the invoice is unstamped.
        Dim certTable = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {30, 70}))).SetBorder(iText.Layout.Borders.Border.NO_BORDER)

        certTable.AddCell(getNormalCell("Folio Fiscal:", 8, 1, 1).SetBold())
        certTable.AddCell(getNormalCell(timbre.UUID, 8, 1, 1))

        certTable.AddCell(getNormalCell("No. de serie del CSD:", 8, 1, 1).SetBold())
        certTable.AddCell(getNormalCell(comprobante.NoCertificado, 8, 1, 1))

        certTable.AddCell(getNormalCell("Serie:", 8, 1, 1).SetBold())
        certTable.AddCell(getNormalCell(comprobante.Serie, 8, 1, 1))

        certTable.AddCell(getNormalCell("Código postal, fecha y hora de emisión:", 8, 1, 1).SetBold())
        ' Postal code and issue date are joined in one cell. The date uses a fixed 24-hour
        ' yyyy-MM-dd HH:mm:ss pattern that does not depend on the current culture.
        certTable.AddCell(getNormalCell(comprobante.LugarExpedicion & " " & comprobante.Fecha.ToString("yyyy-MM-dd HH:mm:ss"), 8, 1, 1))

        certTable.AddCell(getNormalCell("Efecto de comprobante:", 8, 1, 1).SetBold())
        certTable.AddCell(getNormalCell(TranslateCFDICatalogsToLegible.TranslateTipoComprobanteToLegible(comprobante.TipoDeComprobante), 8, 1, 1))

        certTable.AddCell(getNormalCell("Régimen Fiscal:", 8, 1, 1).SetBold())
        certTable.AddCell(getNormalCell(TranslateCFDICatalogsToLegible.TranslateRegimenesFiscalesToLegible(comprobante.Emisor.RegimenFiscal), 8, 1, 1))

        ' fiscalTable and certTable become the two 50% halves of cabTable, which is then added as
        ' the first row of principal.
        cabTable.AddCell(createTableCell(fiscalTable, 1, 1))
        cabTable.AddCell(createTableCell(certTable, 1, 1))
        principal.AddCell(createTableCell(cabTable, 1, 1))


        '' CFDI Conceptos
        '''''Principal Table103
        Dim numberformat = New System.Globalization.CultureInfo("en-US", False).NumberFormat
        ' Fixed en-US percent format without user overrides, showing four decimals. For example, a
        ' parsed rate of 0.16 prints as 16.0000 with a percent sign.
        numberformat.PercentDecimalDigits = 4

        ' Each concepto gets its own six-column table, and with it its own copy of the header row,
        ' added as a separate row of principal.
        For Each concepto In comprobante.Conceptos
            ' Six relative widths, where Concepto takes 40%. Exactly six header cells and six
            ' value cells follow, so each concepto fills two full rows before any tax rows.
            Dim tbConceptos = New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {5, 15, 10, 40, 15, 15}))

            tbConceptos.AddCell(getHeaderCell("Cantidad ", 7, True, 1, 1))
            tbConceptos.AddCell(getHeaderCell("ClaveProdServ", 7, True, 1, 1))
            tbConceptos.AddCell(getHeaderCell("Unidad", 7, True, 1, 1))
            tbConceptos.AddCell(getHeaderCell("Concepto ", 7, True, 1, 1))
            tbConceptos.AddCell(getHeaderCell("Valor unitario", 7, True, 1, 1))
            tbConceptos.AddCell(getHeaderCell("Importe", 7, True, 1, 1))

            ' Values use ToString with the current culture, whereas the totals section below uses
            ' currency formatting.
            tbConceptos.AddCell(getGridCell(concepto.Cantidad.ToString, 6))
            ' Removes any "Item" text from the code's string form so only the code itself is
            ' printed.
            tbConceptos.AddCell(getGridCell(concepto.ClaveProdServ.Replace("Item", ""), 6))
            tbConceptos.AddCell(getGridCell(concepto.ClaveUnidad.ToString.Replace("Item", ""), 6))
            tbConceptos.AddCell(getGridCell(concepto.Descripcion.ToString, 6))
            tbConceptos.AddCell(getGridCell(concepto.ValorUnitario.ToString, 6))
            tbConceptos.AddCell(getGridCell(concepto.Importe.ToString, 6))


            ' Impuestos, its Traslados array and a non-empty length are each checked in turn, and
            ' tax sub-tables are only added when the concepto has at least one entry.
            If concepto.Impuestos IsNot Nothing Then

                If concepto.Impuestos.Traslados IsNot Nothing Then
                    If concepto.Impuestos.Traslados.Length > 0 Then
                        Dim tbImpuestosTrasldosCab = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {100}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))
                        ' Five columns matching the five header cells and the five values added
                        ' per traslado, so each traslado makes exactly one row.
                        Dim tbImpuestosTrasldos = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {5, 15, 10, 40, 15}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))
                        tbImpuestosTrasldosCab.AddCell(getHeaderCell("Impuestos Trasladados", 6, False, 1, 1).SetBackgroundColor(iText.Kernel.Colors.ColorConstants.WHITE).SetTextAlignment(iText.Layout.Properties.TextAlignment.CENTER))

                        tbImpuestosTrasldos.AddCell(getHeaderCell("Base", 6, False, 1, 1))
                        tbImpuestosTrasldos.AddCell(getHeaderCell("TipoFactor ", 6, False, 1, 1))
                        tbImpuestosTrasldos.AddCell(getHeaderCell("Tasa o Cuota", 6, False, 1, 1))
                        tbImpuestosTrasldos.AddCell(getHeaderCell("Impuesto", 6, False, 1, 1))
                        tbImpuestosTrasldos.AddCell(getHeaderCell("Importe", 6, False, 1, 1))

                        For Each trasladado In concepto.Impuestos.Traslados
                            tbImpuestosTrasldos.AddCell(getGridCell(trasladado.Base.ToString, 6))
                            tbImpuestosTrasldos.AddCell(getGridCell(trasladado.TipoFactor.ToString, 6))
                            ' After "Item" is removed, the rate text is parsed as a Decimal using
                            ' the current culture and then printed as a percentage with the fixed
                            ' numberformat.
                            tbImpuestosTrasldos.AddCell(getGridCell(Decimal.Parse(trasladado.TasaOCuota.ToString.Replace("Item", "")).ToString("P", numberformat), 6))
                            tbImpuestosTrasldos.AddCell(getGridCell(trasladado.Impuesto.ToString.Replace("Item", ""), 6))
                            tbImpuestosTrasldos.AddCell(getGridCell(trasladado.Importe.ToString, 6))

                        Next

                        ' Both tax tables span all six columns of tbConceptos, so each takes a
                        ' full-width row under the concepto values. The caption table comes first,
                        ' then the grid.
                        tbConceptos.AddCell(createTableCell(tbImpuestosTrasldosCab, 0, 6))
                        tbConceptos.AddCell(createTableCell(tbImpuestosTrasldos, 0, 6))
                    End If
                End If

                ' Same layout as the traslados block, with "Impuestos Retenidos" as the caption
                ' and one row per retención.
                If concepto.Impuestos.Retenciones IsNot Nothing Then
                    If concepto.Impuestos.Retenciones.Length > 0 Then
                        Dim tbImpuestosRetenidosCab = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {100}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))
                        Dim tbImpuestosRetenidos = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {5, 15, 10, 40, 15}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))
                        tbImpuestosRetenidosCab.AddCell(getHeaderCell("Impuestos Retenidos", 6, False, 1, 1).SetBackgroundColor(iText.Kernel.Colors.ColorConstants.WHITE).SetTextAlignment(iText.Layout.Properties.TextAlignment.CENTER))

                        tbImpuestosRetenidos.AddCell(getHeaderCell("Base", 6, False, 1, 1))
                        tbImpuestosRetenidos.AddCell(getHeaderCell("TipoFactor ", 6, False, 1, 1))
                        tbImpuestosRetenidos.AddCell(getHeaderCell("Tasa o Cuota", 6, False, 1, 1))
                        tbImpuestosRetenidos.AddCell(getHeaderCell("Impuesto", 6, False, 1, 1))
                        tbImpuestosRetenidos.AddCell(getHeaderCell("Importe", 6, False, 1, 1))


                        For Each retenido In concepto.Impuestos.Retenciones
                            tbImpuestosRetenidos.AddCell(getGridCell(retenido.Base.ToString, 6))
                            tbImpuestosRetenidos.AddCell(getGridCell(retenido.TipoFactor.ToString, 6))
                            tbImpuestosRetenidos.AddCell(getGridCell(Decimal.Parse(retenido.TasaOCuota.ToString.Replace("Item", "")).ToString("P", numberformat), 6))
                            tbImpuestosRetenidos.AddCell(getGridCell(retenido.Impuesto.ToString.Replace("Item", ""), 6))
                            tbImpuestosRetenidos.AddCell(getGridCell(retenido.Importe.ToString, 6))

                        Next

                        tbConceptos.AddCell(createTableCell(tbImpuestosRetenidosCab, 0, 6))
                        tbConceptos.AddCell(createTableCell(tbImpuestosRetenidos, 0, 6))
                    End If
                End If
            End If

            ' principal gets the finished concepto table only after its optional tax rows have
            ' been added.
            principal.AddCell(createTableCell(tbConceptos, 1, 1))
        Next

        ''''Principal Table104
        Dim montoTable = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {50, 50}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))
        ' Left half of montoTable. It holds currency, payment form and method, and exchange rate
        ' as label/value rows.
        Dim ImportesTable = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {35, 65}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))
        ' Three columns: label, an empty spacer cell, and the amount aligned right. Every row
        ' below adds exactly these three cells.
        Dim totalTable = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {40, 30, 30}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))


        ImportesTable.AddCell(getNormalCell("Moneda: ", 8, 1, 1).SetBold())
        ImportesTable.AddCell(getNormalCell(TranslateCFDICatalogsToLegible.TranslateMonedasToLegible(comprobante.Moneda), 8, 1, 1))

        ImportesTable.AddCell(getNormalCell("Forma de pago: ", 8, 1, 1).SetBold())
        ImportesTable.AddCell(getNormalCell(TranslateCFDICatalogsToLegible.TranslateFormaPagoToLegible(comprobante.FormaPago), 8, 1, 1))

        ImportesTable.AddCell(getNormalCell("Método de pago: ", 8, 1, 1).SetBold())
        ImportesTable.AddCell(getNormalCell(TranslateCFDICatalogsToLegible.TranslateMetodoPagoToLegible(comprobante.MetodoPago), 8, 1, 1))

        ImportesTable.AddCell(getNormalCell("Tipo de cambio: ", 8, 1, 1).SetBold())
        ' TipoCambio is printed with plain ToString, with no currency or fixed decimal formatting.
        ImportesTable.AddCell(getNormalCell(comprobante.TipoCambio.ToString, 8, 1, 1))

        totalTable.AddCell(getNormalCell("Subtotal: ", 8, 1, 1).SetBold())
        totalTable.AddCell(getNormalCell(String.Empty, 8, 1, 1))
        ' The "C" format uses the current thread culture's currency symbol and decimals, not the
        ' invoice's Moneda.
        totalTable.AddCell(getNormalCell(comprobante.SubTotal.ToString("C"), 8, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.RIGHT))

        ' Transferred and withheld total rows only appear when the invoice-level Impuestos has
        ' non-empty arrays of that kind, so Subtotal and Total are always present but the tax rows
        ' may not be.
        If comprobante.Impuestos IsNot Nothing Then
            If comprobante.Impuestos.Traslados IsNot Nothing Then
                If comprobante.Impuestos.Traslados.Length > 0 Then
                    totalTable.AddCell(getNormalCell("Impuestos Trasladados: ", 8, 1, 1).SetBold())
                    totalTable.AddCell(getNormalCell(String.Empty, 8, 1, 1))
                    totalTable.AddCell(getNormalCell(comprobante.Impuestos.TotalImpuestosTrasladados.ToString("C"), 8, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.RIGHT))
                End If
            End If

            If comprobante.Impuestos.Retenciones IsNot Nothing Then
                If comprobante.Impuestos.Retenciones.Length > 0 Then

                    totalTable.AddCell(getNormalCell("Impuestos Retenidos: ", 8, 1, 1).SetBold())
                    totalTable.AddCell(getNormalCell(String.Empty, 8, 1, 1))
                    totalTable.AddCell(getNormalCell(comprobante.Impuestos.TotalImpuestosRetenidos.ToString("C"), 8, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.RIGHT))
                End If
            End If
        End If

        ' Total comes last, so the totals stack reads Subtotal, then optional taxes, then Total.
        totalTable.AddCell(getNormalCell("Total: ", 8, 1, 1).SetBold())
        totalTable.AddCell(getNormalCell(String.Empty, 8, 1, 1))
        totalTable.AddCell(getNormalCell(comprobante.Total.ToString("C"), 8, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.RIGHT))

        montoTable.AddCell(createTableCell(ImportesTable, 1, 1))
        montoTable.AddCell(createTableCell(totalTable, 1, 1))

        ' Totals become the third section of principal, after all concepto tables.
        principal.AddCell(createTableCell(montoTable, 1, 1))

        ''''Principal Table105
        Dim pdftimbreTB As Table = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {30, 70}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))
        ' Single-column table holding the legend and the three long strings. Each string is split
        ' across fixed-width rows so it wraps the same way whatever its length.
        Dim pdftable As iText.Layout.Element.Table = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {100}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))
        ' Single-column wrapper for the QR cell. It is placed in the 30% column of pdftimbreTB.
        Dim pdftimbreQRTB As Table = (New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(New Single() {100}))).SetWidth(iText.Layout.Properties.UnitValue.CreatePercentValue(100))

        ' Legend row with primary header shading, centered across the single column.
        pdftable.AddCell(getHeaderCell("Este documento es una representación impresa de un cfdi", 7, True, 1, 1).SetBold().SetTextAlignment(iText.Layout.Properties.TextAlignment.CENTER))


        pdftable.AddCell(getNormalCell("Sello Digital del CFDI:", 7, 1, 1).SetBold().SetTextAlignment(iText.Layout.Properties.TextAlignment.CENTER))

        ' Number of characters per printed row used by all three chunking loops below.
        Dim maxcharincell = 100
        ' Decimal division followed by Ceiling rounds up, where Integer division would drop the
        ' partial last row. For example, a Sello of 344 characters gives ceil(3.44) = 4 rows.
        Dim counterrows = Convert.ToInt32(Math.Ceiling(New Decimal(comprobante.Sello.Length) / New Decimal(maxcharincell)))
        Dim currentstartindex As Integer = 0

        For i = 0 To counterrows - 1
            ' Full chunks get JUSTIFIED_ALL so every row spreads to the full width. With 344
            ' characters, starts 0, 100 and 200 pass, since 200+100 < 344, while start 300 does
            ' not.
            If (currentstartindex + maxcharincell) < comprobante.Sello.Length Then
                pdftable.AddCell(getNormalCell(comprobante.Sello.Substring(currentstartindex, maxcharincell), 6, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.JUSTIFIED_ALL))
            Else
                Dim CaracteresRestantes = comprobante.Sello.Length - currentstartindex
                ' The last chunk takes whatever is left, 44 characters in the example. When the
                ' length is an exact multiple, such as 200, the second row fails the strict < test
                ' and prints its full 100 characters here with JUSTIFIED.
                pdftable.AddCell(getNormalCell(comprobante.Sello.Substring(currentstartindex, CaracteresRestantes), 6, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.JUSTIFIED))
            End If

            currentstartindex += maxcharincell
        Next

        pdftable.AddCell(getNormalCell("Sello Digital del SAT:", 7, 1, 1).SetBold().SetTextAlignment(iText.Layout.Properties.TextAlignment.CENTER))
        currentstartindex = 0
        ' The unstamped placeholder sets SelloSAT to an empty string, giving zero rows, so only
        ' the heading is printed.
        counterrows = Convert.ToInt32(Math.Ceiling(New Decimal(timbre.SelloSAT.Length) / New Decimal(maxcharincell)))

        For i = 0 To counterrows - 1
            If (currentstartindex + maxcharincell) < timbre.SelloSAT.Length Then
                pdftable.AddCell(getNormalCell(timbre.SelloSAT.Substring(currentstartindex, maxcharincell), 6, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.JUSTIFIED_ALL))
            Else
                Dim CaracteresRestantes = timbre.SelloSAT.Length - currentstartindex
                pdftable.AddCell(getNormalCell(timbre.SelloSAT.Substring(currentstartindex, CaracteresRestantes), 6, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.JUSTIFIED))
            End If

            currentstartindex += maxcharincell
        Next

        pdftable.AddCell(getNormalCell("Cadena Original del complemento de certificado digital del SAT", 7, 1, 1).SetBold().SetTextAlignment(iText.Layout.Properties.TextAlignment.CENTER))
        currentstartindex = 0
        ' Same chunking applied to the stamp's original chain. currentstartindex must be reset
        ' before each loop, as it is on the line above.
        counterrows = Convert.ToInt32(Math.Ceiling(New Decimal(timbre.CadenaOriginal.Length) / New Decimal(maxcharincell)))

        For i = 0 To counterrows - 1
            If (currentstartindex + maxcharincell) < timbre.CadenaOriginal.Length Then
                pdftable.AddCell(getNormalCell(timbre.CadenaOriginal.Substring(currentstartindex, maxcharincell), 6, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.JUSTIFIED_ALL))
            Else
                Dim CaracteresRestantes = timbre.CadenaOriginal.Length - currentstartindex
                pdftable.AddCell(getNormalCell(timbre.CadenaOriginal.Substring(currentstartindex, CaracteresRestantes), 6, 1, 1).SetTextAlignment(iText.Layout.Properties.TextAlignment.JUSTIFIED))
            End If

            currentstartindex += maxcharincell
        Next


        Dim UUID As String = String.Empty
        ' UUID falls back to an empty string only if timbre is Nothing. Otherwise it is the
        ' stamp's UUID or the zero GUID placeholder.
        If timbre IsNot Nothing Then UUID = timbre.UUID

        ' Query string for the SAT verification service with issuer RFC, receiver RFC, total,
        ' UUID, and the last eight characters of Sello. Math.Max keeps Substring valid for shorter
        ' seals; a 5-character Sello is used whole.
        Dim cadena = "https://verificacfdi.facturaelectronica.sat.gob.mx/default.aspx?re=" & comprobante.Emisor.Rfc & "&rr=" & comprobante.Receptor.Rfc & "&tt=" & comprobante.Total.ToString & "&id=" & UUID & "&fe=" & comprobante.Sello.Substring(Math.Max(0, comprobante.Sello.Length - 8))
        ' The QR bitmap is encoded before it is disposed, because ImageToByte has to read it
        ' first.
        Dim bmp = GenerarQRCode(cadena)
        Dim qrcell = createImageCell(ImageToByte(bmp))
        ' This method owns the bitmap returned by GenerarQRCode and releases it once it has been
        ' converted to bytes.
        bmp.Dispose()
        pdftimbreQRTB.AddCell(qrcell)

        ' QR code on the left at 30%, centered both ways, with the seals table taking the 70%
        ' column on the right.
        pdftimbreTB.AddCell(createTableCell(pdftimbreQRTB, 1, 1).SetHorizontalAlignment(iText.Layout.Properties.HorizontalAlignment.CENTER).SetVerticalAlignment(iText.Layout.Properties.VerticalAlignment.MIDDLE))
        pdftimbreTB.AddCell(createTableCell(pdftable, 1, 1))


        principal.AddCell(createTableCell(pdftimbreTB, 1, 1))

        ' Everything is added as one nested table. iText lays it out and splits rows across pages
        ' when the content exceeds a page.
        document.Add(principal)
        ' Closing the Document flushes the layout and finishes the PDF into the MemoryStream.
        document.Close()
        pdf.Close()

        ' MemoryStream.ToArray still returns the written bytes after the stream has been closed by
        ' the writer chain.
        Return stream.ToArray()
    End Function

    ''' <summary>
    ''' Serializes the bitmap into encoded image bytes through System.Drawing's ImageConverter, so
    ''' iText's ImageDataFactory can decode them in createImageCell.
    ''' </summary>
    Private Function ImageToByte(ByVal img As Bitmap) As Byte()
        Dim converter As New System.Drawing.ImageConverter
        Return converter.ConvertTo(img, GetType(Byte()))
    End Function

    ''' <summary>
    ''' Renders the text as a QR code bitmap and disposes the QRCoder objects. The caller owns the
    ''' returned bitmap and must dispose it.
    ''' </summary>
    Private Function GenerarQRCode(ByVal cadena As Object) As Bitmap
        Dim qrGenerator As New QRCoder.QRCodeGenerator
        ' Error correction level Q lets the code be read even when part of it is damaged, which
        ' suits printed output.
        Dim qrCodeData = qrGenerator.CreateQrCode(cadena, QRCoder.QRCodeGenerator.ECCLevel.Q)
        Dim qrCode = New QRCoder.QRCode(qrCodeData)
        ' 20 pixels per module give a large bitmap. createImageCell then scales it down to a
        ' 130-point width.
        Dim bmp As Bitmap = qrCode.GetGraphic(20)
        ' The bitmap from GetGraphic stays valid after the generator, data and renderer are
        ' disposed, so it can be returned.
        qrCode.Dispose()
        qrCodeData.Dispose()
        qrGenerator.Dispose()

        Return bmp
    End Function
End Module
