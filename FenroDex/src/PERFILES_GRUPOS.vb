''' <summary>
''' Group entity linking users and permissions; both collections start as empty HashSets, so they're
''' usable on a new instance before Entity Framework loads anything.
''' </summary>
Public Class PERFILES_GRUPOS
    Public Sub New()
        Me.PERFILES_USUARIOS = New HashSet(Of PERFILES_USUARIOS)
        Me.PERFILES_PERMISOS = New HashSet(Of PERFILES_PERMISOS)
    End Sub

    Public Property IdGrupo As Integer
    Public Property Nombre As String

    Public Overridable Property PERFILES_USUARIOS As ICollection(Of PERFILES_USUARIOS)
    Public Overridable Property PERFILES_PERMISOS As ICollection(Of PERFILES_PERMISOS)
End Class
