Imports System.Text.RegularExpressions

Public Class FacturaComparer : Implements IEqualityComparer(Of DataGridViewRow)
    ''' <summary>
    ''' Built once in the constructor and shared by Equals and GetHashCode, so both derive the same
    ''' key from a row.
    ''' </summary>
    Private FacturaRegex As Regex
    Sub New()
        ' Group 1 wraps the whole match: "FA", whitespace, then every character up to the next
        ' pipe or the end.
        FacturaRegex = New Regex("(FA\s+(A-Z+)*([^|]+))")
    End Sub

    Public Overloads Function Equals(x As DataGridViewRow, y As DataGridViewRow) As Boolean Implements IEqualityComparer(Of DataGridViewRow).Equals
        Dim mX As Match = FacturaRegex.Match(CStr(x.Cells("concepto").Value))
        Dim mY As Match = FacturaRegex.Match(CStr(y.Cells("concepto").Value))

        ' Trimming drops spaces before a pipe, so "FA 123 |x" gives the key "FA 123".
        Dim fX As String = mX.Groups(1).Value.Trim
        Dim fY As String = mY.Groups(1).Value.Trim
        Return fX.Equals(fY)
    End Function

    Public Overloads Function GetHashCode(obj As DataGridViewRow) As Integer Implements IEqualityComparer(Of DataGridViewRow).GetHashCode
        Dim m As Match = FacturaRegex.Match(CStr(obj.Cells("concepto").Value))
        Dim factura As String = m.Groups(1).Value.Trim
        Return factura.GetHashCode()
    End Function
End Class
