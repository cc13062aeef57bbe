Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Links a bank payment to the accounting entry (ID_CONTABILIDAD) that records it.
''' </summary>
<Table("pagoaAasientocontable")>
Public Class pagoaAasientocontable
    <Key>
    Public Property id As Integer
    <StringLength(20)>
    Public Property ID_CONTABILIDAD As String
    <StringLength(20)>
    Public Property asiento As String
    <StringLength(20)>
    Public Property referencia As String
    <StringLength(20)>
    Public Property archivo As String
    <StringLength(50)>
    Public Property facturaUUID As String
    <StringLength(20)>
    Public Property RFC As String
End Class
