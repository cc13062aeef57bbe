Imports System.Reflection
Imports System.Threading

''' <summary>
''' The payments screen against the SQL Server stand-in: each test shows the form owned by a Menupr
''' with a signed-in user of group 1, and writes payments of a day, RFCs and asientos of its own.
''' </summary>
Public Class TransferenciaPagosFormTests
    Implements IDisposable

    ''' <summary>
    ''' Shared by every test instance; Anio is drawn once per run, between 2100 and 2799, since
    ''' Next(700) gives 0 to 699.
    ''' </summary>
    Shared ReadOnly Azar As New Random()
    Shared ReadOnly Anio As Integer = 2100 + Azar.Next(700)
    ReadOnly menu As Menupr
    ReadOnly forma As TransferenciaPagosForm
    Shared dias As Integer
    ''' <summary>
    ''' Each instance takes the next value of the shared counter, so the first test made gets 2
    ''' January of Anio, the second 3 January, and so on; Consultar asks for that one day, so a test
    ''' sees only the payments it wrote with Pago's default date.
    ''' </summary>
    ReadOnly dia As Date = New Date(Anio, 1, 1).AddDays(Interlocked.Increment(dias))

    ''' <summary>
    ''' Texts of message boxes closed by vigia; Dispose asserts the list is empty, so any message
    ''' box shown during a test fails it.
    ''' </summary>
    ReadOnly mensajes As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks on this thread only while messages are pumped, as Esperar and
    ''' DoEvents do.
    ''' </summary>
    ReadOnly vigia As New System.Windows.Forms.Timer With {.Interval = 200}

    Sub New()
        ' Must run before the form is made, so its awaits continue on the thread this test pumps.
        FormulariosEnEsteHilo()
        ' An error shown in a message box would wait for a click: it is noted and closed instead.
        AddHandler vigia.Tick, Sub()
                                   ' ToList copies the matches first, since closing a form changes
                                   ' OpenForms while it would be enumerated.
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name.Contains("MessageBox")).ToList()
                                       ' If the private msgbox_text field is absent the text is
                                       ' empty, but the box is still counted.
                                       mensajes.Add(Convert.ToString(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)))
                                       ' BeginInvoke closes the box after the tick handler returns
                                       ' rather than inside it.
                                       f.BeginInvoke(New Action(AddressOf f.Close))
                                   Next
                               End Sub
        vigia.Start()
        ' User 7 matches the IdUsuario that Pago stores.
        Dim usuario As New PERFILES_USUARIOS With {.IdUsuario = 7, .Usuario = "pruebas"}
        usuario.PERFILES_GRUPOS.Add(New PERFILES_GRUPOS With {.IdGrupo = 1})
        menu = MenuConUsuario(usuario)
        forma = New TransferenciaPagosForm()
        ' Shown owned by the Menupr carrying the signed-in user; FacturasDeReposicion also relies
        ' on this Owner to pick out its own window.
        forma.Show(menu)
        ' Lets Load and the first paint run before the test body starts.
        Application.DoEvents()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' The timer stops first so nothing is added to mensajes while the form closes; the
        ' assertion comes last so cleanup has already run if it fails.
        vigia.Stop()
        forma.Close()
        menu.Dispose()
        Assert.Empty(mensajes)
    End Sub

#Region "Ayudas"
    ''' <summary>
    ''' Calls a private instance method of the form; a wrong name makes GetMethod return Nothing and
    ''' the call throw, and an exception from the method arrives wrapped in
    ''' TargetInvocationException.
    ''' </summary>
    Function Llamar(nombre As String, ParamArray args As Object()) As Object
        Return GetType(TransferenciaPagosForm).GetMethod(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(forma, args)
    End Function

    ''' <summary>
    ''' Reads or writes a private instance field of the form by name.
    ''' </summary>
    Property Campo(nombre As String) As Object
        Get
            Return GetType(TransferenciaPagosForm).GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(forma)
        End Get
        Set(value As Object)
            GetType(TransferenciaPagosForm).GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(forma, value)
        End Set
    End Property

    ' Pumps the form's messages until the task ends, as Invoke and the awaits need.
    Shared Sub Esperar(t As Task)
        ' DoEvents lets queued Invoke calls and await continuations run on this thread; without it
        ' a continuation posted to the form would not run. After 60 seconds the assert fails, and
        ' GetResult rethrows the task's own exception.
        Dim limite = Date.Now.AddSeconds(60)
        Do Until t.IsCompleted OrElse Date.Now > limite
            Application.DoEvents()
            Thread.Sleep(5)
        Loop
        Assert.True(t.IsCompleted, "sin terminar (¿un mensaje de error abierto?)")
        t.GetAwaiter().GetResult()
    End Sub

    Sub Consultar()
        ' Queries the test's single day, from dia to dia.
        Esperar(CType(Llamar("ConsultarPagos", dia, dia), Task))
    End Sub

    Function Fila(asiento As Integer) As DataRow
        ' Finds the grid row by the asiento's text; First throws when no row has it, which fails
        ' the test.
        Return Enumerable.Range(0, forma.GridView1.RowCount).Select(Function(i) forma.GridView1.GetDataRow(i)).First(Function(r) Convert.ToString(r("asiento")) = CStr(asiento))
    End Function

    Shared Function Asiento() As Integer
        ' Random numbers from 10,000,000 up to 1,999,999,999 keep each test's asientos apart from
        ' the rows of other tests.
        Return Azar.Next(10000000, 2000000000)
    End Function

    Shared Function Rfc() As String
        ' Thirteen characters: 'T', three random capitals from A (65) to Z, then a fixed tail, so
        ' each test searches its own RFC.
        Return "T" & String.Concat(Enumerable.Range(0, 3).Select(Function(i) ChrW(65 + Azar.Next(26)))) & "850101AB1"
    End Function

    Shared Function PayId(prefijo As String, Optional responsable As String = "Cuentas por pagar", Optional metodo As String = "Herramienta") As String
        ' The prefix, such as 'GE' or 'OC', followed by six random digits.
        Dim codigo = prefijo & Azar.Next(100000, 999999)
        Using ctx As New PerfilesEntities
            ' Each PayId gets a new CAT3 category for profile 1 and a new department named after
            ' responsable; the grid later shows these as recuperacion, responsable and
            ' metodo_recuperacion.
            ctx.PERFILES_PAYIDS.Add(New PERFILES_PAYIDS With {.PayIdCode = codigo, .Recuperacion = "Si", .MetodoRecuperacion = metodo, .TipoTolerancia = "PORCENTAJE",
                .PERFILES_CATS = New PERFILES_CATS With {.Codigo = "CAT3", .IdPerfil = 1}, .PERFILES_DEPARTAMENTOS = New PERFILES_DEPARTAMENTOS With {.NombreDepartamento = responsable}})
            ctx.SaveChanges()
        End Using
        Return codigo
    End Function

    Function Pago(asiento As Integer?, importe As Decimal?, cat3 As String, concepto As String, Optional fecha As Date? = Nothing, Optional folio As String = Nothing) As Integer
        Using ctx As New TPRep
            ' Defaults to the test's day, status NO PROCESADO and user 7; the id_trans filled in
            ' by SaveChanges is returned for Registro.
            Dim p As New TRANSFERENCIAPAGOS With {.asiento = asiento, .fecha = If(fecha, dia), .importe = importe, .cat3 = cat3, .concepto = concepto, .unk1 = "7",
                .status = "NO PROCESADO", .FOLIOFISCAL = folio, .IdUsuario = 7}
            ctx.TRANSFERENCIAPAGOS.Add(p)
            ctx.SaveChanges()
            Return p.id_trans
        End Using
    End Function

    Shared Function Factura(rfc As String, fecha As Date, total As Decimal, Optional vigencia As String = "VIGENTE") As String
        ' A fresh uppercase GUID as folio fiscal; the invoice is VIGENTE unless another vigencia
        ' is given.
        Dim folio = Guid.NewGuid().ToString().ToUpper()
        Using ctx As New EncFacturasEntities
            ctx.enc_facturas.Add(New enc_facturas With {.em_rfc = rfc, .fecha_factura = fecha, .total = total, .vigencia = vigencia, .folio_fiscal = folio,
                .metodopago = "PUE", .forma_pago = "03", .moneda = "MXN", .tipo_cambio = "1"})
            ctx.SaveChanges()
        End Using
        Return folio
    End Function

    Shared Function Gasto(asiento As Integer?, Optional forma As String = "03", Optional relacionado As String = Nothing) As String
        ' Stored in lowercase but returned in uppercase, the form the payment rows are expected to
        ' show.
        Dim folio = Guid.NewGuid().ToString()
        Using ctx As New GastosRep
            ctx.gastos.Add(New gastos With {.asiento = asiento, .asientorelacionado = relacionado, .folio_fiscal = folio, .usuario = "ana", .metodo_pago = "PUE", .forma_de_pago = forma, .lineacontable = "9", .etatus = "VIGENTE"})
            ctx.SaveChanges()
        End Using
        Return folio.ToUpper()
    End Function

    Shared Function Registro(idTrans As Integer) As TRANSFERENCIAPAGOS
        Using ctx As New TPRep
            ' A new context reads the stored row, so the checks see the database rather than the
            ' grid.
            Return ctx.TRANSFERENCIAPAGOS.Find(idTrans)
        End Using
    End Function
#End Region

    <Fact>
    Sub LoadOfreceLosPayIdsDeCat3YConsultarMuestraSusPagosConSuPerfil()
        ' Only ge has the responsable 'Administración GAD'; otro keeps the default.
        Dim ge = PayId("GE", "Administración GAD")
        Dim otro = PayId("GE")
        Dim a1 = Asiento()
        Pago(a1, -10D, ge, "PAGO")
        Pago(Asiento(), -20D, otro, "PAGO")
        ' Load runs by reflection, filling the PayId list the test picks from.
        Llamar("TransferenciaPagosForm_Load", forma, EventArgs.Empty)

        ' Checking only ge makes Consultar return one of the day's two payments.
        Dim item = forma.CheckedComboBoxEdit1.Properties.Items.First(Function(i) CStr(i.Value) = ge)
        item.CheckState = CheckState.Checked
        Consultar()

        Assert.Equal(1, forma.GridView1.RowCount)
        Dim r = Fila(a1)
        ' The row carries the PayId's recovery flag, department name and recovery method.
        Assert.Equal({"Si", "Administración GAD", "Herramienta"}, {r("recuperacion"), r("responsable"), r("metodo_recuperacion")})
    End Sub

    <Fact>
    Sub ProcesarAgregaElArchivoYGuardaLoQueRecuperaPorRfcYPorGastos()
        Dim ge = PayId("GE")
        Dim rfcA = Rfc()
        ' An invoice for rfcA two days after the payment, with total 1160 matching the payment of
        ' -1160.
        Dim folioA = Factura(rfcA, dia.AddDays(2), 1160D)
        Dim a1 = Asiento(), a2 = Asiento()
        Dim folioG = Gasto(a2, "04")
        Dim ruta = Path.Combine(Path.GetTempPath(), "pagos" & a1 & ".xlsx")
        Using libro As New ClosedXML.Excel.XLWorkbook
            Dim hoja = libro.AddWorksheet("Pagos")
            ' The header row copies the daily payments layout; counted from 1, column 11 is CAT3,
            ' 21 ASIENTO, 22 UNK1, 23 Fchaasto, 28 TEXTO and 29 IMPORTE.
            Dim campos = New ReporteDePagosDiarios().CrearReporte().Columns.Cast(Of DataColumn).ToList()
            For c = 0 To campos.Count - 1
                hoja.Cell(1, c + 1).Value = campos(c).ColumnName
            Next
            For Each f In {New Object() {a1, "PAGO PROVEEDOR " & rfcA, -1160}, New Object() {a2, "PAGO GASTOS", -500}}
                ' Each row goes below the last used one, starting under the header.
                Dim n = hoja.LastRowUsed().RowNumber() + 1
                hoja.Cell(n, 11).Value = ge
                hoja.Cell(n, 21).Value = f(0)
                hoja.Cell(n, 22).Value = "7"
                hoja.Cell(n, 23).Value = dia
                hoja.Cell(n, 28).Value = f(1)
                hoja.Cell(n, 29).Value = f(2)
            Next
            libro.SaveAs(ruta)
        End Using
        ' The file path and case go into the form's fields before processing starts, since
        ' ProcesarAsientosContablesCorpo takes no arguments.
        Campo("sArchivos") = ruta
        Campo("caso") = 1

        ' Run on a pool thread while Esperar pumps this one, so the processing's calls back into
        ' the form can complete.
        Esperar(Task.Run(Sub() Llamar("ProcesarAsientosContablesCorpo")))

        Assert.Equal("2 de 2", forma.Label12.Text)
        Dim r1 = Registro(CInt(Fila(a1)("id_trans"))), r2 = Registro(CInt(Fila(a2)("id_trans")))
        ' a1 is matched by the RFC in its text to the invoice; code 03 is stored as its text name
        ' and the recovery as HERRAMIENTA.
        Assert.Equal({folioA, "ENCONTRADO2", "PROCESADO", "Transferencia electrónica de fondos", "HERRAMIENTA"}, {r1.FOLIOFISCAL, r1.STATUSXML, r1.status, r1.forma_de_pago, r1.recuperacion_final})
        ' a2 is matched by asiento to the expense: code 04 becomes 'Tarjeta de crédito', recovery
        ' is MANUAL and recuperado_por takes the expense's user.
        Assert.Equal({folioG, "PROCESADO", "Tarjeta de crédito", "MANUAL", "ana"}, {r2.FOLIOFISCAL, r2.status, r2.forma_de_pago, r2.recuperacion_final, r2.recuperado_por})
        Using ctx As New GastosRep
            ' The expense's lineacontable changes from 9 to 7, the UNK1 value in the file's row.
            Assert.Equal("7", ctx.gastos.First(Function(g) g.asiento = a2).lineacontable)
        End Using
    End Sub

    <Fact>
    Sub AceptarLasToleranciasLasDejaParaElSiguienteProcesar()
        ' The tolerance dialog is filled in from a timer tick while it is open; the menu click
        ' returns once Aceptar closes it.
        Dim reloj As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler reloj.Tick, Sub()
                                   Dim dialogo = Application.OpenForms.OfType(Of ToleranciasBusquedaForm).FirstOrDefault()
                                   If dialogo Is Nothing Then Return
                                   reloj.Stop()
                                   ' 15 days is the GE value the dialog opens with.
                                   Assert.Equal(15D, dialogo.NudGEDias.Value)
                                   dialogo.NudGEDias.Value = 3
                                   dialogo.NudOCDias.Value = 4
                                   dialogo.NudOCPorcentaje.Value = 2.5D
                                   dialogo.BtnAceptar.PerformClick()
                               End Sub
        reloj.Start()
        forma.MenuOptionEstablecerTolerancias.PerformClick()

        ' Aceptar leaves the three values in the form's fields for the next processing.
        Assert.Equal({3, 4, 2.5D}, {Campo("ToleranciaGEDiasBusqueda"), Campo("ToleranciaOCDiasBusqueda"), Campo("ToleranciaOCPorcentajeImporteBusqueda")})
    End Sub

    <Fact>
    Sub ExportarGuardaPagosCanceladosYGraficaConSusTresGraficas()
        Dim a1 = Asiento()
        Pago(a1, -10D, PayId("GE", "Administración GAD"), "PAGO")
        Using ctx As New TransferenciaPagosCanceladosModel
            ' A cancellation on the same asiento and day, for the CANCELADOS sheet.
            ctx.TRANSFERENCIAPAGOS_CANCELADOS.Add(New TRANSFERENCIAPAGOS_CANCELADOS With {.asiento = a1, .fecha = dia, .concepto = "CANCELADO", .cantidad_de_facturas = 0})
            ctx.SaveChanges()
        End Using
        ' The date pickers are set to the test's day as well as the query.
        forma.date1.DateTime = dia
        forma.date2.DateTime = dia
        Consultar()
        Dim ruta = Path.Combine(Path.GetTempPath(), "export" & a1 & ".xlsx")

        Llamar("ExportarAExcel", ruta)

        Using libro As New ClosedXML.Excel.XLWorkbook(ruta)
            Assert.Equal({"PAGOS", "CANCELADOS", "GRAFICA"}, libro.Worksheets.Select(Function(w) w.Name))
            Assert.Contains(CStr(a1), libro.Worksheet("PAGOS").CellsUsed().Select(Function(c) c.GetString()))
            ' A header row plus this test's single cancellation.
            Assert.Equal(2, libro.Worksheet("CANCELADOS").RowsUsed().Count())
            Assert.Equal(1, libro.Worksheet("GRAFICA").Cell("D4").GetValue(Of Integer)())
        End Using
        Using paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(ruta))
            ' The three charts on GRAFICA are counted as drawings through EPPlus.
            Assert.Equal(3, paquete.Workbook.Worksheets("GRAFICA").Drawings.Count)
        End Using
    End Sub

    <Fact>
    Sub MenuDeFilaRegistraLaCancelacionYRelacionaFacturasDelAsiento()
        Dim a1 = Asiento(), a2 = Asiento()
        ' Two payments share a1 and add up to 25, the invoice's total; p3 is on another asiento.
        Dim p1 = Pago(a1, -10D, "X", "PAGO")
        Dim p2 = Pago(a1, -15D, "X", "PAGO 2")
        Dim p3 = Pago(a2, -20D, "X", "OTRO")
        Dim folio = Factura(Rfc(), dia, 25D)
        Consultar()
        forma.GridView1.FocusedRowHandle = 0
        Dim hilos As New List(Of Integer)
        ' Notes the thread of each column change in the bound table, checked at the end.
        AddHandler CType(forma.DataGridView1.DataSource, DataTable).ColumnChanged, Sub() hilos.Add(Thread.CurrentThread.ManagedThreadId)

        forma.TsmCancelaciones.PerformClick()
        Using ctx As New TransferenciaPagosCanceladosModel
            ' Single shows one cancellation for a1, with the focused row's concept, though two
            ' payments share that asiento.
            Assert.Equal("PAGO", ctx.TRANSFERENCIAPAGOS_CANCELADOS.Single(Function(x) x.asiento = a1).concepto)
        End Using

        ' The folio is passed in lowercase; the row shows it uppercase after a '*', so the lookup
        ' ignores case.
        Esperar(CType(Llamar("RelacionarFacturas", folio.ToLower()), Task))
        ' Here forma_de_pago is shown in capitals, unlike the results of the RFC and expense
        ' searches.
        Assert.Equal({"PROCESADO", "*" & folio, "TRANSFERENCIA ELECTRÓNICA DE FONDOS", "PUE"}, {Fila(a1)("status"), Fila(a1)("UUID_Factura"), Fila(a1)("forma_de_pago"), Fila(a1)("metodo_pago")})
        Assert.Equal(3, forma.GridView1.RowCount)
        Assert.Equal("NO PROCESADO", Fila(a2)("status"))
        ' The bound rows change on the form's own thread.
        Assert.NotEmpty(hilos)
        Assert.All(hilos, Sub(h) Assert.Equal(Thread.CurrentThread.ManagedThreadId, h))
        ' Stored, so a new Consultar shows them the same.
        Assert.All({p1, p2}.Select(AddressOf Registro), Sub(r) Assert.Equal({"PROCESADO", "*" & folio, "HERRAMIENTA"}, {r.status, r.FOLIOFISCAL, r.recuperacion_final}))
        Assert.Equal({"NO PROCESADO", Nothing}, {Registro(p3).status, Registro(p3).FOLIOFISCAL})
    End Sub

    <Fact>
    Sub FacturasDeReposicionBuscaLasDeFondoFijoDelAsiento()
        Dim a1 = Asiento()
        Pago(a1, -10D, "X", "PAGO")
        Consultar()
        forma.GridView1.FocusedRowHandle = 0

        ' The reposition line is written straight through SQL on the 'conexionn' connection, for
        ' asiento a1 and user 7.
        Using cn As New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("conexionn").ConnectionString),
              cmd As New SqlClient.SqlCommand("INSERT INTO REPORTES_REPOSICIONES (ASIENTO, LINEA_CONTABLE, TEXTO, IMPORTE, IdUsuario) VALUES (@a, 1, 'REPOSICION', -10, 7)", cn)
            cmd.Parameters.AddWithValue("@a", a1)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using

        forma.TsmFacturasDeReposicion.PerformClick()

        ' Opened with the same Menupr as its Owner (other tests' screens may still be open).
        Dim sat = Application.OpenForms.OfType(Of db_facturas_SAT).Single(Function(f) f.Owner Is menu)
        Try
            ' The SAT window opens with its fixed-fund search checked.
            Assert.True(sat.chBusqFactFondoFijo.Checked)
            Dim limite = Date.Now.AddSeconds(30)
            ' Rows arrive after the window opens, so messages are pumped for up to 30 seconds
            ' until the grid fills.
            Do While sat.DataGridView1.RowCount = 0 AndAlso Date.Now < limite
                Application.DoEvents()
            Loop
            Assert.Equal(CStr(a1), Convert.ToString(sat.DataGridView1.Rows(0).Cells("ASIENTO").Value))
        Finally
            ' Closed in Finally so a failed check does not leave the window open for later tests.
            sat.Close()
        End Try
    End Sub

    <Fact>
    Sub PorRfcGeExigeElTotalExactoEnLaVentanaDeDiasYOcAceptaLaBanda()
        Dim ge = PayId("GE"), oc = PayId("OC")
        Dim rfcA = Rfc(), rfcB = Rfc(), rfcC = Rfc()
        Dim a1 = Asiento(), a2 = Asiento(), a3 = Asiento()
        Pago(a1, -1000D, ge, "PAGO " & rfcA)
        Pago(a2, -1000D, oc, "PAGO " & rfcB)
        Pago(a3, -1000D, oc, "PAGO " & rfcC)
        ' For rfcA only esperada qualifies: 16 days after is past the 15-day window, 1000.5 is not
        ' the exact total, and the one a day after is CANCELADA.
        Factura(rfcA, dia.AddDays(16), 1000D)
        Factura(rfcA, dia.AddDays(-3), 1000.5D)
        Factura(rfcA, dia.AddDays(1), 1000D, "CANCELADA")
        Dim esperada = Factura(rfcA, dia.AddDays(15), 1000D)
        ' rfcB's 1100 is 10% over the 1000 paid and 15 days before, inside the OC band; rfcC's
        ' 1100.01 on the same day is past it.
        Dim banda = Factura(rfcB, dia.AddDays(-15), 1100D)
        Factura(rfcC, dia, 1100.01D)
        Consultar()

        Llamar("RecuperaManualMetodoRFC")

        Assert.Equal({esperada, "ENCONTRADO2", "PUE", "Transferencia electrónica de fondos", rfcA}, {Fila(a1)("UUID_Factura"), Fila(a1)("status_xml"), Fila(a1)("metodo_pago"), Fila(a1)("forma_de_pago"), Fila(a1)("rfc")})
        ' The OC match keeps the invoice's code 03 as forma_de_pago, while the GE match gives the
        ' text name.
        Assert.Equal({banda, "03"}, {Fila(a2)("UUID_Factura"), Fila(a2)("forma_de_pago")})
        Assert.Equal("", Convert.ToString(Fila(a3)("UUID_Factura")))
    End Sub

    <Fact>
    Sub PorRfcSaltaFacturasYaGuardadasOTomadasYDejaCancelacionesYAbonos()
        Dim ge = PayId("GE")
        Dim rfcA = Rfc(), rfcB = Rfc(), rfcC = Rfc(), rfcD = Rfc()
        Dim a = Enumerable.Range(0, 5).Select(Function(i) Asiento()).ToArray()
        ' guardada is already in the FOLIOFISCAL of a payment 100 days earlier, so a(0) gets libre
        ' instead.
        Dim guardada = Factura(rfcA, dia, 700D)
        Dim libre = Factura(rfcA, dia.AddDays(1), 700D)
        Pago(Asiento(), -700D, "X", "OTRO DIA", dia.AddDays(-100), guardada)
        ' A payment with no amount is searched as 0 and the pass goes on.
        Dim sinImporte = Asiento()
        Pago(sinImporte, Nothing, ge, "PAGO " & rfcA)
        Pago(a(0), -700D, ge, "PAGO " & rfcA)
        ' Two payments of 300 for rfcB but one invoice: a(1) takes it and a(2) is left without.
        Pago(a(1), -300D, ge, "PAGO " & rfcB)
        Pago(a(2), -300D, ge, "PAGO " & rfcB)
        ' a(3) has a RECLASIFICA concept and a(4) a positive amount of 50; each RFC has a matching
        ' invoice, yet neither payment gets one.
        Pago(a(3), -50D, ge, "RECLASIFICA 123 " & rfcC)
        Pago(a(4), 50D, ge, "ABONO " & rfcD)
        Dim unica = Factura(rfcB, dia, 300D)
        Factura(rfcC, dia, 50D)
        Factura(rfcD, dia, 50D)
        Consultar()

        Llamar("RecuperaManualMetodoRFC")

        ' Order: a(0) to a(4), then the payment with no amount.
        Assert.Equal({libre, unica, "", "", "", ""}, a.Concat({sinImporte}).Select(Function(x) Convert.ToString(Fila(x)("UUID_Factura"))))
    End Sub

    <Fact>
    Sub PorGastosUnCandidatoSeTomaYDeVariosElPrimeroLibre()
        Dim a1 = Asiento(), a2 = Asiento(), a3 = Asiento()
        Pago(a1, -10D, "X", "PAGO")
        Pago(a2, -20D, "X", "PAGO")
        Pago(a3, -30D, "X", "RECHAZO 55")
        Dim uno = Gasto(a1)
        ' tomado is stored on a payment 100 days earlier, so of a2's two expenses only libre can
        ' be taken.
        Dim tomado = Gasto(a2)
        Pago(Asiento(), -1D, "X", "OTRO DIA", dia.AddDays(-100), tomado)
        Dim libre = Gasto(a2, "99")
        Gasto(a3)
        ' An expense with no asiento of its own, found through its related entry, and a payment with no asiento.
        Dim a4 = Asiento()
        Pago(a4, -40D, "X", "PAGO")
        Dim porRelacion = Gasto(Nothing, relacionado:=CStr(a4))
        ' A payment with no asiento in the same day's grid.
        Pago(Nothing, -50D, "X", "PAGO")
        Consultar()

        ' Called with an empty list of rows.
        Llamar("RecuperaFacturasDeGastosPorAsiento", New List(Of DataRow))

        ' One candidate: taken, code 03 shown as its text name, recovery MANUAL, count 1.
        Assert.Equal({uno, "Transferencia electrónica de fondos", "PUE", "MANUAL", "1"}, {Fila(a1)("UUID_Factura"), Fila(a1)("forma_de_pago"), Fila(a1)("metodo_pago"), Fila(a1)("recuperacion_final"), CStr(Fila(a1)("cantidad_de_facturas"))})
        ' Two candidates: the count is 2 and code 99 becomes 'Por definir'.
        Assert.Equal({libre, "Por definir", "2"}, {Fila(a2)("UUID_Factura"), Fila(a2)("forma_de_pago"), CStr(Fila(a2)("cantidad_de_facturas"))})
        ' A RECHAZO payment gets no expense though one exists on its asiento.
        Assert.Equal("", Convert.ToString(Fila(a3)("UUID_Factura")))
        ' Found through the expense's related asiento.
        Assert.Equal(porRelacion, Fila(a4)("UUID_Factura"))
    End Sub

    <Fact>
    Sub GraficaCuentaPorResponsableMetodoYEstatus()
        Dim t As New DataTable()
        For Each c In {"metodo_recuperacion", "responsable", "recuperacion", "status_xml"}
            t.Columns.Add(c)
        Next
        t.Rows.Add("Herramienta", "Administración GAD", "Si", "ENCONTRADO2")
        ' Row 2 repeats row 1's method, department and flag in other letter case, with an empty
        ' status_xml.
        t.Rows.Add("HERRAMIENTA", "administración gad", "SI", "")
        t.Rows.Add("Manual", "Administración M&E", "No", "PENDIENTE")
        t.Rows.Add("Manual", "Administración M&E", "Si", "ENCONTRADO2")
        t.Rows.Add("Manual", "No aplica", "No", "ENCONTRADO2")
        forma.DataGridView1.DataSource = t
        ' A fresh workbook in cxml_workbook, the field AddSheetToWorkbook writes GRAFICA into.
        Campo("cxml_workbook") = New ClosedXML.Excel.XLWorkbook()
        ' An empty cancellations table with a single column.
        Dim cancelados As New DataTable("C")
        cancelados.Columns.Add("id")

        Llamar("AddSheetToWorkbook", forma.GridView1, cancelados)

        Dim g = CType(Campo("cxml_workbook"), ClosedXML.Excel.XLWorkbook).Worksheet("GRAFICA")
        Dim celdas = {"C4", "D4", "E4", "G6", "H6", "F7", "I11", "K6", "B39", "B40", "E40", "E41"}
        ' Each cell holds a count over the five rows, read back as an integer.
        Assert.Equal({1, 1, 2, 1, 1, 1, 1, 1, 2, 2, 1, 3}, celdas.Select(Function(c) g.Cell(c).GetValue(Of Integer)()))
    End Sub

End Class
