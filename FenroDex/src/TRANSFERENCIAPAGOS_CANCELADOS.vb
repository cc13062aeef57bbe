' Defines one record of a payment transfer as a class whose properties carry data-annotation
' attributes for database mapping. id_trans is the key, and StringLength caps the string columns.
' Column sets concepto to a text column and importe to a money column. Nearly every other value
' type is nullable, so a column with no value is read as Nothing and not as zero.
Imports Newtonsoft.Json.Linq
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations

Public Class TRANSFERENCIAPAGOS_CANCELADOS

    ''' <summary>
    ''' id_trans is the key and is not nullable, so an unset record carries 0 here.
    ''' </summary>
    <Key()>
    Public Property id_trans As Integer
    Public Property asiento As Integer?
    Public Property fecha As Date?
    <StringLength(8)>
    Public Property periodo As String
    Public Property branch As Integer?
    ''' <summary>
    ''' A text column takes no StringLength limit, so concepto is the only free-length string
    ''' besides the un-annotated ones.
    ''' </summary>
    <Column(TypeName:="text")>
    Public Property concepto As String
    ''' <summary>
    ''' Mapped to money and kept nullable, so an absent amount stays Nothing rather than 0.
    ''' </summary>
    <Column(TypeName:="money")>
    Public Property importe As Decimal?
    <StringLength(20)>
    Public Property usuario As String
    <StringLength(25)>
    Public Property status As String
    Public Property numero_proveedor As Integer?
    <StringLength(100)>
    Public Property nombre_proveedor As String
    Public Property numero_cliente As Integer?
    <StringLength(100)>
    Public Property nombre_cliente As String
    <StringLength(100)>
    Public Property numero_factura As String
    ''' <summary>
    ''' cat1 to cat7 each pair with a matching _t property, all capped at 100 characters.
    ''' </summary>
    <StringLength(100)>
    Public Property cat1 As String
    <StringLength(100)>
    Public Property cat1_t As String
    <StringLength(100)>
    Public Property cat2 As String
    <StringLength(100)>
    Public Property cat2_t As String
    <StringLength(100)>
    Public Property cat3 As String
    <StringLength(100)>
    Public Property cat3_t As String
    <StringLength(100)>
    Public Property cat4 As String
    <StringLength(100)>
    Public Property cat4_t As String
    <StringLength(100)>
    Public Property cat5 As String
    <StringLength(100)>
    Public Property cat5_t As String
    <StringLength(100)>
    Public Property cat6 As String
    <StringLength(100)>
    Public Property cat6_t As String
    <StringLength(100)>
    Public Property cat7 As String
    <StringLength(100)>
    Public Property cat7_t As String
    <StringLength(10)>
    Public Property ta As String
    <StringLength(10)>
    Public Property unk1 As String
    <StringLength(50)>
    Public Property cuenta_t As String
    <StringLength(10)>
    Public Property ci As String

    '#CAMPOS VARIOS#

    <StringLength(100)>
    Public Property STATUSXML As String

    <StringLength(50)>
    Public Property FOLIOFISCAL As String

    Public Property cuenta As Integer?

    <StringLength(50)>
    Public Property operacion As String

    Public Property cancela_asiento As Integer?
    Public Property cancelado_por_asiento As Integer?
    <StringLength(50)>
    Public Property asientorelacionado As String
    ''' <summary>
    ''' As a nullable Short this holds -32768 to 32767, or Nothing.
    ''' </summary>
    Public Property cantidad_de_facturas As System.Nullable(Of Short)
    <StringLength(50)>
    Public Property metodo_pago As String
    <StringLength(50)>
    Public Property forma_de_pago As String
    ''' <summary>
    ''' At 500 characters this is the widest StringLength limit in the class.
    ''' </summary>
    <StringLength(500)>
    Public Property UUID_Complemento As String

    <StringLength(50)>
    Public Property recuperacion_final As String
    <StringLength(50)>
    Public Property recuperado_por As String

    <StringLength(25)>
    Public Property vigencia As String


    '#XLSPAGOS CON CANCELACIONES#
    <StringLength(25)>
    Public Property con_cancelaciones As String

End Class
