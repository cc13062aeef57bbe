Partial Public Class TransferenciaPagosForm
    Inherits System.Windows.Forms.Form

    Dim cxml_workbook As ClosedXML.Excel.XLWorkbook
    Dim ListaFoliosFiscalesFacturas As New List(Of String)
    ''' <summary>
    ''' _metodo, _forma, _facturas and _facturaRelacion are set by RelacionarFacturas before it
    ''' awaits BuscarAsientosRelacionados.
    ''' </summary>
    Dim _metodo As String
    Dim _forma As String
    Dim _facturas As List(Of enc_facturas)
    Dim _facturaRelacion As String
    Dim BaseDeDatos As New DataSet
    Dim ListaAsientosIzq As New List(Of JContainer(Of String, String, String))
    Dim UsuarioLoggeado As PERFILES_USUARIOS
    Dim UsuarioGrupo As PERFILES_GRUPOS

    ''' <summary>
    ''' Columns of the ReporteDePagosDiarios layout, in order, as TRANSFERENCIAPAGOS names them.
    ''' </summary>
    Private Shared ReadOnly CamposReporteDePagosDiarios As String() = {"numero_proveedor", "nombre_proveedor", "numero_cliente", "nombre_cliente", "numero_factura", "cat1_t", "cat1", "cat2_t", "cat2", "cat3_t", "cat3", "cat4_t", "cat4", "cat5_t", "cat5", "cat6_t", "cat6", "cat7_t", "cat7", "ta", "asiento", "unk1", "fecha", "periodo", "cuenta_t", "cuenta", "ci", "concepto", "importe", "usuario"}

    ''' <summary>
    ''' Grid columns the recovery steps fill, and the TRANSFERENCIAPAGOS column each is stored in.
    ''' </summary>
    Private Shared ReadOnly CamposRecuperados As String(,) = {{"UUID_Factura", "FOLIOFISCAL"}, {"status_xml", "STATUSXML"}, {"status", "status"}, {"metodo_pago", "metodo_pago"}, {"forma_de_pago", "forma_de_pago"}, {"cantidad_de_facturas", "cantidad_de_facturas"}, {"recuperado_por", "recuperado_por"}, {"recuperacion_final", "recuperacion_final"}, {"asientorelacionado", "asientorelacionado"}, {"moneda", "moneda"}, {"tipo_cambio", "tipo_cambio"}}

    Private Sub TransferenciaPagosForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form must be shown with a Menupr as its Owner, which knows the signed-in user.
        Dim menu As Menupr = DirectCast(Me.Owner, Menupr)
        UsuarioLoggeado = menu.ObtenerUsuarioLoggeado()
        ' The user's first group. It stays Nothing when no user is signed in.
        If UsuarioLoggeado IsNot Nothing Then UsuarioGrupo = UsuarioLoggeado.PERFILES_GRUPOS.FirstOrDefault()
        date1.DateTime = DateTime.Today
        date2.DateTime = DateTime.Today

        Using ctx As New PerfilesEntities
            ' Each code appears once and in sorted order, even if several PayId rows share it.
            Dim codigos = PayIdsCat3(ctx).Select(Function(p) p.PayIdCode).Distinct().OrderBy(Function(x) x).ToList()
            ListaPayIds = codigos.Select(Function(x) New PayIdEntry With {.PayIdCode = x}).ToList()
        End Using
        For Each payId As PayIdEntry In ListaPayIds
            CheckedComboBoxEdit1.Properties.Items.Add(payId.PayIdCode)
        Next
    End Sub

    ''' <summary>
    ''' The PayIds configured for the CAT3 column, which the payment query filters: the ones offered
    ''' on load and the recovery profiles of the rows shown.
    ''' </summary>
    Private Shared Function PayIdsCat3(ctx As PerfilesEntities) As IQueryable(Of PERFILES_PAYIDS)
        ' The code is compared upper-cased, so "cat3" also matches. The result is still a query,
        ' so callers' further filters such as FirstOrDefault run in the database.
        Return From p In ctx.PERFILES_PAYIDS Join c In ctx.PERFILES_CATS On p.CatId Equals c.CatId
               Where c.Codigo.ToUpper = "CAT3" Select p
    End Function

    Private Async Sub BtnConsultar_Click(sender As Object, e As EventArgs) Handles BtnConsultar.Click
        Try
            ' Awaiting inside the Try lets this handler catch the query's failures, which an Async
            ' Sub could not otherwise report.
            Await ConsultarPagos(date1.DateTime, date2.DateTime)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows every payment of the range with the checked PayIds (none checked: all), and the
    ''' recovery profile of each row's cat3.
    ''' </summary>
    Private Async Function ConsultarPagos(fechaInicial As Date, fechaFinal As Date) As Task
        ' Each checked value is quoted, and embedded quotes are doubled: O'X becomes 'O''X'. An
        ' example list is 'A','O''X'.
        Dim marcados = CheckedComboBoxEdit1.Properties.GetItems.GetCheckedValues.Cast(Of Object).Select(Function(x) "'" & Convert.ToString(x).Replace("'", "''") & "'").ToList()
        ' ObtenerPagos takes an empty string as "no PayIds".
        Dim payIds As String = If(marcados.Count = 0, String.Empty, String.Join(",", marcados))
        Dim tabla As DataTable = Await TPagosDAO.ObtenerPagos(fechaInicial, fechaFinal, payIds, "todos", UsuarioGrupo.IdGrupo)

        Using ctx As New PerfilesEntities
            For Each row As DataRow In tabla.Rows
                ' cat3 is trimmed and lower-cased, and it is compared with the lower-cased
                ' PayIdCode. This makes " Abc " match "ABC". One lookup runs per row.
                Dim cat3 As String = Convert.ToString(row("cat3")).Trim.ToLower
                Dim perfil = PayIdsCat3(ctx).FirstOrDefault(Function(p) p.PayIdCode.ToLower = cat3)
                If perfil IsNot Nothing Then
                    row("recuperacion") = perfil.Recuperacion
                    Dim responsableId As Integer = perfil.Responsable
                    ' SingleOrDefault throws if two departments share the id, and that failure
                    ' reaches the caller.
                    Dim departamento = ctx.PERFILES_DEPARTAMENTOS.SingleOrDefault(Function(d) d.IdDepartamento = responsableId)
                    If departamento IsNot Nothing Then row("responsable") = departamento.NombreDepartamento
                    row("metodo_recuperacion") = perfil.MetodoRecuperacion
                End If
            Next
        End Using
        ' Marks the filled rows Unchanged, so the profile columns do not count as edits.
        tabla.AcceptChanges()
        DataGridView1.DataSource = tabla
    End Function

    ''' <summary>
    ''' Adds the chosen workbook's rows to TRANSFERENCIAPAGOS (caso 1), then runs the recovery steps
    ''' over the grid's rows and stores each row they filled. Runs off the UI thread.
    ''' </summary>
    Private Sub ProcesarAsientosContablesCorpo()
        Try
            ' caso is reset, so a later run skips the import and only runs the recovery steps.
            If caso = 1 Then
                AgregarPagosDelArchivo(sArchivos)
                caso = 0
                ' MinValue means no added row had a date, so the grid is not requeried.
                If DTFechaInicial <> DateTime.MinValue Then
                    ' The date controls and grid belong to the UI thread, so the query is started
                    ' there. Wait holds this worker until the grid has the new rows, which are
                    ' read next.
                    Dim consultaTask As Task = CType(Me.Invoke(New Func(Of Task)(Function()
                                                                                      date1.DateTime = DTFechaInicial
                                                                                      date2.DateTime = DTFechaFinal
                                                                                      Return ConsultarPagos(DTFechaInicial, DTFechaFinal)
                                                                                  End Function)), Task)
                    consultaTask.Wait()
                End If
            End If

            Dim filas As New List(Of DataRow)
            ' The rows are read on the UI thread. The DataRow objects are shared, so the recovery
            ' steps' changes are visible through filas.
            Me.Invoke(Sub()
                          For i As Integer = 0 To GridView1.RowCount - 1
                              filas.Add(GridView1.GetDataRow(i))
                          Next
                      End Sub)
            ' Taken before the recovery steps. Comparing with the check after them picks only rows
            ' whose UUID they filled, so rows that already had one are not rewritten.
            Dim sinFactura = filas.Where(Function(x) Convert.ToString(x("UUID_Factura")) = "").ToList()

            ' Emptied before each run of the recovery steps.
            ListaFoliosFiscalesFacturas.Clear()
            RecuperaFacturasDeGastosPorAsiento(filas)
            RecuperaManualMetodoRFC()

            Dim llenas = sinFactura.Where(Function(x) Convert.ToString(x("UUID_Factura")) <> "").ToList()
            Me.Invoke(Sub()
                          ' With no filled rows the maximum stays 1, because a zero maximum would
                          ' make the counter text read "0 de 0".
                          ProgressBar1.Maximum = Math.Max(llenas.Count, 1)
                          ProgressBar1.Value = 0
                      End Sub)
            Using ctx As New TPRep
                For n As Integer = 0 To llenas.Count - 1
                    Dim fila = llenas(n)
                    ' The row is bound to the grid, so it is changed on the UI thread.
                    ' GuardarCamposRecuperados then stores this status through its "status"
                    ' mapping.
                    Me.Invoke(Sub() fila("status") = "PROCESADO")
                    GuardarCamposRecuperados(ctx, fila)
                    ' RowCounter is one-based, so the last row makes the bar full.
                    RaiseEvent OnRowProcesada(Me, New RowProcesadaEventArgs With {.RowCounter = n + 1})
                Next
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the grid columns the recovery steps fill in the row's TRANSFERENCIAPAGOS record.
    ''' </summary>
    Private Shared Sub GuardarCamposRecuperados(ctx As TPRep, fila As DataRow)
        ' Each call saves one row, so rows stored before a failure stay stored.
        Dim registro = ctx.TRANSFERENCIAPAGOS.Find(Convert.ToInt32(fila("id_trans")))
        For c As Integer = 0 To CamposRecuperados.GetLength(0) - 1
            ' Column 0 is the grid column and column 1 is the property. For example, the grid's
            ' UUID_Factura value goes to FOLIOFISCAL.
            AsignarValor(registro, CamposRecuperados(c, 1), fila(CamposRecuperados(c, 0)))
        Next
        ctx.SaveChanges()
    End Sub

    ''' <summary>
    ''' Adds each row of the workbook, laid out as ReporteDePagosDiarios, to TRANSFERENCIAPAGOS as
    ''' NO PROCESADO, and keeps the range of their dates in DTFechaInicial and DTFechaFinal.
    ''' </summary>
    Private Sub AgregarPagosDelArchivo(RutaArchivo As String)
        Dim hoja As DataTable = Utils.AgressoToDataTable(RutaArchivo)
        Dim reporte As DataTable = New ReporteDePagosDiarios().CrearReporte()
        For Each r As DataRow In hoja.Rows
            ' Extra sheet columns are cut off. A shorter row fills only its leading columns, and
            ' the rest take the report columns' defaults.
            reporte.Rows.Add(r.ItemArray.Take(reporte.Columns.Count).ToArray())
        Next
        Me.Invoke(Sub()
                      ProgressBar1.Maximum = Math.Max(reporte.Rows.Count, 1)
                      ProgressBar1.Value = 0
                  End Sub)
        ' MinValue stands for "no date seen yet".
        DTFechaInicial = DateTime.MinValue
        DTFechaFinal = DateTime.MinValue

        Using ctx As New TPRep
            For n As Integer = 0 To reporte.Rows.Count - 1
                Dim pago As New TRANSFERENCIAPAGOS
                Try
                    For c As Integer = 0 To CamposReporteDePagosDiarios.Length - 1
                        ' The position decides the property: cell 0 goes to numero_proveedor, cell
                        ' 1 to nombre_proveedor, and so on. A name with no property on
                        ' TRANSFERENCIAPAGOS is skipped by AsignarValor.
                        AsignarValor(pago, CamposReporteDePagosDiarios(c), reporte.Rows(n)(c))
                    Next
                    pago.status = "NO PROCESADO"
                    pago.IdUsuario = UsuarioLoggeado.IdUsuario
                    ctx.TRANSFERENCIAPAGOS.Add(pago)
                    ' Saving per row keeps one bad row from blocking the others.
                    ctx.SaveChanges()
                Catch ex As Exception
                    ' A failed entity stays in the context as Added. Detaching it stops the next
                    ' SaveChanges from retrying it and failing again.
                    ctx.Entry(pago).State = System.Data.Entity.EntityState.Detached
                    RaiseEvent OnRowNoProcesada(Me, New RowNoInsertadaEventArgs With {.RowCounter = n + 1})
                    Continue For
                End Try
                ' Only rows that saved count towards the range, and rows without a date are
                ' ignored.
                If pago.fecha.HasValue Then
                    ' The MinValue test takes the first date. For example, dates on days 5, 3 and
                    ' 8 give 3 as the start and 8 as the end.
                    If DTFechaInicial = DateTime.MinValue OrElse pago.fecha.Value < DTFechaInicial Then DTFechaInicial = pago.fecha.Value
                    ' No MinValue test is needed here, because any real date is greater than
                    ' MinValue.
                    If pago.fecha.Value > DTFechaFinal Then DTFechaFinal = pago.fecha.Value
                End If
                RaiseEvent OnRowAdded(Me, New RowInsertadaEventArgs With {.RowCounter = n + 1})
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Sets a property from a cell value, converted to the property's type; an empty cell sets
    ''' Nothing, and a number read for a date is taken as an Excel serial date.
    ''' </summary>
    Private Shared Sub AsignarValor(entidad As Object, propiedad As String, valor As Object)
        Dim p = entidad.GetType().GetProperty(propiedad)
        If p Is Nothing Then Exit Sub
        ' Nullable(Of T) is unwrapped to T, because Convert.ChangeType cannot target a Nullable
        ' type.
        Dim tipo As Type = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
        ' A blank cell becomes Nothing only for non-string properties. A string property keeps
        ' blanks as they are.
        If valor Is Nothing OrElse IsDBNull(valor) OrElse (tipo IsNot GetType(String) AndAlso Convert.ToString(valor).Trim = "") Then
            p.SetValue(entidad, Nothing)
        ElseIf tipo Is GetType(Date) AndAlso IsNumeric(valor) Then
            ' The integer part counts days from the OLE Automation epoch, and the fraction gives
            ' the time, so .5 is noon.
            p.SetValue(entidad, Date.FromOADate(Convert.ToDouble(valor)))
        Else
            ' A value that cannot convert throws. In AgregarPagosDelArchivo that sends the row to
            ' its Catch and OnRowNoProcesada.
            p.SetValue(entidad, Convert.ChangeType(valor, tipo))
        End If
    End Sub

    Private Sub TransferenciaPagosForm_Avance(sender As Object, e As EventArgs) Handles Me.OnRowAdded, Me.OnRowNoProcesada, Me.OnRowProcesada
        ' RowCounter is read late-bound, because the three handled events pass different argument
        ' types that each carry it.
        Dim contador As Integer = CType(e, Object).RowCounter
        Me.Invoke(Sub()
                      ' The value is clamped, because a Value above Maximum would throw.
                      ProgressBar1.Value = Math.Min(contador, ProgressBar1.Maximum)
                      Label12.Text = contador & " de " & ProgressBar1.Maximum
                  End Sub)
    End Sub

    Private Sub MenuOptionEstablecerTolerancias_Click(sender As Object, e As EventArgs) Handles MenuOptionEstablecerTolerancias.Click
        ' The dialog opens with the current tolerances. Using disposes it after ShowDialog
        ' returns.
        Using dialogo As New ToleranciasBusquedaForm(ToleranciaGEDiasBusqueda, ToleranciaOCDiasBusqueda, ToleranciaOCPorcentajeImporteBusqueda)
            ' The fields change only when the dialog raises ToleranciasAceptadas, which it does
            ' just on accept.
            AddHandler dialogo.ToleranciasAceptadas, AddressOf EstablecerTolerancias
            dialogo.ShowDialog(Me)
        End Using
    End Sub

    Private Sub EstablecerTolerancias(sender As Object, e As ToleranciasBusquedaEventArgs)
        ToleranciaGEDiasBusqueda = e.ToleranciaGEDiasBusqueda
        ToleranciaOCDiasBusqueda = e.ToleranciaOCDiasBusqueda
        ToleranciaOCPorcentajeImporteBusqueda = e.ToleranciaOCPorcentajeImporteBusqueda
    End Sub

    Private Sub BtnExportarAExcel_Click(sender As Object, e As EventArgs) Handles BtnExportarAExcel.Click
        Try
            If SaveFileDialog1.ShowDialog(Me) = DialogResult.OK Then ExportarAExcel(SaveFileDialog1.FileName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the grid's rows, the payments cancelled in the range (CANCELADOS) and the GRAFICA
    ''' summary to the .xlsx, then adds the charts to it.
    ''' </summary>
    Private Sub ExportarAExcel(RutaArchivo As String)
        cxml_workbook = New ClosedXML.Excel.XLWorkbook
        cxml_workbook.Worksheets.Add(GetDataTableFromDGV(GridView1), "PAGOS")
        Dim fechaInicial As Date = date1.DateTime.Date
        ' The end is the next midnight, and the comparison below is strict, so the whole final day
        ' is included. A date2 of day D covers every time on D.
        Dim fechaFinal As Date = date2.DateTime.Date.AddDays(1)
        Using ctx As New TransferenciaPagosCanceladosModel
            Dim cancelados = ctx.TRANSFERENCIAPAGOS_CANCELADOS.Where(Function(x) x.fecha >= fechaInicial And x.fecha < fechaFinal)
            AddSheetToWorkbook(GridView1, EFUtils.ToDataTable(cancelados))
        End Using
        ' GenerarGrafica gets the file path, so the workbook is saved before it runs.
        cxml_workbook.SaveAs(RutaArchivo)
        GenerarGrafica(RutaArchivo)
    End Sub

    Private Sub TsmCancelaciones_Click(sender As Object, e As EventArgs) Handles TsmCancelaciones.Click
        Dim fila As DataRow = GridView1.GetFocusedDataRow()
        If fila Is Nothing Then Exit Sub
        Try
            Dim idTrans As Integer = Convert.ToInt32(fila("id_trans"))
            ' The payment stays in TRANSFERENCIAPAGOS. Only a copy is added to the cancelled
            ' table.
            Using tp As New TPRep, ctx As New TransferenciaPagosCanceladosModel
                Dim pago = tp.TRANSFERENCIAPAGOS.Find(idTrans)
                Dim cancelado As New TRANSFERENCIAPAGOS_CANCELADOS
                For Each p In GetType(TRANSFERENCIAPAGOS_CANCELADOS).GetProperties()
                    Dim origen = GetType(TRANSFERENCIAPAGOS).GetProperty(p.Name)
                    ' Only properties with the same name on both types are copied. id_trans is
                    ' left out, and values pass through AsignarValor's conversion.
                    If p.Name <> "id_trans" AndAlso origen IsNot Nothing Then AsignarValor(cancelado, p.Name, origen.GetValue(pago))
                Next
                ctx.TRANSFERENCIAPAGOS_CANCELADOS.Add(cancelado)
                ctx.SaveChanges()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub TsmFacturasDeReposicion_Click(sender As Object, e As EventArgs) Handles TsmFacturasDeReposicion.Click
        Dim fila As DataRow = GridView1.GetFocusedDataRow()
        If fila Is Nothing Then Exit Sub
        Dim facturas As New db_facturas_SAT
        ' The form is shown first, because PerformClick only fires on a button that can be
        ' selected, and that needs the form visible.
        facturas.Show(Me.Owner)
        facturas.chBusqFactFondoFijo.Checked = True
        facturas.txtBusqueda.Text = Convert.ToString(fila("asiento"))
        facturas.Button1.PerformClick()
    End Sub

    Private Async Sub TsmFacturasRelacionadas_Click(sender As Object, e As EventArgs) Handles TsmFacturasRelacionadas.Click
        Dim folios As String = InputBox("Folios fiscales relacionados, separados por coma:", "Facturas relacionadas")
        ' InputBox returns an empty string on Cancel, so cancelling exits here too.
        If folios.Trim = "" Then Exit Sub
        Try
            Await RelacionarFacturas(folios)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the rows of the selected payment's asiento with the given related invoices and stores them.
    ''' </summary>
    Private Async Function RelacionarFacturas(folios As String) As Task
        Dim fila As DataRow = GridView1.GetFocusedDataRow()
        If fila Is Nothing Then Exit Function
        ' The input is split on commas, trimmed, upper-cased and emptied of blanks. For example, "
        ' abc , ,DEF" gives ABC and DEF.
        Dim lista = folios.Split(","c).Select(Function(x) x.Trim.ToUpper).Where(Function(x) x <> "").ToList()
        Using db As New EncFacturasEntities
            _facturas = db.enc_facturas.Where(Function(x) lista.Contains(x.folio_fiscal.ToUpper)).ToList()
        End Using
        If _facturas.Count = 0 Then
            MessageBox.Show("No se encontró ninguna factura con ese folio fiscal.", "Facturas relacionadas", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If
        ' Every folio typed is kept here, including ones that matched no invoice.
        _facturaRelacion = String.Join(",", lista)
        ' The method and form come from the first matched invoice only.
        _metodo = _facturas.First.metodopago
        Dim forma As String = If(_facturas.First.forma_pago, "")
        Dim clave As Integer
        _forma = forma
        ' Leading zeros are dropped before the lookup. "03" becomes 3 and is replaced by its
        ' FormasDePago entry. "00" parses as nothing and is kept as typed.
        If Integer.TryParse(forma.Trim.TrimStart("0"c), clave) AndAlso Constants.FormasDePago.ContainsKey(clave) Then _forma = Constants.FormasDePago(clave)

        Dim asiento As String = Convert.ToString(fila("asiento"))
        ' The filter limits the grid to the selected asiento while related entries are searched.
        ' Quotes are doubled as in the PayId list.
        GridView1.ActiveFilterString = "[asiento] = '" & asiento.Replace("'", "''") & "'"
        Try
            Await BuscarAsientosRelacionados(DataGridView1)
        Finally
            ' Clearing the filter in Finally restores the full grid even when the search fails.
            GridView1.ClearColumnsFilter()
        End Try
        Using ctx As New TPRep
            ' Rows are taken from the data table, not the cleared view, and each row of the
            ' asiento is saved.
            For Each pase In CType(DataGridView1.DataSource, DataTable).AsEnumerable().Where(Function(x) Convert.ToString(x("asiento")) = asiento)
                GuardarCamposRecuperados(ctx, pase)
            Next
        End Using
    End Function

End Class
