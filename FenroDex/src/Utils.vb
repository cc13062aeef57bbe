' Copies the first worksheet of an Excel workbook into a DataTable through EPPlus, in two variants
' that differ in the marker text they look for, where the header row sits relative to it, and
' whether a locked file is reported to the user. Each variant scans column A for the marker,
' builds one table column per sheet column with a type inferred from the header cell's value, then
' copies every later row cell by cell into the table by position. Assignments the column type
' rejects are caught and noted in a local error string. A small helper strips non-digit characters
' from text.
Imports System.IO
Imports OfficeOpenXml
Module Utils
    ''' <summary>
    ''' Looks for "nº prov" with an exact, case-sensitive match on the cell's displayed text; the
    ''' header is the row after the marker and data starts one row later. Without a marker, row 1 is
    ''' the header and data starts at row 2. For example, a marker in row 3 gives header row 4 and
    ''' data from row 5. No exception is caught here, so an IOException from a locked file reaches
    ''' the caller.
    ''' </summary>
    Public Function AgressoToDataTable(ByVal excelDocumentPath As String) As DataTable
        Dim dtResult As New DataTable()
        Dim errores As String = ""
        Dim rowStart As Integer = 1
        Using stream = File.OpenRead(excelDocumentPath)
            Using reader As New ExcelPackage(stream)
                Dim worksheet As OfficeOpenXml.ExcelWorksheet = reader.Workbook.Worksheets(1)
                ' An empty sheet returns a table with no columns and no rows.
                If worksheet.Dimension Is Nothing Then Return dtResult 'hoja sin información
                For rowi As Integer = worksheet.Dimension.Start.Row To worksheet.Dimension.End.Row
                    If worksheet.Cells(rowi, 1).Text.Equals("nº prov") Then
                        rowStart = rowi + 1
                        Exit For
                    End If
                Next
                For ccolumn As Integer = worksheet.Dimension.Start.Column To worksheet.Dimension.End.Column
                    ' A blank header cell keeps this default name and becomes a String column.
                    Dim columnName As String = "Columna " & ccolumn
                    Dim celda As Object = worksheet.Cells(rowStart, ccolumn).Value
                    If Not celda Is Nothing Then
                        columnName = celda.ToString
                        ' Repeated header text gets the sheet column number appended, so a second
                        ' "Total" in column 5 becomes "Total_5".
                        If dtResult.Columns.Contains(columnName) Then
                            columnName = columnName & "_" & ccolumn
                        End If
                        ' The column type comes from the header cell's own value, not from the
                        ' data below it.
                        If TypeOf celda Is DateTime Then
                            dtResult.Columns.Add(columnName, GetType(Date))
                        ElseIf TypeOf celda Is Boolean Then
                            dtResult.Columns.Add(columnName, GetType(Boolean))
                        ElseIf TypeOf celda Is Double Then 'todos los datos numericos se leen como double
                            ' A whole-valued Double prints with no separator and gives Long: 3
                            ' gives "3" and Long, while 3.5 gives Decimal. Checking both "." and
                            ' "," covers either decimal separator of the current culture.
                            If celda.ToString.Contains(".") OrElse celda.ToString.Contains(",") Then
                                dtResult.Columns.Add(columnName, GetType(Decimal))
                            Else
                                dtResult.Columns.Add(columnName, GetType(Long))
                            End If
                        Else
                            dtResult.Columns.Add(columnName, GetType(String))
                        End If
                    Else
                        dtResult.Columns.Add(columnName, GetType(String))
                    End If
                Next
                For rowi As Integer = rowStart + 1 To worksheet.Dimension.End.Row
                    Dim row As DataRow = dtResult.NewRow()
                    For ccolumn As Integer = worksheet.Dimension.Start.Column To worksheet.Dimension.End.Column
                        Dim celda As Object = worksheet.Cells(rowi, ccolumn).Value
                        ' Skipped cells stay DBNull in the new row.
                        If celda Is Nothing Then
                            Continue For
                        Else
                            Try
                                ' Sheet column n is written to table column n - 1. A value the
                                ' column cannot take, such as text under a Long column, throws and
                                ' is recorded instead.
                                row(ccolumn - 1) = celda
                            Catch ex As Exception
                                errores &= "Row " & rowi - 1 & ", Column " & ccolumn & ". Invalid " & dtResult.Columns(ccolumn - 1).DataType.ToString.Replace("System.", "") & " value:  " & celda.ToString & "<br>"
                            End Try
                        End If
                    Next
                    ' The row is added even if every one of its cells was empty.
                    dtResult.Rows.Add(row)
                Next
            End Using
        End Using
        Return dtResult
    End Function

    ''' <summary>
    ''' The marker "folio" is matched case-insensitively, and the marker row itself is the header. A
    ''' marker in row 3 gives header row 3 and data from row 4. The default rowStart of 2 makes row
    ''' 1 the header when no marker exists.
    ''' </summary>
    Public Function SolicitudDePagosToDataTable(ByVal excelDocumentPath As String) As DataTable
        Dim dtResult As New DataTable()
        Dim errores As String = ""
        Dim rowStart As Integer = 2 ' with no "folio" row, row 1 is the header
        Try
            Using stream = File.OpenRead(excelDocumentPath)
                Using reader As New ExcelPackage(stream)
                    Dim worksheet As OfficeOpenXml.ExcelWorksheet = reader.Workbook.Worksheets(1)
                    If worksheet.Dimension Is Nothing Then Return dtResult 'hoja sin información
                    For rowi As Integer = worksheet.Dimension.Start.Row To worksheet.Dimension.End.Row
                        If worksheet.Cells(rowi, 1).Text.ToLower.Equals("folio") Then
                            rowStart = rowi + 1
                            Exit For
                        End If
                    Next
                    For ccolumn As Integer = worksheet.Dimension.Start.Column To worksheet.Dimension.End.Column
                        Dim columnName As String = "Columna " & ccolumn
                        ' The header is read one row above rowStart, unlike the other variant,
                        ' which reads it at rowStart.
                        Dim celda As Object = worksheet.Cells(rowStart - 1, ccolumn).Value
                        If Not celda Is Nothing Then
                            columnName = celda.ToString
                            If dtResult.Columns.Contains(columnName) Then
                                columnName = columnName & "_" & ccolumn
                            End If
                            If TypeOf celda Is DateTime Then
                                dtResult.Columns.Add(columnName, GetType(Date))
                            ElseIf TypeOf celda Is Boolean Then
                                dtResult.Columns.Add(columnName, GetType(Boolean))
                            ElseIf TypeOf celda Is Double Then 'todos los datos numericos se leen como double
                                If celda.ToString.Contains(".") OrElse celda.ToString.Contains(",") Then
                                    dtResult.Columns.Add(columnName, GetType(Decimal))
                                Else
                                    dtResult.Columns.Add(columnName, GetType(Long))
                                End If
                            Else
                                dtResult.Columns.Add(columnName, GetType(String))
                            End If
                        Else
                            dtResult.Columns.Add(columnName, GetType(String))
                        End If
                    Next
                    ' Data begins at rowStart, directly under the header.
                    For rowi As Integer = rowStart To worksheet.Dimension.End.Row
                        Dim row As DataRow = dtResult.NewRow()
                        For ccolumn As Integer = worksheet.Dimension.Start.Column To worksheet.Dimension.End.Column
                            Dim celda As Object = worksheet.Cells(rowi, ccolumn).Value
                            If celda Is Nothing Then
                                Continue For
                            Else
                                Try
                                    row(ccolumn - 1) = celda
                                Catch ex As Exception
                                    errores &= "Row " & rowi - 1 & ", Column " & ccolumn & ". Invalid " & dtResult.Columns(ccolumn - 1).DataType.ToString.Replace("System.", "") & " value:  " & celda.ToString & "<br>"
                                End Try
                            End If
                        Next
                        dtResult.Rows.Add(row)
                    Next
                End Using
            End Using
        Catch ioex As IOException
            ' Only IOException is handled, for example a file held open by another program. It
            ' shows a Spanish error dialog and returns Nothing, so callers must handle Nothing as
            ' well as an empty table.
            If MessageBox.Show("El archivo seleccionado esta siendo utilizado por otra aplicación y no puede ser abierto en este momento, cierre la aplicación o proceso que esté utilizando el archivo e intentelo de nuevo.", "Error: Archivo en uso", MessageBoxButtons.OK, MessageBoxIcon.Error) Then Return Nothing
        End Try
        Return dtResult
    End Function

    ''' <summary>
    ''' Keeps only characters that Char.IsDigit accepts, in their original order, so "A-12/3" gives
    ''' "123". A Nothing input makes the LINQ Where call throw ArgumentNullException.
    ''' </summary>
    Public Function GetNumbers(ByVal input As String) As String
        Return New String(input.Where(Function(c) Char.IsDigit(c)).ToArray())
    End Function
End Module
