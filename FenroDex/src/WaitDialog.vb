''' <summary>
''' Small modal "please wait" window shown while a long operation runs; the caller closes it.
''' </summary>
Public Class WaitDialog

    Public Sub New(ByVal mensaje As String)
        InitializeComponent()
        Me.LblMensaje.Text = mensaje
    End Sub

    ''' <summary>
    ''' Shows the dialog modally once the caller has gone on, and completes when it closes. A
    ''' dialog closed before it was shown is disposed and is not shown.
    ''' </summary>
    Public Async Function ShowDialogAsync() As Task(Of DialogResult)
        Await Task.Yield()
        If Me.IsDisposed Then Return DialogResult.OK
        Return Me.ShowDialog()
    End Function

End Class
