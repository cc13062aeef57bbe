''' <summary>
''' Event data carrying three search tolerances: two day counts and a Decimal percentage applied to
''' amounts.
''' </summary>
Public Class ToleranciasBusquedaEventArgs
    Inherits EventArgs

    Public Property ToleranciaGEDiasBusqueda As Integer

    Public Property ToleranciaOCDiasBusqueda As Integer
    Public Property ToleranciaOCPorcentajeImporteBusqueda As Decimal
End Class
