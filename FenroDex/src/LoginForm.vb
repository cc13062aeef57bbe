''' <summary>
''' Sign-in dialog: OK with the user name and password typed, Cancel to leave the program.
''' </summary>
Public Class LoginForm

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
