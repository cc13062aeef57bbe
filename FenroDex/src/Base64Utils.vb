Module Base64Utils

    ''' <summary>
    ''' True when the text, without surrounding blanks, is whole Base64 (length a multiple of 4 and
    ''' only Base64 characters), so Convert.FromBase64String can decode it.
    ''' </summary>
    Public Function IsBase64(ByVal texto As String) As Boolean
        If String.IsNullOrWhiteSpace(texto) Then Return False
        Dim s As String = texto.Trim()
        If s.Length Mod 4 <> 0 Then Return False
        Try
            System.Convert.FromBase64String(s)
            Return True
        Catch ex As FormatException
            Return False
        End Try
    End Function

End Module
