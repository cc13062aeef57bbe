Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading
Imports ClosedXML.Excel

''' <summary>
''' The SAT invoice screen (db_facturas_SAT) driven through its controls, owned by a Menupr whose
''' signed-in user is set, against the SQL Server stand-in. Modal windows (message boxes, the folder
''' dialog, the entry dialog) are answered by a timer while the code waits on them.
''' </summary>
Public Class FacturasSATTests
    Implements IDisposable

    ''' <summary>
    ''' Lets the tests reach the form's private controls and fields by name through reflection.
    ''' </summary>
    Const Bf As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
    ''' <summary>
    ''' This is per instance, and xUnit makes one instance per test, so every test gets its own key
    ''' and its own export folder.
    ''' </summary>
    ReadOnly u As String = Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
    ReadOnly carpeta As String = Path.Combine(Path.GetTempPath(), "sat" & u)
    Dim pantalla As db_facturas_SAT
    ''' <summary>
    ''' Holds the text of every message box read, plus a 'sin respuesta' note for each window closed
    ''' unanswered; tests check that it is empty or holds exactly what they expect.
    ''' </summary>
    ReadOnly mensajes As New List(Of String)
    ''' <summary>
    ''' Answers waiting for modal windows; only the head of the queue is ever tried.
    ''' </summary>
    ReadOnly pendientes As New Queue(Of Func(Of Form, Boolean))
    ''' <summary>
    ''' When each modal window was first seen unanswered, for the 20-second limit.
    ''' </summary>
    ReadOnly vistas As New Dictionary(Of Form, Date)
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread through the message loop, and a modal window
    ''' keeps that loop running, so Vigilar still fires while the code under test is blocked in
    ''' ShowDialog.
    ''' </summary>
    ReadOnly reloj As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Sub New()
        FormulariosEnEsteHilo()
        ConfiguracionDelPrograma()
        Directory.CreateDirectory(carpeta)
        AddHandler reloj.Tick, Sub() Vigilar()
        reloj.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is disposed first so Vigilar cannot run against forms that are being torn
        ' down.
        reloj.Dispose()
        ' pantalla is only set once Abrir has run, and Show(menu) made the menu its owner.
        If pantalla IsNot Nothing Then pantalla.Owner.Dispose()
        ' The recursive delete removes whatever the exports and downloads wrote there.
        Directory.Delete(carpeta, True)
        ConfiguracionDelPrograma()
    End Sub

    Private Shared Function M(o As Object, nombre As String) As Object
        ' A property is tried first and a field second, since controls declared WithEvents are
        ' properties in VB. A name that is neither ends in a NullReferenceException on GetField's
        ' Nothing.
        Dim p = o.GetType().GetProperty(nombre, Bf)
        Return If(p IsNot Nothing, p.GetValue(o), o.GetType().GetField(nombre, Bf).GetValue(o))
    End Function

    Private Function C(Of T)(nombre As String) As T
        Return DirectCast(M(pantalla, nombre), T)
    End Function

    Private Shared Sub Sql(bd As String, texto As String, ParamArray valores As Object())
        ' bd names a connection string in the configuration file, so each statement goes to the
        ' database the program uses under that name.
        Using cn As New SqlConnection(Configuration.ConfigurationManager.ConnectionStrings(bd).ConnectionString), cmd As New SqlCommand(texto, cn)
            For i = 0 To valores.Length - 1
                ' Values bind by position as @p0, @p1 and so on, and Nothing is sent as DBNull.
                cmd.Parameters.AddWithValue("@p" & i, If(valores(i), DBNull.Value))
            Next
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub Esperar(condicion As Func(Of Boolean))
        ' The wait lasts thirty seconds at most; the assertion then fails the test with 'tiempo
        ' agotado' instead of letting it hang.
        Dim limite = Date.Now.AddSeconds(30)
        Do Until condicion()
            Assert.True(Date.Now < limite, "tiempo agotado")
            ' DoEvents pumps the message loop so the screen's handlers and the timer run while the
            ' test waits.
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Answers the modal windows in order; each answer says whether it took the window. A window
    ''' left unanswered for 20 seconds is noted in mensajes and closed, so a test fails, never hangs.
    ''' </summary>
    Private Sub Responder(ParamArray respuestas As Func(Of Form, Boolean)())
        For Each r In respuestas : pendientes.Enqueue(r) : Next
    End Sub

    Private Sub Vigilar()
        ' ToList copies the open forms, because answering a window can close it and change
        ' Application.OpenForms in the middle of the loop.
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
            ' At most one window is answered per tick, so a second dialog is handled about 100 ms
            ' later. An answer that returns False stays at the head for the next window or tick.
            If pendientes.Count > 0 AndAlso pendientes.Peek()(f) Then pendientes.Dequeue() : Return
            If Not vistas.ContainsKey(f) Then vistas(f) = Date.Now
            If Date.Now - vistas(f) > TimeSpan.FromSeconds(20) Then
                mensajes.Add("sin respuesta: " & f.Text)
                ' Setting DialogResult on a modal form closes it and returns control to the code
                ' that showed it.
                f.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub

    Private Function MensajeLeido() As Func(Of Form, Boolean)
        Return Function(f)
                   ' Any other kind of window is left for the 20-second limit or for a later
                   ' answer.
                   If f.GetType().Name <> "MessageBoxForm" Then Return False
                   mensajes.Add(CStr(M(f, "msgbox_text")))
                   f.DialogResult = DialogResult.OK
                   Return True
               End Function
    End Function

    ''' <summary>Accepts the folder dialog with the test's folder as its selected path.</summary>
    Private Function CarpetaAceptada() As Func(Of Form, Boolean)
        Return Function(f)
                   ' Any modal window with a top-level OK button is taken, so this answer has to
                   ' be queued just before the dialog it is meant for opens.
                   Dim ok = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "OK")
                   If ok Is Nothing Then Return False
                   ok.PerformClick()
                   Return True
               End Function
    End Function

    Private Sub Abrir(idGrupo As Integer)
        ' The user and its group exist only in memory, and the group is given by id alone.
        Dim usuario As New PERFILES_USUARIOS With {.Usuario = "u" & u}
        usuario.PERFILES_GRUPOS.Add(New PERFILES_GRUPOS With {.IdGrupo = idGrupo})
        Dim menu = MenuConUsuario(usuario)
        pantalla = New db_facturas_SAT
        pantalla.Show(menu)
        ' Set after Show, so every folder dialog the screen opens starts at this test's folder and
        ' its OK button accepts it.
        C(Of FolderBrowserDialog)("FolderBrowserDialog1").SelectedPath = carpeta
    End Sub

    Private Sub Buscar(modo As String, texto As String, Optional desde As Date = #1/1/2000#, Optional hasta As Date = #12/31/2030#)
        C(Of DateTimePicker)("date1").Value = desde
        C(Of DateTimePicker)("date2").Value = hasta
        ' An empty mode leaves the criterion boxes as they are, which on a new screen means none
        ' checked.
        If modo <> "" Then C(Of CheckBox)(modo).Checked = True
        C(Of TextBox)("txtBusqueda").Text = texto
        ' Label3 is cleared so the wait below only ends on this search's row count or on a message
        ' box.
        C(Of Label)("Label3").Text = ""
        C(Of Button)("Button1").PerformClick()
        Esperar(Function() C(Of Label)("Label3").Text <> "" OrElse mensajes.Count > 0)
    End Sub

    Private Function Filas() As List(Of DataGridViewRow)
        Return C(Of DataGridView)("DataGridView1").Rows.Cast(Of DataGridViewRow)().ToList()
    End Function

    Private Function Columna(nombre As String) As List(Of String)
        ' Convert.ToString turns Nothing and DBNull into an empty string.
        Return Filas().Select(Function(r) Convert.ToString(r.Cells(nombre).Value)).ToList()
    End Function

    ''' <summary>Three invoices of the run: A (RFC1, 100.50, 2023-05-10), B (RFC1, 200, 2023-05-11) and C (RFC2, 100.50, 2024-01-01).</summary>
    Private Function Facturas() As String()
        ' Each folio is a letter, a fixed pattern and the run's key, so all three belong to this
        ' test alone.
        Dim folios = {"A", "B", "C"}.Select(Function(x) x & "000000-0000-0000-0000-" & u.Substring(0, 10) & "00").ToArray()
        Dim datos = {New Object() {"R1" & u, "EMPRESA UNO " & u, 100.5D, #5/10/2023#}, New Object() {"R1" & u, "EMPRESA UNO " & u, 200D, #5/11/2023#}, New Object() {"R2" & u, "OTRA " & u, 100.5D, #1/1/2024#}}
        For i = 0 To 2
            ' fecha_recepcion reuses @p4, the invoice date. fecha_sistema is a hundred years ahead
            ' plus i seconds, which makes these the newest rows, in the order A, B, C.
            Sql("DBSAT", "INSERT INTO enc_facturas (folio_fiscal, em_rfc, em_nombre, total, fecha_factura, fecha_recepcion, fecha_sistema, contenido_xml) VALUES (@p0, @p1, @p2, @p3, @p4, @p4, @p5, @p6)",
                folios(i), datos(i)(0), datos(i)(1), datos(i)(2), datos(i)(3), Date.Now.AddYears(100).AddSeconds(i), CfdiBase64())
        Next
        Return folios
    End Function

    <Theory>
    <InlineData("ch_rfc", "R1{u}", "0,1")>
    <InlineData("ch_importe", "100.50", "0,2")>
    <InlineData("ch_nombre", "EMPRESA UNO {u}", "0,1")>
    <InlineData("chFolioFiscal", "{2}", "2")>
    <InlineData("ch_lista_rfc", "", "")>
    Sub BuscarFiltraSegunElModo(modo As String, texto As String, esperadas As String)
        ' All three invoices fall within 2023-05-10 to 2024-01-01: RFC R1 matches A and B, 100.50
        ' matches A and C, the name matches A and B, and the folio matches C alone.
        Dim folios = Facturas()
        Dim busqueda = texto.Replace("{u}", u).Replace("{2}", folios(2))
        Abrir(5)
        Buscar(modo, busqueda, #5/10/2023#, #1/1/2024#)
        ' The same search again with the grid scrolled to its right end, as its scroll bar leaves it.
        Dim barra = C(Of DataGridView)("DataGridView1").Controls.OfType(Of HScrollBar)().Single()
        barra.Value = barra.Maximum - barra.LargeChange
        ' Setting Value raises no Scroll event, so OnScroll is invoked through reflection to
        ' deliver what a drag of the thumb would.
        GetType(ScrollBar).GetMethod("OnScroll", Bf).Invoke(barra, {New ScrollEventArgs(ScrollEventType.ThumbPosition, barra.Value)})
        Application.DoEvents()
        Buscar(modo, busqueda, #5/10/2023#, #1/1/2024#)
        Assert.True(C(Of DataGridView)("DataGridView1").Visible)
        ' Other tests' invoices can also match, so only this run's folios are compared.
        Dim nuestras = Columna("folio_fiscal").Where(Function(f) folios.Contains(f)).ToList()
        If modo = "ch_lista_rfc" Then
            ' One row per razón social: one of A or B, and C.
            Assert.Equal(2, nuestras.Count)
            Assert.Contains(folios(2), nuestras)
        Else
            Assert.Equal(esperadas.Split(","c).Select(Function(n) folios(CInt(n))), nuestras.OrderBy(Function(x) x))
        End If
        ' Label3 shows the number of grid rows after the search.
        Assert.Equal(Filas().Count.ToString(), C(Of Label)("Label3").Text)
        Assert.Empty(mensajes)
    End Sub

    <Fact>
    Sub BuscarPorRfcTraeElAsientoYLaLineaDeGastos()
        Dim folios = Facturas()
        ' Ties A to a gastos row. lineacontable is stored as the text '4', yet the LC column shows
        ' the integer 4.
        Sql("DBPROVEEDORES", "INSERT INTO gastos (folio_fiscal, asiento, lineacontable, asientorelacionado) VALUES (@p0, 7123, '4', '8123')", folios(0))
        Abrir(5)
        Buscar("ch_rfc", "R1" & u)
        Dim fila = Filas().Single(Function(r) CStr(r.Cells("folio_fiscal").Value) = folios(0))
        Assert.Equal("7123", Convert.ToString(fila.Cells("ASIENTO").Value))
        Assert.Equal("8123", fila.Cells("A_REL").Value)
        Assert.Equal(4, fila.Cells("LC").Value)
        ' The last grid column carries a DGVColumnHeader header cell, and the search leaves
        ' filter_man set.
        Assert.IsType(Of DGVColumnHeader)(C(Of DataGridView)("DataGridView1").Columns.Cast(Of DataGridViewColumn)().Last().HeaderCell)
        Assert.NotNull(M(pantalla, "filter_man"))
    End Sub

    <Theory>
    <InlineData(1, "1,2")>
    <InlineData(0, "1")>
    Sub FondoFijoMuestraElAsientoDeLosUsuariosDelGrupo(grupoUno As Integer, esperadas As String)
        Dim g As New PERFILES_GRUPOS With {.Nombre = "G" & u}
        Dim a As New PERFILES_USUARIOS With {.Usuario = "a" & u}, otro As New PERFILES_USUARIOS With {.Usuario = "c" & u}
        a.PERFILES_GRUPOS.Add(g)
        Using ctx As New PerfilesEntities
            ctx.PERFILES_USUARIOS.AddRange({a, otro})
            ctx.SaveChanges()
        End Using
        ' A random nine-digit entry number keeps this test's rows apart from the rows of other
        ' tests.
        Dim asiento = New Random().Next(100000000, 999999999)
        Sql("conexionn", "INSERT INTO REPORTES_REPOSICIONES (ASIENTO, LINEA_CONTABLE, IdUsuario) VALUES (@p0, 1, @p1), (@p0, 2, @p2)", asiento, a.IdUsuario, otro.IdUsuario)
        ' The gastos row with line '1' gives the first grid row its ASIENTO_REL of 555.
        Sql("DBPROVEEDORES", "INSERT INTO gastos (asiento, lineacontable, asientorelacionado) VALUES (@p0, '1', '555')", asiento)
        Abrir(If(grupoUno = 1, 1, g.IdGrupo))
        Buscar("chBusqFactFondoFijo", asiento.ToString())
        Assert.Equal(esperadas, String.Join(",", Columna("LINEA_CONTABLE")))
        Assert.Equal("555", Columna("ASIENTO_REL")(0))
    End Sub

    <Fact>
    Sub BuscarQueFallaMuestraElErrorYCierraLaEspera()
        ' A reposición with no LINEA_CONTABLE cannot be read as a number.
        Dim asiento = New Random().Next(100000000, 999999999)
        Sql("conexionn", "INSERT INTO REPORTES_REPOSICIONES (ASIENTO, IdUsuario) VALUES (@p0, 0)", asiento)
        Abrir(1)
        ' The answer is queued before the search so the error box is read as soon as it appears.
        Responder(MensajeLeido())
        Buscar("chBusqFactFondoFijo", asiento.ToString())
        ' The wait window must be gone once the error box has been answered.
        Esperar(Function() Not Application.OpenForms.OfType(Of WaitDialog)().Any())
        ' The error's own message box, not the wait window left open.
        Assert.DoesNotContain("sin respuesta", Assert.Single(mensajes))
    End Sub

    <Theory>
    <InlineData("ch_rfc", " ", "El campo Búsqueda no puede estar vacio.")>
    <InlineData("ch_importe", "", "El campo Búsqueda no puede estar vacio.")>
    <InlineData("ch_importe", "cien", "El campo Búsqueda debe de contener un valor númerico válido.")>
    <InlineData("chBusqFactFondoFijo", "12A", "No se ha ingresado un número de asiento válido.")>
    <InlineData("", "x", "Por favor seleccione un criterio de filtrado (RFC, Importe, Razon Social).")>
    Sub BuscarAvisaDeUnaBusquedaNoValida(modo As String, texto As String, mensaje As String)
        Abrir(5)
        Responder(MensajeLeido())
        ' Label3 stays empty because each bad entry stops at a message box before any search runs;
        ' a blank ' ' counts as empty.
        Buscar(modo, texto)
        Assert.Equal({mensaje}, mensajes)
        Assert.Equal("", C(Of Label)("Label3").Text)
    End Sub

    <Fact>
    Sub LasCasillasDeModoSeExcluyenYFijanLosBotones()
        Abrir(5)
        Dim botones = Function() String.Join(",", {"date1", "dxml", "dpdf", "BtnProcesar", "btnExportaExcel"}.Select(Function(n) If(C(Of Control)(n).Enabled, 1, 0)))
        Dim marcadas = Function() String.Join(",", {"ch_rfc", "ch_importe", "ch_nombre", "ch_lista_rfc", "chFolioFiscal", "chBusqFactFondoFijo"}.Where(Function(n) C(Of CheckBox)(n).Checked))
        ' Checking three boxes in turn leaves only the last one checked.
        C(Of CheckBox)("ch_rfc").Checked = True
        C(Of CheckBox)("ch_nombre").Checked = True
        C(Of CheckBox)("ch_lista_rfc").Checked = True
        Assert.Equal("ch_lista_rfc", marcadas())
        ' In the RFC list mode the start date and the Excel export stay on, while both downloads
        ' and processing go off; the folio and fund modes reverse that.
        Assert.Equal("1,0,0,0,1", botones())
        C(Of CheckBox)("chFolioFiscal").Checked = True
        Assert.Equal("chFolioFiscal", marcadas())
        Assert.Equal("0,1,1,1,1", botones())
        C(Of CheckBox)("ch_lista_rfc").Checked = True
        C(Of CheckBox)("chBusqFactFondoFijo").Checked = True
        Assert.Equal("chBusqFactFondoFijo", marcadas())
        Assert.Equal("0,1,1,1,1", botones())
        ' Clearing a box leaves the others and the buttons as they were.
        C(Of CheckBox)("chBusqFactFondoFijo").Checked = False
        Assert.Equal("", marcadas())
        Assert.Equal("0,1,1,1,1", botones())
    End Sub

    <Fact>
    Sub ExportarEscribeSoloLasFilasSinAsientoConEncabezadoYLigas()
        Dim folios = Facturas()
        ' An ESTADO_DE_CUENTAR row with ASIENTO '99' for folio B is what makes B count as having
        ' an entry; C is not in the RFC search.
        Sql("conexionn", "INSERT INTO ESTADO_DE_CUENTAR (FOLIO, FECHA_SOLICITADA, IMPORTE_PAGAR, FOLIOFISCAL, ASIENTO) VALUES (1, '2023-05-10', 1, @p0, '99')", folios(1))
        Abrir(5)
        Buscar("ch_rfc", "R1" & u)
        Responder(CarpetaAceptada())
        ' Export asks for a folder through the dialog answered above and writes
        ' ReporteFacturasSinAsiento.xlsx there.
        C(Of Button)("btnExportaExcel").PerformClick()
        Using libro As New XLWorkbook(Path.Combine(carpeta, "ReporteFacturasSinAsiento.xlsx"))
            Dim hoja = libro.Worksheet(1)
            Assert.Equal({"ASIENTO", "A_REL", "LC", "FECHA_FACTURA"}, Enumerable.Range(1, 4).Select(Function(i) hoja.Cell(1, i).GetString()))
            ' B has an entry and is left out; A is written.
            Assert.Equal(2, hoja.LastRowUsed().RowNumber())
            ' Column P of A's row holds its total, 100.50.
            Assert.Equal(100.5, hoja.Cell(2, "P").GetDouble())
            Assert.EndsWith(".xml", hoja.Cell(2, "Q").GetString())
            ' The links lead to <year>\<RFC>\<month>\<folio fiscal>.xml and .pdf.
            For Each col In {"Q.xml", "R.pdf"}
                ' Slashes are turned into backslashes so the check reads the same whatever
                ' separator the hyperlink address uses.
                Dim liga = hoja.Cell(2, col.Substring(0, 1)).GetHyperlink().ExternalAddress.OriginalString.Replace("/", "\")
                Assert.Contains("\R1" & u & "\", liga)
                Assert.EndsWith("\" & folios(0) & col.Substring(1), liga)
            Next
        End Using
    End Sub

    <Fact>
    Sub DescargarXmlYPdfEscribeLosDeLasFilasMarcadas()
        Dim folios = Facturas()
        Abrir(5)
        Buscar("ch_rfc", "R1" & u)
        ' The last column is the check-box column, and only B is marked.
        Filas().Single(Function(r) CStr(r.Cells("folio_fiscal").Value) = folios(1)).Cells(C(Of DataGridView)("DataGridView1").ColumnCount - 1).Value = True
        ' One folder answer for each of the two buttons, taken in order.
        Responder(CarpetaAceptada(), CarpetaAceptada())
        C(Of Button)("dxml").PerformClick()
        C(Of Button)("dpdf").PerformClick()
        Assert.Equal({folios(1) & ".pdf", folios(1) & ".xml"}, Directory.GetFiles(carpeta).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        ' The saved XML is the sample from its first '<' on, with anything before it dropped.
        Assert.Equal(CfdiXml().Substring(CfdiXml().IndexOf("<")), File.ReadAllText(Path.Combine(carpeta, folios(1) & ".xml")))
        ' '%PDF' is the header that every PDF file starts with.
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(Path.Combine(carpeta, folios(1) & ".pdf")), 0, 4))
    End Sub

    <Fact>
    Sub LaCasillaDelEncabezadoMarcaYDesmarcaTodasLasFilas()
        Facturas()
        Abrir(5)
        Buscar("ch_rfc", "R1" & u)
        Dim grid = C(Of DataGridView)("DataGridView1")
        Dim columna = C(Of DGVColumnHeader)("dgvColumnHeader").ColumnIndex
        grid.Refresh()
        ' A click on the middle of the header cell, where its check box is drawn, as the grid gets it.
        Dim clic = Sub()
                       ' Row index -1 is the header row, and the rectangle is in grid coordinates,
                       ' which is what OnMouseClick expects.
                       Dim celda = grid.GetCellDisplayRectangle(columna, -1, False)
                       GetType(DataGridView).GetMethod("OnMouseClick", Bf).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, celda.X + celda.Width \ 2, celda.Y + celda.Height \ 2, 0)})
                   End Sub
        clic()
        ' The R1 search shows A and B, so both rows flip together on each click.
        Assert.Equal({True, True}, Filas().Select(Function(r) r.Cells(columna).Value))
        clic()
        Assert.Equal({False, False}, Filas().Select(Function(r) r.Cells(columna).Value))
    End Sub

    <Fact>
    Sub AsociarAsientoRelacionadoLoPoneEnLasFilasYEnSuGasto()
        Dim asiento = New Random().Next(100000000, 999999999)
        Sql("conexionn", "INSERT INTO REPORTES_REPOSICIONES (ASIENTO, LINEA_CONTABLE, IdUsuario) VALUES (@p0, 1, 0), (@p0, 2, 0)", asiento)
        Sql("DBPROVEEDORES", "INSERT INTO gastos (asiento, lineacontable, folio_fiscal) VALUES (@p0, '1', @p1), (@p0, '3', @p1)", asiento, u)
        Abrir(1)
        Buscar("chBusqFactFondoFijo", asiento.ToString())
        For Each r In Filas() : r.Selected = True : Next
        Responder(Function(f)
                      If TypeOf f IsNot AsociarAsientoRelacionadoForm Then Return False
                      DirectCast(M(f, "TxtAsiento"), TextBox).Text = "4321"
                      DirectCast(M(f, "BtnAceptar"), Button).PerformClick()
                      Return True
                  End Function)
        C(Of ToolStripMenuItem)("AsociarAsientoRelacionadoToolStripMenuItem").PerformClick()
        Assert.Equal({"4321", "4321"}, Columna("ASIENTO_REL"))
        Using ctx As New GastosRep
            Assert.Equal({"1:4321", "3:"}, ctx.gastos.Where(Function(g) g.folio_fiscal = u).OrderBy(Function(g) g.lineacontable).
                         AsEnumerable().Select(Function(g) g.lineacontable & ":" & g.asientorelacionado))
        End Using
    End Sub

    <Fact>
    Sub CopiarYPegarPasanElValorDeUnaCeldaAOtra()
        Dim folios = Facturas()
        Abrir(5)
        Buscar("ch_rfc", "R1" & u)
        Dim rejilla = C(Of DataGridView)("DataGridView1")
        ' The test copies from row 0's RFC cell and pastes into row 1's razón social, and each
        ' menu item acts on the grid's current cell.
        rejilla.CurrentCell = Filas()(0).Cells("RFC_EMISOR")
        C(Of ToolStripMenuItem)("ToolStripMenuItem1").PerformClick()
        rejilla.CurrentCell = Filas()(1).Cells("RAZON_SOCIAL_EMISOR")
        C(Of ToolStripMenuItem)("ToolStripMenuItem2").PerformClick()
        Assert.Equal("R1" & u, Filas()(1).Cells("RAZON_SOCIAL_EMISOR").Value)
    End Sub

    <Fact>
    Sub ElLogMuestraLasFacturasCargadasDeLaMasNueva()
        Dim folios = Facturas()
        Abrir(5)
        C(Of Button)("Button2").PerformClick()
        ' Button2 returns with LogFacturas still open, so the log is shown without blocking and
        ' the test has to dispose it.
        Dim log = Application.OpenForms.OfType(Of LogFacturas)().Single()
        Dim rejilla = DirectCast(M(log, "DataGridView1"), DataGridView)
        Assert.Equal({"folio_fiscal", "em_rfc", "fecha_recepcion", "fecha_sistema"}, rejilla.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.DataPropertyName))
        ' The newest fecha_sistema comes first: C (+2 s), then B, then A.
        Assert.Equal(folios.Reverse(), rejilla.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).Where(Function(f) folios.Contains(f)))
        log.Dispose()
    End Sub

End Class
