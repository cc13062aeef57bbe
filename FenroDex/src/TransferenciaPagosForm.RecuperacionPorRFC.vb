' Links bank-movement rows shown in GridView1 to invoices in enc_facturas. It reads an RFC-shaped
' issuer code from each row's concept text and looks for an uncancelled invoice from that issuer
' near the movement's date and amount. RecuperaManualMetodoRFC first picks unprocessed rows
' flagged for recovery, then skips reversal-like concepts and positive amounts. It branches on the
' cat3 prefix: GE rows need an exact total within ToleranciaGEDiasBusqueda days, while OC rows
' accept a total within ToleranciaOCPorcentajeImporteBusqueda percent and ToleranciaOCDiasBusqueda
' days. An invoice is taken only if its folio_fiscal is in neither TRANSFERENCIAPAGOS nor the
' shared ListaFoliosFiscalesFacturas, which the method then extends. Each grid DataRow access goes
' through Invoke when needed, so the method works whether or not it is called on the UI thread.
Imports System.Data.Entity
Imports FenroDex.ConektaAPI
Imports FenroDex.ConektaAPI.Base
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid
Imports System.Web
Imports FenroDex.EncFacturasEntities
Imports MoreLinq
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class TransferenciaPagosForm
    Inherits Form

#Region "MetodoRecuperaArchivosManualRFC"
    ''' <summary>
    ''' Works directly on the DataRow objects behind the grid, so every field it sets lands in the
    ''' bound table and shows in the grid; the code here only reads from the databases and writes
    ''' nothing back to them. Rows it matches get a UUID_Factura and so fail the filter below on a
    ''' later run, which means repeating the method only retries rows still unmatched.
    ''' </summary>
    Private Sub RecuperaManualMetodoRFC()
        Dim lista As List(Of DataRow) = New List(Of DataRow)
        Dim ListaTemp As List(Of DataRow) = New List(Of DataRow)

        ' Walks the view's row handles from 0 to RowCount - 1 and takes the DataRow behind each
        ' one.
        For i As Integer = 0 To GridView1.RowCount - 1
            Dim row As DataRow
            row = GridView1.GetDataRow(i)
            lista.Add(row)
        Next

        ' Candidate rows have status NO PROCESADO, recuperacion set to Si, empty operacion and
        ' UUID_Factura, and a concept that does not mention fondo fijo in any letter case.
        ' Convert.ToString turns DBNull into an empty string, so null columns count as empty in
        ' these tests.
        ListaTemp = lista.Where(Function(x) Convert.ToString(x("status")) = "NO PROCESADO" And
                                                Convert.ToString(x("recuperacion")) = "Si" And
                                                Convert.ToString(x("operacion")) Is String.Empty And
                                                Convert.ToString(x("UUID_Factura")) = "" And
                                                Not Convert.ToString(x("concepto")).ToLower.Contains("fondo fijo")).ToList

        ' Matches an RFC layout: three or four capital letters (Ñ and & allowed), a YYMMDD date
        ' with month 01-12 and day 01-31, two letters or digits, then a final A or digit. Each
        ' block may be separated by a space, a hyphen or both. For example, ABC 850101-XY9 in a
        ' concept matches and becomes ABC850101XY9 once separators are removed. The pattern is
        ' case-sensitive, so a lower-case code is not found.
        Dim Patron As String = "([A-ZÑ&]{3,4}) ?(?:- ?)?(\d{2}(?:0[1-9]|1[0-2])(?:0[1-9]|[12]\d|3[01])) ?(?:- ?)?([A-Z\d]{2})([A\d])"

        ' One invoice context serves every row; a CommandTimeout of 0 lets the enc_facturas
        ' queries run with no time limit.
        Using dbom As New EncFacturasEntities
            dbom.Database.CommandTimeout = 0

            ' Rows are handled in grid order, and that order matters: an invoice taken by an
            ' earlier row is no longer offered to later rows.
            For Each row As DataRow In ListaTemp
                Dim Concepto As String = String.Empty
                Dim CAT3 As String = String.Empty
                Dim Asiento As String = String.Empty
                Dim ImporteString As String = String.Empty
                Dim importeDec As Decimal = 0

                ' Column reads and writes go through Invoke when InvokeRequired, so the grid-bound
                ' row is touched only on the UI thread. The locals set inside the lambda can be
                ' read right after, because Invoke waits for the delegate to finish.
                If InvokeRequired Then
                    Invoke(Sub()
                               Asiento = Convert.ToString(row("asiento"))
                           End Sub)
                Else
                    Asiento = Convert.ToString(row("asiento"))
                End If

                If Asiento = "40117899" Then
                    Console.WriteLine("Estoy en el asiento 40117899")
                End If

                If InvokeRequired Then
                    Invoke(Sub()
                               CAT3 = Convert.ToString(row("cat3"))
                           End Sub)
                Else
                    CAT3 = Convert.ToString(row("cat3"))
                End If

                If InvokeRequired Then
                    Invoke(Sub()
                               ImporteString = Convert.ToString(row("importe"))
                           End Sub)
                Else
                    ImporteString = Convert.ToString(row("importe"))
                End If

                ' An empty or non-numeric importe becomes 0, which still passes the <= 0 test
                ' below and leads to a search for invoices totalling 0.
                If Not Decimal.TryParse(ImporteString, importeDec) Then
                    importeDec = 0
                End If

                If InvokeRequired Then
                    Invoke(Sub()
                               Concepto = Convert.ToString(row("concepto"))
                           End Sub)
                Else
                    Concepto = Convert.ToString(row("concepto"))
                End If

                Dim id_trans As Integer = 0
                If InvokeRequired Then
                    Invoke(Sub()
                               id_trans = Convert.ToInt32(row("id_trans"))
                           End Sub)
                Else
                    id_trans = Convert.ToInt32(row("id_trans"))
                End If

                'Busqueda 1era pasada en facturas con RFC .*OC
                Dim FolioCaCoMatch As Match = Regex.Match(Concepto, "(CANCEL|RECHAZO|RECLASIFICA)(.*?(\d+))", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                ' Only rows with an importe of zero or less are searched, and only if the concept
                ' has no CANCEL, RECHAZO or RECLASIFICA followed later by a digit. Case is
                ' ignored, so Cancelacion 4471 excludes the row, while a bare CANCELADO with no
                ' digit after it does not. Excluded rows are left untouched.
                If Not FolioCaCoMatch.Success And importeDec <= 0 Then
                    Dim DiaFechaEnc As DateTime = Nothing
                    Dim ImporteDecEnc As Decimal
                    Dim ImporteDecEncNeg As Decimal
                    ImporteDecEnc = 0
                    ImporteDecEncNeg = 0

                    If InvokeRequired Then
                        Invoke(Sub()
                                   ImporteDecEnc = importeDec
                               End Sub)
                    Else
                        ImporteDecEnc = importeDec
                    End If

                    If InvokeRequired Then
                        Invoke(Sub()
                                   DiaFechaEnc = Convert.ToDateTime(row("fecha"))
                               End Sub)
                    Else
                        DiaFechaEnc = Convert.ToDateTime(row("fecha"))
                    End If

                    ' The search compares enc_facturas.total with the absolute value, so an
                    ' importe of -1500.50 looks for invoices around 1500.50.
                    ImporteDecEncNeg = Math.Abs(ImporteDecEnc)

                    ' The branch depends on the trimmed cat3 prefix, and StartsWith is
                    ' case-sensitive. A cat3 starting with neither GE nor OC, including a
                    ' lower-case ge or oc, gets no search at all.
                    If CAT3.Trim.StartsWith("GE") Then
                        ' The GE window is the statement date plus or minus
                        ' ToleranciaGEDiasBusqueda days, bounds included, and it keeps the
                        ' statement's time of day. With a tolerance of 3 and a midnight date on
                        ' the 10th, invoices from midnight on the 7th to midnight on the 13th
                        ' qualify, and one issued later on the 13th falls outside.
                        Dim fechaMaxGE As DateTime = DiaFechaEnc.AddDays(ToleranciaGEDiasBusqueda)
                        Dim fechaMinGE As DateTime = DiaFechaEnc.AddDays(-1 * ToleranciaGEDiasBusqueda)

                        ' The spaces and hyphens that the pattern accepts between the parts are
                        ' dropped, so the RFC compares with em_rfc as it is stored.
                        Dim ConceptoRFCGEMatch As Match = Regex.Match(Concepto, Patron)
                        Dim ConceptoRFCGE As String = ConceptoRFCGEMatch.Value.Replace(" ", "").Replace("-", "") 'RFC completo

                        ' If the concept holds no RFC, the GE row stays unmatched.
                        If ConceptoRFCGEMatch.Success Then
                            ' For GE, the total must equal the absolute importe exactly, em_rfc
                            ' must equal the extracted RFC, and vigencia must differ from
                            ' CANCELADA. The result is materialised into a list so rejected
                            ' candidates can be removed from it one at a time.
                            Dim Enc = dbom.enc_facturas.Where(Function(x) (x.fecha_factura >= fechaMinGE And x.fecha_factura <= fechaMaxGE And (x.total = ImporteDecEncNeg) And (x.em_rfc = ConceptoRFCGE) And x.vigencia <> "CANCELADA")).ToList
                            Dim flgrowfound As Boolean = False
                            ' Repeats until a candidate is accepted or Enc runs out. Each pass
                            ' either sets flgrowfound or removes one invoice from Enc, so the loop
                            ' always ends.
                            Do While flgrowfound = False

                                'Zona buscar por fecha en xml
                                'Seleccionar el xml que tenga la fecha mas cercana
                                'Una vez encontrada la fecha mas cercana, se verifica que no se este usando para recuperar otra transaccion. Verificando que no este en el sistema

                                ''-----Aqui hay que buscar el importe en las posiciones de retencion, y mas arriba en donde se encuentran las percepciones

                                'Verificar que la fecha si este dentro de la tolerancia
                                Dim xmlMindtfecha As List(Of enc_facturas) = Enc.MinBy(Function(x) x.total).MinBy(Function(x) x.fecha_factura).OrderBy(Function(x) x.fecha_factura).ToList()

                                ' The MoreLinq MinBy calls above keep every invoice tied for the
                                ' smallest total and, among those, every one tied for the earliest
                                ' fecha_factura. The earliest invoice in the window is therefore
                                ' tried first; for GE all totals are equal, so only the date
                                ' decides. An empty Enc yields an empty list and ends the search
                                ' with the row unmatched.
                                If xmlMindtfecha.Count = 0 Then Exit Do

                                Dim ElegidoxmlMindtfecha As enc_facturas = xmlMindtfecha.FirstOrDefault

                                If Not ElegidoxmlMindtfecha Is Nothing Then
                                    ' A fresh TPRep context is opened for each candidate and
                                    ' disposed before the next pass.
                                    Using dbot As New TPRep
                                        ' Existe is true when a saved TRANSFERENCIAPAGOS row
                                        ' already carries this folio, with both sides compared in
                                        ' upper case.
                                        Dim Existe = dbot.TRANSFERENCIAPAGOS.Any(Function(x) (x.FOLIOFISCAL.ToUpper = ElegidoxmlMindtfecha.folio_fiscal.ToUpper))

                                        ' Rejects a folio already stored in the database or
                                        ' already given to an earlier row in this run, so the same
                                        ' invoice is not assigned to two movements. The list holds
                                        ' upper-case folios, which matches how they are added
                                        ' below.
                                        If ListaFoliosFiscalesFacturas.Contains(ElegidoxmlMindtfecha.folio_fiscal.ToUpper) = False AndAlso Existe = False Then
                                            If InvokeRequired Then
                                                Invoke(Sub()
                                                           ' UUID_Factura is stored in upper case, then read
                                                           ' back; the remaining fields are filled only if that
                                                           ' value is not empty.
                                                           row("UUID_Factura") = ElegidoxmlMindtfecha.folio_fiscal.ToUpper
                                                       End Sub)
                                            Else
                                                row("UUID_Factura") = ElegidoxmlMindtfecha.folio_fiscal.ToUpper
                                            End If

                                            Dim UUID As String = String.Empty
                                            If InvokeRequired Then
                                                Invoke(Sub()
                                                           UUID = Convert.ToString(row("UUID_Factura"))
                                                           UUID = UUID.ToUpper
                                                       End Sub)
                                            Else
                                                UUID = Convert.ToString(row("UUID_Factura")).ToUpper
                                            End If

                                            'Actualizar los datos
                                            If Not UUID Is String.Empty Then
                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("status_xml") = "ENCONTRADO2"
                                                           End Sub)
                                                Else
                                                    row("status_xml") = "ENCONTRADO2"
                                                End If

                                                Dim metodo_pago As String = String.Empty
                                                Dim forma_de_pago As String = String.Empty
                                                Dim forma_procesada As Integer = 0

                                                ' Accepts both the spelled-out and the short code
                                                ' form of metodopago in any case. Any other value
                                                ' leaves metodo_pago empty, and that empty string is
                                                ' still written to the row.
                                                If ElegidoxmlMindtfecha.metodopago.ToLower = "pagoenunasolaexhibicion" Or
                                                        ElegidoxmlMindtfecha.metodopago.ToLower = "pue" Then
                                                    metodo_pago = "PUE"
                                                ElseIf ElegidoxmlMindtfecha.metodopago.ToLower = "pagoenparcialidadesodiferido" Or
                                                        ElegidoxmlMindtfecha.metodopago.ToLower = "ppd" Then
                                                    metodo_pago = "PPD"
                                                End If

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("metodo_pago") = metodo_pago
                                                           End Sub)
                                                Else
                                                    row("metodo_pago") = metodo_pago
                                                End If

                                                ' Only the GE branch overwrites rfc with the
                                                ' invoice's em_rfc and sets moneda and tipo_cambio
                                                ' from the invoice.
                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("rfc") = ElegidoxmlMindtfecha.em_rfc
                                                           End Sub)
                                                Else
                                                    row("rfc") = ElegidoxmlMindtfecha.em_rfc
                                                End If

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("moneda") = ElegidoxmlMindtfecha.moneda
                                                           End Sub)
                                                Else
                                                    row("moneda") = ElegidoxmlMindtfecha.moneda
                                                End If

                                                Dim tipo_cambio As Decimal = 0.0D

                                                ' A null or unparseable tipo_cambio leaves 0 in the
                                                ' row, because the TryParse result is ignored.
                                                Decimal.TryParse(Convert.ToString(ElegidoxmlMindtfecha.tipo_cambio), tipo_cambio)

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("tipo_cambio") = tipo_cambio
                                                           End Sub)
                                                Else
                                                    row("tipo_cambio") = tipo_cambio
                                                End If

                                                ' Leading zeros are removed before parsing, so 03
                                                ' becomes 3 and is looked up in
                                                ' Constants.FormasDePago; a code with no entry there
                                                ' leaves forma_de_pago unchanged. A value that does
                                                ' not parse is copied as it is; this includes one
                                                ' made only of zeros, since 00 trims to an empty
                                                ' string.
                                                If Integer.TryParse(ElegidoxmlMindtfecha.forma_pago.Trim.TrimStart("0"), forma_procesada) Then
                                                    If Constants.FormasDePago.TryGetValue(forma_procesada, forma_de_pago) Then
                                                        If InvokeRequired Then
                                                            Invoke(Sub()
                                                                       row("forma_de_pago") = forma_de_pago
                                                                   End Sub)
                                                        Else
                                                            row("forma_de_pago") = forma_de_pago
                                                        End If
                                                    End If
                                                Else
                                                    If InvokeRequired Then
                                                        Invoke(Sub()
                                                                   row("forma_de_pago") = ElegidoxmlMindtfecha.forma_pago
                                                               End Sub)
                                                    Else
                                                        row("forma_de_pago") = ElegidoxmlMindtfecha.forma_pago
                                                    End If
                                                End If

                                                ' These fixed values record one invoice per movement
                                                ' and mark the row as filled by this routine through
                                                ' recuperado_por and recuperacion_final.
                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("cantidad_de_facturas") = "1"
                                                           End Sub)
                                                Else
                                                    row("cantidad_de_facturas") = "1"
                                                End If

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("recuperado_por") = "HERRAMIENTA1@EMPRESA.EXAMPLE"
                                                           End Sub)
                                                Else
                                                    row("recuperado_por") = "HERRAMIENTA1@EMPRESA.EXAMPLE"
                                                End If

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("recuperacion_final") = "HERRAMIENTA"
                                                           End Sub)
                                                Else
                                                    row("recuperacion_final") = "HERRAMIENTA"
                                                End If
                                            End If

                                            ' The folio is reserved in the shared list whether or
                                            ' not the UUID check above passed. The list persists
                                            ' across rows and both branches consult it, and
                                            ' flgrowfound stops the loop at the first accepted
                                            ' invoice.
                                            ListaFoliosFiscalesFacturas.Add(ElegidoxmlMindtfecha.folio_fiscal.ToUpper)
                                            flgrowfound = True
                                        Else
                                            'Como ya esta ese folio, remueve el pago hecho por impote en la lista de enc... por lo que el siguiente ciclo ya no va a encontrar ese xml entonces 
                                            'escojera otro y aqui termina al no haber mas xml
                                            Enc.Remove(ElegidoxmlMindtfecha)
                                        End If
                                    End Using
                                End If

                            Loop
                        End If

                    ElseIf CAT3.Trim.StartsWith("OC") Then

                        ''-----Aqui hay que buscar el importe en las posiciones de retencion, y mas arriba en donde se encuentran las percepciones
                        Dim ConceptoRFCOCMatch = Regex.Match(Concepto, Patron)
                        ' Uses the same RFC extraction as the GE branch; here the date window and
                        ' amount range are built only when a match exists.
                        Dim RFC As String = ConceptoRFCOCMatch.Value.Replace(" ", "").Replace("-", "") 'RFC completo
                        If ConceptoRFCOCMatch.Success Then
                            Dim fechaMaxOC As DateTime = DiaFechaEnc.AddDays(ToleranciaOCDiasBusqueda)
                            Dim fechaMinOC As DateTime = DiaFechaEnc.AddDays(-ToleranciaOCDiasBusqueda)
                            ' The OC amount range is the absolute importe plus or minus
                            ' ToleranciaOCPorcentajeImporteBusqueda percent, bounds included. An
                            ' amount of 1000 with a tolerance of 5 gives 950 to 1050, and a
                            ' tolerance of 0 reduces it to an exact match.
                            Dim MontoMax As Decimal = ImporteDecEncNeg + (ImporteDecEncNeg * (ToleranciaOCPorcentajeImporteBusqueda / 100))
                            Dim MontoMin As Decimal = ImporteDecEncNeg - (ImporteDecEncNeg * (ToleranciaOCPorcentajeImporteBusqueda / 100))

                            ' Applies the same issuer and vigencia rules as GE, but with the OC
                            ' day window and the amount range instead of an exact total.
                            Dim Enc = dbom.enc_facturas.Where(Function(x) (x.fecha_factura >= fechaMinOC And x.fecha_factura <= fechaMaxOC And x.total >= MontoMin And x.total <= MontoMax And (x.em_rfc = RFC) And x.vigencia <> "CANCELADA")).ToList
                            Dim flgrowfound As Boolean = False
                            ' Runs the same accept-or-remove loop as the GE branch. It ends on the
                            ' first folio not yet used, or when Enc is empty.
                            Do While flgrowfound = False

                                'Zona buscar por fecha en xml
                                'Seleccionar el xml que tenga la fecha mas cercana
                                'Una vez encontrada la fecha mas cercana, se verifica que no se este usando para recuperar otra transaccion. Verificando que no este en el sistema

                                ''-----Aqui hay que buscar el importe en las posiciones de retencion, y mas arriba en donde se encuentran las percepciones

                                'Verificar que la fecha si este dentro de la tolerancia
                                Dim xmlMindtfecha As List(Of enc_facturas) = Enc.MinBy(Function(x) x.total).MinBy(Function(x) x.fecha_factura).OrderBy(Function(x) x.fecha_factura).ToList()

                                ' Because totals can differ here, the MinBy chain prefers the
                                ' smallest total in range and looks at the date only to break
                                ' ties. For an importe of 1000 with candidates of 960 and 1040,
                                ' the 960 invoice is tried first whatever its date.
                                If xmlMindtfecha.Count = 0 Then Exit Do

                                Dim ElegidoxmlMindtfecha As enc_facturas = xmlMindtfecha.FirstOrDefault
                                If Not ElegidoxmlMindtfecha Is Nothing Then
                                    Using dbot As New TPRep
                                        Dim Existe = dbot.TRANSFERENCIAPAGOS.Any(Function(x) (x.FOLIOFISCAL.ToUpper = ElegidoxmlMindtfecha.folio_fiscal.ToUpper))

                                        ' Applies the same duplicate checks as GE: the folio must
                                        ' be absent from TRANSFERENCIAPAGOS and from the run's
                                        ' shared list.
                                        If ListaFoliosFiscalesFacturas.Contains(ElegidoxmlMindtfecha.folio_fiscal.ToUpper) = False AndAlso Existe = False Then
                                            'Metodo pedia que no esten usando el mismo xml para todos los movimientos, solo para una transaccion
                                            If InvokeRequired Then
                                                Invoke(Sub()
                                                           row("UUID_Factura") = ElegidoxmlMindtfecha.folio_fiscal.ToUpper

                                                       End Sub)
                                            Else
                                                row("UUID_Factura") = ElegidoxmlMindtfecha.folio_fiscal.ToUpper
                                            End If

                                            Dim UUID As String = String.Empty
                                            If InvokeRequired Then
                                                Invoke(Sub()
                                                           UUID = Convert.ToString(row("UUID_Factura"))
                                                           UUID = UUID.ToUpper
                                                       End Sub)
                                            Else
                                                UUID = Convert.ToString(row("UUID_Factura")).ToUpper
                                            End If

                                            'Actualizar los datos
                                            If Not UUID Is String.Empty Then
                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("status_xml") = "ENCONTRADO2"
                                                           End Sub)
                                                Else
                                                    row("status_xml") = "ENCONTRADO2"
                                                End If

                                                Dim metodo_pago As String = String.Empty
                                                ' Maps metodopago the same way as the GE branch, and
                                                ' an unrecognised value again writes an empty
                                                ' metodo_pago.
                                                If ElegidoxmlMindtfecha.metodopago.ToLower = "pagoenunasolaexhibicion" Or
                                                        ElegidoxmlMindtfecha.metodopago.ToLower = "pue" Then
                                                    metodo_pago = "PUE"
                                                ElseIf ElegidoxmlMindtfecha.metodopago.ToLower = "pagoenparcialidadesodiferido" Or
                                                            ElegidoxmlMindtfecha.metodopago.ToLower = "ppd" Then
                                                    metodo_pago = "PPD"
                                                End If

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("metodo_pago") = metodo_pago
                                                           End Sub)
                                                Else
                                                    row("metodo_pago") = metodo_pago
                                                End If

                                                ' Unlike the GE branch, forma_pago is copied as it
                                                ' is without the FormasDePago lookup, and rfc,
                                                ' moneda and tipo_cambio are not set.
                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("forma_de_pago") = ElegidoxmlMindtfecha.forma_pago
                                                           End Sub)
                                                Else
                                                    row("forma_de_pago") = ElegidoxmlMindtfecha.forma_pago
                                                End If

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("cantidad_de_facturas") = "1"
                                                           End Sub)
                                                Else
                                                    row("cantidad_de_facturas") = "1"
                                                End If

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               ' This recuperado_por value differs only in letter
                                                               ' case from the one the GE branch writes, so any
                                                               ' comparison on that column must ignore case to
                                                               ' treat both branches alike.
                                                               row("recuperado_por") = "herramienta1@empresa.example"
                                                           End Sub)
                                                Else
                                                    row("recuperado_por") = "herramienta1@empresa.example"
                                                End If

                                                If InvokeRequired Then
                                                    Invoke(Sub()
                                                               row("recuperacion_final") = "HERRAMIENTA"
                                                           End Sub)
                                                Else
                                                    row("recuperacion_final") = "HERRAMIENTA"
                                                End If
                                            End If


                                            ' Reserving the folio here also blocks it for later GE
                                            ' rows, since both branches share
                                            ' ListaFoliosFiscalesFacturas.
                                            ListaFoliosFiscalesFacturas.Add(ElegidoxmlMindtfecha.folio_fiscal.ToUpper)
                                            flgrowfound = True
                                        Else
                                            'Como ya esta ese folio, remueve el pago hecho por impote en la lista de enc... por lo que el siguiente ciclo ya no va a encontrar ese xml entonces 
                                            'escojera otro y aqui termina al no haber mas xml
                                            Enc.Remove(ElegidoxmlMindtfecha)
                                        End If
                                    End Using
                                End If

                            Loop

                        End If

                    End If

                End If

            Next

        End Using

    End Sub


#End Region

End Class
