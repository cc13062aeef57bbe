''' <summary>
''' One payment transfer row, mapped through the TPRep model (TPRep.csdl, .ssdl, .msl).
''' </summary>
Public Class TRANSFERENCIAPAGOS
    ''' <summary>
    ''' id_trans is a plain Integer, so a new instance starts at 0 rather than Nothing, and unlike
    ''' most numeric properties here it cannot mark a missing value.
    ''' </summary>
    Public Property id_trans As Integer
    ''' <summary>
    ''' Nullable properties hold Nothing when there is no value, and reading .Value then throws, so
    ''' check HasValue or use GetValueOrDefault.
    ''' </summary>
    Public Property numero_proveedor As Nullable(Of Integer)
    Public Property nombre_proveedor As String
    Public Property numero_cliente As Nullable(Of Integer)
    Public Property nombre_cliente As String
    Public Property numero_factura As String
    ''' <summary>
    ''' cat1 through cat7 each pair with a matching _t string, and the class sets nothing between
    ''' the two halves of a pair.
    ''' </summary>
    Public Property cat1 As String
    Public Property cat1_t As String
    Public Property cat2 As String
    Public Property cat2_t As String
    Public Property cat3 As String
    Public Property cat3_t As String
    Public Property cat4 As String
    Public Property cat4_t As String
    Public Property cat5 As String
    Public Property cat5_t As String
    Public Property cat6 As String
    Public Property cat6_t As String
    Public Property cat7 As String
    Public Property cat7_t As String
    Public Property ta As String
    Public Property asiento As Nullable(Of Integer)
    Public Property unk1 As String
    Public Property fecha As Nullable(Of Date)
    Public Property periodo As String
    Public Property branch As Nullable(Of Integer)
    Public Property cuenta_t As String
    Public Property cuenta As Nullable(Of Integer)
    Public Property ci As String
    Public Property concepto As String
    ''' <summary>
    ''' In Visual Basic, adding a Nothing importe to a total gives Nothing, so any sum over rows
    ''' must handle missing amounts explicitly.
    ''' </summary>
    Public Property importe As Nullable(Of Decimal)
    Public Property usuario As String
    Public Property status As String
    Public Property FOLIOFISCAL As String
    Public Property STATUSXML As String
    Public Property operacion As String
    Public Property cancela_asiento As Nullable(Of Integer)
    Public Property cancelado_por_asiento As Nullable(Of Integer)
    Public Property asientorelacionado As String
    ''' <summary>
    ''' Short tops out at 32767.
    ''' </summary>
    Public Property cantidad_de_facturas As Nullable(Of Short)
    Public Property metodo_pago As String
    Public Property forma_de_pago As String
    Public Property UUID_Complemento As String
    Public Property recuperacion_final As String
    Public Property recuperado_por As String
    Public Property vigencia As String
    Public Property con_cancelaciones As String
    Public Property moneda As String
    ''' <summary>
    ''' importe times tipo_cambio gives Nothing whenever either one is Nothing.
    ''' </summary>
    Public Property tipo_cambio As Nullable(Of Decimal)
    ''' <summary>
    ''' The PERFILES_USUARIOS user the row belongs to; TPagosDAO shows a group only its users' rows.
    ''' </summary>
    Public Property IdUsuario As Integer
End Class
