' Holds one invoice header as a plain data entity with no behavior, for use by a persistence layer
' that reads data annotations, such as Entity Framework. Only the key property carries attributes,
' so every other column gets its name, type and nullability from the property declarations alone.
' Callers fill the properties and hand the object to that layer, which assigns the key on insert.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class enc_facturas
    ''' <summary>
    ''' Identity generation means the database assigns id_fac on insert, so a new instance should
    ''' leave it at 0 and read the value back only after saving.
    ''' </summary>
    <Key()>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.Identity)>
    Public Property id_fac As Integer
    Public Property version As String
    Public Property serie As String
    Public Property folio As String
    ''' <summary>
    ''' Unlike the other dates, this one is a non-nullable DateTime, so an unset value arrives as
    ''' DateTime.MinValue rather than null and still satisfies a required column.
    ''' </summary>
    Public Property fecha_factura As DateTime
    Public Property sello As String
    Public Property forma_pago As String
    Public Property no_certificado As String
    Public Property certificado As String
    Public Property condiciones_pago As String
    ''' <summary>
    ''' Nullable amounts let a missing value stay null, distinct from 0, so any total built from
    ''' them must decide how to treat null.
    ''' </summary>
    Public Property subtotal As Nullable(Of Decimal)
    Public Property descuento As Nullable(Of Decimal)
    Public Property motivo_descuento As String
    ''' <summary>
    ''' The exchange rate is kept as text, so arithmetic needs an explicit parse.
    ''' </summary>
    Public Property tipo_cambio As String
    Public Property moneda As String
    Public Property total As Nullable(Of Decimal)
    Public Property tipo_comprobante As String
    Public Property metodopago As String
    Public Property lugar_expedicion As String
    Public Property num_cta_pago As String
    Public Property folio_fiscal_orig As String
    Public Property serie_folio_fiscal_orig As String
    ''' <summary>
    ''' This original-folio date is a string, while fecha_timbrado is a nullable Date, so comparing
    ''' the two needs a parse.
    ''' </summary>
    Public Property fecha_folio_fiscal_orig As String
    Public Property monto_folio_fiscal_orig As Nullable(Of Decimal)
    Public Property em_rfc As String
    Public Property em_nombre As String
    Public Property d_calle As String
    Public Property d_numero_exterior As String
    Public Property d_numero_interior As String
    Public Property d_colonia As String
    Public Property d_localidad As String
    Public Property d_referencia As String
    Public Property d_municipio As String
    Public Property d_estado As String
    Public Property d_pais As String
    Public Property d_codigo_postal As String
    Public Property e_calle As String
    Public Property e_numero_exterior As String
    Public Property e_numero_interior As String
    Public Property e_colonia As String
    Public Property e_localidad As String
    Public Property e_referencia As String
    Public Property e_municipio As String
    Public Property e_estado As String
    Public Property e_pais As String
    Public Property e_codigo_postal As String
    Public Property regimen_fiscal As String
    Public Property r_rfc As String
    Public Property r_nombre As String
    Public Property dr_calle As String
    Public Property dr_numero_exterior As String
    Public Property dr_numero_interior As String
    Public Property dr_colonia As String
    Public Property dr_localidad As String
    Public Property dr_referencia As String
    Public Property dr_municipio As String
    Public Property dr_estado As String
    Public Property dr_pais As String
    Public Property dr_codigo_postal As String
    Public Property totalImpuestosRetenidos_fac As Nullable(Of Decimal)
    Public Property totalImpuestosTrasladados_fac As Nullable(Of Decimal)
    Public Property totalImpLocalRetenido As Nullable(Of Decimal)
    Public Property totalImpLocalTrasladado As Nullable(Of Decimal)
    Public Property tua_aero As Nullable(Of Decimal)
    Public Property version_aero As String
    Public Property totalcargos_aero As Nullable(Of Decimal)
    Public Property version_tim As String
    Public Property folio_fiscal As String
    Public Property fecha_timbrado As Nullable(Of Date)
    Public Property sellocfd_tim As String
    Public Property no_certificado_sat As String
    Public Property sello_sat As String
    Public Property I_S_R_I_M As Nullable(Of Decimal)
    Public Property I_V_A_I_M As Nullable(Of Decimal)
    Public Property fecha_recepcion As Nullable(Of Date)
    Public Property Empresa As String
    Public Property fecha_sistema As Nullable(Of Date)
    Public Property Asiento As String
    Public Property vigencia As String
    ''' <summary>
    ''' Raw XML text is stored as-is with no length attribute, so the column size follows the
    ''' mapping conventions.
    ''' </summary>
    Public Property contenido_xml As String
End Class
