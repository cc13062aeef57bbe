Imports System.Data
Imports System.Data.OleDb
Imports DgvFilterPopup
Imports System.Data.Entity
Imports MoreLinq

Partial Public Class BusquedaFacturasTDC
    Inherits Form

    ''' <summary>
    ''' Runs in two phases. When TablaTDC is Nothing, it builds the table, loads the charges of the
    ''' chosen month range, fills recovery data from the selected category and binds the grid;
    ''' Consultar stops after that. Then it groups rows by period and category value, picks a pay ID
    ''' profile, and for each non-positive amount looks for an invoice from the same RFC within the
    ''' profile's tolerance, storing the chosen folio. It runs on the UI thread or on a worker
    ''' thread, so every control access branches on InvokeRequired.
    ''' </summary>
    Private Sub ProcesarFacturas(Optional soloConsultar As Boolean = False)
        ' Both branches disable the same three buttons. From a worker thread the change is
        ' marshalled to the UI thread.
        If InvokeRequired Then
            Invoke(New Action(AddressOf DeshabilitarControles))
        Else
            BtnBuscarFacturas.Enabled = False

            BtnConsultar.Enabled = False
            BtnExportar.Enabled = False
        End If

        Dim datos = New List(Of String)
        ' The table is rebuilt only when Nothing, which BtnConsultar guarantees. Buscar reuses an
        ' existing table, so statuses and folios from an earlier pass stay in its rows.
        If TablaTDC Is Nothing Then
            TablaTDC = New DataTable
            TablaTDC.Columns.Clear()
            ' Column names match the REPORTES_TDC properties, except the last three recovery
            ' columns, which this method fills itself. Phase two indexes rows by a column name
            ' taken from the category's Codigo.
            TablaTDC.Columns.Add("ID_PAGO", GetType(Long))
            TablaTDC.Columns.Add("NUM_PROV", GetType(String))
            TablaTDC.Columns.Add("NOM_PROV", GetType(String))
            TablaTDC.Columns.Add("NUM_CLIENTE", GetType(String))
            TablaTDC.Columns.Add("NOM_CLIENTE", GetType(String))
            TablaTDC.Columns.Add("NUM_FACTURA", GetType(String))
            TablaTDC.Columns.Add("CAT1", GetType(String))
            TablaTDC.Columns.Add("CAT2", GetType(String))
            TablaTDC.Columns.Add("CAT3", GetType(String))
            TablaTDC.Columns.Add("CAT4", GetType(String))
            TablaTDC.Columns.Add("CAT5", GetType(String))
            TablaTDC.Columns.Add("CAT6", GetType(String))
            TablaTDC.Columns.Add("CAT7", GetType(String))
            TablaTDC.Columns.Add("TA", GetType(String))
            TablaTDC.Columns.Add("ASIENTO", GetType(Long))
            TablaTDC.Columns.Add("LC", GetType(Short))
            TablaTDC.Columns.Add("FECHA_ASIENTO", GetType(DateTime))
            TablaTDC.Columns.Add("PERIODO", GetType(String))
            TablaTDC.Columns.Add("CUENTA", GetType(String))
            TablaTDC.Columns.Add("CI", GetType(Short))
            TablaTDC.Columns.Add("TEXTO", GetType(String))
            TablaTDC.Columns.Add("IMPORTE", GetType(Decimal))
            TablaTDC.Columns.Add("USUARIO", GetType(String))
            TablaTDC.Columns.Add("STATUS", GetType(String))
            TablaTDC.Columns.Add("FOLIO_FISCAL", GetType(String))
            TablaTDC.Columns.Add("PERIODO_INICIAL", GetType(DateTime))
            TablaTDC.Columns.Add("PERIODO_FINAL", GetType(DateTime))
            TablaTDC.Columns.Add("RECUPERACION", GetType(String))
            TablaTDC.Columns.Add("RESPONSABLE", GetType(String))
            TablaTDC.Columns.Add("METODO_RECUPERACION", GetType(String))
            TablaTDC.AcceptChanges()

            ' The charge and profile contexts stay open for the whole load, because the deferred
            ' query and the per-row profile lookups run inside the loop.
            Using rdb = New ReportesTDCEntities()
                Using rdb3 = New PerfilesEntities()
                    Dim periodoInicial As String = String.Empty
                    Dim periodoFinal As String = String.Empty

                    ' Combo reads are marshalled with Invoke when running on a worker thread. On
                    ' the UI thread, Convert.ToString turns a missing selection into an empty
                    ' string.
                    If InvokeRequired Then
                        Invoke(Sub()
                                   periodoInicial = CmbPeriodoInicial.SelectedItem
                               End Sub)
                    Else
                        periodoInicial = Convert.ToString(CmbPeriodoInicial.SelectedItem)
                    End If

                    If InvokeRequired Then
                        Invoke(Sub()
                                   periodoFinal = CmbPeriodoFinal.SelectedItem
                               End Sub)
                    Else
                        periodoFinal = Convert.ToString(CmbPeriodoFinal.SelectedItem)
                    End If

                    ' The month numbers go straight into the DateTime constructor below, which
                    ' throws for values outside 1 to 12.
                    Dim mesInicialNumber As Integer = ObtenerNumeroMes(periodoInicial)
                    Dim mesFinalNumber As Integer = ObtenerNumeroMes(periodoFinal)

                    Dim anioInicial = TxtAnyoInicial.Value
                    Dim anioFinal = TxtAnyoFinal.Value

                    ' Both bounds sit on day 1 of their month. They are used only to enumerate the
                    ' months from one to the other.
                    Dim fechaInicial = New DateTime(anioInicial, mesInicialNumber, 1, 0, 0, 0)
                    Dim fechaFinal = New DateTime(anioFinal, mesFinalNumber, 1, 23, 59, 59)

                    Dim meses = New List(Of String)

                    Dim monthsBetweenDatesIterator = DateUtils.MonthsBetween(fechaInicial, fechaFinal)

                    ' Item2 is written first and Item1 is padded to two digits, forming a
                    ' year-then-month PERIODO key. For example, year Y with Item1 = 7 gives Y
                    ' followed by "07".
                    For Each mesAnio As Tuple(Of Integer, Integer) In monthsBetweenDatesIterator
                        Dim periodo As String = Convert.ToString(mesAnio.Item2) & Convert.ToString(mesAnio.Item1).PadLeft(2, "0"c)

                        meses.Add(periodo)
                    Next

                    ' Contains over the list becomes an IN condition on PERIODO. The query is
                    ' deferred and runs when the loop below enumerates it, while rdb is still
                    ' open.
                    Dim result = From lineas In rdb.REPORTES_TDC Where meses.Contains(lineas.PERIODO)
                                 Order By lineas.ID_PAGO

                    For Each cargo In result
                        Dim row As DataRow = TablaTDC.NewRow
                        row("ID_PAGO") = cargo.ID_PAGO
                        ' Nullable entity fields are coalesced to DBNull.Value, which is how a
                        ' DataRow stores a missing value.
                        row("NUM_PROV") = If(cargo.NUM_PROV, DBNull.Value)
                        row("NOM_PROV") = If(cargo.NOM_PROV, DBNull.Value)
                        row("NUM_CLIENTE") = If(cargo.NUM_CLIENTE, DBNull.Value)
                        row("NOM_CLIENTE") = If(cargo.NOM_CLIENTE, DBNull.Value)
                        row("NUM_FACTURA") = If(cargo.NUM_FACTURA, DBNull.Value)
                        row("CAT1") = If(cargo.CAT1, DBNull.Value)
                        row("CAT2") = If(cargo.CAT2, DBNull.Value)
                        row("CAT3") = If(cargo.CAT3, DBNull.Value)
                        row("CAT4") = If(cargo.CAT4, DBNull.Value)
                        row("CAT5") = If(cargo.CAT5, DBNull.Value)
                        row("CAT6") = If(cargo.CAT6, DBNull.Value)
                        row("CAT7") = If(cargo.CAT7, DBNull.Value)
                        row("TA") = If(cargo.TA, DBNull.Value)
                        row("ASIENTO") = If(cargo.ASIENTO, DBNull.Value)
                        row("LC") = If(cargo.LC, DBNull.Value)
                        row("FECHA_ASIENTO") = If(cargo.FECHA_ASIENTO, DBNull.Value)
                        row("PERIODO") = If(cargo.PERIODO, DBNull.Value)
                        row("CUENTA") = If(cargo.CUENTA, DBNull.Value)
                        row("CI") = If(cargo.CI, DBNull.Value)
                        row("TEXTO") = If(cargo.TEXTO, DBNull.Value)
                        row("IMPORTE") = If(cargo.IMPORTE, DBNull.Value)
                        row("USUARIO") = If(cargo.USUARIO, DBNull.Value)
                        row("STATUS") = If(cargo.STATUS, DBNull.Value)
                        row("FOLIO_FISCAL") = If(cargo.FOLIO_FISCAL, DBNull.Value)
                        row("PERIODO_INICIAL") = If(cargo.PERIODO_INICIAL, DBNull.Value)
                        row("PERIODO_FINAL") = If(cargo.PERIODO_FINAL, DBNull.Value)

                        'Aqui agregamos datos del catálogo de cuentas y filtros
                        Dim categoriaSelected As DataRowView = Nothing

                        ' The selected category is read again for each charge. With no category
                        ' selected, the Row access below throws and the button handler shows the
                        ' message.
                        If InvokeRequired Then
                            Invoke(Sub()
                                       categoriaSelected = CmbCategorias.SelectedItem
                                   End Sub)
                        Else
                            categoriaSelected = CmbCategorias.SelectedItem
                        End If


                        Dim categoria As String = Convert.ToString(categoriaSelected.Row("Codigo"))
                        Dim catId = Convert.ToInt32(categoriaSelected.Row("CatId"))

                        ' Codigo must name a property of the charge entity, and reflection reads
                        ' that property's value. A Codigo with no matching property leaves
                        ' propInstance Nothing, so GetValue throws.
                        Dim propInstance = cargo.GetType().GetProperty(categoria)
                        Dim catValue As String = Convert.ToString(propInstance.GetValue(cargo))

                        ' The pay ID is matched within the category ignoring case, since both
                        ' sides are lowered. SingleOrDefault throws if two pay IDs match the same
                        ' value.
                        If catValue IsNot Nothing And catValue <> "" Then
                            'Debemos buscar el recuperación por ese CatId 
                            Dim perfil = (From payId In rdb3.PERFILES_PAYIDS
                                          Where payId.CatId = catId And payId.PayIdCode.ToLower = catValue.ToLower
                                          Select payId).SingleOrDefault

                            ' Responsable holds a department id. When no department has it,
                            ' RESPONSABLE stays DBNull while the other two columns are still
                            ' filled.
                            If perfil IsNot Nothing Then
                                row("RECUPERACION") = perfil.Recuperacion

                                Dim departamento = (From tDepto In rdb3.PERFILES_DEPARTAMENTOS
                                                    Where tDepto.IdDepartamento = perfil.Responsable).SingleOrDefault

                                If departamento IsNot Nothing Then
                                    row("RESPONSABLE") = departamento.NombreDepartamento
                                End If

                                row("METODO_RECUPERACION") = perfil.MetodoRecuperacion
                            End If
                        End If

                        ' AcceptChanges after each Add marks the row unchanged, so the table
                        ' carries no pending changes.
                        TablaTDC.Rows.Add(row)
                        TablaTDC.AcceptChanges()
                    Next

                    ' Binding must happen on the UI thread. ForceInitialize makes the grid create
                    ' its columns now, so the lookups by name succeed. The VisibleIndex values
                    ' repeat the table's column order, and both branches do the same work.
                    If InvokeRequired Then
                        Invoke(New Action(Sub()
                                              gridReporteTDC.BindingContext = New BindingContext
                                              gridReporteTDC.DataSource = TablaTDC
                                              gridReporteTDC.ForceInitialize()

                                              GridView1.Columns("ID_PAGO").VisibleIndex = 0
                                              GridView1.Columns("NUM_PROV").VisibleIndex = 1
                                              GridView1.Columns("NOM_PROV").VisibleIndex = 2
                                              GridView1.Columns("NUM_CLIENTE").VisibleIndex = 3
                                              GridView1.Columns("NOM_CLIENTE").VisibleIndex = 4
                                              GridView1.Columns("NUM_FACTURA").VisibleIndex = 5
                                              GridView1.Columns("CAT1").VisibleIndex = 6
                                              GridView1.Columns("CAT2").VisibleIndex = 7
                                              GridView1.Columns("CAT3").VisibleIndex = 8
                                              GridView1.Columns("CAT4").VisibleIndex = 9
                                              GridView1.Columns("CAT5").VisibleIndex = 10
                                              GridView1.Columns("CAT6").VisibleIndex = 11
                                              GridView1.Columns("CAT7").VisibleIndex = 12
                                              GridView1.Columns("TA").VisibleIndex = 13
                                              GridView1.Columns("ASIENTO").VisibleIndex = 14
                                              GridView1.Columns("LC").VisibleIndex = 15
                                              GridView1.Columns("FECHA_ASIENTO").VisibleIndex = 16
                                              GridView1.Columns("PERIODO").VisibleIndex = 17
                                              GridView1.Columns("CUENTA").VisibleIndex = 18
                                              GridView1.Columns("CI").VisibleIndex = 19
                                              GridView1.Columns("TEXTO").VisibleIndex = 20
                                              GridView1.Columns("IMPORTE").VisibleIndex = 21
                                              GridView1.Columns("USUARIO").VisibleIndex = 22
                                              GridView1.Columns("STATUS").VisibleIndex = 23
                                              GridView1.Columns("FOLIO_FISCAL").VisibleIndex = 24
                                              GridView1.Columns("PERIODO_INICIAL").VisibleIndex = 25
                                              GridView1.Columns("PERIODO_FINAL").VisibleIndex = 26
                                              GridView1.Columns("RECUPERACION").VisibleIndex = 27
                                              GridView1.Columns("RESPONSABLE").VisibleIndex = 28
                                              GridView1.Columns("METODO_RECUPERACION").VisibleIndex = 29

                                              GridView1.BestFitColumns()
                                          End Sub))
                    Else
                        gridReporteTDC.BindingContext = New BindingContext
                        gridReporteTDC.DataSource = TablaTDC
                        gridReporteTDC.ForceInitialize()

                        GridView1.Columns("ID_PAGO").VisibleIndex = 0
                        GridView1.Columns("NUM_PROV").VisibleIndex = 1
                        GridView1.Columns("NOM_PROV").VisibleIndex = 2
                        GridView1.Columns("NUM_CLIENTE").VisibleIndex = 3
                        GridView1.Columns("NOM_CLIENTE").VisibleIndex = 4
                        GridView1.Columns("NUM_FACTURA").VisibleIndex = 5
                        GridView1.Columns("CAT1").VisibleIndex = 6
                        GridView1.Columns("CAT2").VisibleIndex = 7
                        GridView1.Columns("CAT3").VisibleIndex = 8
                        GridView1.Columns("CAT4").VisibleIndex = 9
                        GridView1.Columns("CAT5").VisibleIndex = 10
                        GridView1.Columns("CAT6").VisibleIndex = 11
                        GridView1.Columns("CAT7").VisibleIndex = 12
                        GridView1.Columns("TA").VisibleIndex = 13
                        GridView1.Columns("ASIENTO").VisibleIndex = 14
                        GridView1.Columns("LC").VisibleIndex = 15
                        GridView1.Columns("FECHA_ASIENTO").VisibleIndex = 16
                        GridView1.Columns("PERIODO").VisibleIndex = 17
                        GridView1.Columns("CUENTA").VisibleIndex = 18
                        GridView1.Columns("CI").VisibleIndex = 19
                        GridView1.Columns("TEXTO").VisibleIndex = 20
                        GridView1.Columns("IMPORTE").VisibleIndex = 21
                        GridView1.Columns("USUARIO").VisibleIndex = 22
                        GridView1.Columns("STATUS").VisibleIndex = 23
                        GridView1.Columns("FOLIO_FISCAL").VisibleIndex = 24
                        GridView1.Columns("PERIODO_INICIAL").VisibleIndex = 25
                        GridView1.Columns("PERIODO_FINAL").VisibleIndex = 26
                        GridView1.Columns("RECUPERACION").VisibleIndex = 27
                        GridView1.Columns("RESPONSABLE").VisibleIndex = 28
                        GridView1.Columns("METODO_RECUPERACION").VisibleIndex = 29

                        GridView1.BestFitColumns()
                    End If

                End Using
            End Using
        End If

        ' Consultar stops here, once the rows are loaded and shown.
        If soloConsultar Then
            HabilitarControles()
            Return
        End If

        ' Phase two. rdb tracks the REPORTES_TDC entities changed through ActualizarRegistroTDC,
        ' which reach the database only at the SaveChanges after the loops.
        Using rdb2 = New EncFacturasEntities()
            Using rdb = New ReportesTDCEntities()
                Using reporteConcentrado = New GastosRep()
                    Using rdb3 = New PerfilesEntities
                        ' Holds the folios assigned during this run, upper-cased, so one invoice
                        ' is not given to two charges before they are saved.
                        Dim folios = New List(Of String)

                        ' Rows are grouped by the PERIODO value itself, so each key is a
                        ' year-month string or DBNull.
                        Dim result = TablaTDC.Rows.Cast(Of DataRow)().GroupBy(Function(rowReporte) rowReporte.Item("PERIODO"))

                        Dim perfilCategoria As DataRowView = Nothing
                        If InvokeRequired Then
                            Invoke(Sub()
                                       perfilCategoria = CmbCategorias.SelectedItem
                                   End Sub)
                        Else
                            perfilCategoria = CmbCategorias.SelectedItem
                        End If

                        ' A category must be selected. Its CatId scopes every profile lookup
                        ' below.
                        Dim catId As Integer = Convert.ToInt32(perfilCategoria.Row("CatId"))

                        Dim catCuenta = (From cat In rdb3.PERFILES_CATS Where cat.CatId = catId).SingleOrDefault()

                        ' The category's Column must name a TablaTDC column. If none matches,
                        ' columnaCategoria is Nothing and the first non-positive charge with an
                        ' RFC ends the search. A CatId missing from PERFILES_CATS leaves catCuenta
                        ' Nothing and makes this line throw.
                        Dim columnaCategoria = TablaTDC.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName = catCuenta.Column).FirstOrDefault()

                        ' total is the full row count, while totalProcesoRow counts only rows in
                        ' groups that have a profile, so the bar can stop short of 100.
                        Dim totalProcesoRow As Decimal = 0
                        Dim total As Decimal = TablaTDC.Rows.Count

                        For Each group In result
                            Dim codigo As String = Convert.ToString(perfilCategoria.Row("Codigo"))

                            ' Within a period, rows are grouped by the text of the column named by
                            ' the category's Codigo. DBNull becomes an empty key, and empty keys
                            ' are skipped below.
                            Dim resultPerPeriod = group.GroupBy(Function(originalGroup) Convert.ToString(originalGroup.Item(codigo)))

                            ' The checked pay IDs are read once per period. Only their count and
                            ' first non-null value matter below.
                            Dim sourceData = CheckedComboBoxEdit1.Properties.GetItems.GetCheckedValues

                            'Empezamos por cliente para buscar si tiene configurado
                            For Each recupGroup In resultPerPeriod.Where(Function(c) Not String.IsNullOrEmpty(c.Key))
                                ' The trimmed key is compared with PayIdCode in the database
                                ' query. SingleOrDefault throws when the category holds that code
                                ' twice.
                                Dim recupTrimmed As String = Convert.ToString(recupGroup.Key).Trim

                                'Ya que tengo al cliente  y al periodo, hice las agrupaciones
                                'Ahora voy a buscar el perfil de ese cliente
                                Dim perfilProv = (From p In rdb3.PERFILES_PAYIDS
                                                  Where p.CatId = catId And
                                                        p.PayIdCode = recupTrimmed).SingleOrDefault

                                ' When exactly one pay ID is checked, its profile replaces the
                                ' group's own, so every group in the run is processed with that
                                ' profile. If the checked code has no profile in this category,
                                ' perfilProv becomes Nothing and the group is skipped.
                                If sourceData.Count = 1 Then
                                    Dim availableData = sourceData.Where(Function(d) d IsNot Nothing).FirstOrDefault

                                    If availableData IsNot Nothing Then
                                        Dim payIdSeleccionado As String = Convert.ToString(availableData)

                                        perfilProv = (From g In rdb3.PERFILES_PAYIDS
                                                      Where g.CatId = catId And
                                                            g.PayIdCode = payIdSeleccionado).SingleOrDefault
                                    End If
                                End If

                                'Si se tiene un perfil configurado de recuperación por cliente
                                'Se va a buscar el responsable del recuperación
                                If perfilProv IsNot Nothing Then
                                    ' Groups without a profile are skipped entirely. Their rows
                                    ' keep whatever status and recovery values they already had.
                                    Dim recuperacionProvRecord = perfilProv.Recuperacion
                                    Dim responsableId As Integer = perfilProv.Responsable

                                    Dim departamentoProv = (From tDepto In rdb3.PERFILES_DEPARTAMENTOS
                                                            Where tDepto.IdDepartamento = responsableId).SingleOrDefault

                                    Dim metodoRecupProv = perfilProv.MetodoRecuperacion

                                    ' The period key is read as four year digits, then two month
                                    ' digits. The invoice window runs from day 18 of the previous
                                    ' month to day 17, 23:59:59, of the next. For a key with month
                                    ' 05, invoices dated from day 18 of month 04 through day 17 of
                                    ' month 06 qualify. For month 01 the start falls in December
                                    ' of the year before.
                                    Dim fechaLeida As String = Convert.ToString(group.Key).Trim
                                    Dim anio As Integer = Integer.Parse(fechaLeida.Substring(0, 4))
                                    Dim mes As Integer = Integer.Parse(fechaLeida.Substring(4, 2))

                                    Dim mesActual As DateTime = New DateTime(anio, mes, 1, 0, 0, 0)

                                    Dim mesAnterior = mesActual.AddMonths(-1)
                                    Dim mesPosterior = mesActual.AddMonths(1)

                                    Dim fechaFactuInicial As DateTime = New DateTime(mesAnterior.Year, mesAnterior.Month, 18, 0, 0, 0)

                                    Dim fechaFactuFinal As DateTime = New DateTime(mesPosterior.Year, mesPosterior.Month, 17, 23, 59, 59)

                                    ' CommandTimeout 0 removes the query time limit.
                                    ' facturasIterator is only a query: each filtered query below
                                    ' adds RFC and total conditions to this date window and runs
                                    ' its own SQL.
                                    Using rdb4 = New EncFacturasEntities
                                        rdb4.Database.CommandTimeout = 0
                                        Dim facturasIterator = rdb4.enc_facturas.Where(Function(x) x.fecha_factura >= fechaFactuInicial And
                                                                                               x.fecha_factura <= fechaFactuFinal)

                                        For Each itemTDC As DataRow In recupGroup
                                            ' Progress is computed in Decimal and converted to
                                            ' Integer by rounding. For the 7th of 20 rows, 7 / 20
                                            ' * 100 = 35. Each row is counted once, so the value
                                            ' never passes 100.
                                            totalProcesoRow += 1
                                            Dim porcentaje As Integer = (totalProcesoRow / total) * 100

                                            If InvokeRequired Then
                                                Invoke(Sub()
                                                           PbarCurrentRow.Value = porcentaje
                                                       End Sub)
                                            Else
                                                PbarCurrentRow.Value = porcentaje
                                            End If

                                            ' IMPORTE is read as text. DBNull gives an empty
                                            ' string, TryParse fails, and the amount stays 0,
                                            ' which takes the matching branch rather than INGRESO.
                                            Dim importeTDC As String = String.Empty

                                            If InvokeRequired Then
                                                Invoke(Sub()
                                                           importeTDC = itemTDC("IMPORTE").ToString()
                                                       End Sub)
                                            Else
                                                importeTDC = itemTDC("IMPORTE").ToString()
                                            End If

                                            Dim importeTDCDecimal As Decimal = 0
                                            Decimal.TryParse(importeTDC, importeTDCDecimal)

                                            'Se necesita información de TDC como los folios al asiento
                                            'Para ahi mismo buscar el folio en la base de folios

                                            If InvokeRequired Then
                                                ' Every row of the group gets the profile's recovery
                                                ' data, with fallback texts where the profile or
                                                ' department has none. This overwrites what phase
                                                ' one wrote.
                                                Invoke(Sub()
                                                           itemTDC("RECUPERACION") = If(recuperacionProvRecord, "No determinado")
                                                           itemTDC("RESPONSABLE") = If(departamentoProv IsNot Nothing,
                                                                                       departamentoProv.NombreDepartamento, "Sin departamento")
                                                           itemTDC("METODO_RECUPERACION") = If(metodoRecupProv, "No determinado")
                                                       End Sub)
                                            Else
                                                itemTDC("RECUPERACION") = If(recuperacionProvRecord, "No determinado")
                                                itemTDC("RESPONSABLE") = If(departamentoProv IsNot Nothing,
                                                                            departamentoProv.NombreDepartamento, "Sin departamento")
                                                itemTDC("METODO_RECUPERACION") = If(metodoRecupProv, "No determinado")
                                            End If

                                            ' Only amounts of 0 or below are matched. A positive
                                            ' amount is marked INGRESO and the loop moves to the
                                            ' next row.
                                            If importeTDCDecimal > 0 Then 'Provider debe tener totales negativos
                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               itemTDC("STATUS") = "INGRESO"
                                                           End Sub)
                                                Else
                                                    itemTDC("STATUS") = "INGRESO"
                                                End If

                                                Continue For
                                            Else
                                                ' Matching works on the absolute amount, so a charge
                                                ' of -1000 is compared with invoice totals near
                                                ' 1000.
                                                Dim importeRecuperar As Decimal = Math.Abs(importeTDCDecimal)
                                                'Se buscan los filtros de las tolerancias en la tabla 
                                                'Buscamos en los totales de FACTURAS por RFC
                                                Dim textoItem As String = String.Empty

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               textoItem = itemTDC("TEXTO").ToString()
                                                           End Sub)
                                                Else
                                                    textoItem = itemTDC("TEXTO").ToString()
                                                End If

                                                ' An empty RFC from ExtraerRFC sends the row to RFC
                                                ' INVALIDO without querying invoices.
                                                Dim rfcIdentificado As String = TextoUtils.ExtraerRFC(textoItem)

                                                If Not String.IsNullOrEmpty(rfcIdentificado) Then
                                                    If columnaCategoria IsNot Nothing Then
                                                        If perfilProv IsNot Nothing Then
                                                            Dim toleranciaRegla = perfilProv.TipoTolerancia

                                                            Dim limiteInferior As Decimal = 0
                                                            Dim limiteSuperior As Decimal = 0
                                                            Dim importeAbsoluto As Decimal = Math.Abs(importeRecuperar)

                                                            ' The limits come from the profile's tolerance type.
                                                            ' With amount 1000, ToleranciaAbajo 5 and
                                                            ' ToleranciaArriba 10, PORCENTAJE gives 950 to 1100
                                                            ' and PESOS gives 995 to 1010. Any other type leaves
                                                            ' both limits at 0.
                                                            If toleranciaRegla = "PORCENTAJE" Then
                                                                limiteInferior = importeRecuperar - importeRecuperar * (perfilProv.ToleranciaAbajo / 100)
                                                                limiteSuperior = importeRecuperar + importeRecuperar * (perfilProv.ToleranciaArriba / 100)
                                                            ElseIf toleranciaRegla = "PESOS" Then
                                                                limiteInferior = importeRecuperar - perfilProv.ToleranciaAbajo
                                                                limiteSuperior = importeRecuperar + perfilProv.ToleranciaArriba
                                                            End If

                                                            ' One query per charge filters on the date window,
                                                            ' the RFC compared upper-cased on both sides, and a
                                                            ' total inside the tolerance range, with both ends
                                                            ' inclusive.
                                                            Dim facturasFiltered = (From enc In facturasIterator
                                                                                    Where
                                                                                    enc.em_rfc.ToUpper = rfcIdentificado.ToUpper And
                                                                                    enc.total >= limiteInferior And
                                                                                    enc.total <= limiteSuperior).ToHashSet

                                                            ' Invoices whose folio already appears in
                                                            ' REPORTES_TDC are dropped, with one database check
                                                            ' per invoice. Matches made in this run are not
                                                            ' saved yet, so the folios list covers them on the
                                                            ' next line.
                                                            Dim facturasNoUsadas = facturasFiltered.Where(Function(factura) Not rdb.REPORTES_TDC.Any(Function(r) r.FOLIO_FISCAL = factura.folio_fiscal.ToUpper)).ToHashSet

                                                            Dim facturasDisponibles = facturasNoUsadas.Where(Function(factura) Not folios.Contains(factura.folio_fiscal.ToUpper)).ToHashSet

                                                            ' MinBy keeps the invoices at the smallest distance
                                                            ' from the amount, and FirstOrDefault takes one of
                                                            ' them. For a 1000 charge with totals 990 and 1004,
                                                            ' the distances 10 and 4 pick 1004. With no
                                                            ' candidates, f stays Nothing.
                                                            Dim facturasMasCercanas = facturasDisponibles.MinBy(Function(c) Math.Abs(CDec(c.total) - importeAbsoluto)).ToHashSet

                                                            Dim f As enc_facturas = facturasMasCercanas.FirstOrDefault

                                                            If f IsNot Nothing Then
                                                                'Aquí marco las facturas que coinciden y ya las asigno al producto en cuestión
                                                                If InvokeRequired Then
                                                                    ' Writes to the bound rows go through Invoke because
                                                                    ' the grid reacts to row changes and must do so on
                                                                    ' the UI thread.
                                                                    Invoke(Sub()
                                                                               itemTDC("FOLIO_FISCAL") = f.folio_fiscal.ToUpper
                                                                               itemTDC("STATUS") = "PROCESADO"
                                                                               ActualizarRegistroTDC(Integer.Parse(itemTDC("ID_PAGO").ToString), f.folio_fiscal.ToUpper, rdb)
                                                                           End Sub)
                                                                Else
                                                                    itemTDC("FOLIO_FISCAL") = f.folio_fiscal.ToUpper
                                                                    itemTDC("STATUS") = "PROCESADO"
                                                                    ActualizarRegistroTDC(Integer.Parse(itemTDC("ID_PAGO").ToString), f.folio_fiscal.ToUpper, rdb)
                                                                End If

                                                                ' Recording the folio here keeps later charges of
                                                                ' this run from taking the same invoice.
                                                                folios.Add(f.folio_fiscal.ToUpper)
                                                            End If

                                                            ' The folio is read back from the row, so a row that
                                                            ' already held a folio keeps its status when no new
                                                            ' invoice is found. Only a row left without one,
                                                            ' DBNull included, becomes NO ENCONTRADO.
                                                            Dim folio = String.Empty

                                                            If InvokeRequired Then
                                                                Invoke(Sub()
                                                                           folio = itemTDC("FOLIO_FISCAL").ToString()
                                                                       End Sub)
                                                            Else
                                                                folio = itemTDC("FOLIO_FISCAL").ToString()
                                                            End If

                                                            If folio = "" Then
                                                                If InvokeRequired Then
                                                                    Invoke(Sub()
                                                                               itemTDC("STATUS") = "NO ENCONTRADO"
                                                                           End Sub)
                                                                Else
                                                                    itemTDC("STATUS") = "NO ENCONTRADO"
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        ' Returning here disposes the contexts without
                                                        ' reaching SaveChanges, so folios matched earlier in
                                                        ' this run stay only in the grid rows.
                                                        MessageBox.Show("No se tiene ninguna columna que coincida con la categoria seleccionada.", "No se ha encontrado columna coincidente para la búsqueda.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                        ' The search ends here: the progress bar goes away and the caller enables the buttons.
                                                        If InvokeRequired Then
                                                            Invoke(Sub() PbarCurrentRow.Visible = False)
                                                        Else
                                                            PbarCurrentRow.Visible = False
                                                        End If
                                                        Return
                                                    End If
                                                Else
                                                    If InvokeRequired Then
                                                        Invoke(Sub()
                                                                   itemTDC("STATUS") = "RFC INVALIDO"
                                                               End Sub)
                                                    Else
                                                        itemTDC("STATUS") = "RFC INVALIDO"
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End Using
                                End If
                            Next
                        Next

                        ' Columns are refit because statuses, folios and recovery texts have
                        ' changed.
                        If InvokeRequired Then
                            Invoke(Sub()
                                       GridView1.BestFitColumns()
                                   End Sub)
                        Else
                            GridView1.BestFitColumns()
                        End If

                        ' One SaveChanges stores every FOLIO_FISCAL set through
                        ' ActualizarRegistroTDC in this run.
                        rdb.SaveChanges()

                        Dim noEncontrados = (From reportes In TablaTDC.Rows.Cast(Of DataRow)()
                                             Where Convert.ToString(reportes.Item("STATUS")) = "NO ENCONTRADO").Count

                        Dim encontrados = (From reportes As DataRow In TablaTDC.Rows.Cast(Of DataRow)()
                                           Where Convert.ToString(reportes.Item("STATUS")) = "PROCESADO").Count

                        ' The status label and progress bar are reset on the UI thread.
                        If InvokeRequired Then
                            Invoke(Sub()
                                       LblStatus.Text = "Listo"
                                       PbarCurrentRow.Value = 0
                                       PbarCurrentRow.Visible = False
                                   End Sub)
                        Else
                            LblStatus.Text = "Listo"
                            PbarCurrentRow.Value = 0
                            PbarCurrentRow.Visible = False
                        End If

                        ' The buttons are re-enabled here too. Buscar's handler enables them again
                        ' after the Await, which has no further effect.
                        If InvokeRequired Then
                            Invoke(New Action(AddressOf HabilitarControles))
                        Else
                            BtnBuscarFacturas.Enabled = True

                            BtnConsultar.Enabled = True
                            BtnExportar.Enabled = True

                        End If

                    End Using
                End Using
            End Using
        End Using
    End Sub
End Class
