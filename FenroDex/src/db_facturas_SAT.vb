' Code-behind for a form that lists invoice records in DataGridView1 and lets the user work with
' them. Mutually exclusive search-mode check boxes switch which date pickers and buttons are
' enabled. A right-click menu copies and pastes cell text and sets a related entry number on the
' selected rows, saving it through gastosRepository. ExportarDatosExcel copies the visible columns
' of the qualifying rows into a new Excel workbook through Office interop. Load expects the form
' to be shown with a Menupr owner, because it gets the logged-in user from that owner.
Imports Microsoft.Office.Interop

Partial Public Class db_facturas_SAT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Looked up and saved per row by SetAsientoInRows, which matches expense records on entry
    ''' number and accounting line.
    ''' </summary>
    Private gastosRepository As GastosRep
    ''' <summary>
    ''' Bound in Load to the owning Menupr's ObtenerUsuarioLoggeado, so the current user is read
    ''' from the menu form.
    ''' </summary>
    Private ObtenerUsuarioLoggeado As ObtenerUsuarioLoggeadoCallback

    Dim UsuarioLoggeado As PERFILES_USUARIOS
    ''' <summary>
    ''' First group of the logged-in user, or Nothing when Load gets no user.
    ''' </summary>
    Dim UsuarioGrupo As PERFILES_GRUPOS

    Friend WithEvents date2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents date1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents ch_rfc As System.Windows.Forms.CheckBox
    Friend WithEvents ch_importe As System.Windows.Forms.CheckBox
    Friend WithEvents ch_nombre As System.Windows.Forms.CheckBox
    Friend WithEvents dxml As System.Windows.Forms.Button
    Friend WithEvents dpdf As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnExportaExcel As System.Windows.Forms.Button
    Friend WithEvents BtnProcesar As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents ch_lista_rfc As System.Windows.Forms.CheckBox
    Friend WithEvents chFolioFiscal As System.Windows.Forms.CheckBox
    Friend WithEvents chBusqFactFondoFijo As System.Windows.Forms.CheckBox
    Friend WithEvents CmsAsociarAsientoRelacionado As System.Windows.Forms.ContextMenuStrip

    Private Sub DataGridView1_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles DataGridView1.RowPostPaint
        DrawRowNumbers(sender, e)
    End Sub

    ''' <summary>
    ''' Draws a 1-based row number centred in the row header, so RowIndex 0 shows "1", using the
    ''' form's font and the grid's header width as the drawing box.
    ''' </summary>
    Private Sub DrawRowNumbers(ByRef sender As Object, ByRef e As DataGridViewRowPostPaintEventArgs)

        Dim dgv As DataGridView
        dgv = DirectCast(sender, DataGridView)

        ' Add a row header with the row index number to e.Graphics.               
        Dim rowNumber As String = (e.RowIndex + 1).ToString()
        Dim sFormat As New StringFormat()
        sFormat.Alignment = StringAlignment.Center
        sFormat.LineAlignment = StringAlignment.Center
        Dim headerBounds As New Rectangle(e.RowBounds.Left, e.RowBounds.Top, dgv.RowHeadersWidth, e.RowBounds.Height)
        e.Graphics.DrawString(rowNumber, MyBase.Font, SystemBrushes.ControlText, headerBounds, sFormat)
        ' The StringFormat is disposed on every paint because this runs once per row each time the
        ' grid repaints.
        sFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Acts only when the box becomes checked; unchecking leaves every control in its last state.
    ''' Clearing the other boxes raises their handlers, but those do nothing on False. This mode
    ''' enables the date range and disables processing and the XML/PDF buttons.
    ''' </summary>
    Private Sub ch_lista_rfc_CheckedChanged(sender As Object, e As EventArgs) Handles ch_lista_rfc.CheckedChanged

        If ch_lista_rfc.Checked = True Then
            ch_importe.Checked = False
            ch_nombre.Checked = False
            ch_rfc.Checked = False
            chFolioFiscal.Checked = False
            chBusqFactFondoFijo.Checked = False
            date1.Enabled = True
            date2.Enabled = True
            BtnProcesar.Enabled = False
            dxml.Enabled = False
            dpdf.Enabled = False
            btnExportaExcel.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Each click opens a new, non-modal LogFacturas window.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim log As New LogFacturas
        log.Show()
    End Sub

    ''' <summary>
    ''' Folio search mode clears the other modes, disables the date range and enables processing,
    ''' downloads and export.
    ''' </summary>
    Private Sub chFolioFiscal_CheckedChanged(sender As Object, e As EventArgs) Handles chFolioFiscal.CheckedChanged

        If chFolioFiscal.Checked = True Then
            ch_importe.Checked = False
            ch_nombre.Checked = False
            ch_rfc.Checked = False
            ch_lista_rfc.Checked = False
            chBusqFactFondoFijo.Checked = False
            date1.Enabled = False
            date2.Enabled = False
            BtnProcesar.Enabled = True
            dxml.Enabled = True
            dpdf.Enabled = True
            btnExportaExcel.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' Convert.ToString turns a Nothing or DBNull cell into an empty string. False means the
    ''' clipboard data is not kept after the application exits.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        Clipboard.SetDataObject(Convert.ToString(DataGridView1.CurrentCell.Value), False)
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        Try
            ' Any failure in assigning the pasted text to the cell, such as a type mismatch with
            ' the column, is caught and reported as the warning below.
            DataGridView1.CurrentCell.Value = Clipboard.GetDataObject().GetData(GetType(String))
            DataGridView1.RefreshEdit()
        Catch ex As Exception
            MessageBox.Show("No se puede convertir el valor copiado a la columna de destino porque tiene un tipo de dato diferente.", "Error de conversión de tipo de dato.", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same control layout as the folio mode, but for the fixed-fund invoice search.
    ''' </summary>
    Private Sub chBusqFactFondoFijo_CheckedChanged(sender As Object, e As EventArgs) Handles chBusqFactFondoFijo.CheckedChanged

        If chBusqFactFondoFijo.Checked = True Then
            chFolioFiscal.Checked = False
            ch_importe.Checked = False
            ch_nombre.Checked = False
            ch_rfc.Checked = False
            ch_lista_rfc.Checked = False
            date1.Enabled = False
            date2.Enabled = False
            BtnProcesar.Enabled = True
            dxml.Enabled = True
            dpdf.Enabled = True
            btnExportaExcel.Enabled = True
        End If

    End Sub

    Private Sub DataGridView1_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick
        ' The context menu opens only on right-click, at the cursor's screen position, and its
        ' items then act on the current cell or the selected rows.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            CmsAsociarAsientoRelacionado.Show(MousePosition.X, MousePosition.Y)
        End If
    End Sub

    ''' <summary>
    ''' For each selected row, stores Asiento in the ASIENTO_REL cell. It then finds the first
    ''' expense record whose asiento and lineacontable match the row's ASIENTO and LINEA_CONTABLE
    ''' text and updates its asientorelacionado. When no record matches, only the grid cell changes.
    ''' </summary>
    Sub SetAsientoInRows(ByVal Asiento As Integer)

        Dim rows = DataGridView1.SelectedRows.Cast(Of DataGridViewRow)().Where(Function(x) x.Selected)

        Using dbContext As New AsientosRelacionadosEntities

            For Each row As DataGridViewRow In rows

                Dim AsientoGasto As String = Convert.ToString(row.Cells("ASIENTO").Value)
                Dim LineaContableRow As String = Convert.ToString(row.Cells("LINEA_CONTABLE").Value)

                row.Cells("ASIENTO_REL").Value = Asiento

                Dim UpdateAsiento = gastosRepository.gastos.FirstOrDefault(Function(x) x.asiento = AsientoGasto _
                                                                           And x.lineacontable = LineaContableRow)
                If UpdateAsiento IsNot Nothing Then
                    If Asiento.Equals("") Then
                        UpdateAsiento.asientorelacionado = Nothing
                    Else
                        UpdateAsiento.asientorelacionado = Asiento
                    End If
                End If
                ' SaveChanges runs once per row, including rows with no matching record, so rows
                ' processed before an exception stay saved.
                gastosRepository.SaveChanges()

            Next row

        End Using

    End Sub

    ''' <summary>
    ''' Modal dialog owned by this form, so this form stays blocked until it closes.
    ''' </summary>
    Private Sub AsociarAsientoRelacionadoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AsociarAsientoRelacionadoToolStripMenuItem.Click
        Dim RelAsientoFrm As New AsociarAsientoRelacionadoForm

        RelAsientoFrm.ShowDialog(Me)
    End Sub

    Private Sub db_facturas_SAT_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim menu As Menupr = DirectCast(Me.Owner, Menupr)
        ' Relies on Owner being a Menupr; DirectCast throws for any other owner type.
        ObtenerUsuarioLoggeado = New ObtenerUsuarioLoggeadoCallback(AddressOf menu.ObtenerUsuarioLoggeado)
        UsuarioLoggeado = ObtenerUsuarioLoggeado()
        If Not UsuarioLoggeado Is Nothing Then UsuarioGrupo = UsuarioLoggeado.PERFILES_GRUPOS.FirstOrDefault()

    End Sub

    ''' <summary>
    ''' Builds the sheet in three passes: header cells, one line per exported row, then a border per
    ''' column. Column letters come from a counter that starts just below "A". After "Z" it restarts
    ''' at "A" with a letter prefix, so the 27th visible column is "AA" and the 28th "AB". Excel
    ''' stays visible while it fills.
    ''' </summary>
    Public Sub ExportarDatosExcel(ByVal DataGridView1 As DataGridView, ByVal titulo As String)
        Dim anio, mes, archivo, archivoAux, ruta As Object
        Dim exApp As New Excel.Application
        exApp.Visible = True
        Dim exLibro As Excel.Workbook = exApp.Workbooks.Add()
        Dim hoja As Excel.Worksheet = DirectCast(exLibro.Worksheets(1), Excel.Worksheet)
        hoja.Activate()

        Dim Letra, LetraFinal As Char
        Dim FilaEncabezado, FilaFinal As Integer
        Dim CodLetra As Byte = 64
        ' The number format below uses the current culture's separators, giving "#,0.00" when they
        ' are comma and point.
        Dim sepDecimal As String = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim sepMiles As String = Application.CurrentCulture.NumberFormat.NumberGroupSeparator
        Dim Celda As String = ""
        Dim Prefijo As String = ""
        Dim CodPrefijo As Byte = 64
        Letra = "A"c
        FilaEncabezado = 1
        Dim rango, rangoEncabezado As Excel.Range
        Dim PrefijoFinal As String
        Dim FilaDatos As Integer
        Dim MostrarFila As Boolean
        Dim LinkXml, LinkPdf As String
        Dim rangoTotal As Excel.Range

        For Each columna As DataGridViewColumn In DataGridView1.Columns
            If columna.Visible Then
                If Letra = "Z" Then
                    Letra = "A"c
                    CodLetra = 65
                    CodPrefijo += 1
                    Prefijo = Chr(CodPrefijo)
                Else
                    CodLetra += 1
                    Letra = Chr(CodLetra)
                End If
                Celda = Prefijo & Letra & FilaEncabezado.ToString()
                rango = hoja.Range(Celda)
                rango.Value = columna.HeaderText
                rango.EntireColumn.Font.Size = 9
                rango.Interior.Color = RGB(83, 141, 213)
                rango.Font.Color = RGB(253, 254, 254)
                rango.Font.Bold = True
                rango.Font.Size = 11
                ' The test looks only at the last letter, so columns AG to AN get this numeric
                ' format too.
                If Letra = "G" Or Letra = "H" Or Letra = "I" Or Letra = "J" Or Letra = "K" Or Letra = "L" Or Letra = "M" Or Letra = "N" Then
                    rango.EntireColumn.NumberFormat = "#" & sepMiles & "0" & sepDecimal & "00"
                End If
            End If
        Next

        rangoEncabezado = hoja.Range("A" & FilaEncabezado.ToString(), Prefijo & Letra & FilaEncabezado.ToString())
        ' Saves the last header column so the final range can span all visible columns.
        LetraFinal = Letra
        PrefijoFinal = Prefijo
        FilaDatos = FilaEncabezado + 1
        MostrarFila = True
        LinkXml = ""
        LinkPdf = ""

        For Each fila As DataGridViewRow In DataGridView1.Rows
            Dim carpeta As String = ""
            Prefijo = ""
            CodPrefijo = 64
            Letra = "A"c
            CodLetra = 64

            ' Only rows whose first cell is DBNull are exported, and FilaDatos advances only for
            ' them, so the sheet has no gaps.
            If Not IsDBNull(fila.Cells(0).Value) Then
                Continue For
            End If
            If Not IsDBNull(fila.Cells(3).Value) Then
                ' Cell 3 is read as text in a "dd/mm/yyyy" layout, with the year at characters 7
                ' to 10 and the month at 4 and 5; both feed the file links.
                anio = fila.Cells(3).Value.ToString().Substring(6, 4)
            End If
            If Not IsDBNull(fila.Cells(3).Value) Then
                mes = fila.Cells(3).Value.ToString().Substring(3, 2)
            End If
            If Not IsDBNull(fila.Cells(6).Value) Then
                carpeta = CStr(fila.Cells(6).Value)
            End If
            If Not IsDBNull(fila.Cells(16).Value) Then
                archivo = fila.Cells(16).Value
            End If
            If Not IsDBNull(fila.Cells(17).Value) Then
                archivoAux = fila.Cells(17).Value
            End If

            For Each columna As DataGridViewColumn In DataGridView1.Columns
                If columna.Visible Then
                    If Letra = "Z" Then
                        Letra = "A"c
                        CodLetra = 65
                        CodPrefijo += 1
                        Prefijo = Chr(CodPrefijo)
                    Else
                        CodLetra += 1
                        Letra = Chr(CodLetra)
                    End If
                    ' Celda holds only the column letters here; the row comes from FilaDatos.
                    Celda = Prefijo & Letra
                    Try
                        If Celda = "A" Then
                            MostrarFila = True
                            If IsDBNull(fila.Cells(columna.Index).Value) Then
                                ' IIf evaluates both branches, and because fila.ToString() is a
                                ' String the grid cell's value is what gets written.
                                hoja.Cells(FilaDatos, Celda) = IIf(IsDBNull(fila.ToString()), "", fila.Cells(columna.Index).Value)
                                rango = hoja.Range(Celda & FilaDatos)
                            End If
                        Else
                            If MostrarFila Then
                                hoja.Cells(FilaDatos, Celda) = IIf(IsDBNull(fila.ToString()), "", fila.Cells(columna.Index).Value)
                                rango = hoja.Range(Celda & FilaDatos)
                            End If
                        End If
                        ' Column Q is rewritten with the previous column's value plus ".xml", and
                        ' linked to a path built from ruta, year, folder (cell 6), month and file
                        ' name (cell 16). Column R does the same with ".pdf" from two columns
                        ' back. The letters depend on how many columns are visible.
                        If Celda = "Q" Then
                            hoja.Cells(FilaDatos, Celda) = IIf(IsDBNull(fila.ToString()), "", fila.Cells(columna.Index - 1).Value & ".xml")
                            LinkXml = CStr(ruta & anio & "\" & carpeta & "\" & mes & "\" & archivo & ".xml")
                            hoja.Cells.Hyperlinks.Add(rango, LinkXml)
                        End If
                        If Celda = "R" Then
                            hoja.Cells(FilaDatos, Celda) = IIf(IsDBNull(fila.ToString()), "", fila.Cells(columna.Index - 2).Value & ".pdf")
                            LinkPdf = CStr(ruta & anio & "\" & carpeta & "\" & mes & "\" & archivo & ".pdf")
                            hoja.Cells.Hyperlinks.Add(rango, LinkPdf)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next

            ' Outlines the row from A to its last written column.
            Dim rangoFila As Excel.Range = hoja.Range("A" & FilaDatos.ToString(), Celda & FilaDatos.ToString())
            rangoFila.Rows.BorderAround(, Excel.XlBorderWeight.xlThin, Excel.XlColorIndex.xlColorIndexAutomatic)
            rangoFila.Select()
            FilaDatos += 1
        Next

        FilaFinal = FilaDatos
        Prefijo = ""
        CodPrefijo = 65
        CodLetra = 65
        Letra = "A"c

        For Each columna As DataGridViewColumn In DataGridView1.Columns
            If columna.Visible Then
                ' This pass draws the border before advancing the letter, so the counter starts at
                ' "A" itself, not one below it.
                rango = hoja.Range(Prefijo & Letra & FilaEncabezado.ToString(), Prefijo & Letra & (FilaFinal - 1).ToString())
                rango.BorderAround(, Excel.XlBorderWeight.xlThin, Excel.XlColorIndex.xlColorIndexAutomatic)
                If Letra = "Z" Then
                    Letra = "A"c
                    CodLetra = 65
                    Prefijo = Chr(CodPrefijo)
                    CodPrefijo += 1
                Else
                    CodLetra += 1
                    Letra = Chr(CodLetra)
                End If
            End If
        Next

        rangoTotal = hoja.Range("A" & FilaEncabezado.ToString(), PrefijoFinal & LetraFinal & (FilaFinal - 1).ToString())
        rangoTotal.Select()
        rangoTotal.Columns.AutoFit()
        hoja = Nothing
        ' Saves to the folder already chosen in FolderBrowserDialog1; this method does not show
        ' the dialog. It then closes the workbook and quits Excel.
        exLibro.SaveAs(FolderBrowserDialog1.SelectedPath & "\ReporteFacturasSinAsiento.xlsx", , , , , , Excel.XlSaveAsAccessMode.xlNoChange)
        exLibro.Close()
        exLibro = Nothing
        exApp.Workbooks.Close()
        exApp.Quit()
    End Sub

End Class
