''' <summary>
''' Joins one PERFILES_GRUPOS row to one PERFILES_MODULOS row through IdGrupo and IdModulo.
''' </summary>
Public Class PERFILES_PERMISOS
    Public Property IdPermiso As Integer
    Public Property IdGrupo As Integer
    Public Property IdModulo As Integer

    Public Overridable Property PERFILES_GRUPOS As PERFILES_GRUPOS
    Public Overridable Property PERFILES_MODULOS As PERFILES_MODULOS
End Class
