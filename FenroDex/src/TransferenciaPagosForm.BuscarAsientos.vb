' Runs two passes on a background thread over the rows of BaseDeDatos.Tables(0), looking up
' pagoaAasientocontable records whose ID_CONTABILIDAD equals each row's "asiento" value. The first
' pass gathers every match for every row into _listaAsientos. The second pass relies on that list:
' for each row it appends the row's siguienteAsientosI, Dias and DiasReembolso values to
' ListaAsientosIzq. It then sorts the row's asiento, concepto and importe into one of two lists,
' based on the archivo, referencia and facturaUUID of the first matching record.
Imports System.Data.Entity.SqlServer


Partial Public Class TransferenciaPagosForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller's await completes only after both passes and the disposal of the context have
    ''' finished.
    ''' </summary>
    Private Async Function BuscarAsientos(DgvDatos As DevExpress.XtraGrid.GridControl) As Task

        ' The lambda runs on a thread-pool thread, so BaseDeDatos and ListaAsientosIzq are read
        ' and written from that thread, not the UI thread.
        Await Task.Run(Sub()



                           Dim foliofacrecuperado = New JContainer(Of String, String, String, String)
                           Dim asientos = New List(Of JContainer(Of String, String, String))
                           Dim asientos1216 = New List(Of JContainer(Of String, String, String))
                           Dim asientosizq = New List(Of JContainer(Of String, String, String))
                           Dim _listaAsientos = New List(Of pagoaAasientocontable)

                           ' Every query must be enumerated before End Using, because the context
                           ' is disposed there.
                           Using bd = New FenroDexEntities(connection.DB())


                               Dim asientosbuscar As IQueryable(Of pagoaAasientocontable)

                               _listaAsientos.Clear()
                               ' If two rows share an asiento value, the same records are added to
                               ' _listaAsientos twice.
                               For Each letra As DataRow In BaseDeDatos.Tables(0).Rows

                                   Dim Asiento = Convert.ToString(letra("asiento"))
                                   Dim concepto = Convert.ToString(letra("concepto"))
                                   Dim ImporteC = Convert.ToString(letra("importe"))


                                   ' The query is deferred and only hits the database when
                                   ' AddRange enumerates it.
                                   asientosbuscar = From c In bd.pagoaAasientocontable Where c.ID_CONTABILIDAD = Asiento


                                   _listaAsientos.AddRange(asientosbuscar)

                               Next


                               ' Walks the same rows in the same order as the first pass, after
                               ' _listaAsientos is complete.
                               For Each LetraCT As DataRow In BaseDeDatos.Tables(0).Rows

                                   Dim Asiento = Convert.ToString(LetraCT("asiento"))
                                   Dim concepto = Convert.ToString(LetraCT("concepto"))
                                   Dim ImporteC = Convert.ToString(LetraCT("importe"))

                                   ' Reset per row, so only ListaAsientosIzq keeps values across rows.
                                   foliofacrecuperado = New JContainer(Of String, String, String, String)
                                   asientos = New List(Of JContainer(Of String, String, String))
                                   asientos1216 = New List(Of JContainer(Of String, String, String))
                                   asientosizq = New List(Of JContainer(Of String, String, String))

                                   asientosbuscar = From c In bd.pagoaAasientocontable Where c.ID_CONTABILIDAD = Asiento


                                   'buscar en la tabla 
                                   ' Busqueda desde bancos 
                                   Dim ListadoPagosPorAsientoBancos = bd.pagoaAasientocontable.AsNoTracking().Where(Function(c) c.ID_CONTABILIDAD = Asiento).ToList().Take(3)
                                   ' ToList loads every match before Take(3), so the count is
                                   ' capped at 3; five matching records give 3 and none give 0.
                                   Dim Existe = bd.pagoaAasientocontable.AsNoTracking().Where(Function(c) c.ID_CONTABILIDAD = Asiento).ToList().Take(3).Count

                                   ' Nothing when no record matches, which selects the Else branch
                                   ' below; with no ordering, which record comes first is up to
                                   ' the database.
                                   Dim Referenciao1000 = bd.pagoaAasientocontable.AsNoTracking().Where(Function(c) c.ID_CONTABILIDAD = Asiento).FirstOrDefault()

                                   ' The row must have siguienteAsientosI, Dias and DiasReembolso
                                   ' columns, or the indexer throws.
                                   asientosizq.Add( _
                            New JContainer(Of String, String, String)(LetraCT("siguienteAsientosI").ToString(), LetraCT("Dias").ToString(), LetraCT("DiasReembolso").ToString()))

                                   ' This method never clears ListaAsientosIzq, so each call adds
                                   ' one entry per row on top of earlier ones.
                                   ListaAsientosIzq.AddRange(asientosizq)
                                   'Existe validacion entre una referencia 1000

                                   If Not (Referenciao1000 Is Nothing) Then
                                       ' A referencia of "1000" adds nothing to either list and
                                       ' leaves foliofacrecuperado at its reset value.
                                       If (Referenciao1000.referencia = "1000") Then
                                       Else
                                           ' The body tests Referenciao1000 rather than transito
                                           ' and exits at once, so it runs at most once and only
                                           ' when _listaAsientos is non-empty.
                                           For Each transito As pagoaAasientocontable In _listaAsientos
                                               ' Or does not short-circuit, so all three tests run;
                                               ' archivo "COJ", referencia "1216" or any UUID sends
                                               ' the row to asientos, and anything else sends it to
                                               ' asientos1216.
                                               If (Referenciao1000.archivo = "COJ" Or Referenciao1000.referencia = "1216" Or Referenciao1000.facturaUUID IsNot Nothing) Then
                                                   asientos.Add( _
                                            New JContainer(Of String, String, String)(Asiento, concepto, ImporteC))
                                               Else
                                                   asientos1216.Add( _
                                            New JContainer(Of String, String, String)(Asiento, concepto, ImporteC))
                                               End If

                                               Exit For
                                           Next
                                           ' Holds the matched record's asiento, UUID, RFC and
                                           ' archivo for this row.
                                           foliofacrecuperado = New JContainer(Of String, String, String, String)(Referenciao1000.asiento, Referenciao1000.facturaUUID, Referenciao1000.RFC, Referenciao1000.archivo)

                                       End If


                                   Else
                                       ' Filtered to this row's asiento, unlike the loop in the If
                                       ' branch.
                                       For Each transito As pagoaAasientocontable In _listaAsientos.Where(Function(t) t.ID_CONTABILIDAD = Asiento)

                                           ' Only the row's own first entry is tested here,
                                           ' because of the Exit For.
                                           If (transito.archivo = "COJ" Or transito.referencia = "1216" Or transito.facturaUUID IsNot Nothing) Then
                                               asientos.Add( _
                                            New JContainer(Of String, String, String)(Asiento, concepto, ImporteC))
                                           Else
                                               asientos1216.Add( _
                                            New JContainer(Of String, String, String)(Asiento, concepto, ImporteC))
                                           End If
                                           Exit For

                                       Next


                                       ' All four fields are set to "M" when no record matched
                                       ' this row.
                                       foliofacrecuperado = New JContainer(Of String, String, String, String)("M", "M", "M", "M")

                                   End If
                               Next

                           End Using
                       End Sub)

    End Function



End Class
