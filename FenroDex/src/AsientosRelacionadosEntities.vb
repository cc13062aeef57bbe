Imports System.Data.Entity

''' <summary>
''' The expense records whose related accounting entry (asientorelacionado) is set by hand.
''' </summary>
Public Class AsientosRelacionadosEntities
    Inherits DbContext

    Public Sub New()
        MyBase.New("name=DBPROVEEDORES")
        Database.SetInitializer(Of AsientosRelacionadosEntities)(Nothing)
    End Sub

    Public Overridable Property gastos() As DbSet(Of gastos)
End Class
