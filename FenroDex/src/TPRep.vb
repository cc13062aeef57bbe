' Entity Framework context opened through the "TPRep" connection string, exposing
' TRANSFERENCIAPAGOS rows; OnModelCreating throws, so building the model from code is refused.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure

Public Class TPRep
    Inherits DbContext

    Public Sub New()
        MyBase.New("name=TPRep")
    End Sub

    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        Throw New UnintentionalCodeFirstException()
    End Sub

    Public Overridable Property TRANSFERENCIAPAGOS() As DbSet(Of TRANSFERENCIAPAGOS)
End Class
