''' <summary>
''' Asks for the related entry number and hands it to its owner's SetAsientoInRows.
''' </summary>
Public Class AsociarAsientoRelacionadoForm

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub BtnAceptar_Click(sender As Object, e As EventArgs) Handles BtnAceptar.Click
        Dim asiento As Integer
        If Not Integer.TryParse(TxtAsiento.Text.Trim, asiento) Then
            MessageBox.Show("No se ha ingresado un número de asiento válido.", "Error de validación de datos", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        DirectCast(Me.Owner, db_facturas_SAT).SetAsientoInRows(asiento)
        Me.Close()
    End Sub

End Class
