''' <summary>
''' Event data carrying one integer row counter, kept in a private field behind a plain read-write
''' property.
''' </summary>
Public Class RowProcesadaEventArgs
    Inherits EventArgs
    Private _RowCounter As Integer
    Property RowCounter() As Integer
        Get
            Return _RowCounter
        End Get
        Set(ByVal value As Integer)
            _RowCounter = value
        End Set
    End Property
End Class
