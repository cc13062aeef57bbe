Imports System.Data.Entity
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class EstadoDeCuentaREntities
    Inherits DbContext

    Public Sub New()
        MyBase.New("name=conexionn")
        System.Data.Entity.Database.SetInitializer(Of EstadoDeCuentaREntities)(Nothing)
    End Sub

    Public Overridable Property ESTADO_DE_CUENTAR() As DbSet(Of ESTADO_DE_CUENTAR)

    Protected Overrides Sub OnModelCreating(ByVal modelBuilder As DbModelBuilder)
        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.NOMBRE) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.TIPO) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.IMPORTE_PAGAR) _
            .HasPrecision(10, 2)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.IMPORTANCIA) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.ESTATUS) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.COMENTARIOS) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.PARTIDA_PRESU) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.PERSONA) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.RFC_PROVEEDOR) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.NOMBRE_BENEF) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.ORDEN_SERV) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.NUM_GRUPO) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.CONCEPTO) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.FORMA_PAGO) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.MONEDA) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.TITULAR) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.NUMERO_CUENTA) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.STATUSPROCESO) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.ASIENTO) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.STATUSXML) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.FOLIOFISCAL) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.Idenfifica) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.usuario) _
            .IsUnicode(False)

        modelBuilder.Entity(Of ESTADO_DE_CUENTAR)() _
            .Property(Function(e) e.IMPORTEPAGADO) _
            .HasPrecision(10, 2)
    End Sub
End Class


Public Class ESTADO_DE_CUENTAR
    <Key>
    Public Property ID_ESTADO() As Integer
    Public Property FOLIO() As Integer
    <StringLength(500)>
    Public Property NOMBRE() As String
    <StringLength(500)>
    Public Property TIPO() As String
    Public Property FECHA_SOLICITADA() As Date
    Public Property FECHA_FINANZAS() As Nullable(Of Date)
    Public Property FECHA_AUTORIZACION() As Nullable(Of Date)
    <Column(TypeName:="numeric")>
    Public Property IMPORTE_PAGAR() As Decimal
    <StringLength(500)>
    Public Property IMPORTANCIA() As String
    <StringLength(500)>
    Public Property ESTATUS() As String
    <StringLength(500)>
    Public Property COMENTARIOS() As String
    <Column(TypeName:="text")>
    Public Property PARTIDA_PRESU() As String
    <StringLength(500)>
    Public Property PERSONA() As String
    <StringLength(500)>
    Public Property RFC_PROVEEDOR() As String
    <Column(TypeName:="text")>
    Public Property NOMBRE_BENEF() As String
    <StringLength(500)>
    Public Property ORDEN_SERV() As String
    <StringLength(500)>
    Public Property NUM_GRUPO() As String
    <Column(TypeName:="text")>
    Public Property CONCEPTO() As String
    <StringLength(500)>
    Public Property FORMA_PAGO() As String
    <StringLength(500)>
    Public Property MONEDA() As String
    <StringLength(500)>
    Public Property TITULAR() As String
    <StringLength(200)>
    Public Property NUMERO_CUENTA() As String
    <StringLength(500)>
    Public Property STATUSPROCESO() As String
    <StringLength(20)>
    Public Property ASIENTO() As String
    <StringLength(15)>
    Public Property STATUSXML() As String
    <StringLength(80)>
    Public Property FOLIOFISCAL() As String
    <StringLength(10)>
    Public Property Idenfifica() As String
    <StringLength(50)>
    Public Property usuario() As String
    <Column(TypeName:="numeric")>
    Public Property IMPORTEPAGADO() As Nullable(Of Decimal)
    Public Property FECHA_PAGADA() As Nullable(Of Date)
End Class
