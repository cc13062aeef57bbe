' Loads payment transfer rows from TRANSFERENCIAPAGOS into a DataTable for a date range, a status
' choice, an optional list of cat3 ids and a profile group. ObtenerPagos first asks
' PerfilesEntities for the group's users to build an IdUsuario IN list, turns the id list into
' numbered SQL parameters, and picks one of twelve query texts. It then calls Conectar, runs the
' command on the module-level _conexion, loads the rows, adds four extra columns and calls
' CerrarConexion. Conectar must run before any command uses _conexion, and CerrarConexion closes
' whichever connection the field holds at that moment.
Imports System.Data.SqlClient
Module TPagosDAO

    ''' <summary>
    ''' Module-wide connection shared by every call; Conectar replaces it with a new object each
    ''' time and CerrarConexion closes it.
    ''' </summary>
    Dim _conexion As SqlConnection


    ''' <summary>
    ''' Needs Conectar to have run first; otherwise _conexion is Nothing and Close raises a
    ''' NullReferenceException.
    ''' </summary>
    Private Sub CerrarConexion()
        _conexion.Close()
    End Sub

    ''' <summary>
    ''' Builds a fresh connection from the "conexionn" entry in the application configuration; if
    ''' that entry is absent the indexer yields Nothing and ToString throws.
    ''' </summary>
    Private Async Function Conectar() As Task

        _conexion = New SqlConnection
        _conexion.ConnectionString = Configuration.ConfigurationManager.ConnectionStrings("conexionn").ToString

        ' Awaited so the caller's command is only created once the connection is open.
        Await _conexion.OpenAsync()

    End Function

    Public Async Function ObtenerPagos(pFechaInicial As Date, pFechaFinal As Date, pPayIdListString As String, pStatusType As String, IdGrupo As Integer) As Task(Of DataTable)

        Dim query As String = String.Empty
        Dim resultsTable As DataTable
        Dim Usuarios_Array As PERFILES_USUARIOS()
        Dim Usuarios As String
        Dim sb As System.Text.StringBuilder
        Dim iUsuariosPorGrupo As Integer
        Dim payIdParametros As New List(Of String)
        Dim payIdValores As New List(Of String)

        '******************Inicia proceso para delimitar la epresas, regiones, franquicias que se ven por ussuario(grupos)
        Using _contextoPerfiles = New PerfilesEntities
            ' SingleOrDefault gives Nothing when no group has this id and throws if more than one
            ' does.
            Dim Grupo As PERFILES_GRUPOS = _contextoPerfiles.PERFILES_GRUPOS.SingleOrDefault(Function(x) x.IdGrupo = IdGrupo)

            Usuarios_Array = Nothing
            sb = New System.Text.StringBuilder

            sb.Append("(")
            If Grupo IsNot Nothing Then
                ' Materialized inside the Using block, while the context that loads the navigation
                ' property is still alive.
                Usuarios_Array = Grupo.PERFILES_USUARIOS.ToArray

            End If


            ' Produces the parenthesized IN list; for users 4 and 9 the text becomes "(4, 9)".
            ' Values are integers from IdUsuario and are concatenated straight into the SQL.
            If Usuarios_Array IsNot Nothing Then
                If Usuarios_Array.Length > 0 Then
                    For iUsuariosPorGrupo = 0 To Usuarios_Array.Length - 1
                        ' The first id goes in without a leading separator so the list never
                        ' starts with a comma.
                        If iUsuariosPorGrupo = 0 Then

                            sb.Append(Usuarios_Array(iUsuariosPorGrupo).IdUsuario.ToString)

                        Else
                            sb.Append(", " + Usuarios_Array(iUsuariosPorGrupo).IdUsuario.ToString)
                        End If

                    Next
                End If
            End If
            sb.Append(")")
            Usuarios = sb.ToString
            '*****************Termina poroceso para delimitar las empresas, regiones, franquicias que se ven por usuario (grupos)

            If Not String.IsNullOrEmpty(pPayIdListString) Then
                ' Each comma-separated piece becomes one parameter. For the input 'A1', 'O''B' the
                ' values are A1 and O'B, named @payId0 and @payId1. A comma inside a quoted id
                ' still splits it, because the split ignores quotes.
                For Each payId As String In pPayIdListString.Split(","c)
                    Dim valor As String = payId.Trim()
                    ' The length check keeps a lone quote character from reaching Substring with a
                    ' negative length. Doubled quotes are collapsed because the value now travels
                    ' as a parameter, not as SQL text.
                    If valor.Length >= 2 AndAlso valor.StartsWith("'") AndAlso valor.EndsWith("'") Then
                        valor = valor.Substring(1, valor.Length - 2).Replace("''", "'")
                    End If
                    ' The name takes payIdValores.Count before the value is added, giving
                    ' consecutive indexes that keep both lists aligned for the parameter loop
                    ' below.
                    payIdParametros.Add("@payId" & payIdValores.Count.ToString)
                    payIdValores.Add(valor)
                Next
            End If
            ' With two ids this is "@payId0, @payId1", placed inside the IN (...) of the filtered
            ' queries; with none it is empty and only the unfiltered branches use it.
            Dim payIdLista As String = String.Join(", ", payIdParametros)

            ' Group 1 sees every user's rows; the other branch adds "IdUsuario IN" with the list
            ' built above.
            If IdGrupo <> 1 Then

                ' In each pair the equality test comes first. Because VB's = treats Nothing as "",
                ' a Nothing list lands here. The later IsNot String.Empty is a reference check,
                ' reached only when the list is non-empty.
                If pPayIdListString = String.Empty And pStatusType = "no procesados" Then
                    ' fecha is compared as its first ten characters in style 120 (yyyy-MM-dd).
                    ' BETWEEN therefore includes whole days at both ends, so a row late on the
                    ' final day still matches. The CONVERT of concepto to VARCHAR(MAX) lets
                    ' DISTINCT compare that column even if it is stored as a non-comparable legacy
                    ' type.
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3, cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE IdUsuario IN " & Usuarios & " and status = 'NO PROCESADO' AND convert(varchar(10),fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"
                ElseIf pPayIdListString IsNot String.Empty And pStatusType = "no procesados" Then
                    ' Both sides of the cat3 test are trimmed in the database, and cat3_t is
                    ' returned trimmed only in the filtered variants. The unfiltered variants
                    ' return it as stored.
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3,(LTRIM(RTRIM(cat3_t))) AS cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE IdUsuario IN " & Usuarios & " and status = 'NO PROCESADO' AND LTRIM(RTRIM(cat3)) IN (" & payIdLista & ") AND convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"
                ElseIf pPayIdListString = String.Empty And pStatusType = "procesados" Then
                    ' Same shape as the first query, with status 'PROCESADO' instead of 'NO
                    ' PROCESADO'.
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3, cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE IdUsuario IN " & Usuarios & " and status = 'PROCESADO' AND convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"
                ElseIf pPayIdListString IsNot String.Empty And pStatusType = "procesados" Then
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3,(LTRIM(RTRIM(cat3_t))) AS cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE IdUsuario IN " & Usuarios & " and status = 'PROCESADO' AND LTRIM(RTRIM(cat3)) IN (" & payIdLista & ") AND convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"

                ElseIf pPayIdListString <> String.Empty And pStatusType = "todos" Then
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3,(LTRIM(RTRIM(cat3_t))) AS cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE IdUsuario IN" & Usuarios & " and LTRIM(RTRIM(cat3)) IN (" & payIdLista & ") AND convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"
                ElseIf pPayIdListString = String.Empty And pStatusType = "todos" Then
                    ' Broadest restricted query: only the user list and the date range filter
                    ' rows.
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3, cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci,CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE IdUsuario IN " & Usuarios & " and convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"

                End If
            Else


                ' The six group-1 queries mirror those above, minus the IdUsuario condition.
                If pPayIdListString = String.Empty And pStatusType = "no procesados" Then
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3, cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE status = 'NO PROCESADO' AND convert(varchar(10),fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"

                ElseIf pPayIdListString IsNot String.Empty And pStatusType = "no procesados" Then
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3,(LTRIM(RTRIM(cat3_t))) AS cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE status = 'NO PROCESADO' AND LTRIM(RTRIM(cat3)) IN (" & payIdLista & ") AND convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"
                ElseIf pPayIdListString = String.Empty And pStatusType = "procesados" Then
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3, cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE status = 'PROCESADO' AND convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"
                ElseIf pPayIdListString IsNot String.Empty And pStatusType = "procesados" Then
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3,(LTRIM(RTRIM(cat3_t))) AS cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE status = 'PROCESADO' AND LTRIM(RTRIM(cat3)) IN (" & payIdLista & ") AND convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"

                ElseIf pPayIdListString <> String.Empty And pStatusType = "todos" Then
                    ' Only the cat3 list and the date range limit these rows.
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3,(LTRIM(RTRIM(cat3_t))) AS cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci, CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE LTRIM(RTRIM(cat3)) IN (" & payIdLista & ") AND convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"
                ElseIf pPayIdListString = String.Empty And pStatusType = "todos" Then
                    ' No user, status or id condition; every row in the date range is returned.
                    query = "SELECT DISTINCT id_trans, numero_proveedor, nombre_proveedor, numero_cliente, nombre_cliente, numero_factura, cat1, cat1_t, cat2, cat2_t, cat3, cat3_t, cat4, cat4_t, cat5, cat5_t, cat6, cat6_t, cat7, cat7_t, ta, asiento, unk1, fecha, periodo, branch, cuenta_t, ci,CONVERT(VARCHAR(MAX), concepto) as concepto, importe, usuario, status, FOLIOFISCAL as UUID_Factura, STATUSXML as status_xml, operacion, cancela_asiento, cancelado_por_asiento, asientorelacionado, cantidad_de_facturas, metodo_pago, forma_de_pago, UUID_Complemento, recuperacion_final, recuperado_por, vigencia, con_cancelaciones, moneda, tipo_cambio FROM TRANSFERENCIAPAGOS WHERE convert(varchar(10), fecha,120) BETWEEN '" + pFechaInicial.ToString("yyyy-MM-dd") + "' AND '" + pFechaFinal.ToString("yyyy-MM-dd") + "' order by id_trans asc"

                End If
            End If

        End Using
        ' Prints the final SQL text; parameter values are not part of it, only their @payId names.
        Console.WriteLine(query)

        ' Runs after the Using ends, so the profiles context is already disposed when the SQL
        ' connection opens.
        Await Conectar()
        Using cmd As New SqlCommand(query, _conexion)
            ' A timeout of zero makes the command wait without limit for the query to finish.
            cmd.CommandTimeout = 0
            ' Adds one parameter per placeholder in payIdLista, by shared index; with no ids the
            ' loop runs zero times. AddWithValue infers a string type from each String value.
            For iParametro As Integer = 0 To payIdValores.Count - 1
                cmd.Parameters.AddWithValue(payIdParametros(iParametro), payIdValores(iParametro))
            Next
            Using rdr As SqlDataReader = Await cmd.ExecuteReaderAsync()
                resultsTable = New DataTable

                ' Load reads every row and takes column names from the SELECT aliases, so callers
                ' see UUID_Factura and status_xml rather than the stored names.
                resultsTable.Load(rdr)
                ' These four columns are added after loading and stay DBNull in every row; this
                ' method never fills them.
                resultsTable.Columns.Add("rfc")
                resultsTable.Columns.Add("recuperacion")
                resultsTable.Columns.Add("responsable")
                resultsTable.Columns.Add("metodo_recuperacion")

                ' Load has already consumed all rows, so closing the connection here, before the
                ' reader is disposed, loses no data.
                CerrarConexion()

                Return resultsTable
            End Using
        End Using
    End Function


End Module
