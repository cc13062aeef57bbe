' Maps the proveedores entity to a database through Entity Framework 6 by telling the model
' builder which string columns are non-Unicode and which decimal columns have which precision and
' scale. The context reads its connection from a configuration entry and turns database
' initialization off, so this mapping must agree with a schema that already exists. Callers create
' a context, query or change rows through the proveedores set, and save. The settings in
' OnModelCreating are applied when the model is first built, before any query runs.
Imports System.Data.Entity
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ProveedoresEntities
    Inherits DbContext

    Public Sub New()
        ' The "name=" form makes Entity Framework look up a connection string called DBPROVEEDORES
        ' in the application configuration and throw if it is absent, instead of treating the text
        ' as a database name.
        MyBase.New("name=DBPROVEEDORES")
        ' Passing Nothing removes the initializer, so EF never creates, drops or checks the
        ' database against the model. A column renamed or retyped on one side only shows up as an
        ' error at query or save time. The setting is per context type, so repeating it on each
        ' construction changes nothing after the first call.
        Database.SetInitializer(Of ProveedoresEntities)(Nothing)
    End Sub

    ''' <summary>
    ''' EF fills this set when the context is constructed; Overridable lets a derived context or
    ''' test double replace it.
    ''' </summary>
    Public Overridable Property proveedores() As DbSet(Of proveedores)

    ''' <summary>
    ''' Runs once per context type per application domain, when the model is first needed; the built
    ''' model is cached, so edits here take effect only after a restart.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        ' IsUnicode(False) maps a string property to varchar rather than nvarchar, so parameters
        ' are sent as non-Unicode text and characters outside the column's code page can be lost;
        ' it applies only to strings, which shows each such property is text.
        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.eje_fiscal).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.factura).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.fecha).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.CP).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.proveedor).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.rfc).IsUnicode(False)

        ' Precision 19 with scale 4 allows 15 digits before the point and 4 after, such as
        ' 123456789012345.6789; a fifth decimal, as in 10.12345, cannot be stored exactly.
        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.importe).HasPrecision(19, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.iva).HasPrecision(19, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.total).HasPrecision(19, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.propinas).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.totalpagar).HasPrecision(19, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.cupon).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.imp_sob_hospedaje).HasPrecision(19, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.impuestos_otros).HasPrecision(19, 4)

        ' no_pasajero is configured like the money columns, so it is a decimal with four decimal
        ' places, not an integer count.
        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.no_pasajero).HasPrecision(19, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.identificador).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.etatus).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.expcallesql).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.expcoloniasql).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.expestadosql).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.expmunicipiosql).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.exppais).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Edo_cuenta).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Comentario).IsUnicode(False)

        ' Date fields such as fecha, FechaElaboracion, FechaEntrada and FechaSalida are mapped as
        ' text, so ordering or comparing them in queries follows string order, not calendar order.
        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.FechaElaboracion).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Prestador).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Nombres).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.FechaEntrada).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.FechaSalida).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.NoNoches).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.NoPax).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Servicios).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Observaciones).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.ClavedeConfirmacion).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Incluye).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Record).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Numero_Os).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.FechaEnvio).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.consumofacturado).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Numero_Os_Consumo).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.TipoDeOperacion).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Agente).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.EmpleadoEnvio).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Estatus).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.cliente).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Comentario_pro).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.fecha_cambio_estatus_cons).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.cupones_r).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.Valida_sat).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.factura_r).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.unidad_factura).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.folio_fiscal).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.metodo_pago).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.asiento).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.tipo_moneda).IsUnicode(False)

        ' tipo_cambio, like TotalPagoRecibido below, is a string, so any arithmetic on it needs
        ' parsing first.
        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.tipo_cambio).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.num_os_agresso).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.pordid_agresso).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.version).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.complementos).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.comentComplementos).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.TarifaBCD).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.TotalPagoRecibido).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.claveConcepto).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.descripcionConcepto).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.estatusComplemento).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.forma_de_pago).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.uso_cfdi).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.archivoExtra).IsUnicode(False)

        ' The commission columns use precision 30, giving 26 digits before the point, wider than
        ' the 19,4 amounts above; copying a large commission into one of those fields can
        ' overflow.
        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.baseComision).HasPrecision(30, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.ivaComision).HasPrecision(30, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.totalComision).HasPrecision(30, 4)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.totalPagarComision).HasPrecision(30, 4)

        ' A string property left out of this list falls back to EF's default of Unicode, mapping
        ' to nvarchar instead of varchar.
        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.art69).IsUnicode(False)

        modelBuilder.Entity(Of proveedores)().Property(Function(e) e.art69b).IsUnicode(False)
    End Sub

End Class
