' Defines an Entity Framework context over one table of cancelled payment transfers, exposed as
' the TRANSFERENCIAPAGOS_CANCELADOS set. The constructor picks the connection string and turns off
' database initialization, so the table must already exist. OnModelCreating then fixes column
' types so that the generated SQL matches that schema. Callers query or save rows through the set,
' and those changes reach the database only when SaveChanges is called.
Imports System.Data.Common
Imports System.Data.Entity

Public Class TransferenciaPagosCanceladosModel
    Inherits DbContext

    ''' <summary>
    ''' Each new instance opens its own unit of work. The instance should be disposed after use so
    ''' its connection is released.
    ''' </summary>
    Sub New()
        ' The "name=" form makes Entity Framework look up a connection string with exactly this
        ' name in the application config file. If that entry is missing, it throws instead of
        ' falling back to a default database.
        MyBase.New("name=conexionn")

        ' A Nothing initializer stops Entity Framework from creating, migrating or checking the
        ' database against this model. Any mismatch between the table and the mappings below shows
        ' up only as query or save errors. The setting applies to the context type, so calling it
        ' again on each construction does no harm.
        Database.SetInitializer(Of TransferenciaPagosCanceladosModel)(Nothing)

    End Sub


    ' Add a DbSet for each entity type that you want to include in your model. For more information 
    ' on configuring and using a Code First model, see http://go.microsoft.com/fwlink/?LinkId=390109.

    Public Overridable Property TRANSFERENCIAPAGOS_CANCELADOS As DbSet(Of TRANSFERENCIAPAGOS_CANCELADOS)

    ''' <summary>
    ''' Entity Framework runs this once per context type and caches the result. Edits here change
    ''' the SQL for every later instance.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        ' IsUnicode(False) maps a string property to varchar rather than nvarchar. String
        ' parameters are then sent as non-Unicode, which keeps comparisons against those columns
        ' consistent.
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.periodo).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.concepto).IsUnicode(False)
        ' Precision 19 with scale 4 allows 15 digits before the decimal point and 4 after it. For
        ' example, 1234.5678 fits, but a fifth decimal digit does not.
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.importe).HasPrecision(19, 4)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.usuario).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.status).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.nombre_proveedor).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.nombre_cliente).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.numero_factura).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat1).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat1_t).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat2).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat2_t).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat3).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat3_t).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat4).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat4_t).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat5).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat5_t).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat6).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat6_t).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat7).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cat7_t).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.ta).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.unk1).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.cuenta_t).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.ci).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.STATUSXML).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.FOLIOFISCAL).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.asientorelacionado).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.metodo_pago).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.forma_de_pago).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.UUID_Complemento).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.recuperacion_final).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.recuperado_por).IsUnicode(False)
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.vigencia).IsUnicode(False)
        ' By convention, any string property on the entity that is not listed here keeps the
        ' Unicode default.
        modelBuilder.Entity(Of TRANSFERENCIAPAGOS_CANCELADOS)().Property(Function(e) e.con_cancelaciones).IsUnicode(False)
    End Sub

End Class
