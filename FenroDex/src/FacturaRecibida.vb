''' <summary>
''' Holds the values of one received invoice as plain text properties, with no methods or checks of
''' its own. Every property is a String initialised to String.Empty, so an unset field reads as an
''' empty string rather than Nothing, and it cannot be told apart from one deliberately set to
''' empty. Amounts, rates and dates are all kept as text, so any arithmetic or comparison must parse
''' them first.
''' </summary>
Public Class FacturaRecibida

    Public Property version As String = String.Empty
    Public Property serie As String = String.Empty
    Public Property folio As String = String.Empty
    Public Property fecha_factura As String = String.Empty
    Public Property sello As String = String.Empty
    Public Property forma_pago As String = String.Empty
    Public Property no_certificado As String = String.Empty
    Public Property certificado As String = String.Empty
    Public Property condiciones_pago As String = String.Empty
    ''' <summary>
    ''' The class does not check that subtotal, descuento and total agree, or that they hold numbers
    ''' at all; whoever sets them decides the format.
    ''' </summary>
    Public Property subtotal As String = String.Empty
    Public Property descuento As String = String.Empty
    Public Property motivo_descuento As String = String.Empty
    ''' <summary>
    ''' tipo_cambio and moneda are independent strings, and nothing here ties a rate to a currency
    ''' or requires a rate to be present.
    ''' </summary>
    Public Property tipo_cambio As String = String.Empty
    Public Property moneda As String = String.Empty
    Public Property total As String = String.Empty
    Public Property tipo_comprobante As String = String.Empty
    Public Property metodopago As String = String.Empty
    Public Property lugar_expedicion As String = String.Empty
    Public Property num_cta_pago As String = String.Empty
    ''' <summary>
    ''' These four properties form one set, but each can be filled or left empty on its own.
    ''' </summary>
    Public Property folio_fiscal_orig As String = String.Empty
    Public Property serie_folio_fiscal_orig As String = String.Empty
    Public Property fecha_folio_fiscal_orig As String = String.Empty
    Public Property monto_folio_fiscal_orig As String = String.Empty

    Public Property em_rfc As String = String.Empty
    Public Property em_nombre As String = String.Empty

    ''' <summary>
    ''' The d_ group has ten fields. The e_ and dr_ groups repeat the same ten suffixes, so copying
    ''' one group into another can match fields by suffix.
    ''' </summary>
    Public Property d_calle As String = String.Empty
    Public Property d_numero_exterior As String = String.Empty
    Public Property d_numero_interior As String = String.Empty
    Public Property d_colonia As String = String.Empty
    Public Property d_localidad As String = String.Empty
    Public Property d_referencia As String = String.Empty
    Public Property d_municipio As String = String.Empty
    Public Property d_estado As String = String.Empty
    Public Property d_pais As String = String.Empty
    Public Property d_codigo_postal As String = String.Empty

    Public Property e_calle As String = String.Empty
    Public Property e_numero_exterior As String = String.Empty
    Public Property e_numero_interior As String = String.Empty
    Public Property e_colonia As String = String.Empty
    Public Property e_localidad As String = String.Empty
    Public Property e_referencia As String = String.Empty
    Public Property e_municipio As String = String.Empty
    Public Property e_estado As String = String.Empty
    Public Property e_pais As String = String.Empty
    Public Property e_codigo_postal As String = String.Empty

    Public Property regimen_fiscal As String = String.Empty

    Public Property r_rfc As String = String.Empty
    Public Property r_nombre As String = String.Empty

    Public Property dr_calle As String = String.Empty
    Public Property dr_numero_exterior As String = String.Empty
    Public Property dr_numero_interior As String = String.Empty
    Public Property dr_colonia As String = String.Empty
    Public Property dr_localidad As String = String.Empty
    Public Property dr_referencia As String = String.Empty
    Public Property dr_municipio As String = String.Empty
    Public Property dr_estado As String = String.Empty
    Public Property dr_pais As String = String.Empty
    Public Property dr_codigo_postal As String = String.Empty

    ''' <summary>
    ''' These totals are stored separately from subtotal and total. No sum or relation between them
    ''' is computed or enforced.
    ''' </summary>
    Public Property totalImpuestosRetenidos_fac As String = String.Empty


    Public Property totalImpuestosTrasladados_fac As String = String.Empty


    Public Property totalImpLocalRetenido As String = String.Empty
    Public Property totalImpLocalTrasladado As String = String.Empty
    Public Property tua_aero As String = String.Empty
    Public Property version_aero As String = String.Empty
    Public Property totalcargos_aero As String = String.Empty
    Public Property version_tim As String = String.Empty
    Public Property folio_fiscal As String = String.Empty
    Public Property fecha_timbrado As String = String.Empty
    Public Property sellocfd_tim As String = String.Empty
    Public Property no_certificado_sat As String = String.Empty
    Public Property sello_sat As String = String.Empty
    Public Property I_S_R_I_M As String = String.Empty
    Public Property I_V_A_I_M As String = String.Empty
    ''' <summary>
    ''' Since dates are strings with no fixed format, sorting or comparing them orders them by
    ''' characters. The result follows date order only if every value uses the same sortable layout.
    ''' </summary>
    Public Property fecha_recepcion As String = String.Empty
    Public Property Empresa As String = String.Empty
    Public Property fecha_sistema As String = String.Empty

End Class
