Imports System.Data.Entity

Public Class GastosRep
    Inherits DbContext

    Public Sub New()
        MyBase.New("name=DBPROVEEDORES")
        ' No initializer runs, so DBPROVEEDORES must already hold the gastos table.
        Database.SetInitializer(Of GastosRep)(Nothing)
    End Sub

    Public Overridable Property gastos() As DbSet(Of gastos)
End Class
