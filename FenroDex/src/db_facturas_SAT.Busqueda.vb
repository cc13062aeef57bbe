Imports System
Imports System.Linq
Imports System.Text
Imports System.Threading.Tasks
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports Ionic.Zip
Imports System.Net.Mail
Imports DgvFilterPopup
Imports Mictlanix.CFDLib
Imports Extensiones
Imports System.ComponentModel.DataAnnotations
Imports FenroDex.ViewModel
Imports FenroDex.Repository
Imports Newtonsoft.Json
Imports FenroDex.PermisosUsuario
Imports Ookii.Dialogs.WinForms
Imports DevExpress
Imports DevExpress.XtraEditors

Partial Public Class db_facturas_SAT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs an invoice search from the checked criteria and the date range. It validates the search
    ''' text, then writes consultaFAC; later matching If blocks overwrite earlier ones, so the last
    ''' match decides. It fetches a DataTable asynchronously behind a wait window, then rebinds and
    ''' formats DataGridView1. For a pure fondo fijo search it also fills an ASIENTO_REL column from
    ''' gastosRepository. The empty and numeric text checks return before the grid is touched. The
    ''' fondo fijo asiento check runs after the grid has already been hidden and unbound.
    ''' </summary>
    Private Async Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Only the TryParse check below fills monto; the importe query uses the trimmed text
        ' itself.
        Dim monto As Decimal

        ' At least one of the six criterion boxes must be checked; otherwise the Else at the end
        ' only shows a message.
        If ch_rfc.Checked = True Or ch_importe.Checked = True Or ch_nombre.Checked = True Or Me.ch_lista_rfc.Checked = True Or Me.chFolioFiscal.Checked = True Or Me.chBusqFactFondoFijo.Checked = True Then

            ' These four criteria all filter on the search text, so an empty or blank box stops
            ' the search here.
            If Me.ch_rfc.Checked = True Or Me.ch_nombre.Checked = True Or chFolioFiscal.Checked = True Or chBusqFactFondoFijo.Checked Then

                If Me.txtBusqueda.Text.Trim = "" Then

                    MessageBox.Show("El campo Búsqueda no puede estar vacio.", "Criterio de filtrado", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub

                End If

            End If

            ' Importe needs text that Decimal.TryParse accepts under the current culture. Text
            ' such as "abc" stops here, so only parsable text reaches the total = '...' filter.
            If Me.ch_importe.Checked Then

                If Me.txtBusqueda.Text.Trim = "" Then

                    MessageBox.Show("El campo Búsqueda no puede estar vacio.", "Criterio de filtrado", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub

                ElseIf Not Decimal.TryParse(Me.txtBusqueda.Text.Trim, monto) Then

                    MessageBox.Show("El campo Búsqueda debe de contener un valor númerico válido.", "Criterio de filtrado", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub

                End If

            End If

            MiDataset.Tables.Clear()
            ' Hidden until it is bound again: Mono's grid keeps its first shown column when its columns are dropped, and would paint from one that is gone.
            DataGridView1.Visible = False
            ' Unbinding here is what lets Columns.Clear and Rows.Clear run further down, because
            ' Rows.Clear throws on a DataGridView that still has a DataSource.
            DataGridView1.DataSource = Nothing

            ' The DateEdit text is converted with the current culture. This runs before the Try
            ' below, so text that won't convert raises an exception its Catch never sees.
            Dim fecha1 As Date = CType(date1.Text, Date)
            Dim fecha2 As Date = CType(date2.Text, Date)

            Dim year As String = fecha1.Year.ToString()
            Dim month As String = fecha1.Month.ToString()
            Dim dia As String = fecha1.Day.ToString()

            Dim year2 As String = fecha2.Year.ToString()
            Dim month2 As String = fecha2.Month.ToString()
            Dim dia2 As String = fecha2.Day.ToString()

            ' These unpadded strings are replaced just below by the Format results, so they never
            ' reach a query.
            Dim fecha_menor As String = year + "-" + month + "-" + dia
            Dim fecha_mayor As String = year2 + "-" + month2 + "-" + dia2

            ' Zero-padded yyyy-MM-dd matches what convert(varchar(10), ..., 120) yields in SQL, so
            ' BETWEEN compares text in date order. Unpadded, month 10 would sort before month 9
            ' because "1" < "9". Style 120 keeps only the date part, so invoices at any time on
            ' the end day still fall inside the inclusive range.
            fecha_menor = Format(fecha1, "yyyy-MM-dd")
            fecha_mayor = Format(fecha2, "yyyy-MM-dd")

            ' Base query, chosen when none of RFC, importe or nombre is checked. The lista, folio
            ' fiscal and fondo fijo blocks below can still overwrite it, because each later
            ' matching block reassigns consultaFAC.
            If ch_rfc.Checked = False And ch_importe.Checked = False And ch_nombre.Checked = False Then
                consultaFAC = "SELECT co.asiento AS ASIENTO,en.fecha_factura as FECHA_FACTURA," &
                                "en.serie as SERIE, " &
                                "en.folio as FOLIO, " &
                                "en.em_rfc as RFC_EMISOR, " &
                                "en.em_nombre as RAZON_SOCIAL_EMISOR, " &
                                "en.subtotal as SUBTOTAL, " &
                                "en.descuento as DESCUENTO, " &
                                "en.totalImpuestosTrasladados_fac, " &
                                "en.TotalImpLocalRetenido, " &
                                "en.totalImpLocalTrasladado, " &
                                "en.Tua_aero, " &
                                "en.Totalcargos_aero, " &
                                "en.total as TOTAL, " &
                                "UPPER(en.folio_fiscal), " &
                                "en.metodopago, " &
                                "en.moneda, " &
                                "en.tipo_cambio  " &
                                "FROM enc_facturas AS en" &
                                " LEFT JOIN [CONCILIACIONES].[dbo].[ESTADO_DE_CUENTAR] AS co ON en.folio_fiscal  = co.FOLIOFISCAL" &
                                " WHERE  convert(varchar(10),fecha_factura,120) BETWEEN '" + fecha_menor + "' AND '" + fecha_mayor + "'"

            End If

            ' RFC alone: a substring match on em_rfc inside the date range, with single quotes
            ' doubled so a quote in the text stays part of the literal.
            If ch_rfc.Checked = True And ch_importe.Checked = False And ch_nombre.Checked = False Then
                consultaFAC = "SELECT co.asiento AS ASIENTO,en.fecha_factura as FECHA_FACTURA," &
                                "en.serie as SERIE, " &
                                "en.folio as FOLIO, " &
                                "en.em_rfc as RFC_EMISOR, " &
                                "en.em_nombre as RAZON_SOCIAL_EMISOR, " &
                                "en.subtotal as SUBTOTAL, " &
                                "en.descuento as DESCUENTO, " &
                                "en.totalImpuestosTrasladados_fac, " &
                                "en.TotalImpLocalRetenido, " &
                                "en.totalImpLocalTrasladado, " &
                                "en.Tua_aero, " &
                                "en.Totalcargos_aero, " &
                                "en.total as TOTAL, " &
                                "UPPER(en.folio_fiscal) AS folio_fiscal, " &
                                "en.metodopago, " &
                                "en.moneda, " &
                                "en.tipo_cambio  " &
                                "FROM enc_facturas AS en" &
                                " LEFT JOIN [CONCILIACIONES].[dbo].[ESTADO_DE_CUENTAR] AS co ON en.folio_fiscal  = co.FOLIOFISCAL" &
                                " WHERE  convert(varchar(10),fecha_factura,120) BETWEEN '" + fecha_menor + "' AND '" + fecha_mayor + "'" &
                                " and em_rfc LIKE'%" + txtBusqueda.Text.Trim.Replace("'", "''") + "%'"

            End If

            ' Keeps one row per issuer name: Row_Number restarts at 1 for each RAZON_SOCIAL_EMISOR
            ' and only cn = 1 survives, so three invoices from one issuer collapse to one. Which
            ' one is kept is not fixed, since the ORDER BY is the partition column itself. The cn
            ' column stays in the result, and this block overrides whatever an earlier block set.
            If Me.ch_lista_rfc.Checked = True Then

                consultaFAC = "select * from (SELECT *, (Row_Number() over (Partition By [RAZON_SOCIAL_EMISOR] order by RAZON_SOCIAL_EMISOR ASC)) as cn FROM " &
                                "(SELECT  co.asiento AS ASIENTO,en.fecha_factura as FECHA_FACTURA," &
                                "en.serie as SERIE, " &
                                "en.folio as FOLIO, " &
                                "en.em_rfc as RFC_EMISOR, " &
                                "en.em_nombre as RAZON_SOCIAL_EMISOR, " &
                                "en.subtotal as SUBTOTAL, " &
                                "en.descuento as DESCUENTO, " &
                                "en.totalImpuestosTrasladados_fac, " &
                                "en.TotalImpLocalRetenido, " &
                                "en.totalImpLocalTrasladado, " &
                                "en.Tua_aero, " &
                                "en.Totalcargos_aero, " &
                                "en.total as TOTAL, " &
                                "UPPER(en.folio_fiscal) AS folio_fiscal, " &
                                "en.metodopago, " &
                                "en.moneda, " &
                                "en.tipo_cambio  " &
                                "FROM enc_facturas AS en" &
                                " LEFT JOIN [CONCILIACIONES].[dbo].[ESTADO_DE_CUENTAR] AS co ON en.folio_fiscal  = co.FOLIOFISCAL" &
                                " WHERE  convert(varchar(10),fecha_factura,120) BETWEEN '" + fecha_menor + "' AND '" + fecha_mayor + "') as q) as w where w.cn=1"

            End If

            ' Importe alone: an exact match of total against the trimmed text, which the TryParse
            ' check above has already accepted.
            If ch_rfc.Checked = False And ch_importe.Checked = True And ch_nombre.Checked = False Then
                consultaFAC = "SELECT co.asiento AS ASIENTO,en.fecha_factura as FECHA_FACTURA," &
                                  "en.serie as SERIE, " &
                                  "en.folio as FOLIO, " &
                                  "en.em_rfc as RFC_EMISOR, " &
                                  "en.em_nombre as RAZON_SOCIAL_EMISOR, " &
                                  "en.subtotal as SUBTOTAL, " &
                                  "en.descuento as DESCUENTO, " &
                                  "en.totalImpuestosTrasladados_fac, " &
                                  "en.TotalImpLocalRetenido, " &
                                  "en.totalImpLocalTrasladado, " &
                                  "en.Tua_aero, " &
                                  "en.Totalcargos_aero, " &
                                  "en.total as TOTAL, " &
                                  "UPPER(en.folio_fiscal) AS folio_fiscal, " &
                                  "en.metodopago, " &
                                  "en.moneda, " &
                                  "en.tipo_cambio  " &
                                  "FROM enc_facturas AS en" &
                                  " LEFT JOIN [CONCILIACIONES].[dbo].[ESTADO_DE_CUENTAR] AS co ON en.folio_fiscal  = co.FOLIOFISCAL" &
                                  " WHERE  convert(varchar(10),fecha_factura,120) BETWEEN '" + fecha_menor + "' AND '" + fecha_mayor + "'" &
                                  " and total = '" + txtBusqueda.Text.Trim + "'"

            End If

            ' Razón social alone: a substring match on em_nombre, with quotes doubled as in the
            ' RFC block.
            If ch_rfc.Checked = False And ch_importe.Checked = False And ch_nombre.Checked = True Then
                consultaFAC = "SELECT co.asiento AS ASIENTO,en.fecha_factura as FECHA_FACTURA," &
                                  "en.serie as SERIE, " &
                                  "en.folio as FOLIO, " &
                                  "en.em_rfc as RFC_EMISOR, " &
                                  "en.em_nombre as RAZON_SOCIAL_EMISOR, " &
                                  "en.subtotal as SUBTOTAL, " &
                                  "en.descuento as DESCUENTO, " &
                                  "en.totalImpuestosTrasladados_fac, " &
                                  "en.TotalImpLocalRetenido, " &
                                  "en.totalImpLocalTrasladado, " &
                                  "en.Tua_aero, " &
                                  "en.Totalcargos_aero, " &
                                  "en.total as TOTAL, " &
                                  "UPPER(en.folio_fiscal) AS folio_fiscal, " &
                                  "en.metodopago, " &
                                  "en.moneda, " &
                                  "en.tipo_cambio  " &
                                  "FROM enc_facturas AS en" &
                                  " LEFT JOIN [CONCILIACIONES].[dbo].[ESTADO_DE_CUENTAR] AS co ON en.folio_fiscal  = co.FOLIOFISCAL" &
                                  " WHERE  convert(varchar(10),fecha_factura,120) BETWEEN '" + fecha_menor + "' AND '" + fecha_mayor + "'" &
                                  " and em_nombre LIKE'%" + txtBusqueda.Text.Trim.Replace("'", "''") + "%'"

            End If

            ' Folio fiscal applies only when no other criterion is checked. It ignores the date
            ' range and needs an exact match on folio_fiscal.
            If chFolioFiscal.Checked And Not ch_rfc.Checked And Not ch_importe.Checked And Not ch_nombre.Checked And Not ch_lista_rfc.Checked Then

                consultaFAC = "SELECT co.asiento AS ASIENTO,en.fecha_factura as FECHA_FACTURA," & _
                                  "en.serie as SERIE, " & _
                                  "en.folio as FOLIO, " & _
                                  "en.em_rfc as RFC_EMISOR, " & _
                                  "en.em_nombre as RAZON_SOCIAL_EMISOR, " & _
                                  "en.subtotal as SUBTOTAL, " & _
                                  "en.descuento as DESCUENTO, " & _
                                  "en.totalImpuestosTrasladados_fac, " & _
                                  "en.TotalImpLocalRetenido, " & _
                                  "en.totalImpLocalTrasladado, " & _
                                  "en.Tua_aero, " & _
                                  "en.Totalcargos_aero, " & _
                                  "en.total as TOTAL, " & _
                                  "UPPER(en.folio_fiscal) AS folio_fiscal, " & _
                                  "en.metodopago, " & _
                                  "en.moneda, " & _
                                  "en.tipo_cambio  " & _
                                  "FROM enc_facturas AS en" & _
                                  " LEFT JOIN [CONCILIACIONES].[dbo].[ESTADO_DE_CUENTAR] AS co ON en.folio_fiscal  = co.FOLIOFISCAL" & _
                                  " WHERE  en.folio_fiscal = '" & txtBusqueda.Text.Trim.Replace("'", "''") & "'"

            End If

            ' Fondo fijo applies only when it is the sole criterion, and it reads
            ' REPORTES_REPOSICIONES instead of enc_facturas.
            If Me.chBusqFactFondoFijo.Checked And Not ch_rfc.Checked And Not ch_importe.Checked And Not ch_nombre.Checked And Not ch_lista_rfc.Checked And Not Me.chFolioFiscal.Checked Then

                Dim asiento As Integer

                If Integer.TryParse(Me.txtBusqueda.Text.Trim, asiento) = False Then

                    ' A MessageBox with only an OK button returns OK, so an asiento that isn't an
                    ' Integer always ends the search here, leaving the grid hidden and unbound.
                    If MessageBox.Show("No se ha ingresado un número de asiento válido.", "Error de validación de datos", MessageBoxButtons.OK, MessageBoxIcon.Error) = DialogResult.OK Then

                        Exit Sub

                    End If

                End If

                ' The context is disposed at End Using, so the group's users are copied with
                ' ToArray inside the block before it closes.
                Using ctx As New PerfilesEntities

                    ' Copied into a local so the SingleOrDefault lambda compares against a plain
                    ' value. SingleOrDefault gives Nothing when no group matches and throws if
                    ' more than one does.
                    Dim IdGrupo As Integer = Me.UsuarioGrupo.IdGrupo

                    'Obtener grupo usuario
                    Dim grupo As PERFILES_GRUPOS = ctx.PERFILES_GRUPOS.SingleOrDefault(Function(x) x.IdGrupo = IdGrupo)

                    Dim IdsUsuarios As PERFILES_USUARIOS()
                    IdsUsuarios = Nothing

                    ' Builds the IN list; for example, users 4 and 9 give "(4, 9)". With no group
                    ' or no users nothing is appended, and the text is "()".
                    Dim sb As New Text.StringBuilder()

                    sb.Append("(")

                    'Agregar los usuarios de ese grupo al resultset
                    If grupo IsNot Nothing Then
                        IdsUsuarios = grupo.PERFILES_USUARIOS.ToArray()
                    End If

                    If IdsUsuarios IsNot Nothing AndAlso IdsUsuarios.Length > 0 Then

                        For i As Integer = 0 To IdsUsuarios.Length - 1 Step 1

                            If i = 0 Then
                                sb.Append(IdsUsuarios(i).IdUsuario.ToString())
                            Else
                                sb.Append(", " & IdsUsuarios(i).IdUsuario.ToString())
                            End If

                        Next

                    End If

                    sb.Append(")")

                    Dim ids As String = sb.ToString()


                    ' Group 1 sees every row for the asiento; any other group sees only rows whose
                    ' IdUsuario belongs to its own users.
                    If IdGrupo <> 1 Then
                        consultaFAC = "SELECT ID_PAGO, ASIENTO, LINEA_CONTABLE, FECHA_ASIENTO, CAT3, TEXTO, IMPORTE, USUARIO, FOLIO_FISCAL FROM REPORTES_REPOSICIONES WHERE ASIENTO =  '" & Me.txtBusqueda.Text.Trim & "' AND IdUsuario IN " & ids
                    Else
                        consultaFAC = "SELECT ID_PAGO, ASIENTO, LINEA_CONTABLE, FECHA_ASIENTO, CAT3, TEXTO, IMPORTE, USUARIO, FOLIO_FISCAL FROM REPORTES_REPOSICIONES WHERE ASIENTO =  '" & Me.txtBusqueda.Text.Trim & "'"
                    End If

                End Using

            End If

            ' ShowDialogAsync yields first, so the modal window opens only once this handler
            ' awaits the fetch and the UI thread is free.
            Dim formEspera As New WaitDialog("Obteniendo datos del servidor, espere por favor...")
            Dim taskEspera As Task(Of DialogResult) = formEspera.ShowDialogAsync()

            ' The wait window closes however the search ends, and an error is shown to the user.
            Try
                Dim DTResultOperation As Task(Of DataTable) = Nothing

                ' The choice of fetch method depends only on the fondo fijo box; the other boxes
                ' only shaped consultaFAC.
                If Not chBusqFactFondoFijo.Checked Then

                    DTResultOperation = ObtenerFacturasAsync()

                Else

                    DTResultOperation = ObtenerFacturasFondoFijoAsync()

                End If

                DTResult = Await DTResultOperation

                ' ASIENTO_REL is added only for a pure fondo fijo search, and the DisplayIndex
                ' block below expects it.
                If Me.chBusqFactFondoFijo.Checked And Not Me.ch_rfc.Checked And Not Me.ch_importe.Checked And Not Me.ch_nombre.Checked And Not ch_lista_rfc.Checked And Not Me.chFolioFiscal.Checked Then
                    DTResult.Columns.Add("ASIENTO_REL", GetType(Integer))
                End If

                If Me.chBusqFactFondoFijo.Checked And Not Me.ch_rfc.Checked And Not Me.ch_importe.Checked And Not Me.ch_nombre.Checked And Not ch_lista_rfc.Checked And Not Me.chFolioFiscal.Checked Then

                    ' Does one gastos lookup per row, keyed by asiento and lineacontable, with
                    ' lineacontable compared as text. Both fields are parsed as Integer first, so
                    ' a non-numeric value throws and lands in the Catch.
                    For Each o As Object In DTResult.Rows

                        Dim asiento As Integer = Integer.Parse(Convert.ToString(o("ASIENTO")))
                        Dim lineacontable As Integer = Integer.Parse(Convert.ToString(o("LINEA_CONTABLE")))

                        Dim gasto As gastos = gastosRepository.gastos.FirstOrDefault(Function(x) x.asiento = asiento And x.lineacontable = lineacontable.ToString())

                        If gasto IsNot Nothing Then

                            'Añadir Asiento Relacionado
                            o("ASIENTO_REL") = If(gasto.asientorelacionado <> vbNullString, gasto.asientorelacionado, DBNull.Value)

                        End If

                    Next

                End If

                DataGridView1.Columns.Clear()
                DataGridView1.Rows.Clear()

                ' Row headers stay hidden while DataSource is assigned and are shown again right
                ' after binding.
                Me.DataGridView1.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing
                DataGridView1.RowHeadersVisible = False
                DataGridView1.DataSource = DTResult
                DataGridView1.Visible = True
                DataGridView1.RowHeadersVisible = True

                ' Cast(Of DataGridViewTextBoxColumn) throws on any other column type, so this
                ' check has to stay before the checkbox column is added below. "n6" shows six
                ' decimals.
                If DataGridView1.Columns.Cast(Of DataGridViewTextBoxColumn)().Any(Function(x) x.Name = "tipo_cambio") Then
                    DataGridView1.Columns("tipo_cambio").DefaultCellStyle.Format = "n6"
                End If

                ' Every name here must exist in DTResult. A missing one makes Columns(name)
                ' Nothing, and the assignment then throws into the Catch.
                If Me.chBusqFactFondoFijo.Checked And DTResult IsNot Nothing Then
                    DataGridView1.Columns("ID_PAGO").DisplayIndex = 0
                    DataGridView1.Columns("ASIENTO").DisplayIndex = 1
                    DataGridView1.Columns("ASIENTO_REL").DisplayIndex = 2
                    DataGridView1.Columns("LINEA_CONTABLE").DisplayIndex = 3
                    DataGridView1.Columns("FECHA_ASIENTO").DisplayIndex = 4
                    DataGridView1.Columns("CAT3").DisplayIndex = 5
                    DataGridView1.Columns("TEXTO").DisplayIndex = 6
                    DataGridView1.Columns("IMPORTE").DisplayIndex = 7
                    DataGridView1.Columns("USUARIO").DisplayIndex = 8
                    DataGridView1.Columns("FOLIO_FISCAL").DisplayIndex = 9
                End If

                ' A new header cell is made for each search. DisplayIndex 0 shows the checkbox
                ' column first, yet its Index comes after the bound columns, so the positional
                ' indexes below still point at bound columns.
                dgvColumnHeader = New DGVColumnHeader
                Dim cbc As New DataGridViewCheckBoxColumn
                cbc.DisplayIndex = 0
                cbc.HeaderCell = dgvColumnHeader
                DataGridView1.Columns.Add(cbc)

                ' Hidden by position, so these calls affect whichever columns sit at indexes 0, 1,
                ' 2 and 20 of the grid's column collection.
                If Me.ch_lista_rfc.Checked = True Then

                    DataGridView1.Columns.Item(0).Visible = False
                    DataGridView1.Columns.Item(1).Visible = False
                    DataGridView1.Columns.Item(2).Visible = False
                    DataGridView1.Columns.Item(20).Visible = False

                End If

                ' Invoice results only. Widths and formats are set by position, so a change in the
                ' column order DTResult returns moves them onto other columns. "#,##0.00" shows
                ' 1234.5 as 1,234.50 under a culture that uses those separators.
                If Not chBusqFactFondoFijo.Checked Then

                    DataGridView1.Columns(3).Width = 200
                    DataGridView1.Columns(6).Width = 200
                    DataGridView1.Columns(7).Width = 200
                    DataGridView1.Columns(16).Width = 400
                    DataGridView1.Columns(17).Width = 150

                    DataGridView1.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    DataGridView1.Columns(8).DefaultCellStyle.Format = "#,##0.00"
                    DataGridView1.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    DataGridView1.Columns(9).DefaultCellStyle.Format = "#,##0.00"
                    DataGridView1.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    DataGridView1.Columns(10).DefaultCellStyle.Format = "#,##0.00"
                    DataGridView1.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    DataGridView1.Columns(11).DefaultCellStyle.Format = "#,##0.00"
                    DataGridView1.Columns(12).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    DataGridView1.Columns(12).DefaultCellStyle.Format = "#,##0.00"
                    DataGridView1.Columns(13).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    DataGridView1.Columns(13).DefaultCellStyle.Format = "#,##0.00"
                    DataGridView1.Columns(14).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    DataGridView1.Columns(14).DefaultCellStyle.Format = "#,##0.00"
                    DataGridView1.Columns(15).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    DataGridView1.Columns(15).DefaultCellStyle.Format = "#,##0.00"

                End If

                ' Runs after the grid is bound and formatted, and only for plain invoice searches;
                ' lista and fondo fijo results skip it.
                If Not ch_lista_rfc.Checked And Not chBusqFactFondoFijo.Checked Then
                    Await ObtenerAsientosYLineas()
                End If

                ' Created after every other column change in this handler, so it sees the final
                ' column set.
                filter_man = New DgvFilterManager(Me.DataGridView1)

                ' Reached only when nothing above threw; on an error, conexion is not closed here.
                conexion.Close()

                ' RowCount is converted to text implicitly.
                Label3.Text = DataGridView1.RowCount
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error al buscar facturas", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Closing in Finally ends the wait window on both success and error. A dialog
                ' closed before it was shown is disposed and never appears.
                formEspera.Close()
            End Try

            ' Waits for the modal loop to end, so the handler finishes only after the window is
            ' gone.
            Await taskEspera

        Else

            ' Shown only when none of the six boxes is checked, although the message names three
            ' of them.
            MessageBox.Show("Por favor seleccione un criterio de filtrado (RFC, Importe, Razon Social).", "Criterio de filtrado", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub

End Class
