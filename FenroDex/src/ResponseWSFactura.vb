''' <summary>
''' Two string properties, a status and an error message, with no logic.
''' </summary>
Public Class ResponseWSFactura
    Public Property Status As String
    Public Property ErrorMessage As String
End Class
