''' <summary>
''' Checks the column layouts of three report tables and the row comparer that groups grid rows by
''' the invoice reference in their concept text. Each layout is compared as one comma-joined string
''' of column names, so a renamed, missing or reordered column fails the same assertion.
''' </summary>
Public Class ReportesTests

    Private Function Nombres(tabla As DataTable) As String
        Return String.Join(",", tabla.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
    End Function

    <Fact>
    Sub LosReportesTienenSusColumnasYSeRehacenSinDuplicar()
        Dim tdc As New ReporteTDC()
        Dim tabla As DataTable = tdc.CrearReporte()
        Assert.Equal("ID_PAGO,NUM_PROV,NOM_PROV,NUM_CLIENTE,NOM_CLIENTE,NUM_FACTURA,CAT1,CAT2,CAT3,CAT4,CAT5,CAT6,CAT7,TA,ASIENTO,LC,FECHA_ASIENTO,PERIODO,CUENTA,CI,TEXTO,IMPORTE,USUARIO,STATUS,FOLIO_FISCAL", Nombres(tabla))
        ' A second CrearReporte on the same object returns the very table already built, and the
        ' count of 25 shows no column was added twice.
        Assert.Same(tabla, tdc.CrearReporte())
        Assert.Equal(25, tabla.Columns.Count)

        Dim diarios As New ReporteDePagosDiarios()
        Assert.Equal("NProv,Nombreproveedor,NCliente,Nombredelcliente,NoFactura,Cat1T,CAT1,Cat2T,CAT2,Cat3T,CAT3,Cat4T,CAT4,Cat5T,CAT5,Cat6T,CAT6,Cat7T,CAT7,TA,ASIENTO,UNK1,Fchaasto,PERIODO,CUENTAT,CUENTA,CI,TEXTO,IMPORTE,USUARIO", Nombres(diarios.CrearReporte()))
        ' Calling CrearReporte again on the daily report still gives 30 columns.
        Assert.Equal(30, diarios.CrearReporte().Columns.Count)

        Dim reposicion = New ReporteReposicionDeFondos().CrearReporte()
        Assert.Equal("T,TA,ASIENTO,UNK1,Fchaasto,PERIODO,CAT1,CUENTA,CAT2,CAT3,CAT7,CI,TEXTO,IMPORTE,USUARIO", Nombres(reposicion))
        ' Every column of the reposition report is typed String.
        Assert.True(reposicion.Columns.Cast(Of DataColumn).All(Function(c) c.DataType Is GetType(String)))
    End Sub

    <Fact>
    Sub FacturaComparerIgualaPorLaFacturaDelConcepto()
        Using dgv As New DataGridView()
            dgv.AllowUserToAddRows = False
            dgv.Columns.Add("concepto", "concepto")
            dgv.Rows.Add("PAGO FA A123|1")
            dgv.Rows.Add("ABONO FA A123 |2")
            dgv.Rows.Add("PAGO FA B77|3")
            dgv.Rows.Add("SIN FACTURA")
            dgv.Rows.Add("OTRO SIN FACTURA")
            Dim filas = dgv.Rows.Cast(Of DataGridViewRow).ToList()
            Dim comparador As New FacturaComparer()

            ' 'A123' after 'FA' matches in both rows although their prefixes, the space before the
            ' pipe and the text after it differ.
            Assert.True(comparador.Equals(filas(0), filas(1)))
            ' Equal hash codes are needed too, or Distinct would keep both rows.
            Assert.Equal(comparador.GetHashCode(filas(0)), comparador.GetHashCode(filas(1)))
            Assert.False(comparador.Equals(filas(0), filas(2)))
            ' Rows with no "FA" reference all compare equal.
            Assert.True(comparador.Equals(filas(3), filas(4)))
            ' Five rows collapse into three: the A123 pair, B77, and the two rows without a
            ' reference.
            Assert.Equal(3, filas.Distinct(comparador).Count())
        End Using
    End Sub

End Class
