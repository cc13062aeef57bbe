' Exports a recovery summary into the workbook held in cxml_workbook. The canceled payments go to
' their own sheet exactly as passed in. The grid's current rows are counted by recovery method,
' responsible area, recovery flag and XML status, and the counts fill a fixed cross-tab on a
' second sheet. The counts are computed in .NET and written as literal values, while the row,
' column and grand totals and the two small found/pending summaries below them are Excel formulas
' that point at those cells, so the cell layout and the formulas must be changed together. Nothing
' here saves the workbook.
Imports Newtonsoft.Json.Linq
Imports System.Net.Mime.MediaTypeNames
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json
Imports CsvHelper
Imports CsvHelper.Configuration
Imports DevExpress.XtraReports.UI
Imports ClosedXML.Excel
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class TransferenciaPagosForm
    Inherits Form

    ''' <summary>
    ''' Builds the CANCELADOS and GRAFICA sheets in cxml_workbook. vista.DataSource must be a
    ''' DataView, or the DirectCast throws. Neither sheet name may already exist in the workbook, so
    ''' this runs once per workbook.
    ''' </summary>
    Private Sub AddSheetToWorkbook(ByVal vista As GridView, ByVal PagosCancelados As DataTable)

        ' Worksheets.Add with a DataTable writes the columns as a header row with each data row
        ' below it as an Excel table; PagosCancelados is written as given, with no filtering in
        ' this method.
        Dim ws_pagos_cancelados = cxml_workbook.Worksheets.Add(PagosCancelados, "CANCELADOS")
        ' GRAFICA starts empty; everything on it is placed by absolute cell address below, so
        ' inserting a row or column means updating every address and formula that follows.
        Dim ws_grafica = cxml_workbook.Worksheets.Add("GRAFICA")
        ' ToTable copies only the rows the DataView currently exposes, so a RowFilter set on the
        ' view narrows every count below. The columns metodo_recuperacion, responsable,
        ' recuperacion and status_xml must all exist in it, or the row indexer throws.
        Dim dt = DirectCast(vista.DataSource, DataView).ToTable
        ' Every count follows one pattern: after Convert.ToString and ToLower, method, responsible
        ' area and recovery flag must equal the given text exactly; the Encontrado variant also
        ' needs status_xml to be "encontrado2", and the Pendiente variant takes every other
        ' status. DBNull becomes an empty string, so a null status counts as pending and a null
        ' method, area or flag matches nothing. Each pair splits one group with no overlap: five
        ' GAD tool rows with statuses ENCONTRADO2, Encontrado2, encontrado, null, ENCONTRADO2 give
        ' 3 found and 2 pending.
        Dim GAD_Herramienta_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("administración gad") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim GAD_Herramienta_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("administración gad") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim L_Herramienta_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("administración leisure") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim L_Herramienta_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("administración leisure") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim ME_Herramienta_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("administración m&e") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim ME_Herramienta_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("administración m&e") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CON_Herramienta_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("contabilidad") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CON_Herramienta_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("contabilidad") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CPP_Herramienta_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("cuentas por pagar") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CPP_Herramienta_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("cuentas por pagar") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CPP_HOTELES_Herramienta_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("cuentas por pagar - hoteles") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CPP_HOTELES_Herramienta_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("herramienta") And Convert.ToString(x("responsable")).ToLower().Equals("cuentas por pagar - hoteles") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()

        ' Same found/pending split for the manual method. A row whose method text is neither
        ' "herramienta" nor "manual", or whose area is not one of the listed ones, lands in no
        ' count at all.
        Dim GAD_Manual_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("administración gad") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim GAD_Manual_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("administración gad") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim L_Manual_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("administración leisure") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim L_Manual_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("administración leisure") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim ME_Manual_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("administración m&e") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim ME_Manual_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("administración m&e") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        ' M&E is the only area also counted with recuperacion = "no", and only for the manual
        ' method; these two counts fill the separate sheet row 6, while the M&E flag-"si" counts
        ' go to row 7.
        Dim ME_Manual_No_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("administración m&e") And Convert.ToString(x("recuperacion")).ToLower().Equals("no") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim ME_Manual_No_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("administración m&e") And Convert.ToString(x("recuperacion")).ToLower().Equals("no") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CON_Manual_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("contabilidad") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CON_Manual_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("contabilidad") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CPP_Manual_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("cuentas por pagar") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CPP_Manual_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("cuentas por pagar") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CPP_HOTELES_Manual_Encontrado = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("cuentas por pagar - hoteles") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()
        Dim CPP_HOTELES_Manual_Pendiente = (From x As DataRow In dt.Rows Where Convert.ToString(x("metodo_recuperacion")).ToLower().Equals("manual") And Convert.ToString(x("responsable")).ToLower().Equals("cuentas por pagar - hoteles") And Convert.ToString(x("recuperacion")).ToLower().Equals("si") And Not Convert.ToString(x("status_xml")).ToLower().Equals("encontrado2")).Count()

        ' Filters on responsable alone, so "no aplica" rows are counted whatever their method,
        ' flag or status. Every other count requires a named area, so this total never overlaps
        ' them.
        Dim OTROS_No_Aplica = (From x As DataRow In dt.Rows Where Convert.ToString(x("responsable")).ToLower().Equals("no aplica")).Count()

        ' Fixed layout: rows 4 to 11 are the responsible areas with their recovery flag in column
        ' B, and row 12 holds the totals. C:E are tool found/pending/total, F:H are manual
        ' found/pending/total, I:J are no-aplica, and K is the grand total per row.
        ws_grafica.Cell("A1").Value = ("Cuenta de recuperación")
        ws_grafica.Cell("A3").Value = ("Responsable")
        ws_grafica.Cell("A4").Value = ("Administración GAD")
        ws_grafica.Cell("A5").Value = ("Administración Leisure")
        ws_grafica.Cell("A6").Value = ("Administración M&E")
        ' M&E takes two rows, 6 for flag No and 7 for flag Si, so its label cell is merged across
        ' both.
        ws_grafica.Range("A6:A7").Merge()
        ws_grafica.Cell("A8").Value = ("Contabilidad")
        ws_grafica.Cell("A9").Value = ("Cuentas por pagar")
        ws_grafica.Cell("A10").Value = ("Cuentas por pagar - Hoteles")
        ws_grafica.Cell("A11").Value = ("No aplica")
        ws_grafica.Cell("A12").Value = ("Total general")
        ws_grafica.Cell("B3").Value = ("Recuperación")
        ws_grafica.Cell("B4").Value = ("Si")
        ws_grafica.Cell("B5").Value = ("Si")
        ws_grafica.Cell("B6").Value = ("No")
        ws_grafica.Cell("B7").Value = ("Si")
        ws_grafica.Cell("B8").Value = ("Si")
        ws_grafica.Cell("B9").Value = ("Si")
        ws_grafica.Cell("B10").Value = ("Si")
        ws_grafica.Cell("B11").Value = ("No")
        ws_grafica.Cell("C1").Value = ("Método de recuperación")
        ws_grafica.Cell("C2").Value = ("Herramienta")
        ws_grafica.Cell("C3").Value = ("ENCONTRADO2")
        ws_grafica.Cell("D1").Value = ("status_xml")
        ws_grafica.Cell("D3").Value = ("PENDIENTES")
        ws_grafica.Cell("E2").Value = ("Total Herramienta")
        ws_grafica.Cell("F2").Value = ("Manual")
        ws_grafica.Cell("F3").Value = ("ENCONTRADO2")
        ws_grafica.Cell("G3").Value = ("PENDIENTES")
        ws_grafica.Cell("H2").Value = ("Total Manual")
        ws_grafica.Cell("I2").Value = ("No Aplica")
        ws_grafica.Cell("I3").Value = ("PENDIENTES")
        ws_grafica.Cell("J2").Value = ("Total No Aplica")
        ws_grafica.Cell("K2").Value = ("Total general")

        ' Widths are fitted at this point, after the labels are written but before any count is
        ' written, so the fit is measured on the text labels only.
        ws_grafica.Column(1).AdjustToContents()
        ws_grafica.Column(2).AdjustToContents()
        ws_grafica.Column(3).AdjustToContents()
        ws_grafica.Column(4).AdjustToContents()
        ws_grafica.Column(5).AdjustToContents()
        ws_grafica.Column(6).AdjustToContents()
        ws_grafica.Column(7).AdjustToContents()
        ws_grafica.Column(8).AdjustToContents()
        ws_grafica.Column(9).AdjustToContents()
        ws_grafica.Column(10).AdjustToContents()
        ws_grafica.Column(11).AdjustToContents()
        ' Thin borders on all four sides of every cell in A1:K12 draw the full grid of the
        ' cross-tab, including its header and totals rows.
        ws_grafica.Range("A1:K12").Style.Border.BottomBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("A1:K12").Style.Border.LeftBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("A1:K12").Style.Border.RightBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("A1:K12").Style.Border.TopBorder = XLBorderStyleValues.Thin

        ' Row 4 example: 3 GAD tool rows found and 2 pending give C4 = 3, D4 = 2 and E4 = 5. Each
        ' per-method total is added in code, not by a formula.
        ws_grafica.Cell("C4").Value = (GAD_Herramienta_Encontrado)
        ws_grafica.Cell("D4").Value = (GAD_Herramienta_Pendiente)
        ws_grafica.Cell("E4").Value = (GAD_Herramienta_Encontrado + GAD_Herramienta_Pendiente)
        ws_grafica.Cell("C5").Value = (L_Herramienta_Encontrado)
        ws_grafica.Cell("D5").Value = (L_Herramienta_Pendiente)
        ws_grafica.Cell("E5").Value = (L_Herramienta_Encontrado + L_Herramienta_Pendiente)
        ws_grafica.Cell("G6").Value = (ME_Manual_No_Pendiente)
        ws_grafica.Cell("H6").FormulaA1 = ("SUM(F6:G6)")
        ' M&E tool counts go on row 7, the flag-Si row; row 6 gets no tool cells because no tool
        ' count with flag No is computed.
        ws_grafica.Cell("C7").Value = (ME_Herramienta_Encontrado)
        ws_grafica.Cell("D7").Value = (ME_Herramienta_Pendiente)
        ws_grafica.Cell("E7").Value = (ME_Herramienta_Encontrado + ME_Herramienta_Pendiente)
        ws_grafica.Cell("C8").Value = (CON_Herramienta_Encontrado)
        ws_grafica.Cell("D8").Value = (CON_Herramienta_Pendiente)
        ws_grafica.Cell("E8").Value = (CON_Herramienta_Encontrado + CON_Herramienta_Pendiente)
        ws_grafica.Cell("C9").Value = (CPP_Herramienta_Encontrado)
        ws_grafica.Cell("D9").Value = (CPP_Herramienta_Pendiente)
        ws_grafica.Cell("E9").Value = (CPP_Herramienta_Encontrado + CPP_Herramienta_Pendiente)
        ws_grafica.Cell("C10").Value = (CPP_HOTELES_Herramienta_Encontrado)
        ws_grafica.Cell("D10").Value = (CPP_HOTELES_Herramienta_Pendiente)
        ws_grafica.Cell("E10").Value = (CPP_HOTELES_Herramienta_Encontrado + CPP_HOTELES_Herramienta_Pendiente)
        ' Column totals sum rows 4 to 11; empty cells such as C6 or D11 add nothing to SUM.
        ws_grafica.Cell("C12").FormulaA1 = ("SUM(C4:C11)")
        ws_grafica.Cell("D12").FormulaA1 = ("SUM(D4:D11)")
        ws_grafica.Cell("E12").FormulaA1 = ("SUM(E4:E11)")
        ws_grafica.Cell("F4").Value = (GAD_Manual_Encontrado)
        ws_grafica.Cell("G4").Value = (GAD_Manual_Pendiente)
        ws_grafica.Cell("H4").Value = (GAD_Manual_Encontrado + GAD_Manual_Pendiente)
        ws_grafica.Cell("F5").Value = (L_Manual_Encontrado)
        ws_grafica.Cell("G5").Value = (L_Manual_Pendiente)
        ws_grafica.Cell("H5").Value = (L_Manual_Encontrado + L_Manual_Pendiente)
        ' Row 6 takes the M&E flag-No manual counts and row 7 the flag-Si ones, matching the B6
        ' and B7 labels.
        ws_grafica.Cell("F6").Value = (ME_Manual_No_Encontrado)
        ws_grafica.Cell("G6").Value = (ME_Manual_No_Pendiente)
        ws_grafica.Cell("H6").Value = (ME_Manual_No_Encontrado + ME_Manual_No_Pendiente)
        ws_grafica.Cell("F7").Value = (ME_Manual_Encontrado)
        ws_grafica.Cell("G7").Value = (ME_Manual_Pendiente)
        ws_grafica.Cell("H7").Value = (ME_Manual_Encontrado + ME_Manual_Pendiente)
        ws_grafica.Cell("F8").Value = (CON_Manual_Encontrado)
        ws_grafica.Cell("G8").Value = (CON_Manual_Pendiente)
        ws_grafica.Cell("H8").Value = (CON_Manual_Encontrado + CON_Manual_Pendiente)
        ws_grafica.Cell("F9").Value = (CPP_Manual_Encontrado)
        ws_grafica.Cell("G9").Value = (CPP_Manual_Pendiente)
        ws_grafica.Cell("H9").Value = (CPP_Manual_Encontrado + CPP_Manual_Pendiente)
        ws_grafica.Cell("F10").Value = (CPP_HOTELES_Manual_Encontrado)
        ws_grafica.Cell("G10").Value = (CPP_HOTELES_Manual_Pendiente)
        ws_grafica.Cell("H10").Value = (CPP_HOTELES_Manual_Encontrado + CPP_HOTELES_Manual_Pendiente)
        ' The no-aplica count is written twice, as the pending cell I11 and as the row total J11,
        ' because that group has a single status column.
        ws_grafica.Cell("I11").Value = (OTROS_No_Aplica)
        ws_grafica.Cell("J11").Value = (OTROS_No_Aplica)
        ws_grafica.Cell("F12").FormulaA1 = ("SUM(F4:F11)")
        ws_grafica.Cell("G12").FormulaA1 = ("SUM(G4:G11)")
        ws_grafica.Cell("H12").FormulaA1 = ("SUM(H4:H11)")
        ws_grafica.Cell("I12").FormulaA1 = ("SUM(I4:I11)")
        ws_grafica.Cell("J12").FormulaA1 = ("SUM(J4:J11)")
        ' Each row's grand total adds the three method totals. With the row 4 example and 1 manual
        ' GAD row, K4 = SUM(5, 1, empty) = 6.
        ws_grafica.Cell("K4").FormulaA1 = ("SUM(E4,H4,J4)")
        ws_grafica.Cell("K5").FormulaA1 = ("SUM(E5,H5,J5)")
        ws_grafica.Cell("K6").FormulaA1 = ("SUM(E6,H6,J6)")
        ws_grafica.Cell("K7").FormulaA1 = ("SUM(E7,H7,J7)")
        ws_grafica.Cell("K8").FormulaA1 = ("SUM(E8,H8,J8)")
        ws_grafica.Cell("K9").FormulaA1 = ("SUM(E9,H9,J9)")
        ws_grafica.Cell("K10").FormulaA1 = ("SUM(E10,H10,J10)")
        ws_grafica.Cell("K11").FormulaA1 = ("SUM(E11,H11,J11)")
        ' K12 adds the column totals instead of K4:K11; both give the same figure because every
        ' count cell lies in rows 4 to 11.
        ws_grafica.Cell("K12").FormulaA1 = ("SUM(E12,H12,J12)")

        ws_grafica.Cell("A38").Value = ("ESTATUS")
        ws_grafica.Cell("A39").Value = ("ENCONTRADO")
        ws_grafica.Cell("A40").Value = ("PENDIENTE")
        ws_grafica.Cell("A41").Value = ("TOTAL")
        ws_grafica.Cell("B38").Value = ("CUENTA")
        ws_grafica.Cell("B39").FormulaA1 = ("SUM(C12,F12)")
        ws_grafica.Cell("B40").FormulaA1 = ("SUM(D12,G12)")
        ws_grafica.Cell("B41").FormulaA1 = ("SUM(B39,B40)")
        ' The second summary matches the first except that its pending figure subtracts G6, the
        ' M&E manual pending count with flag No. With B40 = 9 and G6 = 2, E40 = SUM(9, -2) = 7,
        ' and E41 = E39 + 7.
        ws_grafica.Cell("D38").Value = ("ESTATUS")
        ws_grafica.Cell("D39").Value = ("ENCONTRADO")
        ws_grafica.Cell("D40").Value = ("PENDIENTE")
        ws_grafica.Cell("D41").Value = ("TOTAL")
        ws_grafica.Cell("E38").Value = ("CUENTA")
        ws_grafica.Cell("E39").FormulaA1 = ("SUM(C12,F12)")
        ws_grafica.Cell("E40").FormulaA1 = ("SUM(B40,-G6)")
        ws_grafica.Cell("E41").FormulaA1 = ("SUM(E39,E40)")

        ' Thin borders frame each of the two 4-by-2 summary blocks on their own; the empty column
        ' C between them stays unbordered.
        ws_grafica.Range("A38:B41").Style.Border.BottomBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("A38:B41").Style.Border.LeftBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("A38:B41").Style.Border.RightBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("A38:B41").Style.Border.TopBorder = XLBorderStyleValues.Thin

        ws_grafica.Range("D38:E41").Style.Border.BottomBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("D38:E41").Style.Border.LeftBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("D38:E41").Style.Border.RightBorder = XLBorderStyleValues.Thin
        ws_grafica.Range("D38:E41").Style.Border.TopBorder = XLBorderStyleValues.Thin


        ' A2:J2 spans the method header row, from Herramienta through Total No Aplica, and leaves
        ' out column K. The range object itself, not a number, is assigned as the value of A80.
        Dim WS_sumar_general_horizontial = ws_grafica.Range("A2:J2")
        ws_grafica.Range("A80").Value = (WS_sumar_general_horizontial)

        ' A4:J11 is the per-area body without the totals row 12 and without column K. Like the
        ' range above, it is assigned as a range object into A81.
        Dim WS_sumar_general_vertical = ws_grafica.Range("A4:J11")
        ws_grafica.Range("A81").Value = (WS_sumar_general_vertical)

    End Sub


End Class
