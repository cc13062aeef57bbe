' Maps rows of the complementoPagoXMLSAT table to an Entity Framework 6 entity and exposes them
' through two DbContext classes. Both contexts open the connection string named DBSAT, switch off
' database initialization, and apply the same per-column settings in OnModelCreating: listed text
' columns as non-Unicode and the money amounts as precision 19, scale 4. Because both contexts
' describe one table, a change to the entity or to one context's configuration has to be made in
' both. If it is not, the two contexts map the same columns differently. Each context tracks its
' own entities, so an object loaded through one is not tracked by the other.
Imports System.Data.Entity
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Property names become column names as written. Renaming a property therefore changes the column
''' it binds to, unless a Column attribute fixes the name.
''' </summary>
<Table("complementoPagoXMLSAT")>
Public Class complementoPagoXMLSAT
    ''' <summary>
    ''' The integer key follows EF's identity convention, so on insert the database generates the
    ''' value and EF reads it back.
    ''' </summary>
    <Key>
    Public Property idComplementoPago As Integer
    ''' <summary>
    ''' StringLength sets the column size and is checked by EF validation on SaveChanges. A longer
    ''' value makes the save throw instead of being cut short.
    ''' </summary>
    <StringLength(200)>
    Public Property folioFiscal As String
    ''' <summary>
    ''' The date is kept as plain text, so nothing parses or checks it, and sorting on it is string
    ''' order.
    ''' </summary>
    <StringLength(50)>
    Public Property fecha As String
    Public Property lugarExpedicion As Integer?
    <StringLength(50)>
    Public Property Folio As String
    <StringLength(50)>
    Public Property Serie As String
    <StringLength(50)>
    Public Property rfc_r As String
    <StringLength(50)>
    Public Property rfc_e As String
    <StringLength(50)>
    Public Property monedaP As String
    <StringLength(50)>
    Public Property FormaPagoP As String
    <StringLength(50)>
    Public Property FechaPago As String
    <StringLength(50)>
    Public Property FolioPago As String
    ''' <summary>
    ''' Nullable Decimal lets a missing amount be stored as NULL rather than as zero; the same
    ''' applies to the other money columns.
    ''' </summary>
    <Column(TypeName:="money")>
    Public Property ImpSaldoInsoluto As Decimal?
    <Column(TypeName:="money")>
    Public Property ImpPagado As Decimal?
    <Column(TypeName:="money")>
    Public Property ImpSaldoAnt As Decimal?
    <StringLength(250)>
    Public Property IdDocumento As String
    <StringLength(250)>
    Public Property PDFP As String
    <StringLength(250)>
    Public Property XMLP As String
    Public Property NumParcialidad As Integer?
    <Column(TypeName:="money")>
    Public Property Monto As Decimal?
End Class

Public Class ComplementosDePagoXMLSATEntities
    Inherits DbContext

    ''' <summary>
    ''' The "name=" form demands an entry in the configuration's connectionStrings. If DBSAT is
    ''' absent, constructing the context fails rather than falling back to a default database.
    ''' </summary>
    Public Sub New()
        MyBase.New("name=DBSAT")
        ' A null initializer stops EF from creating or checking the database. The table must
        ' already exist, and a model that no longer matches it shows up only when queries fail.
        Database.SetInitializer(Of ComplementosDePagoXMLSATEntities)(Nothing)
    End Sub

    Public Overridable Property complementoPagoXMLSAT As DbSet(Of complementoPagoXMLSAT)

    ''' <summary>
    ''' EF runs this once per context type and caches the model, so edits here apply to new
    ''' processes, not to contexts already built.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        ' IsUnicode(False) maps the column to varchar rather than nvarchar, so text is stored in
        ' the database's code page, not as Unicode.
        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.folioFiscal) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.fecha) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.Folio) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.Serie) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.rfc_r) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.rfc_e) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.monedaP) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.FormaPagoP) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.FechaPago) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.FolioPago) _
            .IsUnicode(False)

        ' Precision 19 with scale 4 matches SQL money: at most 15 digits before the decimal point
        ' and 4 after.
        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.ImpSaldoInsoluto) _
            .HasPrecision(19, 4)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.ImpPagado) _
            .HasPrecision(19, 4)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.ImpSaldoAnt) _
            .HasPrecision(19, 4)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.IdDocumento) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.PDFP) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.XMLP) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.Monto) _
            .HasPrecision(19, 4)
    End Sub

End Class

''' <summary>
''' Same table and connection as ComplementosDePagoXMLSATEntities, with a separate model and change
''' tracker of its own.
''' </summary>
Public Class CompPagosEntities
    Inherits DbContext

    Public Sub New()
        MyBase.New("name=DBSAT")
        Database.SetInitializer(Of CompPagosEntities)(Nothing)
    End Sub

    Public Overridable Property complementoPagoXMLSAT As DbSet(Of complementoPagoXMLSAT)

    ''' <summary>
    ''' Repeats the configuration of the first context column by column; any difference between the
    ''' two would make them read or write the same columns differently.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.folioFiscal) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.fecha) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.Folio) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.Serie) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.rfc_r) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.rfc_e) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.monedaP) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.FormaPagoP) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.FechaPago) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.FolioPago) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.ImpSaldoInsoluto) _
            .HasPrecision(19, 4)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.ImpPagado) _
            .HasPrecision(19, 4)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.ImpSaldoAnt) _
            .HasPrecision(19, 4)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.IdDocumento) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.PDFP) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.XMLP) _
            .IsUnicode(False)

        modelBuilder.Entity(Of complementoPagoXMLSAT)() _
            .Property(Function(e) e.Monto) _
            .HasPrecision(19, 4)
    End Sub

End Class
