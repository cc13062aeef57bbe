' Copies every row of a query into a DataTable named after the element type, with one column per
' public instance property filled by reflection in the same property order.
Option Explicit On

Imports System.Reflection

Module EFUtils

    Public Function ToDataTable(Of T)(ByVal items As IQueryable(Of T)) As DataTable
        Dim dt As New DataTable(GetType(T).Name)

        Dim props As PropertyInfo() = GetType(T).GetProperties(BindingFlags.Public Or BindingFlags.Instance)

        For Each pi As PropertyInfo In props
            ' Columns are added by name only, so each holds String values.
            dt.Columns.Add(pi.Name)
        Next

        For Each item As T In items
            Dim values As Object() = New Object(props.Length - 1) {}

            For i As Integer = 0 To props.Length - 1

                values(i) = props(i).GetValue(item, Nothing)
            Next

            dt.Rows.Add(values)
        Next

        Return dt
    End Function

End Module
