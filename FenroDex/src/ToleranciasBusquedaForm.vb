''' <summary>
''' Shows the three search tolerances of the payments screen. Accepting raises
''' ToleranciasAceptadas with the values shown.
''' </summary>
Public Class ToleranciasBusquedaForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Subscribers get the values only on accept; closing the dialog any other way raises nothing.
    ''' </summary>
    Public Event ToleranciasAceptadas As EventHandler(Of ToleranciasBusquedaEventArgs)

    Public Sub New(ToleranciaGEDiasBusqueda As Integer, ToleranciaOCDiasBusqueda As Integer, ToleranciaOCPorcentajeImporteBusqueda As Decimal)
        InitializeComponent()
        NudGEDias.Value = ToleranciaGEDiasBusqueda
        NudOCDias.Value = ToleranciaOCDiasBusqueda
        NudOCPorcentaje.Value = ToleranciaOCPorcentajeImporteBusqueda
    End Sub

    Private Sub BtnAceptar_Click(sender As Object, e As EventArgs) Handles BtnAceptar.Click
        ' Raised before the dialog closes, while it is still open. CInt rounds the day counts to
        ' whole numbers, and the percentage passes through as Decimal.
        RaiseEvent ToleranciasAceptadas(Me, New ToleranciasBusquedaEventArgs With {
            .ToleranciaGEDiasBusqueda = CInt(NudGEDias.Value),
            .ToleranciaOCDiasBusqueda = CInt(NudOCDias.Value),
            .ToleranciaOCPorcentajeImporteBusqueda = NudOCPorcentaje.Value})
        ' ShowDialog then returns OK to the caller.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
