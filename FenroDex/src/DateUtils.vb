Module DateUtils

    ''' <summary>
    ''' The months from the first date's month to the second date's month, both included, as
    ''' (month, year) tuples in order. Gives nothing when the second date's month comes first.
    ''' </summary>
    Public Iterator Function MonthsBetween(ByVal fechaInicial As Date, ByVal fechaFinal As Date) As IEnumerable(Of Tuple(Of Integer, Integer))
        Dim mes As New Date(fechaInicial.Year, fechaInicial.Month, 1)
        Dim ultimo As New Date(fechaFinal.Year, fechaFinal.Month, 1)
        While mes <= ultimo
            Yield New Tuple(Of Integer, Integer)(mes.Month, mes.Year)
            mes = mes.AddMonths(1)
        End While
    End Function

End Module
