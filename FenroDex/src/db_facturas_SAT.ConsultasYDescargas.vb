Partial Public Class db_facturas_SAT
    Inherits System.Windows.Forms.Form

    Dim MiDataset As New DataSet
    Dim consultaFAC As String = ""
    Dim conexion As System.Data.SqlClient.SqlConnection
    Dim dgvColumnHeader As DGVColumnHeader
    Dim filter_man As DgvFilterPopup.DgvFilterManager

    Public Sub New()
        InitializeComponent()
        gastosRepository = New GastosRep
    End Sub

    ''' <summary>
    ''' Runs consultaFAC on DBSAT (it joins CONCILIACIONES for the entry). A_REL and LC are added
    ''' empty after ASIENTO; ObtenerAsientosYLineas fills them from gastos.
    ''' </summary>
    Private Async Function ObtenerFacturasAsync() As Task(Of DataTable)
        Dim tabla As DataTable = Await LlenarTablaAsync("DBSAT")
        tabla.Columns.Add("A_REL", GetType(String)).SetOrdinal(1)
        tabla.Columns.Add("LC", GetType(Integer)).SetOrdinal(2)
        Return tabla
    End Function

    ''' <summary>
    ''' Runs consultaFAC (the REPORTES_REPOSICIONES query) on CONCILIACIONES.
    ''' </summary>
    Private Function ObtenerFacturasFondoFijoAsync() As Task(Of DataTable)
        Return LlenarTablaAsync("conexionn")
    End Function

    ''' <summary>
    ''' Opens conexion on the named connection string and fills a new MiDataset table with
    ''' consultaFAC off the UI thread. The caller closes conexion.
    ''' </summary>
    Private Async Function LlenarTablaAsync(nombreConexion As String) As Task(Of DataTable)
        conexion = New System.Data.SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings(nombreConexion).ConnectionString)
        Await conexion.OpenAsync()
        Dim adaptador As New System.Data.SqlClient.SqlDataAdapter(consultaFAC, conexion)
        Dim tabla As New DataTable("FACTURAS")
        Await Task.Run(Function() adaptador.Fill(tabla))
        MiDataset.Tables.Add(tabla)
        Return tabla
    End Function

    ''' <summary>
    ''' Fills ASIENTO, A_REL and LC from gastos off the UI thread.
    ''' </summary>
    Private Function ObtenerAsientosYLineas() As Task(Of Boolean)
        Return Task.Run(AddressOf ActualizarRelacionGastos)
    End Function

    Private Sub btnExportaExcel_Click(sender As Object, e As EventArgs) Handles btnExportaExcel.Click
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then
            ExportarDatosExcel(DataGridView1, "ReporteFacturasSinAsiento")
        End If
    End Sub

    Private Sub dxml_Click(sender As Object, e As EventArgs) Handles dxml.Click
        DescargarArchivos(False)
    End Sub

    Private Sub dpdf_Click(sender As Object, e As EventArgs) Handles dpdf.Click
        DescargarArchivos(True)
    End Sub

    ''' <summary>
    ''' Writes each checked row's invoice into the chosen folder as &lt;folio fiscal&gt;.xml, or as
    ''' &lt;folio fiscal&gt;.pdf printed from that XML. Rows with no stored invoice are skipped.
    ''' </summary>
    Private Sub DescargarArchivos(ByVal pdf As Boolean)
        If dgvColumnHeader Is Nothing OrElse FolderBrowserDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        ProgressPanelDescargarArchivos.Visible = True
        ProgressPanelDescargarArchivos.Refresh()
        Dim serializador As New Xml.Serialization.XmlSerializer(GetType(Mictlanix.CFDv33.Comprobante))

        Using ctx As New EncFacturasEntities
            For Each fila As DataGridViewRow In DataGridView1.Rows
                If Not True.Equals(fila.Cells(dgvColumnHeader.OwningColumn.Index).Value) Then Continue For

                Dim folio As String = Convert.ToString(fila.Cells("folio_fiscal").Value)
                Dim factura As enc_facturas = ctx.enc_facturas.FirstOrDefault(Function(f) f.folio_fiscal = folio)
                If factura Is Nothing Then Continue For

                Dim xml As String = New CFDIReader().ObtenerXMLValido(factura.contenido_xml)
                Dim archivo As String = Path.Combine(FolderBrowserDialog1.SelectedPath, folio & If(pdf, ".pdf", ".xml"))
                If pdf Then
                    Using lector As New StringReader(xml)
                        File.WriteAllBytes(archivo, PrintCFDIPDF(DirectCast(serializador.Deserialize(lector), Mictlanix.CFDv33.Comprobante)))
                    End Using
                Else
                    File.WriteAllText(archivo, xml)
                End If
            Next
        End Using

        ProgressPanelDescargarArchivos.Visible = False
    End Sub

End Class
