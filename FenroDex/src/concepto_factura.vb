' Plain data record whose attributes set its primary key, required fields and maximum string
' lengths for database mapping and validation.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class concepto_factura

    <Key>
    Property id_con As Integer
    Public Property importe_con As Decimal
    Public Property valorUnitario_con As Decimal
    <Required>
    <Column(TypeName:="text")>
    Property descripcion_con As String
    <StringLength(100)>
    Public Property noIdentificacion_con As String
    <Required>
    <StringLength(30)>
    Public Property unidad_con As String
    Public Property cantidad_con As Decimal
    <Required>
    <StringLength(500)>
    Property folio_fiscal_con As String
    <StringLength(100)>
    Public Property cuenta_predial_con As String

End Class
