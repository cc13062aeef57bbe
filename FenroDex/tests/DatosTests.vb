Imports System.Data.Entity
Imports System.Data.Entity.Core
Imports System.Data.Entity.Infrastructure

''' <summary>
''' Runs against the SQL Server stand-in (stubs/SqlServer) holding the schema of FenroDex/sql.
''' Every test writes rows with keys of its own, so tests do not see each other's data.
''' </summary>
Public Class DatosTests

    ''' <summary>
    ''' Ten upper-case hex characters of a new Guid; tests append them to names and keys so their
    ''' rows do not clash with rows left by other tests or runs.
    ''' </summary>
    Private Shared Function Unico() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
    End Function

    ''' <summary>
    ''' Each item pairs a factory for one context with a new entity that context maps. It is a
    ''' factory rather than a context so the test can read the row back through a second, fresh
    ''' context.
    ''' </summary>
    Public Shared Iterator Function FilasPorContexto() As IEnumerable(Of Object())
        Dim u = Unico()
        ' The time has whole seconds and no fraction, so it reads back equal even from date
        ' columns that keep less precision than Date.
        Dim momento As New Date(2024, 3, 15, 10, 20, 30)
        Dim usuario As New PERFILES_USUARIOS With {.Usuario = "u" & u, .PasswordSalt = New Byte() {1, 2, 250}, .PasswordHash = New Byte() {0, 255}}
        Dim perfil As New PERFILES_MIS_PERFILES With {.NombrePerfil = "TDC " & u, .PERFILES_USUARIOS = usuario}
        ' Adding the PAYIDS row also adds the CATS, MIS_PERFILES, USUARIOS and DEPARTAMENTOS
        ' objects it points to, because EF inserts the whole reachable graph; only the root's
        ' scalar values are compared.
        Yield {New Func(Of DbContext)(Function() New PerfilesEntities), New PERFILES_PAYIDS With {
            .PayIdCode = "P" & u, .Recuperacion = "SI", .MetodoRecuperacion = "MANUAL", .TipoTolerancia = "PORCENTAJE",
            .ToleranciaAbajo = 2.5D, .ToleranciaArriba = 10.75D,
            .PERFILES_CATS = New PERFILES_CATS With {.Codigo = "CAT3", .Column = "CAT3", .PERFILES_MIS_PERFILES = perfil},
            .PERFILES_DEPARTAMENTOS = New PERFILES_DEPARTAMENTOS With {.NombreDepartamento = "Contabilidad " & u}}}
        ' Negative and four-decimal amounts check that the mapped columns keep sign and scale,
        ' e.g. -1234.5678 must read back with all four places.
        Yield {New Func(Of DbContext)(Function() New TPRep), New TRANSFERENCIAPAGOS With {
            .cat3 = u, .concepto = "PAGO " & u, .fecha = momento, .importe = -1234.5678D, .tipo_cambio = 17.1234D,
            .cantidad_de_facturas = 2S, .asiento = 40118734, .status = "NO PROCESADO", .IdUsuario = 7}}
        ' ASIENTO 9000000001 is above Int32.MaxValue, so the row only round-trips if that column
        ' holds a 64-bit value.
        Yield {New Func(Of DbContext)(Function() New ReportesTDCEntities), New REPORTES_TDC With {
            .REPORTE_ID = 3, .FECHA = momento, .NUM_PROV = u, .TEXTO = "CARGO " & u, .IMPORTE = -99.1234D, .ASIENTO = 9000000001L,
            .LC = 4S, .FECHA_ASIENTO = momento.Date, .PERIODO = "202403", .PERIODO_INICIAL = momento, .FECHA_CARGA = momento.AddDays(1)}}
        Yield {New Func(Of DbContext)(Function() New EncFacturasEntities), New enc_facturas With {
            .folio_fiscal = u, .fecha_factura = momento, .subtotal = 1000.1234D, .descuento = 5.5D, .total = 1160.0001D,
            .totalImpuestosTrasladados_fac = 160.125D, .tua_aero = 12.34D, .fecha_timbrado = momento, .em_rfc = "AAA010101AAA"}}
        Yield {New Func(Of DbContext)(Function() New TransferenciaPagosCanceladosModel), New TRANSFERENCIAPAGOS_CANCELADOS With {
            .cat3 = u, .concepto = "CANCELADO " & u, .fecha = momento, .importe = 250.4321D, .cantidad_de_facturas = 1S}}
        Yield {New Func(Of DbContext)(Function() New EstadoDeCuentaREntities), New ESTADO_DE_CUENTAR With {
            .FOLIO = 12, .NOMBRE = u, .FECHA_SOLICITADA = momento, .IMPORTE_PAGAR = 1500.25D, .IMPORTEPAGADO = 99.99D, .FECHA_PAGADA = momento}}
        Yield {New Func(Of DbContext)(Function() New ComplementosDePagoXMLSATEntities), New complementoPagoXMLSAT With {
            .folioFiscal = u, .ImpPagado = 100.1234D, .ImpSaldoAnt = 200D, .ImpSaldoInsoluto = 99.8766D, .NumParcialidad = 1}}
        ' complementoPagoXMLSAT appears here under a second context, and gastos does the same
        ' below, so each context's mapping of the shared class is tested on its own.
        Yield {New Func(Of DbContext)(Function() New CompPagosEntities), New complementoPagoXMLSAT With {.folioFiscal = u, .Monto = 0.0001D}}
        Yield {New Func(Of DbContext)(Function() New ProveedoresEntities), New proveedores With {
            .folio_fiscal = u, .importe = 862.0689D, .total = 1000D, .baseComision = 12345678901.1234D}}
        Yield {New Func(Of DbContext)(Function() New ResponsableRFCEntities), New responsable_rfc With {
            .rfc_res = u, .fecha_alta = momento, .porcentaje_comision = 3}}
        Yield {New Func(Of DbContext)(Function() New GastosRep), New gastos With {.folio_fiscal = u, .asiento = 40118734, .lineacontable = "2"}}
        Yield {New Func(Of DbContext)(Function() New AsientosRelacionadosEntities), New gastos With {.folio_fiscal = u, .asientorelacionado = "40118735"}}
        Yield {New Func(Of DbContext)(Function() New FenroDexEntities(connection.DB())), New pagoaAasientocontable With {
            .ID_CONTABILIDAD = u, .referencia = "1216", .facturaUUID = u}}
    End Function

    ''' <summary>
    ''' The rows hold delegates and entities that xUnit cannot serialize, so discovery enumeration
    ''' is turned off and the whole theory runs as a single test case.
    ''' </summary>
    <Theory, MemberData(NameOf(FilasPorContexto), DisableDiscoveryEnumeration:=True)>
    Sub CadaContextoGuardaUnaFilaYLaLeeIgual(nuevoContexto As Func(Of DbContext), fila As Object)
        Dim llave As EntityKey
        Using ctx = nuevoContexto()
            ' Set(Type) gives the non-generic set, so one method body covers every entity class in
            ' the data.
            ctx.Set(fila.GetType()).Add(fila)
            ctx.SaveChanges()
            ' The key is read after SaveChanges, when store-generated key values have been copied
            ' back into the entity.
            llave = CType(ctx, IObjectContextAdapter).ObjectContext.ObjectStateManager.GetObjectStateEntry(fila).EntityKey
        End Using
        Using ctx = nuevoContexto()
            ' A new context has nothing tracked, so GetObjectByKey has to fetch the row from the
            ' database rather than return the original object.
            Dim leida = CType(ctx, IObjectContextAdapter).ObjectContext.GetObjectByKey(llave)
            ' Only value types, strings and byte arrays are compared; navigation properties and
            ' collections are skipped.
            For Each p In fila.GetType().GetProperties().Where(Function(x) x.PropertyType.IsValueType OrElse x.PropertyType Is GetType(String) OrElse x.PropertyType Is GetType(Byte()))
                Dim obtenido = p.GetValue(leida)
                ' Fixed-length columns come back padded with spaces.
                If TypeOf obtenido Is String Then obtenido = CStr(obtenido).TrimEnd()
                ' Assert.Equal on Object uses the values' own equality, so a decimal like 2.5D
                ' matches 2.50 read back from a scaled column.
                Assert.Equal(p.GetValue(fila), obtenido)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Rows 1 to 6 of one run: group G holds users a and b, group H user c. The range asked is
    ''' 2023-05-10 to 2023-05-12, so row 2 (last second of the end day) is in and rows 3 and 6 are out.
    ''' </summary>
    <Theory>
    <InlineData(False, "", "no procesados", "1,2")>
    <InlineData(False, "'AB''C{u}', XY{u}", "todos", "1,2,4")>
    <InlineData(False, "'AB''C{u}'", "procesados", "4")>
    <InlineData(True, "", "procesados", "4")>
    <InlineData(True, "'AB''C{u}'", "no procesados", "1,5")>
    <InlineData(True, Nothing, "todos", "1,2,4,5")>
    Async Function ObtenerPagosDevuelveLasFilasDelRangoEstadoPayIdsYGrupo(grupoUno As Boolean, payIds As String, estado As String, esperadas As String) As Task
        Dim u = Unico()
        Dim g As New PERFILES_GRUPOS With {.Nombre = "G" & u}
        Dim a As New PERFILES_USUARIOS With {.Usuario = "a" & u}, b As New PERFILES_USUARIOS With {.Usuario = "b" & u}
        Dim c As New PERFILES_USUARIOS With {.Usuario = "c" & u}
        ' a and b share group G, while c is alone in group H, which a filter by G must leave out.
        a.PERFILES_GRUPOS.Add(g) : b.PERFILES_GRUPOS.Add(g)
        c.PERFILES_GRUPOS.Add(New PERFILES_GRUPOS With {.Nombre = "H" & u})
        Using ctx As New PerfilesEntities
            ctx.PERFILES_USUARIOS.AddRange({a, b, c})
            ' SaveChanges fills IdUsuario and IdGrupo, which the rows and the call below rely on.
            ctx.SaveChanges()
        End Using

        Dim dia As New Date(2023, 5, 10)
        ' Row 2's cat3 has padding spaces and is still matched by ' XY{u}' in the list, and
        ' 'AB''C' in the list stands for AB'C, with the quote doubled as in SQL.
        Dim filas = {
            New TRANSFERENCIAPAGOS With {.IdUsuario = a.IdUsuario, .fecha = dia, .status = "NO PROCESADO", .cat3 = "AB'C" & u},
            New TRANSFERENCIAPAGOS With {.IdUsuario = b.IdUsuario, .fecha = dia.AddDays(3).AddSeconds(-1), .status = "NO PROCESADO", .cat3 = " XY" & u & " "},
            New TRANSFERENCIAPAGOS With {.IdUsuario = a.IdUsuario, .fecha = dia.AddDays(3), .status = "NO PROCESADO", .cat3 = "AB'C" & u},
            New TRANSFERENCIAPAGOS With {.IdUsuario = a.IdUsuario, .fecha = dia.AddHours(12), .status = "PROCESADO", .cat3 = "AB'C" & u},
            New TRANSFERENCIAPAGOS With {.IdUsuario = c.IdUsuario, .fecha = dia, .status = "NO PROCESADO", .cat3 = "AB'C" & u},
            New TRANSFERENCIAPAGOS With {.IdUsuario = b.IdUsuario, .fecha = dia.AddDays(-1), .status = "PROCESADO", .cat3 = "AB'C" & u}}
        Using ctx As New TPRep
            ctx.TRANSFERENCIAPAGOS.AddRange(filas)
            ctx.SaveChanges()
        End Using

        ' The end passed is 2023-05-12 at midnight, yet row 2 at 23:59:59 that day comes back, so
        ' the end day counts whole. Group 1 returns every user's rows, c's included, and payIds of
        ' Nothing or '' applies no PayId filter.
        Dim tabla = Await TPagosDAO.ObtenerPagos(dia, dia.AddDays(2), payIds?.Replace("{u}", u), estado, If(grupoUno, 1, g.IdGrupo))

        ' SaveChanges set id_trans. The table can hold other tests' rows, so only this run's ids
        ' are compared, in ascending order.
        Dim nuestras = filas.Select(Function(f) f.id_trans).ToList()
        Dim devueltas = tabla.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("id_trans"))).Where(Function(id) nuestras.Contains(id)).OrderBy(Function(id) id)
        Assert.Equal(esperadas.Split(","c).Select(Function(n) filas(CInt(n) - 1).id_trans), devueltas)
        For Each nombre In {"rfc", "recuperacion", "responsable", "metodo_recuperacion"}
            Assert.Equal(GetType(String), tabla.Columns(nombre).DataType)
            Assert.All(tabla.Rows.Cast(Of DataRow)(), Sub(r) Assert.True(r.IsNull(nombre)))
        Next
    End Function

    <Fact>
    Sub AddIfNotExistsAgregaUnaVezYLaSegundaDevuelveNothing()
        Dim folio = Unico()
        Using ctx As New GastosRep
            ' The first call returns the entity it adds. Once that row is saved, a second call
            ' with a matching predicate returns Nothing and adds nothing, leaving one row.
            Assert.NotNull(ctx.gastos.AddIfNotExists(New gastos With {.folio_fiscal = folio}, Function(x) x.folio_fiscal = folio))
            ctx.SaveChanges()
            Assert.Null(ctx.gastos.AddIfNotExists(New gastos With {.folio_fiscal = folio}, Function(x) x.folio_fiscal = folio))
            Assert.Equal(1, ctx.gastos.Count(Function(x) x.folio_fiscal = folio))
        End Using
    End Sub

    <Fact>
    Sub ToDataTableDaUnaColumnaDeTextoPorPropiedadYUnaFilaPorElemento()
        Dim folio = Unico()
        Using ctx As New GastosRep
            ctx.gastos.Add(New gastos With {.folio_fiscal = folio, .asiento = 77, .rfc = "AAA010101AAA"})
            ctx.SaveChanges()
            ' The table is named after the entity type, has one column per public property in
            ' GetProperties order and holds the values as text, so asiento 77 reads back as '77'.
            Dim tabla = EFUtils.ToDataTable(ctx.gastos.Where(Function(x) x.folio_fiscal = folio))
            Assert.Equal("gastos", tabla.TableName)
            Assert.Equal(GetType(gastos).GetProperties().Select(Function(p) p.Name), tabla.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
            Assert.Equal("77", tabla.Rows.Cast(Of DataRow)().Single()("asiento"))
            Assert.Equal("AAA010101AAA", tabla.Rows(0)("rfc"))
        End Using
    End Sub

    <Fact>
    Sub AirportCatalogListaYBuscaLosAeropuertosGuardados()
        Dim clave = Unico()
        ' The code is the first three characters of the key, so it differs from run to run.
        Dim aeropuerto As New Airport With {.Code = clave.Substring(0, 3), .Name = "Aeropuerto " & clave}
        Using ctx As New FenroDexEntities(connection.DB())
            ctx.Airports.Add(aeropuerto)
            ctx.SaveChanges()
        End Using

        Dim catalogo = AirportCatalog.GetCatalog()
        ' QDefault lists saved airports, the new one included. QFind takes a context and an id and
        ' gives Nothing for an id that does not exist, such as -1.
        Assert.Contains(catalogo.QDefault(), Function(x) x.Id = aeropuerto.Id AndAlso x.Name = aeropuerto.Name)
        Using ctx As New FenroDexEntities(connection.DB())
            Assert.Equal(aeropuerto.Name, catalogo.QFind(ctx, aeropuerto.Id).Name)
            Assert.Null(catalogo.QFind(ctx, -1))
        End Using
    End Sub

End Class
