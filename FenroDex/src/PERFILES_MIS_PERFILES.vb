''' <summary>
''' Profile entity owning categories through an empty HashSet built in the constructor, while its
''' user is a single reference that stays Nothing until set or loaded.
''' </summary>
Public Class PERFILES_MIS_PERFILES
    Public Sub New()
        Me.PERFILES_CATS = New HashSet(Of PERFILES_CATS)
    End Sub

    Public Property IdPerfil As Integer
    Public Property NombrePerfil As String
    Public Property Descripcion As String
    Public Property CreadoPor As Integer

    Public Overridable Property PERFILES_CATS As ICollection(Of PERFILES_CATS)
    Public Overridable Property PERFILES_USUARIOS As PERFILES_USUARIOS

End Class
