''' <summary>
''' A PayId (PERFILES_PAYIDS.PayIdCode) picked for the payment search.
''' </summary>
Public Class PayIdEntry
    Public Property PayIdCode As String
End Class
