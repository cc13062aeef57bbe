''' <summary>
''' Builds and returns a DataTable schema of 25 report columns, with no rows, that callers fill in.
''' Each call resets and reuses the same table instance held by the object.
''' </summary>
Public Class ReporteTDC
    ''' <summary>
    ''' Created once per ReporteTDC, so every CrearReporte call returns this same table.
    ''' </summary>
    Private _ReporteTDC As DataTable = New DataTable
    Public Function CrearReporte()
        ' Clearing first lets CrearReporte run again without a DuplicateNameException from
        ' re-adding a column.
        _ReporteTDC.Columns.Clear()
        ' Adding by name alone makes String columns, so amounts and dates are held as text.
        _ReporteTDC.Columns.Add("ID_PAGO")
        _ReporteTDC.Columns.Add("NUM_PROV")
        _ReporteTDC.Columns.Add("NOM_PROV")
        _ReporteTDC.Columns.Add("NUM_CLIENTE")
        _ReporteTDC.Columns.Add("NOM_CLIENTE")
        _ReporteTDC.Columns.Add("NUM_FACTURA")
        _ReporteTDC.Columns.Add("CAT1")
        _ReporteTDC.Columns.Add("CAT2")
        _ReporteTDC.Columns.Add("CAT3")
        _ReporteTDC.Columns.Add("CAT4")
        _ReporteTDC.Columns.Add("CAT5")
        _ReporteTDC.Columns.Add("CAT6")
        _ReporteTDC.Columns.Add("CAT7")
        _ReporteTDC.Columns.Add("TA")
        _ReporteTDC.Columns.Add("ASIENTO")
        _ReporteTDC.Columns.Add("LC")
        _ReporteTDC.Columns.Add("FECHA_ASIENTO")
        _ReporteTDC.Columns.Add("PERIODO")
        _ReporteTDC.Columns.Add("CUENTA")
        _ReporteTDC.Columns.Add("CI")
        _ReporteTDC.Columns.Add("TEXTO")
        _ReporteTDC.Columns.Add("IMPORTE")
        _ReporteTDC.Columns.Add("USUARIO")
        _ReporteTDC.Columns.Add("STATUS")
        _ReporteTDC.Columns.Add("FOLIO_FISCAL")
        _ReporteTDC.AcceptChanges()

        ' Returns the shared instance, not a copy.
        Return _ReporteTDC
    End Function

End Class
