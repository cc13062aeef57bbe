' Ties the generic catalog base to airports, supplying an unfiltered query and a lookup by key.
Imports System.Data.Entity

Public Class AirportCatalog
    Inherits CatalogBase(Of FenroDex.Airport)
    Public Shared Function GetCatalog() As AirportCatalog
        Return CatalogBase.GetCatalog(Of FenroDex.Airport, AirportCatalog)
    End Function

    Public Overrides Function QDefault() As IQueryable(Of Airport)
        ' An always-true filter returns every airport while keeping the result a composable query.
        Return context.Airports.Where(Function(x) True)
    End Function
    Public Overrides Function QFind(ctx As DbContext, id As Integer) As Airport
        Return ctx.Set(Of Airport).Find(id)
    End Function
End Class
