' Entity Framework context exposing one DbSet per profile table, from categories and departments
' through permissions and users, all reached through the connection named in the constructor.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure

Public Class PerfilesEntities
    Inherits DbContext

    Public Sub New()
        ' The "name=" form makes Entity Framework read this connection string from the application
        ' configuration.
        MyBase.New("name=PerfilesEntities")
    End Sub

    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        ' The model comes from mapping metadata rather than code, so a Code First build is refused
        ' here.
        Throw New UnintentionalCodeFirstException()
    End Sub

    Public Overridable Property PERFILES_CATS() As DbSet(Of PERFILES_CATS)
    Public Overridable Property PERFILES_DEPARTAMENTOS() As DbSet(Of PERFILES_DEPARTAMENTOS)
    Public Overridable Property PERFILES_GRUPOS() As DbSet(Of PERFILES_GRUPOS)
    Public Overridable Property PERFILES_MIS_PERFILES() As DbSet(Of PERFILES_MIS_PERFILES)
    Public Overridable Property PERFILES_MODULOS() As DbSet(Of PERFILES_MODULOS)
    Public Overridable Property PERFILES_PAYIDS() As DbSet(Of PERFILES_PAYIDS)
    Public Overridable Property PERFILES_PERMISOS() As DbSet(Of PERFILES_PERMISOS)
    Public Overridable Property PERFILES_USUARIOS() As DbSet(Of PERFILES_USUARIOS)

End Class
