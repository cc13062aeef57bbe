' Finds the first RFC-shaped token in a text with a regular expression and returns it upper-cased,
' or "" when none matches.
Imports System.Text.RegularExpressions


Module TextoUtils

    Public Function ExtraerRFC(texto As String)
        Dim patron As String = "([A-ZÑ&]{3,4}) ?(?:- ?)?(\d{2}(?:0[1-9]|1[0-2])(?:0[1-9]|[12]\d|3[01])) ?(?:- ?)?([A-Z\d]{2})([A\d])"


        Dim match As Match = Regex.Match(texto, patron)
        Return match.Groups(0).Value.ToUpper
    End Function
End Module
