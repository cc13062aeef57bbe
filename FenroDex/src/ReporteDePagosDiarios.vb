''' <summary>
''' Defines the column layout of a daily payments report as an empty DataTable with thirty columns
''' in a fixed order, each of the default String type. Callers fill rows after calling CrearReporte.
''' </summary>
Public Class ReporteDePagosDiarios
    ''' <summary>
    ''' Built once per instance, so every CrearReporte call reshapes and returns this same table
    ''' object rather than a new one.
    ''' </summary>
    Private _ReporteDePagosDiarios As DataTable
    Public Sub New()
        _ReporteDePagosDiarios = New DataTable
    End Sub
    Public Function CrearReporte() As DataTable
        With _ReporteDePagosDiarios
            ' Clearing first lets CrearReporte be called repeatedly; otherwise a second call would
            ' throw a DuplicateNameException on "NProv".
            .Columns.Clear()
            .Columns.Add("NProv")
            .Columns.Add("Nombreproveedor")
            .Columns.Add("NCliente")
            .Columns.Add("Nombredelcliente")
            .Columns.Add("NoFactura")
            .Columns.Add("Cat1T")
            .Columns.Add("CAT1")
            .Columns.Add("Cat2T")
            .Columns.Add("CAT2")
            .Columns.Add("Cat3T")
            .Columns.Add("CAT3")
            .Columns.Add("Cat4T")
            .Columns.Add("CAT4")
            .Columns.Add("Cat5T")
            .Columns.Add("CAT5")
            .Columns.Add("Cat6T")
            .Columns.Add("CAT6")
            .Columns.Add("Cat7T")
            .Columns.Add("CAT7")
            .Columns.Add("TA")
            .Columns.Add("ASIENTO")
            .Columns.Add("UNK1")
            .Columns.Add("Fchaasto")
            .Columns.Add("PERIODO")
            .Columns.Add("CUENTAT")
            .Columns.Add("CUENTA")
            .Columns.Add("CI")
            .Columns.Add("TEXTO")
            .Columns.Add("IMPORTE")
            .Columns.Add("USUARIO")
            .AcceptChanges()
        End With
        Return _ReporteDePagosDiarios
    End Function
End Class
