''' <summary>
''' Data-only record of one concept line: quantity, unit value and amount as Decimal, other fields
''' as text; nothing enforces importe_con equals quantity times unit value.
''' </summary>
Public Class ConceptoFacturaEmitida
    Public Property importe_con As Decimal
    Public Property valorUnitario_con As Decimal
    Public Property descripcion_con As String
    Public Property noIdentificacion_con As String
    Public Property unidad_con As String
    Public Property cantidad_con As Decimal
    Public Property folio_fiscal_con As String
    Public Property cuenta_predial_con As String
    Public Property num_concepto As Integer
End Class
