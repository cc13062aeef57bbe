' Adds an entity to a set only when nothing matching is already there.
Imports System.Data.Entity
Imports System.Linq.Expressions

Module DbSetExtensions
    <System.Runtime.CompilerServices.Extension>
    Public Function AddIfNotExists(Of T As {Class, New})(dbSet As DbSet(Of T), entity As T, Optional predicate As Expression(Of Func(Of T, Boolean)) = Nothing) As T
        ' With no predicate, any existing row blocks the add; a skipped add returns Nothing.
        If If(predicate Is Nothing, dbSet.Any(), dbSet.Any(predicate)) Then
            Return Nothing
        End If

        Return dbSet.Add(entity)
    End Function
End Module
