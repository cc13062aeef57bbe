Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' One expense record with its invoice, matched to payments by accounting entry (asiento) and
''' line (lineacontable).
''' </summary>
<Table("gastos")>
Public Class gastos
    <Key>
    Public Property id_gast As Integer
    Public Property asiento As Nullable(Of Integer)
    <StringLength(10)>
    Public Property lineacontable As String
    <StringLength(50)>
    Public Property asientorelacionado As String
    <StringLength(50)>
    Public Property usuario As String
    <StringLength(50)>
    Public Property folio_fiscal As String
    <StringLength(20)>
    Public Property rfc As String
    <StringLength(50)>
    Public Property metodo_pago As String
    <StringLength(50)>
    Public Property forma_de_pago As String
    <StringLength(25)>
    Public Property etatus As String
End Class
