' Turns text into a typed value by trying parsers in a fixed order and returning the first
' success; numbers use invariant formatting, while the given culture only governs the date check.
Imports System.Globalization

Module TypeConverter
    Public Function TryConvert(ByVal value As String, ByVal cinfo As CultureInfo) As Object
        ' Both Nothing and empty text yield String.Empty.
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        End If
        Dim result As Double = 0
        ' Double is tried first with NumberStyles.Any, so "42" returns Double 42.0 and "1,000"
        ' returns 1000.0.
        If Double.TryParse(value, NumberStyles.Any, NumberFormatInfo.InvariantInfo, result) Then
            Return result
        End If
        Dim flresult As Single = 0
        If Single.TryParse(value, NumberStyles.Any, NumberFormatInfo.InvariantInfo, flresult) Then
            Return flresult
        End If
        Dim lresult As Int64 = 0
        If Int64.TryParse(value, NumberStyles.Any, NumberFormatInfo.InvariantInfo, lresult) Then
            Return lresult
        End If
        Dim iresult As Int32 = 0
        If Int32.TryParse(value, NumberStyles.Any, NumberFormatInfo.InvariantInfo, iresult) Then
            Return iresult
        End If
        Dim bresult As Boolean = False
        ' Case is ignored, so "TRUE" yields True.
        If Boolean.TryParse(value, bresult) Then
            Return bresult
        End If
        Dim dtresult As DateTime = DateTime.MinValue
        ' A matching date comes back as re-formatted text, not as a DateTime.
        If DateTime.TryParseExact(value, "dd/MM/yyyy", cinfo, DateTimeStyles.None, dtresult) Then
            Return dtresult.ToString("dd/MM/yyyy", cinfo)
        End If
        ' Text that no parser accepts is returned unchanged.
        Return value
    End Function
End Module
