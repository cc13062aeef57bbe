' Describes one report row for Entity Framework, mapped through ReportesTDCEntities. Attributes
' here set column lengths and types, and the context's OnModelCreating adds fixed-length and
' precision settings on top of them.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class REPORTES_TDC
    ''' <summary>
    ''' Not the key, because ID_PAGO carries the Key attribute, so this is an ordinary column.
    ''' </summary>
    Public Property REPORTE_ID As Integer
    Public Property FECHA As Date
    ''' <summary>
    ''' Each StringLength sets the column's maximum length. For properties that the context marks
    ''' fixed-length, shorter values come back padded with trailing spaces to this length, so
    ''' compare trimmed values.
    ''' </summary>
    <StringLength(20)>
    Public Property NUM_PROV As String
    <StringLength(100)>
    Public Property NOM_PROV As String
    <StringLength(20)>
    Public Property NUM_CLIENTE As String
    <StringLength(100)>
    Public Property NOM_CLIENTE As String
    <StringLength(100)>
    Public Property NUM_FACTURA As String
    <StringLength(50)>
    Public Property CAT1 As String
    <StringLength(50)>
    Public Property CAT2 As String
    <StringLength(50)>
    Public Property CAT3 As String
    <StringLength(50)>
    Public Property CAT4 As String
    <StringLength(50)>
    Public Property CAT5 As String
    <StringLength(20)>
    Public Property CAT6 As String
    <StringLength(20)>
    Public Property CAT7 As String
    <StringLength(5)>
    Public Property TA As String
    Public Property ASIENTO As Nullable(Of Long)
    Public Property LC As Nullable(Of Short)
    Public Property CI As Nullable(Of Short)
    <StringLength(300)>
    Public Property TEXTO As String
    ''' <summary>
    ''' Stored as money. The context also sets precision 19 and scale 4 to match that type.
    ''' </summary>
    <Column(TypeName:="money")>
    Public Property IMPORTE As Nullable(Of Decimal)
    <StringLength(10)>
    Public Property USUARIO As String
    <StringLength(20)>
    Public Property STATUS As String
    Public Property FECHA_CARGA As Nullable(Of Date)
    <StringLength(36)>
    Public Property FOLIO_FISCAL As String
    ''' <summary>
    ''' Primary key that Entity Framework uses to track, update and delete each row.
    ''' </summary>
    <Key()>
    Public Property ID_PAGO As Long
    ''' <summary>
    ''' The date column type keeps only the day, so any time portion is lost on save.
    ''' </summary>
    <Column(TypeName:="date")>
    Public Property FECHA_ASIENTO As Nullable(Of Date)
    <StringLength(10)>
    Public Property PERIODO As String
    <StringLength(10)>
    Public Property CUENTA As String
    Public Property PERIODO_INICIAL As Nullable(Of Date)
    Public Property PERIODO_FINAL As Nullable(Of Date)

End Class
