' Entity Framework context for the responsable_rfc table. It reads the connection string named
' DBPROVEEDORES from configuration and turns off database initialization. OnModelCreating maps
' nine string properties to non-Unicode columns.
Imports System.Data.Entity

Partial Public Class ResponsableRFCEntities
	Inherits DbContext

	Public Sub New()
		' The "name=" form needs that entry in the config file, and EF throws if it is missing.
		MyBase.New("name=DBPROVEEDORES")
		' A null initializer stops EF from creating or checking the database, so the schema must
		' already exist.
		Database.SetInitializer(Of ResponsableRFCEntities)(Nothing)
	End Sub

	Public Overridable Property responsable_rfc() As DbSet(Of responsable_rfc)

	''' <summary>
	''' EF runs this once per context type when it builds the model, then caches the result.
	''' </summary>
	Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
		' IsUnicode(False) maps the property to varchar, not nvarchar, so characters outside the
		' column code page may not be stored intact.
		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.Proveedor_res) _
			.IsUnicode(False)

		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.rfc_res) _
			.IsUnicode(False)

		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.comercial) _
			.IsUnicode(False)

		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.cadena) _
			.IsUnicode(False)

		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.Responsable) _
			.IsUnicode(False)

		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.banco_origen) _
			.IsUnicode(False)

		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.banco_destino) _
			.IsUnicode(False)

		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.cuenta_origen) _
			.IsUnicode(False)

		modelBuilder.Entity(Of responsable_rfc)() _
			.Property(Function(e) e.cuenta_destino) _
			.IsUnicode(False)
	End Sub
End Class
