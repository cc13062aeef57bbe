' Fills the ASIENTO, A_REL and LC columns of the invoice results from the expense record whose
' folio_fiscal matches each row, turning each filled cell green. Every grid and table access goes
' through Me.Invoke, so the loop can run off the UI thread.
Imports Newtonsoft.Json

Imports ClosedXML.Excel
Imports System.Net.Http

Imports itext.layout.element
Imports QRCoder
Imports System.Security.Cryptography.X509Certificates

Imports System.Web

Imports System.Linq.Expressions

Imports DevExpress.Spreadsheet.Export

Partial Public Class db_facturas_SAT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Result table behind the grid; its rows are addressed by the same index as DataGridView1
    ''' rows.
    ''' </summary>
    Dim DTResult As DataTable

    Friend WithEvents ProgressPanelDescargarArchivos As DevExpress.XtraWaitForm.ProgressPanel

    Private Function ActualizarRelacionGastos() As Boolean
        For i As Integer = 0 To DataGridView1.Rows.Count - 1
            Dim folio_fiscal = Me.Invoke(Function() DTResult(i)("folio_fiscal"))

            If folio_fiscal IsNot Nothing Then
                ' buscar gasto relacionado
                Dim folio As String = CStr(folio_fiscal)

                Using ctx As New GastosRep
                    ' A fresh GastosRep context is opened per row, and only the first expense with
                    ' a matching folio is used.
                    Dim gasto As gastos = ctx.gastos.Where(Function(a) a.folio_fiscal = folio).FirstOrDefault

                    If gasto IsNot Nothing Then
                        Dim asiento As Integer
                        ' A missing or zero asiento leaves the ASIENTO column unchanged.
                        If gasto.asiento.HasValue AndAlso gasto.asiento.Value <> 0 AndAlso Integer.TryParse(CStr(gasto.asiento.Value), asiento) Then
                            Me.Invoke(Sub() DataGridView1.Rows(i).Cells("ASIENTO").Style.ForeColor = Color.Green)
                            Me.Invoke(Sub() DTResult(i)("ASIENTO") = asiento)
                        End If

                        If gasto.asientorelacionado <> "" Then
                            Dim asientoRel As String = gasto.asientorelacionado

                            Me.Invoke(Sub() DataGridView1.Rows(i).Cells("A_REL").Style.ForeColor = Color.Green)
                            Me.Invoke(Sub() DTResult(i)("A_REL") = asientoRel)
                        End If

                        Dim lc As Integer
                        ' A non-numeric lineacontable such as "12A" fails TryParse, so LC keeps
                        ' its old value.
                        If (gasto.lineacontable <> "") And (Integer.TryParse(gasto.lineacontable, lc)) Then
                            Me.Invoke(Sub() DataGridView1.Rows(i).Cells("LC").Style.ForeColor = Color.Green)
                            Me.Invoke(Sub() DTResult(i)("LC") = lc)

                            ' Accepts all pending table changes, including ASIENTO and A_REL
                            ' written earlier for this row.
                            Me.Invoke(Sub()
                                          DTResult.AcceptChanges()
                                      End Sub)
                        End If
                    End If
                End Using
            End If
        Next

        ' Returns True no matter how many rows matched.
        Return True
    End Function

End Class
