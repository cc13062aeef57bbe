' Entity Framework context that connects through the connection string named conexionn and exposes
' the report rows as one set. Its constructor turns off database initialization, so the schema
' must already exist and is never created or checked. OnModelCreating then refines the column
' mappings declared by attributes on REPORTES_TDC.
Imports System.Data.Entity

Public Class ReportesTDCEntities
    Inherits DbContext

    Public Sub New()
        ' The name= prefix requires a matching entry in the application configuration, and a
        ' missing entry throws instead of falling back to a conventional database.
        MyBase.New("name=conexionn")
        ' Passing Nothing disables initialization for this context type. The setting is reapplied
        ' on every construction but applies to the type as a whole.
        Database.SetInitializer(Of ReportesTDCEntities)(Nothing)
    End Sub

    Public Overridable Property REPORTES_TDC() As DbSet(Of REPORTES_TDC)

    ''' <summary>
    ''' Runs when the model is first built for this context type, and the result is cached for later
    ''' instances.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)

        ' IsFixedLength maps these strings to fixed-length columns, so stored values are padded to
        ' the lengths set by StringLength on the entity.
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.NUM_PROV).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.NOM_PROV).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.NUM_CLIENTE).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.NOM_CLIENTE).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.NUM_FACTURA).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.CAT1).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.CAT2).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.CAT3).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.CAT4).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.CAT5).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.CAT6).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.CAT7).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.TA).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.TEXTO).IsFixedLength()
        ' Precision 19 with scale 4 allows fifteen digits before the decimal point and four after
        ' it, so digits beyond the fourth decimal place are not kept.
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.IMPORTE).HasPrecision(19, 4)
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.USUARIO).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.STATUS).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.FOLIO_FISCAL).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.PERIODO).IsFixedLength()
        modelBuilder.Entity(Of REPORTES_TDC).Property(Function(e) e.CUENTA).IsFixedLength()

    End Sub

End Class
