''' <summary>
''' Exception whose message is the given text, a space, then the UUID; one overload also keeps an
''' inner exception as its cause.
''' </summary>
Public Class ComplementoNoValidoException
    Inherits Exception
    Sub New()
        MyBase.New()
    End Sub
    Sub New(ByVal message As String, ByVal UUID As String)
        MyBase.New(message + " " + UUID)
    End Sub
    Sub New(ByVal message As String, ByVal innerException As Exception, ByVal UUID As String)
        MyBase.New(message + " " + UUID, innerException)
    End Sub
End Class
