Partial Public Class REPORTES_TDC
    Public Property REPORTE_ID As Integer
    ''' <summary>
    ''' Not nullable, so every saved row writes a date, even one left unset.
    ''' </summary>
    Public Property FECHA As Date
    Public Property NUM_PROV As String
    Public Property NOM_PROV As String
    Public Property NUM_CLIENTE As String
    Public Property NOM_CLIENTE As String
    Public Property NUM_FACTURA As String
    Public Property CAT1 As String
    Public Property CAT2 As String
    Public Property CAT3 As String
    Public Property CAT4 As String
    Public Property CAT5 As String
    Public Property CAT6 As String
    Public Property CAT7 As String
    Public Property TA As String
    Public Property TEXTO As String
    ''' <summary>
    ''' Nullable, so a row may be saved with no amount.
    ''' </summary>
    Public Property IMPORTE As Nullable(Of Decimal)
    Public Property USUARIO As String
    Public Property STATUS As String
    Public Property FECHA_CARGA As Nullable(Of Date)
    Public Property FOLIO_FISCAL As String
    Public Property PERIODO As String
    Public Property CUENTA As String

End Class
