''' <summary>
''' Defines the fifteen String columns of a fund replenishment report on a single DataTable per
''' instance, returned by CrearReporte for callers to fill.
''' </summary>
Public Class ReporteReposicionDeFondos
    Private _ReporteReposicionDeFondos As DataTable
    Public Sub New()
        _ReporteReposicionDeFondos = New DataTable
    End Sub
    Public Function CrearReporte() As DataTable
        With _ReporteReposicionDeFondos
            ' Clearing first keeps repeated calls from throwing on duplicate column names such as
            ' "T", and leaves the same fifteen columns each time.
            .Columns.Clear()
            .Columns.Add("T")
            .Columns.Add("TA")
            .Columns.Add("ASIENTO")
            .Columns.Add("UNK1")
            .Columns.Add("Fchaasto")
            .Columns.Add("PERIODO")
            .Columns.Add("CAT1")
            .Columns.Add("CUENTA")
            .Columns.Add("CAT2")
            .Columns.Add("CAT3")
            .Columns.Add("CAT7")
            .Columns.Add("CI")
            .Columns.Add("TEXTO")
            .Columns.Add("IMPORTE")
            .Columns.Add("USUARIO")
            .AcceptChanges()
        End With
        Return _ReporteReposicionDeFondos
    End Function
End Class
