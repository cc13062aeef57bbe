' Defines the Entity Framework context that reads and writes the enc_facturas table through one
' DbSet. The constructor binds the context to the DBSAT connection string and switches off
' database initialization, so EF never creates or alters the schema and the table must already
' exist with matching columns. OnModelCreating then refines the column mapping. String properties
' listed with IsUnicode(false) are treated as varchar, and decimal properties listed with
' HasPrecision get an explicit precision and scale. EF builds this model once per context type and
' reuses it for later instances.
Imports System.Data.Entity

Public Class EncFacturasEntities
    Inherits DbContext
    Public Sub New()
        ' The name= form makes EF look up the DBSAT entry in the application config and fail if it
        ' is missing, instead of treating the text as a database name.
        MyBase.New("name=DBSAT")

        ' Passing Nothing removes the default initializer, so opening the context never creates
        ' the database or checks its schema. A mismatch between this mapping and the real table
        ' shows up only when a query or save runs. The setting is per context type, so repeating
        ' it on each New changes nothing.
        Database.SetInitializer(Of EncFacturasEntities)(Nothing)

    End Sub


    ''' <summary>
    ''' EF assigns this set when the context is constructed, so it is not Nothing after New. LINQ
    ''' queries over it are translated to SQL against the table.
    ''' </summary>
    Public Overridable Property enc_facturas() As DbSet(Of enc_facturas)

    ''' <summary>
    ''' Runs when EF first builds the model for this context type, not on every New. Properties not
    ''' configured here follow EF defaults: strings map as Unicode and decimals as decimal(18,2).
    ''' </summary>
    Protected Overrides Sub OnModelCreating(ByVal modelBuilder As DbModelBuilder)


        ' IsUnicode exists only on string property configurations, so every property given
        ' IsUnicode(false) is a String and its values are sent as varchar rather than nvarchar.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.version). _
            IsUnicode(false)


        modelBuilder.Entity(Of enc_facturas)(). _
        Property(Function(e) e.serie). _
        IsUnicode(false)


        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.folio). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.sello). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.forma_pago). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.no_certificado). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.certificado). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.condiciones_pago). _
            IsUnicode(false)

        ' The two-argument HasPrecision applies only to decimals, so subtotal is a Decimal. (19,
        ' 4) means 19 digits with 4 after the point, leaving 15 before it, so the largest value is
        ' 999,999,999,999,999.9999.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.subtotal). _
            HasPrecision(19, 4)

        ' descuento gets a narrower (12, 4), leaving only 8 integer digits. Its ceiling is
        ' 99,999,999.9999, well below what subtotal allows.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.descuento). _
            HasPrecision(12, 4)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.motivo_descuento). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.tipo_cambio). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.moneda). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.total). _
            HasPrecision(19, 4)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.tipo_comprobante). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.metodopago). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.lugar_expedicion). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.num_cta_pago). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.folio_fiscal_orig). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.serie_folio_fiscal_orig). _
            IsUnicode(false)

        ' fecha_folio_fiscal_orig is a String in this model, so comparisons on it in queries are
        ' text comparisons, not date comparisons.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.fecha_folio_fiscal_orig). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.monto_folio_fiscal_orig). _
            HasPrecision(19, 4)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.em_rfc). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.em_nombre). _
            IsUnicode(false)

        ' The d_, e_ and dr_ groups each configure the same ten suffixes, from calle to
        ' codigo_postal. A field added to one group needs its own entry to get the same mapping.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_calle). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_numero_exterior). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_numero_interior). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_colonia). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_localidad). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_referencia). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_municipio). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_estado). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_pais). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.d_codigo_postal). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_calle). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_numero_exterior). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_numero_interior). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_colonia). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_localidad). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_referencia). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_municipio). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_estado). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_pais). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.e_codigo_postal). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.regimen_fiscal). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.r_rfc). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.r_nombre). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_calle). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_numero_exterior). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_numero_interior). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_colonia). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_localidad). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_referencia). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_municipio). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_estado). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_pais). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.dr_codigo_postal). _
            IsUnicode(false)

        ' (11, 3) leaves 8 digits before the point and 3 after, so 12,345,678.999 fits but
        ' 123,456,789 does not.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.totalImpuestosRetenidos_fac). _
            HasPrecision(11, 3)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.totalImpuestosTrasladados_fac). _
            HasPrecision(11, 3)

        ' The (10, 2) fields also allow 8 integer digits but only 2 decimals, giving a ceiling of
        ' 99,999,999.99.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.totalImpLocalRetenido). _
            HasPrecision(10, 2)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.totalImpLocalTrasladado). _
            HasPrecision(10, 2)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.tua_aero). _
            HasPrecision(10, 2)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.version_aero). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.totalcargos_aero). _
            HasPrecision(10, 2)


        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.version_tim). _
            IsUnicode(false)

        ' Nothing here marks folio_fiscal as a key or as unique, so EF does not enforce uniqueness
        ' on it.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.folio_fiscal). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.sellocfd_tim). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.no_certificado_sat). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.sello_sat). _
            IsUnicode(false)

        ' These two share the (19, 4) mapping of subtotal and total, so all four hold values of
        ' the same magnitude.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.I_S_R_I_M). _
            HasPrecision(19, 4)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.I_V_A_I_M). _
            HasPrecision(19, 4)

        ' No key is configured in this method, so EF finds the key of enc_facturas through its
        ' conventions or through attributes on that class.
        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.Empresa). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.Asiento). _
            IsUnicode(false)

        modelBuilder.Entity(Of enc_facturas)(). _
            Property(Function(e) e.vigencia). _
            IsUnicode(false)



    End Sub

End Class
