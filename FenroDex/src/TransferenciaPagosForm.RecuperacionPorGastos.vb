' Fills unprocessed grid rows with invoice data recovered from expense records that share the
' row's accounting entry (asiento). The method collects the grid's DataRows and keeps those still
' unassigned. For each one it queries the expense repository for candidate invoices, rejecting any
' whose folio fiscal already appears in TRANSFERENCIAPAGOS or in the form's
' ListaFoliosFiscalesFacturas. The chosen invoice's lineacontable is aligned with the unk1 of the
' entry's first valid stored transfer record and saved when it differs. Its folio, RFC, payment
' method and payment form are then copied into the row, which is marked MANUAL. Every DataRow
' access inside the row loop goes through Invoke when called off the UI thread.
Imports System.Text.RegularExpressions

Partial Public Class TransferenciaPagosForm
    Inherits Form

    ''' <summary>
    ''' Rows are taken from GridView1 at call time. Each qualifying row receives at most one
    ''' invoice, and a row with no acceptable candidate is left exactly as it was.
    ''' </summary>
    Private Sub RecuperaFacturasDeGastosPorAsiento(filas As List(Of DataRow))
        Dim registros_por_analizar_temporal As New List(Of DataRow)
        Dim registros_por_analizar As New List(Of DataRow)
        ' RowCount - 1 is the inclusive upper bound of the For loop. With an empty grid the range
        ' 0 To -1 runs zero times and the method does nothing.
        Dim total_filas As Integer = Me.GridView1.RowCount - 1
        For posicionFila = 0 To total_filas
            Dim currentRow = Me.GridView1.GetDataRow(posicionFila)
            registros_por_analizar_temporal.Add(currentRow)
        Next
        ' Keeps rows still awaiting recovery: status NO PROCESADO and no operacion or UUID_Factura
        ' yet. Convert.ToString turns DBNull into String.Empty, so rows with null cells pass. The
        ' loop iterates this snapshot, so rows filled later in the loop are not filtered again.
        registros_por_analizar = registros_por_analizar_temporal.Where(Function(x) Convert.ToString(x("status")) = "NO PROCESADO" And Convert.ToString(x("operacion")) Is String.Empty And Convert.ToString(x("UUID_Factura")) Is String.Empty).ToList()
        ' Both repositories stay open for the whole pass and are disposed when every row is done
        ' or an exception escapes. Changing a gasto loaded through gRep and then calling
        ' gRep.SaveChanges is how a recovered invoice's lineacontable reaches the store.
        Using context = New TPRep(), gRep = New GastosRep
            For Each l In registros_por_analizar
                Dim asiento_base = String.Empty
                Dim status_base = String.Empty
                Dim unk1_base = String.Empty
                Dim concepto_base = String.Empty
                ' Declared as String, so the 0 initializer becomes "0". The row's importe
                ' overwrites it before it is parsed.
                Dim importe_base As String = 0
                Dim importe_base_de = 0D
                ' Invoke blocks until the lambda has run on the UI thread, so the captured local
                ' already holds the cell value on the next line. Called from the UI thread, the
                ' cell is read directly.
                If Me.InvokeRequired Then
                    Me.Invoke(Sub() asiento_base = Convert.ToString(l("asiento")))
                Else
                    asiento_base = Convert.ToString(l("asiento"))
                End If
                If Me.InvokeRequired Then
                    Me.Invoke(Sub() concepto_base = Convert.ToString(l("concepto")))
                Else
                    concepto_base = Convert.ToString(l("concepto"))
                End If
                If Me.InvokeRequired Then
                    Me.Invoke(Sub() importe_base = Convert.ToString(l("importe")))
                Else
                    importe_base = Convert.ToString(l("importe"))
                End If
                ' TryParse uses the current culture. An empty or unparsable importe falls back to
                ' 0, which still passes the importe <= 0 test, so such rows are matched like a
                ' zero amount. Example: "-1500" gives -1500 and qualifies, while "250" gives 250
                ' and the row is skipped.
                If Not Decimal.TryParse(importe_base, importe_base_de) Then
                    importe_base_de = 0D
                End If
                If Me.InvokeRequired Then
                    Me.Invoke(Sub() asiento_base = Convert.ToString(l("asiento")))
                Else
                    asiento_base = Convert.ToString(l("asiento"))
                End If
                ' A concept counts as a cancellation, rejection or reclassification only if the
                ' keyword is followed by at least one digit. Example: "CANCELA ASIENTO 4521"
                ' matches and the row is skipped. "RECLASIFICACION DE GASTO" has no digit, does
                ' not match, and the row is still processed.
                Dim pattern As String = "(CANCEL|RECHAZO|RECLASIFICA)(.*?(\d+))"
                ' IgnoreCase lets "cancelado 12" match too. Multiline only changes ^ and $, which
                ' the pattern does not use. "." never crosses a newline, so "RECHAZO" on one line
                ' with the digits on the next does not match.
                Dim result = Regex.Match(concepto_base, pattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                If asiento_base = "40118734" Then
                    Console.WriteLine("Estoy en el asiento 40118734")
                End If
                status_base = Convert.ToString(l("status"))
                unk1_base = Convert.ToString(l("unk1"))
                ' Only rows with a numeric asiento, a zero or negative amount and no cancellation,
                ' rejection or reclassification reference in the concept are matched. All other rows
                ' pass through unchanged.
                If Not result.Success And importe_base_de <= 0 And IsNumeric(asiento_base) Then
                    ' An expense matches by exact numeric asiento, or when asientorelacionado
                    ' contains the entry as a substring, so entry "123" also matches a related
                    ' value of "41234". Users containing "herramienta" or "fondofijo" in any case,
                    ' empty or missing folios, and status "CANCELADA" are excluded. Ordering by
                    ' id_gast makes the lowest id win in the multi-candidate loop.
                    Dim consulta_gastos = (From c In gRep.gastos Where (c.asiento = CDbl(asiento_base) Or c.asientorelacionado.Contains(asiento_base)) _
                                 And c.usuario.ToLower.Contains("herramienta") = False _
                                 And c.usuario.ToLower.Contains("fondofijo") = False _
                                 And c.folio_fiscal <> "" _
                                 And c.etatus <> "CANCELADA" _
                                 And c.folio_fiscal <> Nothing Order By c.id_gast)
                    ' Counts every expense tied to the entry without the user, folio and status
                    ' exclusions; this count becomes cantidad_de_facturas. Example: three expenses
                    ' on the entry, one CANCELADA and one with an empty folio, give one candidate
                    ' in consulta_gastos but a count of 3 here. The query is deferred, so every
                    ' Count below queries the store again.
                    Dim elementos_update = (From c In gRep.gastos Where c.asiento = CDbl(asiento_base) Or c.asientorelacionado.Contains(asiento_base) = True)
                    ' Count runs the candidate query. Zero candidates leave the row untouched, one
                    ' takes the direct path, and more than one go to the loop that tries them in
                    ' id_gast order.
                    If consulta_gastos.Count = 1 Then
                        ' FirstOrDefault runs the query again, so the Nothing check covers a
                        ' candidate that no longer matches by the time of this second query.
                        Dim gasto As gastos = consulta_gastos.FirstOrDefault
                        If gasto IsNot Nothing Then
                            ' The folio is rejected if any stored transfer record already carries
                            ' it, compared case-insensitively through ToUpper. It is also rejected
                            ' if an earlier row or call claimed it in ListaFoliosFiscalesFacturas,
                            ' which holds upper-cased folios. In either case the row keeps its
                            ' empty UUID_Factura.
                            If Not context.TRANSFERENCIAPAGOS.Any(Function(x) x.FOLIOFISCAL.ToUpper = gasto.folio_fiscal.ToUpper) And Not Me.ListaFoliosFiscalesFacturas.Contains(gasto.folio_fiscal.ToUpper) Then
                                ' pasesDelAsiento depends only on the row's asiento, not on the invoice. The
                                ' first stored transfer record that is not a cancellation,
                                ' rejection or reclassification supplies the unk1 value copied
                                ' into the invoice's lineacontable.
                                Dim pasesDelAsiento = (From c In context.TRANSFERENCIAPAGOS Where c.asiento = CDbl(asiento_base) Order By c.id_trans).ToList
                                ' Copied into locals so the Invoke lambdas below capture plain
                                ' values. foliofiscal is upper-cased to match how claimed folios
                                ' are stored in the list.
                                Dim asientorelacionado = gasto.asientorelacionado
                                Dim foliofiscal = gasto.folio_fiscal.ToUpper
                                Dim usuarioGasto = gasto.usuario
                                Dim rfcGasto = gasto.rfc
                                ' Here the exclusion is a plain case-insensitive substring test
                                ' that needs no digit, so it excludes more than the regex applied
                                ' to the grid concept. pasesDelAsiento is already a list, so ToUpper runs in
                                ' memory and a stored record with a null concepto throws
                                ' NullReferenceException.
                                Dim pasesValidos = pasesDelAsiento.Where(Function(x) Not x.concepto.ToUpper.Contains("CANCEL") And Not x.concepto.ToUpper.Contains("RECHAZO") And Not x.concepto.ToUpper.Contains("RECLASIFICA"))
                                ' FirstOrDefault follows the id_trans order, so the qualifying
                                ' record with the lowest id_trans supplies unk1. Nothing means the
                                ' entry has no stored record, or only cancellations, rejections
                                ' and reclassifications, and the row is left as is.
                                Dim primerPaseValido = pasesValidos.FirstOrDefault
                                If primerPaseValido IsNot Nothing Then
                                    If Not Me.ListaFoliosFiscalesFacturas.Contains(gasto.folio_fiscal.ToUpper) Then
                                        ' The two branches differ only in the database write. When
                                        ' lineacontable already equals unk1 nothing is saved;
                                        ' otherwise it is overwritten and saved before the row is
                                        ' filled. Either way the folio is claimed first, so no
                                        ' later row can take it.
                                        If Not primerPaseValido.unk1 = gasto.lineacontable Then
                                            ' Claiming happens before the save, so if SaveChanges
                                            ' throws, the folio stays in the list. The exception
                                            ' then leaves the whole pass with earlier rows already
                                            ' saved and filled.
                                            Me.ListaFoliosFiscalesFacturas.Add(gasto.folio_fiscal.ToUpper)
                                            gasto.lineacontable = primerPaseValido.unk1
                                            ' SaveChanges runs once per recovered invoice, and the
                                            ' grid row is filled only after it returns.
                                            gRep.SaveChanges()
                                            If Me.InvokeRequired Then
                                                ' In Visual Basic a string compared "= Nothing" is
                                                ' also true for an empty string, so both null and ""
                                                ' are written as Nothing. Any other value is
                                                ' trimmed, for example " 4521 " becomes "4521".
                                                Me.Invoke(Sub() l("asientorelacionado") = If(asientorelacionado = Nothing, Nothing, asientorelacionado.Trim))
                                            Else
                                                l("asientorelacionado") = If(asientorelacionado = Nothing, Nothing, asientorelacionado.Trim)
                                            End If
                                            If Me.InvokeRequired Then
                                                Me.Invoke(Sub() l("UUID_Factura") = foliofiscal)
                                            Else
                                                l("UUID_Factura") = foliofiscal
                                            End If
                                            If Me.InvokeRequired Then
                                                Me.Invoke(Sub() l("rfc") = rfcGasto)
                                            Else
                                                l("rfc") = rfcGasto
                                            End If
                                            If Me.InvokeRequired Then
                                                ' The Count inside the lambda re-executes
                                                ' elementos_update. When marshalled, that database
                                                ' query therefore runs on the UI thread.
                                                Me.Invoke(Sub() l("cantidad_de_facturas") = elementos_update.Count)
                                            Else
                                                l("cantidad_de_facturas") = elementos_update.Count
                                            End If
                                            ' Reads back the folio just written. Because the
                                            ' candidate query excludes empty folios, the value is
                                            ' non-empty and the payment fields below are filled.
                                            Dim value = String.Empty
                                            If Me.InvokeRequired Then
                                                Me.Invoke(Sub() value = System.Convert.ToString(l("UUID_Factura")).ToUpper)
                                            Else
                                                value = System.Convert.ToString(l("UUID_Factura")).ToUpper
                                            End If
                                            If Not value Is String.Empty Then
                                                Dim val = Nothing
                                                Dim formaPagoTemp = Nothing
                                                Dim clave = 0
                                                ' Normalizes metodo_pago case-insensitively:
                                                ' pagoenunasolaexhibicion or pue become PUE, and
                                                ' pagoenparcialidadesodiferido or ppd become PPD.
                                                ' Example: "PagoEnUnaSolaExhibicion" and "Pue" both
                                                ' give PUE. Any other text, or an empty value,
                                                ' leaves val as Nothing.
                                                If Not String.IsNullOrEmpty(gasto.metodo_pago) Then
                                                    If gasto.metodo_pago.ToLower = "pagoenunasolaexhibicion" Or gasto.metodo_pago.ToLower = "pue" Then
                                                        val = "PUE"
                                                    ElseIf gasto.metodo_pago.ToLower = "pagoenparcialidadesodiferido" Or gasto.metodo_pago.ToLower = "ppd" Then
                                                        val = "PPD"
                                                    End If
                                                End If
                                                ' The row receives val whether or not one of the
                                                ' four spellings matched.
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("metodo_pago") = val)
                                                Else
                                                    l("metodo_pago") = val
                                                End If
                                                If Not String.IsNullOrEmpty(gasto.forma_de_pago) Then
                                                    ' Whitespace and leading zeros are stripped before
                                                    ' parsing, so "03" and " 3" both look up key 3.
                                                    ' Example: "00" trims to "", fails to parse, and the
                                                    ' raw "00" is copied by the Else branch.
                                                    If Integer.TryParse(gasto.forma_de_pago.Trim.TrimStart("0"), clave) Then
                                                        ' A parsed number that is a key of
                                                        ' Constants.FormasDePago writes that entry. A number
                                                        ' that is not a key leaves forma_de_pago on the row
                                                        ' unchanged.
                                                        If Constants.FormasDePago.TryGetValue(clave, formaPagoTemp) Then
                                                            If Me.InvokeRequired Then
                                                                Me.Invoke(Sub() l("forma_de_pago") = formaPagoTemp)
                                                            Else
                                                                l("forma_de_pago") = formaPagoTemp
                                                            End If
                                                        End If
                                                    Else
                                                        ' Text that is not a whole number, such as a
                                                        ' description, is copied to the row exactly as
                                                        ' stored on the expense.
                                                        If Me.InvokeRequired Then
                                                            Me.Invoke(Sub() l("forma_de_pago") = gasto.forma_de_pago)
                                                        Else
                                                            l("forma_de_pago") = gasto.forma_de_pago
                                                        End If
                                                    End If
                                                End If
                                                ' recuperado_por records the user of the expense
                                                ' that supplied the invoice, and recuperacion_final
                                                ' marks the row MANUAL. These are the last writes
                                                ' for a recovered row.
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("recuperado_por") = usuarioGasto)
                                                Else
                                                    l("recuperado_por") = usuarioGasto
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("recuperacion_final") = "MANUAL")
                                                Else
                                                    l("recuperacion_final") = "MANUAL"
                                                End If
                                            End If
                                        ElseIf primerPaseValido.unk1 = gasto.lineacontable Then
                                            Me.ListaFoliosFiscalesFacturas.Add(gasto.folio_fiscal.ToUpper)
                                            If Me.InvokeRequired Then
                                                Me.Invoke(Sub() l("asientorelacionado") = If(asientorelacionado = Nothing, Nothing, asientorelacionado.Trim))
                                            Else
                                                l("asientorelacionado") = If(asientorelacionado = Nothing, Nothing, asientorelacionado.Trim)
                                            End If
                                            If Me.InvokeRequired Then
                                                Me.Invoke(Sub() l("UUID_Factura") = foliofiscal)
                                            Else
                                                l("UUID_Factura") = foliofiscal
                                            End If
                                            If Me.InvokeRequired Then
                                                Me.Invoke(Sub() l("cantidad_de_facturas") = elementos_update.Count)
                                            Else
                                                l("cantidad_de_facturas") = elementos_update.Count
                                            End If
                                            If Me.InvokeRequired Then
                                                Me.Invoke(Sub() l("rfc") = rfcGasto)
                                            Else
                                                l("rfc") = rfcGasto
                                            End If
                                            Dim value = String.Empty
                                            If Me.InvokeRequired Then
                                                Me.Invoke(Sub() value = System.Convert.ToString(l("UUID_Factura")).ToUpper)
                                            Else
                                                value = System.Convert.ToString(l("UUID_Factura")).ToUpper
                                            End If
                                            If Not value Is String.Empty Then
                                                Dim val = Nothing
                                                Dim formaPagoTemp = Nothing
                                                Dim clave = 0
                                                If Not String.IsNullOrEmpty(gasto.metodo_pago) Then
                                                    If gasto.metodo_pago.ToLower = "pagoenunasolaexhibicion" Or gasto.metodo_pago.ToLower = "pue" Then
                                                        val = "PUE"
                                                    ElseIf gasto.metodo_pago.ToLower = "pagoenparcialidadesodiferido" Or gasto.metodo_pago.ToLower = "ppd" Then
                                                        val = "PPD"
                                                    End If
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("metodo_pago") = val)
                                                Else
                                                    l("metodo_pago") = val
                                                End If
                                                If Not String.IsNullOrEmpty(gasto.forma_de_pago) Then
                                                    If Integer.TryParse(gasto.forma_de_pago.Trim.TrimStart("0"), clave) Then
                                                        If Constants.FormasDePago.TryGetValue(clave, formaPagoTemp) Then
                                                            If Me.InvokeRequired Then
                                                                Me.Invoke(Sub() l("forma_de_pago") = formaPagoTemp)
                                                            Else
                                                                l("forma_de_pago") = formaPagoTemp
                                                            End If
                                                        End If
                                                    Else
                                                        If Me.InvokeRequired Then
                                                            Me.Invoke(Sub() l("forma_de_pago") = gasto.forma_de_pago)
                                                        Else
                                                            l("forma_de_pago") = gasto.forma_de_pago
                                                        End If
                                                    End If
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("recuperado_por") = usuarioGasto)
                                                Else
                                                    l("recuperado_por") = usuarioGasto
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("recuperacion_final") = "MANUAL")
                                                Else
                                                    l("recuperacion_final") = "MANUAL"
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ElseIf consulta_gastos.Count > 1 Then
                        ' Candidates are consumed from the front of listadeGastos, which keeps
                        ' id_gast order. analizado_array becomes True once one invoice has been
                        ' assigned, so at most one candidate is used per row.
                        Dim analizado_array As Boolean = False
                        ' ToList loads the candidates once. The removals below affect only this
                        ' in-memory list, not the store.
                        Dim listadeGastos = consulta_gastos.ToList
                        While analizado_array = False
                            Dim gastosX As gastos = listadeGastos.FirstOrDefault
                            If gastosX IsNot Nothing Then
                                ' Same checks as the single-candidate path. A folio that is
                                ' already stored or claimed is dropped and the next lowest id_gast
                                ' is tried. Example: with candidates 10 and 12, where 10's folio
                                ' is already in TRANSFERENCIAPAGOS, 10 is removed and 12 is
                                ' examined on the next iteration.
                                If Not context.TRANSFERENCIAPAGOS.Any(Function(x) x.FOLIOFISCAL.ToUpper = gastosX.folio_fiscal.ToUpper) And Not Me.ListaFoliosFiscalesFacturas.Contains(gastosX.folio_fiscal.ToUpper) Then
                                    ' Unlike the single-candidate path, this query has no Order
                                    ' By. Which stored record counts as the first valid one
                                    ' follows the order the store returns.
                                    Dim pasesDelAsiento = (From c In context.TRANSFERENCIAPAGOS Where c.asiento = CDbl(asiento_base)).ToList
                                    Dim asientorelacionado = gastosX.asientorelacionado
                                    Dim foliofiscal = gastosX.folio_fiscal.ToUpper
                                    Dim usuarioGasto = gastosX.usuario
                                    Dim rfcGasto = gastosX.rfc
                                    Dim pasesValidos = pasesDelAsiento.Where(Function(x) Not x.concepto.ToUpper.Contains("CANCEL") And Not x.concepto.ToUpper.Contains("RECHAZO") And Not x.concepto.ToUpper.Contains("RECLASIFICA"))
                                    Dim primerPaseValido = pasesValidos.FirstOrDefault
                                    If primerPaseValido IsNot Nothing Then
                                        If Not Me.ListaFoliosFiscalesFacturas.Contains(gastosX.folio_fiscal.ToUpper) Then
                                            ' Both branches set analizado_array and so end the
                                            ' loop after this invoice. The row-filling steps match
                                            ' the single-candidate path.
                                            If Not primerPaseValido.unk1 = gastosX.lineacontable Then
                                                Me.ListaFoliosFiscalesFacturas.Add(gastosX.folio_fiscal.ToUpper)
                                                gastosX.lineacontable = primerPaseValido.unk1
                                                gRep.SaveChanges()
                                                If Me.InvokeRequired Then
                                                    ' Here asientorelacionado is copied untrimmed, and
                                                    ' an empty value stays empty instead of becoming
                                                    ' Nothing as in the single-candidate path.
                                                    Me.Invoke(Sub() l("asientorelacionado") = asientorelacionado)
                                                Else
                                                    l("asientorelacionado") = asientorelacionado
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("UUID_Factura") = foliofiscal)
                                                Else
                                                    l("UUID_Factura") = foliofiscal
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("cantidad_de_facturas") = elementos_update.Count)
                                                Else
                                                    l("cantidad_de_facturas") = elementos_update.Count
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("rfc") = rfcGasto)
                                                Else
                                                    l("rfc") = rfcGasto
                                                End If
                                                Dim value = String.Empty
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() value = System.Convert.ToString(l("UUID_Factura")).ToUpper)
                                                Else
                                                    value = System.Convert.ToString(l("UUID_Factura")).ToUpper
                                                End If
                                                If Not value Is String.Empty Then
                                                    Dim val = Nothing
                                                    Dim formaPagoTemp = Nothing
                                                    Dim clave = 0
                                                    If Not String.IsNullOrEmpty(gastosX.metodo_pago) Then
                                                        If gastosX.metodo_pago.ToLower = "pagoenunasolaexhibicion" Or gastosX.metodo_pago.ToLower = "pue" Then
                                                            val = "PUE"
                                                        ElseIf gastosX.metodo_pago.ToLower = "pagoenparcialidadesodiferido" Or gastosX.metodo_pago.ToLower = "ppd" Then
                                                            val = "PPD"
                                                        End If
                                                    End If
                                                    If Me.InvokeRequired Then
                                                        Me.Invoke(Sub() l("metodo_pago") = val)
                                                    Else
                                                        l("metodo_pago") = val
                                                    End If
                                                    If Not String.IsNullOrEmpty(gastosX.forma_de_pago) Then
                                                        If Integer.TryParse(gastosX.forma_de_pago.Trim.TrimStart("0"), clave) Then
                                                            If Constants.FormasDePago.TryGetValue(clave, formaPagoTemp) Then
                                                                If Me.InvokeRequired Then
                                                                    Me.Invoke(Sub() l("forma_de_pago") = formaPagoTemp)
                                                                Else
                                                                    l("forma_de_pago") = formaPagoTemp
                                                                End If
                                                            End If
                                                        Else
                                                            If Me.InvokeRequired Then
                                                                Me.Invoke(Sub() l("forma_de_pago") = gastosX.forma_de_pago)
                                                            Else
                                                                l("forma_de_pago") = gastosX.forma_de_pago
                                                            End If
                                                        End If
                                                    End If
                                                    If Me.InvokeRequired Then
                                                        Me.Invoke(Sub() l("recuperado_por") = usuarioGasto)
                                                    Else
                                                        l("recuperado_por") = usuarioGasto
                                                    End If
                                                    If Me.InvokeRequired Then
                                                        Me.Invoke(Sub() l("recuperacion_final") = "MANUAL")
                                                    Else
                                                        l("recuperacion_final") = "MANUAL"
                                                    End If
                                                End If
                                                ' Setting the flag here, and at the end of the next
                                                ' branch, is the normal way out of the loop after a
                                                ' successful match.
                                                analizado_array = True
                                            ElseIf primerPaseValido.unk1 = gastosX.lineacontable Then
                                                Me.ListaFoliosFiscalesFacturas.Add(gastosX.folio_fiscal.ToUpper)
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("asientorelacionado") = asientorelacionado)
                                                Else
                                                    l("asientorelacionado") = asientorelacionado
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("UUID_Factura") = foliofiscal)
                                                Else
                                                    l("UUID_Factura") = foliofiscal
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("cantidad_de_facturas") = elementos_update.Count)
                                                Else
                                                    l("cantidad_de_facturas") = elementos_update.Count
                                                End If
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() l("rfc") = rfcGasto)
                                                Else
                                                    l("rfc") = rfcGasto
                                                End If
                                                Dim value = String.Empty
                                                If Me.InvokeRequired Then
                                                    Me.Invoke(Sub() value = System.Convert.ToString(l("UUID_Factura")).ToUpper)
                                                Else
                                                    value = System.Convert.ToString(l("UUID_Factura")).ToUpper
                                                End If
                                                If Not value Is String.Empty Then
                                                    Dim val = Nothing
                                                    Dim formaPagoTemp = Nothing
                                                    Dim clave = 0
                                                    If Not String.IsNullOrEmpty(gastosX.metodo_pago) Then
                                                        If gastosX.metodo_pago.ToLower = "pagoenunasolaexhibicion" Or gastosX.metodo_pago.ToLower = "pue" Then
                                                            val = "PUE"
                                                        ElseIf gastosX.metodo_pago.ToLower = "pagoenparcialidadesodiferido" Or gastosX.metodo_pago.ToLower = "ppd" Then
                                                            val = "PPD"
                                                        End If
                                                    End If
                                                    If Me.InvokeRequired Then
                                                        Me.Invoke(Sub() l("metodo_pago") = val)
                                                    Else
                                                        l("metodo_pago") = val
                                                    End If
                                                    If Not String.IsNullOrEmpty(gastosX.forma_de_pago) Then
                                                        If Integer.TryParse(gastosX.forma_de_pago.Trim.TrimStart("0"), clave) Then
                                                            If Constants.FormasDePago.TryGetValue(clave, formaPagoTemp) Then
                                                                If Me.InvokeRequired Then
                                                                    Me.Invoke(Sub() l("forma_de_pago") = formaPagoTemp)
                                                                Else
                                                                    l("forma_de_pago") = formaPagoTemp
                                                                End If
                                                            End If
                                                        Else
                                                            If Me.InvokeRequired Then
                                                                Me.Invoke(Sub() l("forma_de_pago") = gastosX.forma_de_pago)
                                                            Else
                                                                l("forma_de_pago") = gastosX.forma_de_pago
                                                            End If
                                                        End If
                                                    End If
                                                    If Me.InvokeRequired Then
                                                        Me.Invoke(Sub() l("recuperado_por") = usuarioGasto)
                                                    Else
                                                        l("recuperado_por") = usuarioGasto
                                                    End If
                                                    If Me.InvokeRequired Then
                                                        Me.Invoke(Sub() l("recuperacion_final") = "MANUAL")
                                                    Else
                                                        l("recuperacion_final") = "MANUAL"
                                                    End If
                                                End If
                                                analizado_array = True
                                            End If
                                        End If
                                    Else
                                        ' Leaving the loop instead of trying the next candidate
                                        ' loses nothing: pasesDelAsiento depends only on asiento_base, so
                                        ' every remaining invoice would find no stored record
                                        ' either.
                                        Exit While
                                    End If
                                Else
                                    ' Removing the rejected candidate makes each iteration either
                                    ' assign, exit or shrink the list. Once the list is empty,
                                    ' FirstOrDefault returns Nothing.
                                    listadeGastos.Remove(gastosX)
                                End If
                            Else
                                ' Every candidate was rejected, so the row stays unassigned and
                                ' the next grid row is processed.
                                Exit While
                            End If
                        End While
                    End If
                End If
            Next
        End Using
    End Sub

End Class
