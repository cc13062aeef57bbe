''' <summary>
''' Shows the load record of the stored invoices (enc_facturas), newest first.
''' </summary>
Public Class LogFacturas

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub LogFacturas_Load(sender As Object, e As EventArgs) Handles Me.Load
        Using ctx As New EncFacturasEntities
            DataGridView1.DataSource = ctx.enc_facturas.OrderByDescending(Function(f) f.fecha_sistema).
                Select(Function(f) New With {f.folio_fiscal, f.em_rfc, f.fecha_recepcion, f.fecha_sistema}).ToList()
        End Using
    End Sub

End Class
