Imports ClosedXML.Excel

Partial Public Class BusquedaFacturasTDC
    Inherits Form

    ''' <summary>
    ''' Card-charge rows shown in gridReporteTDC. Nothing means the next search loads them again.
    ''' </summary>
    Dim TablaTDC As DataTable

    ''' <summary>
    ''' Both year selectors start at the current year. The profile combo lists only profiles whose
    ''' CreadoPor matches the logged user's IdUsuario, ordered by name.
    ''' </summary>
    Private Sub BusquedaFacturasTDC_Load(sender As Object, e As EventArgs) Handles Me.Load
        TxtAnyoInicial.Value = DateTime.Now.Year
        TxtAnyoFinal.Value = DateTime.Now.Year

        ' The form must be shown with a Menupr as its Owner, or the DirectCast throws.
        Dim menu As Menupr = DirectCast(Me.Owner, Menupr)
        Dim usuario = menu.ObtenerUsuarioLoggeado()

        Using rdb = New PerfilesEntities()
            CmbPerfilesUsuario.DisplayMember = "NombrePerfil"
            CmbPerfilesUsuario.ValueMember = "IdPerfil"
            ' ToList runs the query before End Using disposes the context, so the combo is bound
            ' to plain objects rather than to a query that needs rdb.
            CmbPerfilesUsuario.DataSource = (From perfil In rdb.PERFILES_MIS_PERFILES
                                             Where perfil.CreadoPor = usuario.IdUsuario
                                             Order By perfil.NombrePerfil).ToList()
        End Using
    End Sub

    ''' <summary>
    ''' Fills CmbCategorias with rows holding CatId and Codigo, as the search reads them.
    ''' </summary>
    Private Sub CmbPerfilesUsuario_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPerfilesUsuario.SelectedIndexChanged
        ' TryCast gives Nothing when no profile is selected. The empty table is still bound, so
        ' categories left from a previous profile disappear.
        Dim perfil = TryCast(CmbPerfilesUsuario.SelectedItem, PERFILES_MIS_PERFILES)
        Dim categorias = New DataTable
        categorias.Columns.Add("CatId", GetType(Integer))
        categorias.Columns.Add("Codigo", GetType(String))
        categorias.Columns.Add("Descripcion", GetType(String))

        If perfil IsNot Nothing Then
            Using rdb = New PerfilesEntities()
                For Each cat In rdb.PERFILES_CATS.Where(Function(c) c.IdPerfil = perfil.IdPerfil).OrderBy(Function(c) c.Codigo)
                    categorias.Rows.Add(cat.CatId, cat.Codigo, cat.Descripcion)
                Next
            End Using
        End If

        ' The checked pay IDs belong to the old category, so they are cleared before the new
        ' categories are bound.
        CheckedComboBoxEdit1.Properties.Items.Clear()
        CmbCategorias.DisplayMember = "Codigo"
        CmbCategorias.ValueMember = "CatId"
        CmbCategorias.DataSource = categorias
    End Sub

    Private Sub CmbCategorias_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbCategorias.SelectedIndexChanged
        ' Items are DataRowView because the combo is bound to a DataTable. With no selection the
        ' pay ID list simply stays empty.
        Dim categoria = TryCast(CmbCategorias.SelectedItem, DataRowView)
        CheckedComboBoxEdit1.Properties.Items.Clear()
        If categoria Is Nothing Then Return

        Dim catId = Convert.ToInt32(categoria.Row("CatId"))
        Using rdb = New PerfilesEntities()
            For Each payId In (From p In rdb.PERFILES_PAYIDS Where p.CatId = catId Order By p.PayIdCode Select p.PayIdCode).ToList()
                CheckedComboBoxEdit1.Properties.Items.Add(payId)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Consultar drops TablaTDC so ProcesarFacturas reloads it from the database. It runs on the UI
    ''' thread and, with soloConsultar True, returns once the grid shows the rows. On failure this
    ''' handler re-enables the buttons itself.
    ''' </summary>
    Private Sub BtnConsultar_Click(sender As Object, e As EventArgs) Handles BtnConsultar.Click
        TablaTDC = Nothing
        Try
            ProcesarFacturas(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al buscar facturas", MessageBoxButtons.OK, MessageBoxIcon.Error)
            HabilitarControles()
        End Try
    End Sub

    ''' <summary>
    ''' Buscar runs ProcesarFacturas on a worker thread, so its control accesses go through Invoke.
    ''' TablaTDC is kept, so rows already loaded by Consultar are matched without reloading. After
    ''' the Await, HabilitarControles runs back on the UI thread, and exceptions from the task
    ''' surface in the Catch.
    ''' </summary>
    Private Async Sub BtnBuscarFacturas_Click(sender As Object, e As EventArgs) Handles BtnBuscarFacturas.Click
        LblStatus.Text = "Buscando facturas..."
        PbarCurrentRow.Visible = True
        Try
            Await Task.Run(Sub() ProcesarFacturas())
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al buscar facturas", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        HabilitarControles()
    End Sub

    Private Sub BtnExportar_Click(sender As Object, e As EventArgs) Handles BtnExportar.Click
        SaveFileDialog1.Filter = "Libro de Excel (*.xlsx)|*.xlsx"
        If SaveFileDialog1.ShowDialog(Me) <> DialogResult.OK Then Return

        ' Only the column set of the returned table is used. Its rows are cleared and refilled
        ' from the grid.
        Dim reporte As DataTable = rpd.CrearReporte()
        reporte.Rows.Clear()

        ' Rows are taken from GridView1 by row handle and copied column by column by name, so
        ' every report column must also exist in TablaTDC.
        For i = 0 To GridView1.RowCount - 1
            Dim origen As DataRow = GridView1.GetDataRow(i)
            Dim fila As DataRow = reporte.NewRow()
            For Each columna As DataColumn In reporte.Columns
                fila(columna.ColumnName) = origen(columna.ColumnName)
            Next
            reporte.Rows.Add(fila)
        Next

        Using libro = New XLWorkbook()
            libro.Worksheets.Add(reporte, "REPORTE TDC")
            libro.SaveAs(SaveFileDialog1.FileName)
        End Using

        LblStatus.Text = "Reporte exportado"
    End Sub

    Private Sub DeshabilitarControles()
        BtnBuscarFacturas.Enabled = False
        BtnConsultar.Enabled = False
        BtnExportar.Enabled = False
    End Sub

    Private Sub HabilitarControles()
        BtnBuscarFacturas.Enabled = True
        BtnConsultar.Enabled = True
        BtnExportar.Enabled = True
    End Sub

    ''' <summary>
    ''' Puts the found invoice on the report row; the caller's SaveChanges stores it.
    ''' </summary>
    Private Sub ActualizarRegistroTDC(idPago As Integer, folioFiscal As String, rdb As ReportesTDCEntities)
        ' Find looks up by primary key, converted to Long with CLng. An unknown id leaves nothing
        ' changed.
        Dim registro = rdb.REPORTES_TDC.Find(CLng(idPago))
        If registro IsNot Nothing Then
            registro.FOLIO_FISCAL = folioFiscal
        End If
    End Sub
End Class
