' Adds three charts to a sheet of a saved Excel 97-2003 workbook and writes the workbook back to
' its file, and copies grid rows into a DataTable. GenerarGrafica loads the file, builds a 3D
' clustered column chart and two pie charts from fixed cell ranges, then sets labels, borders,
' positions and titles before saving. GetDataTableFromDGV takes its columns from the GridView it
' is given but reads the row data from GridView1.
Imports FenroDex.Clases
Imports Newtonsoft.Json
Imports DevExpress.XtraEditors
Imports Spire.Xls
Imports Spire.Xls.Charts
Imports Spire.Xls.Core
Imports Spire.Xls.Core.Spreadsheet
Imports Spire.Xls.Core.Spreadsheet.Charts
Imports Spire.Xls.Core.Spreadsheet.Collections

Partial Public Class TransferenciaPagosForm
    Inherits System.Windows.Forms.Form

#Region "Excel"

    Public Sub GenerarGrafica(RutaArchivo As String)
        Dim workbook As New Workbook()
        workbook.LoadFromFile(RutaArchivo, ExcelVersion.Version97to2003)
        ' The sheet at index 2 must already hold the source data at A80:J88, A39:B40 and D39:E40.
        Dim sheet As Worksheet = workbook.Worksheets(2)

        Dim chart1 As Chart = sheet.Charts.Add(ExcelChartType.Column3DClustered)

        Dim chart4 As Chart = sheet.Charts.Add(ExcelChartType.Pie)

        Dim chart6 As Chart = sheet.Charts.Add(ExcelChartType.Pie)

        chart1.DataRange = sheet.Range("A80:J88")
        chart1.SeriesDataFromRange = False

        chart4.DataRange = sheet.Range("A39:B40")
        chart4.SeriesDataFromRange = False

        chart6.DataRange = sheet.Range("D39:E40")

        chart6.SeriesDataFromRange = False


        ' Naming assumes the column range yields at least eight series, because indexes 0 to 7 are
        ' used.
        chart1.Series(0).Name = "Herramienta - ENCONTRADO2"
        chart1.Series(1).Name = "Herramienta - PENDIENTES"
        chart1.Series(2).Name = "Total Herramienta"
        chart1.Series(3).Name = "Manual - ENCONTRADO2"
        chart1.Series(4).Name = "Manual - PENDIENTES"
        chart1.Series(5).Name = "Total Manual"
        chart1.Series(6).Name = "No Aplica - PENDIENTES"
        chart1.Series(7).Name = "Total No Aplica"

        For Each series As ChartSerie In chart1.Series
            series.DataPoints.DefaultDataPoint.DataLabels.HasValue = True
            series.DataPoints.DefaultDataPoint.DataLabels.HasSeriesName = False
            ' A rotation of 270 turns the value labels on the columns so they read vertically.
            series.DataPoints.DefaultDataPoint.DataLabels.TextRotationAngle = 270
        Next

        For Each series As ChartSerie In chart4.Series
            series.DataPoints.DefaultDataPoint.DataLabels.HasSeriesName = False
            series.DataPoints.DefaultDataPoint.DataLabels.HasPercentage = True
        Next

        For Each series As ChartSerie In chart6.Series
            series.DataPoints.DefaultDataPoint.DataLabels.HasSeriesName = False
            series.DataPoints.DefaultDataPoint.DataLabels.HasPercentage = True
        Next

        chart1.Legend.LegendEntries(2).Delete()
        chart1.Legend.LegendEntries(5).Delete()
        chart1.Legend.LegendEntries(7).Delete()
        ' Series are removed from the highest index down, so each RemoveAt still points at a
        ' total: 7 is "Total No Aplica", then 5 "Total Manual", then 2 "Total Herramienta".
        ' Removing 2 first would shift the later ones.
        chart1.Series.RemoveAt(7)
        chart1.Series.RemoveAt(5)
        chart1.Series.RemoveAt(2)


        chart1.ChartArea.Border.Weight = ChartLineWeightType.Medium
        chart1.ChartArea.Border.Color = Color.SandyBrown

        ' Positions are in sheet columns and rows. The column chart spans columns 3-13 and rows
        ' 14-36. The two pies share columns 1-3 and stack at rows 14-26 and 26-36, so they fill
        ' the space to its left.
        chart1.LeftColumn = 3
        chart1.TopRow = 14
        chart1.RightColumn = 13
        chart1.BottomRow = 36


        chart4.ChartArea.Border.Weight = ChartLineWeightType.Medium
        chart4.ChartArea.Border.Color = Color.SandyBrown

        chart4.LeftColumn = 1
        chart4.TopRow = 14
        chart4.RightColumn = 3
        chart4.BottomRow = 26

        chart6.ChartArea.Border.Weight = ChartLineWeightType.Medium
        chart6.ChartArea.Border.Color = Color.SandyBrown

        chart6.LeftColumn = 1
        chart6.TopRow = 26
        chart6.RightColumn = 3
        chart6.BottomRow = 36

        chart1.ChartTitle = "Cuenta de recuperación"
        chart1.ChartTitleArea.Font.FontName = "Calibri"
        chart1.ChartTitleArea.Font.Size = 13
        chart1.ChartTitleArea.Font.IsBold = True
        chart4.ChartTitle = "GENERAL"
        chart4.ChartTitleArea.Font.FontName = "Calibri"
        chart4.ChartTitleArea.Font.Size = 13
        chart4.ChartTitleArea.Font.IsBold = True
        chart6.ChartTitle = "POR RECUPERAR"
        chart6.ChartTitleArea.Font.FontName = "Calibri"
        chart6.ChartTitleArea.Font.Size = 13
        chart6.ChartTitleArea.Font.IsBold = True

        ' Only the save is guarded, so a load failure or a bad series index above still throws to
        ' the caller.
        Try
            workbook.Save()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al escribir el archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Archivos Dispersión"

#Region "Funciones a ocupar "
    Private Function GetDataTableFromDGV(dgv As DevExpress.XtraGrid.Views.Grid.GridView) As DataTable
        Dim dt = New DataTable()

        For Each dgvColumn As DevExpress.XtraGrid.Columns.GridColumn In dgv.Columns.OrderBy(Function(x) x.VisibleIndex).ToList()
            'Si la columna es visible, añadimos el data column
            'ALERTA, ES IMPORTANTE ELIMINAR LOS TRES PRIMEROS CARÁCTERES CADA QU SE VAYA A GUARDAR LA INFORMACIÓN, PORQUE ES UN NOMBRE ADICIONAL QUE SE AÑADE PARA QUE NO VAYAMOS A PRESENTAR ERROR 
            'AL DEVOLVER LA INFORMACIÓN
            If dgvColumn.Visible Then dt.Columns.Add(dgvColumn.Name)

        Next

        ' One buffer is reused for every row, because Rows.Add copies its values into the new row.
        Dim values(dt.Columns.Count - 1) As Object

        For index = 0 To GridView1.RowCount - 1
            ' The cast needs the grid to be bound to DataTable rows. An empty grid gives a table
            ' with columns and no rows.
            Dim datarow = CType(GridView1.GetRow(index), DataRowView)

            For i = 0 To dt.Columns.Count - 1
                'Guardando los valores de las celdas en el arreglos
                values(i) = datarow.Row(dt.Columns(i).ColumnName.Remove(0, 3))
            Next

            dt.Rows.Add(values)

        Next

        Return dt
    End Function

#End Region

#End Region
End Class
