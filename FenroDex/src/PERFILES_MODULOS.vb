''' <summary>
''' Module entity whose permissions collection starts empty, so new modules accept permissions
''' without a null check first.
''' </summary>
Public Class PERFILES_MODULOS
    Public Sub New()
        Me.PERFILES_PERMISOS = New HashSet(Of PERFILES_PERMISOS)
    End Sub

    Public Property IdModulo As Integer
    Public Property Nombre As String
    Public Property Descripcion As String

    Public Overridable Property PERFILES_PERMISOS As ICollection(Of PERFILES_PERMISOS)
End Class
