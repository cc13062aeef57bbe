' Plain data holders: Cat3TextoApCond groups Condicion pairs of cat3 and texto, and RootObject
' holds cat3 strings.
Imports System.Collections.Generic

Public Class Condicion
    Public Property cat3 As String
    Public Property texto As String
End Class

Public Class Cat3TextoApCond
    Public Property condicion As List(Of Condicion)
End Class

Public Class RootObject
    Public Property cat3 As List(Of String)
End Class
