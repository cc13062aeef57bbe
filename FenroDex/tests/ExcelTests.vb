Imports OfficeOpenXml

Public Class ExcelTests

    ''' <summary>Writes a one-sheet workbook filled by the test and returns its path.</summary>
    Private Function Libro(llenar As Action(Of ExcelWorksheet)) As String
        ' Each call writes a fresh temp .xlsx, and every test deletes it in Finally.
        Dim ruta = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Using paquete As New ExcelPackage()
            ' The workbook has this one sheet only, so the functions under test have no other
            ' sheet to read.
            llenar(paquete.Workbook.Worksheets.Add("Hoja1"))
            ' SaveAs runs before the package is disposed, so the file is complete when its path is
            ' returned.
            paquete.SaveAs(New FileInfo(ruta))
        End Using
        Return ruta
    End Function

    <Fact>
    Sub AgressoToDataTableTomaLaFilaTrasNProvComoEncabezado()
        ' Row 1 holds the 'nº prov' marker and row 2, the row after it, is the header; rows 3 and
        ' 4 are data.
        Dim ruta = Libro(Sub(h)
                             h.Cells("A1").Value = "nº prov"
                             h.Cells("A2").Value = "Proveedor"
                             h.Cells("B2").Value = 12.0
                             h.Cells("C2").Value = 2.5
                             h.Cells("E2").Value = "Proveedor"
                             h.Cells("F2").Value = New Date(2024, 1, 31)
                             ' The date format on F2:F4 lets the stored dates be read as dates
                             ' rather than as plain numbers.
                             h.Cells("F2:F4").Style.Numberformat.Format = "mm-dd-yy"
                             h.Cells("A3").Value = "ACME"
                             h.Cells("B3").Value = 7.0
                             h.Cells("C3").Value = 1.25
                             h.Cells("D3").Value = "x"
                             h.Cells("F3").Value = New Date(2024, 2, 1)
                             h.Cells("A4").Value = "OTRO"
                             h.Cells("B4").Value = "no es numero"
                         End Sub)
        Try
            Dim tabla = Utils.AgressoToDataTable(ruta)

            Assert.Equal(6, tabla.Columns.Count)
            Assert.Equal("Proveedor", tabla.Columns(0).ColumnName)
            ' D2 is empty, so column 4 gets a name made from its 1-based position.
            Assert.Equal("Columna 4", tabla.Columns(3).ColumnName)
            ' E2 repeats 'Proveedor', so the repeat gets '_' and its 1-based position, 5.
            Assert.Equal("Proveedor_5", tabla.Columns(4).ColumnName)
            ' Types come from the header cell: whole number, decimal, date.
            Assert.Equal(GetType(Long), tabla.Columns(1).DataType)
            ' 12.0 in B2 has no fraction and gives Long, while 2.5 in C2 gives Decimal.
            Assert.Equal(GetType(Decimal), tabla.Columns(2).DataType)
            Assert.Equal(GetType(Date), tabla.Columns(5).DataType)
            ' Only rows 3 and 4 become table rows; the marker and header rows are not copied.
            Assert.Equal(2, tabla.Rows.Count)
            Assert.Equal("ACME", tabla.Rows(0)(0))
            Assert.Equal(7L, tabla.Rows(0)(1))
            Assert.Equal(1.25D, tabla.Rows(0)(2))
            Assert.Equal(New Date(2024, 2, 1), tabla.Rows(0)(5))
            ' Text that does not fit a number column leaves the cell empty; the row stays.
            Assert.Equal("OTRO", tabla.Rows(1)(0))
            Assert.Equal(DBNull.Value, tabla.Rows(1)(1))
        Finally
            File.Delete(ruta)
        End Try
    End Sub

    <Fact>
    Sub SolicitudDePagosToDataTableTomaLaFilaFolioComoEncabezado()
        Dim ruta = Libro(Sub(h)
                             h.Cells("A1").Value = "Solicitud de pagos"
                             h.Cells("A2").Value = "FOLIO"
                             h.Cells("B2").Value = "Importe"
                             ' A header cell holding True names its column 'True' and makes that
                             ' column Boolean.
                             h.Cells("C2").Value = True
                             h.Cells("A3").Value = "F-1"
                             h.Cells("B3").Value = 10.5
                             h.Cells("C3").Value = False
                         End Sub)
        Try
            ' 'Solicitud de pagos' in row 1 is skipped: the row starting with FOLIO is taken as
            ' the header, and row 3 is the only data row.
            Dim tabla = Utils.SolicitudDePagosToDataTable(ruta)

            Assert.Equal({"FOLIO", "Importe", "True"}, tabla.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
            Assert.Equal(GetType(Boolean), tabla.Columns(2).DataType)
            Assert.Equal(1, tabla.Rows.Count)
            Assert.Equal("F-1", tabla.Rows(0)(0))
            Assert.Equal(False, tabla.Rows(0)(2))
        Finally
            File.Delete(ruta)
        End Try
        ' With no "folio" row, row 1 is the header.
        ruta = Libro(Sub(h)
                         h.Cells("A1").Value = "Numero"
                         h.Cells("A2").Value = "F-2"
                     End Sub)
        Try
            Dim tabla = Utils.SolicitudDePagosToDataTable(ruta)
            Assert.Equal("Numero", tabla.Columns(0).ColumnName)
            Assert.Equal("F-2", Assert.Single(tabla.Rows.Cast(Of DataRow)())(0))
        Finally
            File.Delete(ruta)
        End Try
    End Sub

End Class
