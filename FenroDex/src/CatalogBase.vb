Imports System.Data.Entity

''' <summary>
''' A catalog of T read through its own FenroDexEntities context.
''' </summary>
Public MustInherit Class CatalogBase(Of T As Class)
    Protected Friend context As FenroDexEntities

    Public MustOverride Function QDefault() As IQueryable(Of T)
    Public MustOverride Function QFind(ctx As DbContext, id As Integer) As T
End Class

Public Class CatalogBase
    Public Shared Function GetCatalog(Of T As Class, TCatalog As {CatalogBase(Of T), New})() As TCatalog
        Dim catalog As New TCatalog
        catalog.context = New FenroDexEntities(connection.DB())
        Return catalog
    End Function
End Class
