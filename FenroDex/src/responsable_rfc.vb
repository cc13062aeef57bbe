' Record whose string limits come from DataAnnotations StringLength; fecha_alta and
' porcentaje_comision are nullable, so a missing value stays distinct from zero.
Imports System.ComponentModel.DataAnnotations
Public Class responsable_rfc
    <StringLength(500)>
    Public Property Proveedor_res As String
    <StringLength(100)>
    Public Property rfc_res As String
    <StringLength(350)>
    Public Property comercial As String
    <StringLength(350)>
    Public Property cadena As String
    <StringLength(100)>
    Public Property Responsable As String
    Public Property fecha_alta As Date?
    ''' <summary>
    ''' Key marks id_res as the identifier; being a non-nullable Integer, an unset id reads 0.
    ''' </summary>
    <Key>
    Public Property id_res As Integer
    <StringLength(100)>
    Public Property banco_origen As String
    <StringLength(100)>
    Public Property banco_destino As String
    <StringLength(100)>
    Public Property cuenta_origen As String
    <StringLength(100)>
    Public Property cuenta_destino As String
    Public Property porcentaje_comision As Integer?
End Class
