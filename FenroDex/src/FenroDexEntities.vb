Imports System.Data.Entity

Public Class FenroDexEntities
    Inherits DbContext

    Public Sub New(nameOrConnectionString As String)
        MyBase.New(nameOrConnectionString)
        ' Passing Nothing turns off Entity Framework's initializer for this context, so the
        ' database is never created or checked against the model; the tables must already exist.
        Database.SetInitializer(Of FenroDexEntities)(Nothing)
    End Sub

    Public Overridable Property pagoaAasientocontable() As DbSet(Of pagoaAasientocontable)
    Public Overridable Property Airports() As DbSet(Of Airport)
End Class

Module connection
    ''' <summary>
    ''' The connection string named FenroDex in the config file.
    ''' </summary>
    Public Function DB() As String
        ' A missing FenroDex entry makes the indexer return Nothing, so reading ConnectionString
        ' throws.
        Return Configuration.ConfigurationManager.ConnectionStrings("FenroDex").ConnectionString
    End Function
End Module
