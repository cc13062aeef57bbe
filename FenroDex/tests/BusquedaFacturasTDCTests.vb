Imports System.Reflection
Imports System.Threading
Imports ClosedXML.Excel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' The card-charge screen (BusquedaFacturasTDC) driven as a user drives it, against the SQL Server
''' stand-in: its four jobs, then the rules its invoice search rests on. Each test enters its own
''' user, profile, PayIds, RFC and year, so no test reads another's rows.
''' </summary>
Public Class BusquedaFacturasTDCTests

    ''' <summary>
    ''' One shared generator supplies the starting year, the RFC letters and digits, and nothing
    ''' else in the class.
    ''' </summary>
    Private Shared ReadOnly Azar As New Random()
    ''' <summary>
    ''' Drawn once per run from 2040 to 2079, because the upper bound of Next is exclusive; each
    ''' scenario then takes the next value through Interlocked.Increment, so tests running in
    ''' parallel never get the same year. For example, a draw of 2051 gives the first scenario 2052
    ''' and the second 2053.
    ''' </summary>
    Private Shared siguienteAnio As Integer = 2040 + Azar.Next(0, 40)

    ''' <summary>
    ''' Holds the keys a test uses to find only its own rows: the saved user and profile, the CAT3
    ''' category id, the department id and name, the RFC written into charge texts, and the year
    ''' used in periods and invoice dates.
    ''' </summary>
    Private Class Escenario
        Public Usuario As PERFILES_USUARIOS
        Public Perfil As PERFILES_MIS_PERFILES
        Public CatId As Integer
        Public IdDepartamento As Integer
        Public Departamento As String
        Public Rfc As String
        Public Anio As Integer
    End Class

    ' A new user with one profile whose category searches CAT3.
    Private Shared Function NuevoEscenario() As Escenario
        ' Ten upper-case hex characters from a new Guid make the department, user and profile
        ' names unique to this scenario.
        Dim sufijo = Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
        ' Three random capitals: 65 is the code of "A", and Next(26) gives 0 to 25, so the letters
        ' run from A to Z.
        Dim letras = New String(Enumerable.Range(0, 3).Select(Function(i) Chr(65 + Azar.Next(26))).ToArray())
        ' The RFC is "T", the three letters, two digits from 10 to 98, the fixed "0101A1", and one
        ' digit from 0 to 8. For example, letters "QWE", 42 and 7 give "TQWE420101A17".
        Dim esc As New Escenario With {.Anio = Interlocked.Increment(siguienteAnio), .Departamento = "Depto " & sufijo,
                                       .Rfc = "T" & letras & Azar.Next(10, 99) & "0101A1" & Azar.Next(0, 9)}
        Using db As New PerfilesEntities
            Dim depto = db.PERFILES_DEPARTAMENTOS.Add(New PERFILES_DEPARTAMENTOS With {.NombreDepartamento = esc.Departamento})
            esc.Usuario = db.PERFILES_USUARIOS.Add(New PERFILES_USUARIOS With {.Usuario = "tdc" & sufijo})
            ' Saving here lets the database assign IdUsuario, which the profile needs as
            ' CreadoPor.
            db.SaveChanges()
            esc.Perfil = db.PERFILES_MIS_PERFILES.Add(New PERFILES_MIS_PERFILES With {.NombrePerfil = "B " & sufijo, .CreadoPor = esc.Usuario.IdUsuario})
            db.SaveChanges()
            ' The category's Column is CAT3, the REPORTES_TDC column that NuevoCargo fills with
            ' the PayId, so the screen can join charges to this profile.
            Dim cat = db.PERFILES_CATS.Add(New PERFILES_CATS With {.IdPerfil = esc.Perfil.IdPerfil, .Codigo = "CAT3", .Descripcion = "Cliente", .Column = "CAT3"})
            db.SaveChanges()
            esc.CatId = cat.CatId
            esc.IdDepartamento = depto.IdDepartamento
        End Using
        Return esc
    End Function

    ''' <summary>
    ''' Registers a PayId code under the given category, recovered by the scenario's department
    ''' through HERRAMIENTA, with the tolerance type and the bounds below and above the charge. It
    ''' returns the code that charges carry in CAT3.
    ''' </summary>
    Private Shared Function NuevoPayId(catId As Integer, esc As Escenario, tipo As String, abajo As Decimal, arriba As Decimal) As String
        Dim codigo = "P" & Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
        Using db As New PerfilesEntities
            db.PERFILES_PAYIDS.Add(New PERFILES_PAYIDS With {.CatId = catId, .PayIdCode = codigo, .Recuperacion = "SI", .Responsable = esc.IdDepartamento,
                                   .MetodoRecuperacion = "HERRAMIENTA", .TipoTolerancia = tipo, .ToleranciaAbajo = abajo, .ToleranciaArriba = arriba})
            db.SaveChanges()
        End Using
        Return codigo
    End Function

    ''' <summary>
    ''' Inserts one card charge and returns the ID_PAGO the database gives it. Passing a folio
    ''' stores it in FOLIO_FISCAL from the start, which is how a test marks an invoice as already
    ''' used.
    ''' </summary>
    Private Shared Function NuevoCargo(payId As String, periodo As String, importe As Decimal, texto As String, Optional folio As String = Nothing) As Long
        Using db As New ReportesTDCEntities
            Dim cargo = db.REPORTES_TDC.Add(New REPORTES_TDC With {.FECHA = Date.Now, .CAT3 = payId, .PERIODO = periodo, .IMPORTE = importe,
                                            .TEXTO = texto, .FOLIO_FISCAL = folio})
            db.SaveChanges()
            Return cargo.ID_PAGO
        End Using
    End Function

    ''' <summary>
    ''' Adds an invoice header for the RFC, total and date, and returns its upper-case Guid folio,
    ''' the value a successful search writes onto the charge.
    ''' </summary>
    Private Shared Function NuevaFactura(rfc As String, total As Decimal, fecha As Date) As String
        Dim folio = Guid.NewGuid().ToString().ToUpper()
        Using db As New EncFacturasEntities
            db.enc_facturas.Add(New enc_facturas With {.em_rfc = rfc, .total = total, .fecha_factura = fecha, .folio_fiscal = folio})
            db.SaveChanges()
        End Using
        Return folio
    End Function

    ''' <summary>
    ''' Reads the charge through a new context, so it sees what the screen saved rather than an
    ''' entity cached earlier. A missing folio becomes "", which lets an unmatched charge compare
    ''' equal to "".
    ''' </summary>
    Private Shared Function FolioGuardado(idPago As Long) As String
        Using db As New ReportesTDCEntities
            Return If(db.REPORTES_TDC.Find(idPago).FOLIO_FISCAL, "").Trim()
        End Using
    End Function

    ''' <summary>
    ''' Finds the control by property name through reflection, including non-public members, because
    ''' VB exposes WithEvents designer fields as properties. A wrong name makes GetProperty return
    ''' Nothing, and GetValue then throws.
    ''' </summary>
    Private Shared Function Ctl(Of T)(frm As Form, nombre As String) As T
        Return CType(frm.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(frm), T)
    End Function

    ' Opens the screen owned by a Menupr whose signed-in user is the scenario's, as the menu does.
    Private Shared Function Abrir(esc As Escenario) As BusquedaFacturasTDC
        FormulariosEnEsteHilo()
        Dim menu = MenuConUsuario(esc.Usuario)
        Dim frm As New BusquedaFacturasTDC
        ' Shown with the menu as its owner, the way the menu opens the screen; DoEvents then
        ' drains pending messages before the test reads any control.
        frm.Show(menu)
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>
    ''' hecho returns True at once, so nothing is waited for after the click. This works because
    ''' Consultar does its work inside the click itself. A message box opened during the click is
    ''' closed by Pulsar's timer, and its text fails the assertion.
    ''' </summary>
    Private Shared Sub Consultar(frm As BusquedaFacturasTDC, mesInicial As String, anioInicial As Integer, mesFinal As String, anioFinal As Integer)
        Ctl(Of ComboBox)(frm, "CmbPeriodoInicial").SelectedItem = mesInicial
        Ctl(Of NumericUpDown)(frm, "TxtAnyoInicial").Value = anioInicial
        Ctl(Of ComboBox)(frm, "CmbPeriodoFinal").SelectedItem = mesFinal
        Ctl(Of NumericUpDown)(frm, "TxtAnyoFinal").Value = anioFinal
        Dim mensaje = Pulsar(Ctl(Of Button)(frm, "BtnConsultar"), Function() True)
        Assert.True(mensaje Is Nothing, mensaje)
    End Sub

    ' Controls of a form and of its children, depth first.
    Private Shared Function Controles(padre As Control) As IEnumerable(Of Control)
        ' Recursive and depth first: each control is followed by all of its descendants before its
        ' next sibling.
        Return padre.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Controles(c)))
    End Function

    ' The first modal window of this thread other than the screen (a dialog or message box), or Nothing.
    Private Shared Function Dialogo() As Form
        ' The InvokeRequired check skips modal forms created on another thread, such as the
        ' warning the search shows from its worker.
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso Not f.InvokeRequired AndAlso TypeOf f IsNot BusquedaFacturasTDC)
    End Function

    ' Clicks the button and pumps the screen's messages until hecho() holds or a message box opens;
    ' closes that box and gives back its text and title (Nothing when none opened).
    Private Shared Function Pulsar(boton As Button, hecho As Func(Of Boolean)) As String
        ' The timer ticks on this thread every 200 ms, including while a modal box runs its own
        ' message loop. That is how a box opened inside PerformClick gets closed, so the click can
        ' return.
        Dim mensaje As String = Nothing
        Using reloj As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler reloj.Tick, Sub()
                                       Dim caja = Dialogo()
                                       If caja Is Nothing Then Return
                                       ' The texts of all the box's controls are joined with
                                       ' spaces and the title is appended, so a caller can match
                                       ' either the message or the caption with Contains.
                                       mensaje = String.Join(" ", Controles(caja).Select(Function(c) c.Text)) & caja.Text
                                       caja.Close()
                                   End Sub
            reloj.Start()
            boton.PerformClick()
            ' Two-minute ceiling: a search that never finishes fails the assertion instead of
            ' hanging the run.
            Dim limite = Date.Now.AddMinutes(2)
            Do Until mensaje IsNot Nothing OrElse hecho()
                Assert.True(Date.Now < limite, "La búsqueda no terminó")
                ' Pumping messages lets the status and button updates the search sends to the form
                ' arrive, so hecho can become true.
                Application.DoEvents()
                Thread.Sleep(10)
            Loop
        End Using
        Return mensaje
    End Function

    ' Clicks Buscar Facturas and waits until the search says "Listo"; an error box it shows fails
    ' the test.
    Private Shared Sub Buscar(frm As BusquedaFacturasTDC)
        Dim boton = Ctl(Of Button)(frm, "BtnBuscarFacturas")
        ' Both conditions must hold: the status reads "Listo" and the button is enabled again.
        Dim mensaje = Pulsar(boton, Function() Ctl(Of ToolStripStatusLabel)(frm, "LblStatus").Text = "Listo" AndAlso boton.Enabled)
        Assert.True(mensaje Is Nothing, mensaje)
    End Sub

    ''' <summary>
    ''' Walks the view's row handles 0 to RowCount - 1, so the rows come back in the grid's display
    ''' order.
    ''' </summary>
    Private Shared Function Filas(frm As BusquedaFacturasTDC) As List(Of DataRow)
        Dim vista = Ctl(Of GridView)(frm, "GridView1")
        Return Enumerable.Range(0, vista.RowCount).Select(Function(i) vista.GetDataRow(i)).ToList()
    End Function

    Private Shared Function Estatus(frm As BusquedaFacturasTDC, idPago As Long) As String
        ' Single throws unless exactly one grid row has this ID_PAGO. STATUS is trimmed so that
        ' padded values compare as plain words.
        Return Filas(frm).Single(Function(r) CLng(r("ID_PAGO")) = idPago)("STATUS").ToString().Trim()
    End Function

    <Fact>
    Public Sub Load_ListaLosPerfilesDelUsuarioSusCategoriasYPayIds()
        Dim esc = NuevoEscenario()
        Dim otroPerfil As PERFILES_MIS_PERFILES, catA, catB As PERFILES_CATS
        Using db As New PerfilesEntities
            ' The "Z " prefix on the same name puts this profile after the scenario's profile both
            ' by name and by id, so the expected order holds under either sort.
            otroPerfil = db.PERFILES_MIS_PERFILES.Add(New PERFILES_MIS_PERFILES With {.NombrePerfil = "Z " & esc.Perfil.NombrePerfil, .CreadoPor = esc.Usuario.IdUsuario})
            db.SaveChanges()
            catA = db.PERFILES_CATS.Add(New PERFILES_CATS With {.IdPerfil = otroPerfil.IdPerfil, .Codigo = "CAT1", .Column = "CAT1"})
            catB = db.PERFILES_CATS.Add(New PERFILES_CATS With {.IdPerfil = otroPerfil.IdPerfil, .Codigo = "NUM_PROV", .Column = "NUM_PROV"})
            db.SaveChanges()
        End Using
        ' Both PayIds go under catB (NUM_PROV), so they appear only when the second category is
        ' selected.
        Dim payId1 = NuevoPayId(catB.CatId, esc, "PESOS", 1, 1)
        Dim payId2 = NuevoPayId(catB.CatId, esc, "PESOS", 1, 1)

        Using frm = Abrir(esc)
            Assert.Equal(Date.Now.Year, CInt(Ctl(Of NumericUpDown)(frm, "TxtAnyoInicial").Value))
            Assert.Equal(Date.Now.Year, CInt(Ctl(Of NumericUpDown)(frm, "TxtAnyoFinal").Value))
            Dim perfiles = Ctl(Of ComboBox)(frm, "CmbPerfilesUsuario")
            Assert.Equal({esc.Perfil.IdPerfil, otroPerfil.IdPerfil}, perfiles.Items.Cast(Of PERFILES_MIS_PERFILES).Select(Function(p) p.IdPerfil))

            ' Selecting the second profile reloads the categories, and the assertion below checks
            ' its two codes.
            perfiles.SelectedIndex = 1
            Dim categorias = Ctl(Of ComboBox)(frm, "CmbCategorias")
            Assert.Equal({"CAT1", "NUM_PROV"}, categorias.Items.Cast(Of DataRowView).Select(Function(r) r.Row("Codigo").ToString()))

            categorias.SelectedIndex = 1
            Assert.Equal(catB.CatId, CInt(CType(categorias.SelectedItem, DataRowView).Row("CatId")))
            Dim payIds = Ctl(Of CheckedComboBoxEdit)(frm, "CheckedComboBoxEdit1").Properties.Items.Cast(Of Object).Select(Function(i) i.Value.ToString())
            ' The PayId codes are random, so the expected list is sorted by code to match the
            ' order the editor lists them in.
            Assert.Equal({payId1, payId2}.OrderBy(Function(p) p), payIds)
        End Using
    End Sub

    <Fact>
    Public Sub Consultar_MuestraLosCargosDeLosMesesConSuPerfil()
        Dim esc = NuevoEscenario()
        Dim payId = NuevoPayId(esc.CatId, esc, "PESOS", 1, 1)
        ' Charges are negative amounts; a positive amount is treated as an income in the status
        ' test.
        Dim enero = NuevoCargo(payId, esc.Anio & "01", -100, "ENERO")
        Dim febrero = NuevoCargo(payId, esc.Anio & "02", -200, "FEBRERO")
        Dim marzo = NuevoCargo(payId, esc.Anio & "03", -300, "MARZO")

        Using frm = Abrir(esc)
            Consultar(frm, "ENERO", esc.Anio, "FEBRERO", esc.Anio)

            Dim todas = Filas(frm)
            ' Rows from other tests may appear, but every row must belong to one of the two
            ' requested periods, and only this PayId's rows are compared by id.
            Assert.All(todas, Sub(r) Assert.Contains(r("PERIODO").ToString().Trim(), {esc.Anio & "01", esc.Anio & "02"}))
            Dim mias = todas.Where(Function(r) r("CAT3").ToString().Trim() = payId).ToList()
            Assert.Equal({enero, febrero}, mias.Select(Function(r) CLng(r("ID_PAGO"))))
            Assert.Equal({"SI", esc.Departamento, "HERRAMIENTA"}, {mias(0)("RECUPERACION"), mias(0)("RESPONSABLE"), mias(0)("METODO_RECUPERACION")})

            Dim vista = Ctl(Of GridView)(frm, "GridView1")
            Dim columnas = CType(vista.DataSource, DataView).Table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToList()
            ' The result table has 30 columns, and each is visible at the same position it has in
            ' the table.
            Assert.Equal(30, columnas.Count)
            Assert.Equal(Enumerable.Range(0, 30), columnas.Select(Function(c) vista.Columns(c).VisibleIndex))
            Assert.True(Ctl(Of Button)(frm, "BtnBuscarFacturas").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Consultar_SinMesMuestraElErrorYDejaLaPantallaLista()
        Dim esc = NuevoEscenario()
        Dim payId = NuevoPayId(esc.CatId, esc, "PESOS", 1, 1)
        Dim enero = NuevoCargo(payId, esc.Anio & "01", -100, "ENERO")

        Using frm = Abrir(esc)
            ' Only the final month is set, so the query fails and shows its error box. The test
            ' then checks that all three buttons are enabled again and that a correct query still
            ' works.
            Ctl(Of ComboBox)(frm, "CmbPeriodoFinal").SelectedItem = "ENERO"
            Dim boton = Ctl(Of Button)(frm, "BtnConsultar")
            Assert.Contains("Error al buscar facturas", Pulsar(boton, Function() True))
            Assert.True(boton.Enabled AndAlso Ctl(Of Button)(frm, "BtnBuscarFacturas").Enabled AndAlso Ctl(Of Button)(frm, "BtnExportar").Enabled)

            Consultar(frm, "ENERO", esc.Anio, "ENERO", esc.Anio)
            Assert.Contains(enero, Filas(frm).Select(Function(r) CLng(r("ID_PAGO"))))
        End Using
    End Sub

    <Fact>
    Public Sub BuscarFacturas_GuardaElFolioEncontradoYTerminaEnListo()
        Dim esc = NuevoEscenario()
        Dim payId = NuevoPayId(esc.CatId, esc, "PESOS", 5, 5)
        Dim cargo = NuevoCargo(payId, esc.Anio & "04", -1000, "HOTEL " & esc.Rfc)
        Dim folio = NuevaFactura(esc.Rfc, 1002, New Date(esc.Anio, 4, 10))

        Using frm = Abrir(esc)
            ' No Consultar is run first: the test expects the search to load the April charges by
            ' itself. The charge of 1000 against the invoice of 1002 is within the 5-peso
            ' tolerance (995 to 1005).
            Ctl(Of ComboBox)(frm, "CmbPeriodoInicial").SelectedItem = "ABRIL"
            Ctl(Of ComboBox)(frm, "CmbPeriodoFinal").SelectedItem = "ABRIL"
            Ctl(Of NumericUpDown)(frm, "TxtAnyoInicial").Value = esc.Anio
            Ctl(Of NumericUpDown)(frm, "TxtAnyoFinal").Value = esc.Anio
            Buscar(frm)

            Assert.Equal("PROCESADO", Estatus(frm, cargo))
            Assert.Equal(folio, FolioGuardado(cargo))
            Assert.True(Ctl(Of Button)(frm, "BtnConsultar").Enabled AndAlso Ctl(Of Button)(frm, "BtnExportar").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub BuscarFacturas_SinColumnaDeLaCategoriaAvisaYQuitaLaBarra()
        Dim esc = NuevoEscenario()
        Using db As New PerfilesEntities
            ' The category is pointed at a column that does not exist, which makes the search find
            ' no matching column.
            db.PERFILES_CATS.Find(esc.CatId).Column = "NO_EXISTE"
            db.SaveChanges()
        End Using
        NuevoCargo(NuevoPayId(esc.CatId, esc, "PESOS", 1, 1), esc.Anio & "08", -100, "PAGO " & esc.Rfc)

        Using frm = Abrir(esc)
            Consultar(frm, "AGOSTO", esc.Anio, "AGOSTO", esc.Anio)
            ' The warning is shown from the search's own thread.
            Dim aviso As String = Nothing
            Using reloj As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler reloj.Tick, Sub()
                                           ' Unlike Dialogo, this picks a modal form that belongs
                                           ' to another thread. It is closed through BeginInvoke
                                           ' on that thread, and the aviso check keeps only the
                                           ' first box.
                                           Dim caja = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.InvokeRequired)
                                           If caja Is Nothing OrElse aviso IsNot Nothing Then Return
                                           aviso = caja.Text
                                           caja.BeginInvoke(New Action(AddressOf caja.Close))
                                       End Sub
                reloj.Start()
                Dim boton = Ctl(Of Button)(frm, "BtnBuscarFacturas")
                boton.PerformClick()
                Dim limite = Date.Now.AddMinutes(1)
                ' The loop waits for both the warning and the re-enabled button, so the progress
                ' bar check runs after the search has ended.
                Do Until aviso IsNot Nothing AndAlso boton.Enabled
                    Assert.True(Date.Now < limite, "La búsqueda no terminó")
                    Application.DoEvents()
                    Thread.Sleep(10)
                Loop
            End Using
            Assert.Equal("No se ha encontrado columna coincidente para la búsqueda.", aviso)
            Assert.False(Ctl(Of ToolStripProgressBar)(frm, "PbarCurrentRow").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Exportar_GuardaLasFilasDelGridEnLasColumnasDelReporte()
        Dim esc = NuevoEscenario()
        Dim payId = NuevoPayId(esc.CatId, esc, "PESOS", 1, 1)
        Dim cargo = NuevoCargo(payId, esc.Anio & "05", -123.45D, "EXPORTAR " & esc.Rfc)
        ' A unique temporary path; it is deleted only if every assertion before the delete passes.
        Dim archivo = Path.Combine(Path.GetTempPath(), "tdc" & Guid.NewGuid().ToString("N") & ".xlsx")

        Using frm = Abrir(esc)
            Consultar(frm, "MAYO", esc.Anio, "MAYO", esc.Anio)
            ' Types the file name into the save dialog once it opens, then presses Save.
            Using reloj As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler reloj.Tick,
                    Sub()
                        Dim guardar = Dialogo()
                        If guardar Is Nothing Then Return
                        ' Stopped before filling the dialog, so a later tick cannot act on it
                        ' again while it closes.
                        reloj.Stop()
                        Dim hijos = Controles(guardar).ToList()
                        ' The file name box is taken as the first control whose type is exactly
                        ' ComboBox with DropDown style; the Save button is found by its English
                        ' caption.
                        hijos.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = archivo
                        hijos.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                    End Sub
                reloj.Start()
                ' PerformClick blocks while the save dialog is modal, and the timer fills it in,
                ' so the file exists once this call returns.
                Ctl(Of Button)(frm, "BtnExportar").PerformClick()
            End Using

            Using libro As New XLWorkbook(archivo)
                Dim hoja = libro.Worksheet(1)
                Dim encabezados = hoja.Row(1).CellsUsed().Select(Function(c) c.GetString()).ToList()
                ' The headers must be the report table's column names in the same order.
                Assert.Equal(CType(New ReporteTDC().CrearReporte(), DataTable).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName), encabezados)
                ' One data row per grid row, plus the header row.
                Assert.Equal(Filas(frm).Count, hoja.RowsUsed().Count() - 1)
                ' The first column holds ID_PAGO, so the charge's row is found by its id.
                Dim fila = hoja.RowsUsed().Single(Function(r) r.Cell(1).GetString() = cargo.ToString())
                Assert.Contains(esc.Rfc, fila.Cell(encabezados.IndexOf("TEXTO") + 1).GetString())
                Assert.Equal(-123.45D, Decimal.Parse(fila.Cell(encabezados.IndexOf("IMPORTE") + 1).GetString()))
            End Using
        End Using
        File.Delete(archivo)
    End Sub

    <Fact>
    Public Sub Tolerancias_PorcentajeYPesosMarcanElRangoDeTotales()
        Dim esc = NuevoEscenario()
        ' PORCENTAJE allows 4% below and 5% above the charge; PESOS allows 20 below and 30 above.
        Dim porcentaje = NuevoPayId(esc.CatId, esc, "PORCENTAJE", 4, 5)
        Dim pesos = NuevoPayId(esc.CatId, esc, "PESOS", 20, 30)
        Dim periodo = esc.Anio & "06"
        Dim fecha = New Date(esc.Anio, 6, 5)
        Dim arribaDentro = NuevoCargo(porcentaje, periodo, -1000, esc.Rfc)
        Dim arribaFuera = NuevoCargo(porcentaje, periodo, -2000, esc.Rfc)
        Dim abajoDentro = NuevoCargo(porcentaje, periodo, -3000, esc.Rfc)
        Dim pesosArriba = NuevoCargo(pesos, periodo, -500, esc.Rfc)
        Dim pesosAbajo = NuevoCargo(pesos, periodo, -700, esc.Rfc)
        ' Bounds are inclusive. 1000 + 5% = 1050 matches, but 2000 + 5% = 2100, so 2100.01 does
        ' not. 3000 - 4% = 2880 matches. 500 + 30 = 530 matches, but 700 - 20 = 680, so 679.99
        ' does not.
        Dim f1050 = NuevaFactura(esc.Rfc, 1050, fecha)
        NuevaFactura(esc.Rfc, 2100.01D, fecha)
        Dim f2880 = NuevaFactura(esc.Rfc, 2880, fecha)
        Dim f530 = NuevaFactura(esc.Rfc, 530, fecha)
        NuevaFactura(esc.Rfc, 679.99D, fecha)

        Using frm = Abrir(esc)
            Consultar(frm, "JUNIO", esc.Anio, "JUNIO", esc.Anio)
            Buscar(frm)

            Assert.Equal({f1050, "", f2880, f530, ""}, {arribaDentro, arribaFuera, abajoDentro, pesosArriba, pesosAbajo}.Select(AddressOf FolioGuardado))
            Assert.Equal({"PROCESADO", "NO ENCONTRADO"}, {pesosArriba, pesosAbajo}.Select(Function(c) Estatus(frm, c)))
        End Using
    End Sub

    <Fact>
    Public Sub EleccionDeFactura_GanaLaMasCercanaNoUsadaEnOtroCargoNiAntesEnLaBusqueda()
        Dim esc = NuevoEscenario()
        ' A 50-peso tolerance puts all three invoices within 950 to 1050 of each 1000 charge. The
        ' one already stored on the December charge, which lies outside this search, must never be
        ' chosen.
        Dim payId = NuevoPayId(esc.CatId, esc, "PESOS", 50, 50)
        Dim fecha = New Date(esc.Anio, 7, 1)
        Dim usada = NuevaFactura(esc.Rfc, 1000, fecha)
        NuevoCargo(payId, esc.Anio & "12", -1000, esc.Rfc, usada)
        Dim cercana = NuevaFactura(esc.Rfc, 1003, fecha)
        Dim lejana = NuevaFactura(esc.Rfc, 990, fecha)
        Dim primero = NuevoCargo(payId, esc.Anio & "07", -1000, esc.Rfc)
        Dim segundo = NuevoCargo(payId, esc.Anio & "07", -1000, esc.Rfc)
        Dim tercero = NuevoCargo(payId, esc.Anio & "07", -1000, esc.Rfc)

        Using frm = Abrir(esc)
            Consultar(frm, "JULIO", esc.Anio, "JULIO", esc.Anio)
            Buscar(frm)

            ' The first charge takes 1003 (3 away) over 990 (10 away). The second can only take
            ' 990, because 1003 is already taken in this run, and the third finds nothing.
            Assert.Equal({cercana, lejana, ""}, {primero, segundo, tercero}.Select(AddressOf FolioGuardado))
            Assert.Equal({"PROCESADO", "PROCESADO", "NO ENCONTRADO"}, {primero, segundo, tercero}.Select(Function(c) Estatus(frm, c)))
        End Using
    End Sub

    <Fact>
    Public Sub EstatusYFechas_IngresoRfcInvalidoSinCategoriaIntactoYSoloFacturasDel18AlDia17()
        Dim esc = NuevoEscenario()
        ' Zero tolerance means only an invoice with exactly the charge's amount can match.
        Dim payId = NuevoPayId(esc.CatId, esc, "PESOS", 0, 0)
        Dim periodo = esc.Anio & "03"
        ' A positive amount is marked INGRESO and gets no folio, even though an invoice of 500
        ' exists.
        Dim ingreso = NuevoCargo(payId, periodo, 500, esc.Rfc)
        ' The text carries no RFC, so this charge becomes RFC INVALIDO instead of being matched to
        ' the 500 invoice.
        Dim sinRfc = NuevoCargo(payId, periodo, -500, "PAGO SIN DATOS FISCALES")
        Dim antes = NuevoCargo(payId, periodo, -100, esc.Rfc)
        Dim desde = NuevoCargo(payId, periodo, -200, esc.Rfc)
        Dim hasta = NuevoCargo(payId, periodo, -300, esc.Rfc)
        Dim despues = NuevoCargo(payId, periodo, -400, esc.Rfc)
        ' A charge with no PayId belongs to no category: its status stays empty.
        Dim sinCategoria = NuevoCargo(Nothing, periodo, -200, esc.Rfc)
        NuevaFactura(esc.Rfc, 500, New Date(esc.Anio, 3, 5))
        ' The window for MARZO runs from 18 February to the end of 17 April. 17 February at 23:59
        ' is just before it and 18 April is just after it, so the 100 and 400 charges find
        ' nothing.
        NuevaFactura(esc.Rfc, 100, New Date(esc.Anio, 2, 17, 23, 59, 0))
        Dim f200 = NuevaFactura(esc.Rfc, 200, New Date(esc.Anio, 2, 18))
        Dim f300 = NuevaFactura(esc.Rfc, 300, New Date(esc.Anio, 4, 17, 23, 0, 0))
        NuevaFactura(esc.Rfc, 400, New Date(esc.Anio, 4, 18))

        Using frm = Abrir(esc)
            Consultar(frm, "MARZO", esc.Anio, "MARZO", esc.Anio)
            Buscar(frm)

            Assert.Equal({"INGRESO", "RFC INVALIDO", "NO ENCONTRADO", "PROCESADO", "PROCESADO", "NO ENCONTRADO", ""},
                         {ingreso, sinRfc, antes, desde, hasta, despues, sinCategoria}.Select(Function(c) Estatus(frm, c)))
            Assert.Equal({"", "", "", f200, f300, ""}, {ingreso, sinRfc, antes, desde, hasta, despues}.Select(AddressOf FolioGuardado))
        End Using
    End Sub

End Class
