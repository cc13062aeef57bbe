' Defines one row of REPORTES_REPOSICIONES as a data-annotated entity: ID_PAGO is the key,
' StringLength caps text columns and Column TypeName fixes the SQL types for dates and amounts.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class REPORTES_REPOSICIONES
    <Key()>
    Public Property ID_PAGO As Integer
    <StringLength(10)>
    Public Property T As String
    <StringLength(10)>
    Public Property TA As String
    Public Property ASIENTO As Nullable(Of Integer)
    Public Property LINEA_CONTABLE As Nullable(Of Byte)
    ''' <summary>
    ''' The SQL date type keeps no time of day, so any time part is lost when saved.
    ''' </summary>
    <Column(TypeName:="date")>
    Public Property FECHA_ASIENTO As Nullable(Of Date)
    Public Property PERIODO As Nullable(Of Integer)
    Public Property CUENTA As Nullable(Of Integer)
    <StringLength(20)>
    Public Property CAT1 As String
    <StringLength(20)>
    Public Property CAT2 As String
    <StringLength(20)>
    Public Property CAT3 As String
    <StringLength(30)>
    Public Property CAT7 As String
    Public Property CI As Nullable(Of Byte)
    Public Property TEXTO As String
    <Column(TypeName:="money")>
    Public Property IMPORTE As Nullable(Of Decimal)
    <StringLength(20)>
    Public Property USUARIO As String
    ''' <summary>
    ''' With no StringLength, the hash columns map by convention to unbounded text.
    ''' </summary>
    Public Property FACTURA_HASH As String
    Public Property TEXTO_HASH As String
    <StringLength(36)>
    Public Property FOLIO_FISCAL As String
    Public Property FOLIO_FISCAL_HASH As String
    ''' <summary>
    ''' Unlike the nullable numeric fields, this is a plain Integer, so an unset value is saved as
    ''' 0.
    ''' </summary>
    Public Property IdUsuario As Integer


End Class
