' Marks grid rows as processed and writes the form's current payment method, payment form, invoice
' count and related invoice identifier onto each one, along with every row of the bound table that
' shares its posting number. The awaitable wrapper moves to a pool thread only to marshal the
' whole pass back onto the UI thread, so callers resume once every row has been written.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Spreadsheet.Inflate
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports Ionic.Zip
Imports DevExpress.XtraGrid
Imports System.Web
Imports DevExpress.XtraSpreadsheet.Commands.TableCommands
Imports DevExpress.XtraPrinting
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSplashScreen
Imports Spire.Xls
Imports DevExpress.DataAccess.Native.Excel
Imports System.Threading.Tasks
Imports Table = Spire.Xls.Table
Imports DevExpress.XtraExport.Xls
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Public Class TransferenciaPagosForm
    Private Async Function BuscarAsientosRelacionados(DgvDatos As GridControl) As Task
        Await Task.Run(
        Sub()
            ' The grid and its bound DataTable belong to the UI thread, so the work runs there.
            Invoke(
            Sub()
                Dim vista = CType(DgvDatos.MainView, GridView)
                ' Walks only the rows the view currently shows, in view order. A table row
                ' filtered out of the view is still updated when it shares a posting with a shown
                ' row: for example, a shown asiento 12 also stamps a hidden asiento 12.
                For h = 0 To vista.DataRowCount() - 1
                    Dim fila As DataRow = vista.GetDataRow(h)
                    ' DBNull converts to an empty string; a row lacking a posting matches only itself.
                    Dim asiento = Convert.ToString(fila("asiento"))
                    Dim pases = CType(DgvDatos.DataSource, DataTable).AsEnumerable().Where(Function(x As DataRow) x Is fila OrElse (asiento <> "" AndAlso Convert.ToString(x("asiento")) = asiento))
                    For Each pase As DataRow In pases
                        pase("status") = "PROCESADO"
                        pase("status_xml") = "ENCONTRADO2"
                        pase("metodo_pago") = _metodo
                        pase("forma_de_pago") = _forma.ToUpper()
                        ' Counts _facturas when the loop runs, so every stamped row receives the
                        ' same number.
                        pase("cantidad_de_facturas") = _facturas.Count()
                        pase("UUID_Factura") = "*" + _facturaRelacion
                        pase("recuperado_por") = "herramienta1@correo.example"
                        pase("recuperacion_final") = "HERRAMIENTA"
                    Next
                Next
            End Sub)
        End Sub)
    End Function
End Class
