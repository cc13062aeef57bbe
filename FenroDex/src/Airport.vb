Imports System.ComponentModel.DataAnnotations

Public Class Airport
    <Key>
    Public Property Id As Integer
    ''' <summary>
    ''' StringLength caps Code at three characters and Name, below, at one hundred.
    ''' </summary>
    <StringLength(3)>
    Public Property Code As String
    <StringLength(100)>
    Public Property Name As String
End Class
