Imports System.ComponentModel.DataAnnotations

''' <summary>
''' One supplier invoice row. Text columns are varchar and amounts decimal, as ProveedoresEntities
''' maps them.
''' </summary>
Public Class proveedores
    ''' <summary>
    ''' id_prov is the only annotated member; the other properties carry no length or required
    ''' attributes, so DataAnnotations validation on this class does not limit the varchar text
    ''' columns.
    ''' </summary>
    <Key>
    Public Property id_prov As Integer
    ''' <summary>
    ''' The fiscal year, dates, counts and several codes are typed as String, so comparing or
    ''' sorting them is by text rather than by date or number, and any parsing happens where they
    ''' are read.
    ''' </summary>
    Public Property eje_fiscal As String
    Public Property factura As String
    Public Property fecha As String
    Public Property CP As String
    Public Property proveedor As String
    Public Property rfc As String
    ''' <summary>
    ''' importe, iva, total and totalpagar are Nullable(Of Decimal), so a row may lack any of them;
    ''' in VB, arithmetic with a Nothing operand gives Nothing rather than treating it as zero.
    ''' </summary>
    Public Property importe As Nullable(Of Decimal)
    Public Property iva As Nullable(Of Decimal)
    Public Property total As Nullable(Of Decimal)
    ''' <summary>
    ''' propinas sits among the amounts but is text, so it has to be converted before it can be
    ''' added to total or totalpagar.
    ''' </summary>
    Public Property propinas As String
    Public Property totalpagar As Nullable(Of Decimal)
    Public Property cupon As String
    Public Property imp_sob_hospedaje As Nullable(Of Decimal)
    Public Property impuestos_otros As Nullable(Of Decimal)
    ''' <summary>
    ''' no_pasajero is a nullable decimal while NoPax below is text; they are separate columns and
    ''' nothing here keeps them in step.
    ''' </summary>
    Public Property no_pasajero As Nullable(Of Decimal)
    Public Property identificador As String
    Public Property etatus As String
    Public Property expcallesql As String
    Public Property expcoloniasql As String
    Public Property expestadosql As String
    Public Property expmunicipiosql As String
    Public Property exppais As String
    Public Property Edo_cuenta As String
    Public Property Comentario As String
    Public Property FechaElaboracion As String
    Public Property Prestador As String
    Public Property Nombres As String
    Public Property FechaEntrada As String
    Public Property FechaSalida As String
    Public Property NoNoches As String
    Public Property NoPax As String
    Public Property Servicios As String
    Public Property Observaciones As String
    Public Property ClavedeConfirmacion As String
    Public Property Incluye As String
    Public Property Record As String
    Public Property Numero_Os As String
    Public Property FechaEnvio As String
    Public Property consumofacturado As String
    Public Property Numero_Os_Consumo As String
    Public Property TipoDeOperacion As String
    Public Property Agente As String
    Public Property EmpleadoEnvio As String
    ''' <summary>
    ''' Estatus and etatus (above) are two distinct columns; setting one leaves the other unchanged.
    ''' </summary>
    Public Property Estatus As String
    Public Property cliente As String
    Public Property Comentario_pro As String
    Public Property fecha_cambio_estatus_cons As String
    Public Property cupones_r As String
    Public Property Valida_sat As String
    Public Property factura_r As String
    Public Property unidad_factura As String
    Public Property folio_fiscal As String
    Public Property metodo_pago As String
    Public Property asiento As String
    Public Property tipo_moneda As String
    ''' <summary>
    ''' tipo_cambio is text while the amounts it would apply to are decimal, so it must be parsed
    ''' before use.
    ''' </summary>
    Public Property tipo_cambio As String
    Public Property num_os_agresso As String
    Public Property pordid_agresso As String
    Public Property version As String
    Public Property complementos As String
    Public Property comentComplementos As String
    Public Property TarifaBCD As String
    Public Property TotalPagoRecibido As String
    Public Property claveConcepto As String
    Public Property descripcionConcepto As String
    Public Property estatusComplemento As String
    Public Property forma_de_pago As String
    Public Property uso_cfdi As String
    Public Property archivoExtra As String
    ''' <summary>
    ''' The four commission amounts are nullable decimals, like the invoice amounts, and are
    ''' independent of importe, iva and total.
    ''' </summary>
    Public Property baseComision As Nullable(Of Decimal)
    Public Property ivaComision As Nullable(Of Decimal)
    Public Property totalComision As Nullable(Of Decimal)
    Public Property totalPagarComision As Nullable(Of Decimal)
    Public Property art69 As String
    Public Property art69b As String
End Class
