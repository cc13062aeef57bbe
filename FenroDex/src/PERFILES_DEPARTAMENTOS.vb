''' <summary>
''' Department entity whose constructor seeds both navigation collections with empty HashSets, so
''' pay IDs and users can be added to a new instance; Overridable navigations permit lazy-loading
''' proxies.
''' </summary>
Public Class PERFILES_DEPARTAMENTOS
    Public Sub New()
        Me.PERFILES_PAYIDS = New HashSet(Of PERFILES_PAYIDS)
        Me.PERFILES_USUARIOS = New HashSet(Of PERFILES_USUARIOS)
    End Sub

    Public Property IdDepartamento As Integer
    Public Property NombreDepartamento As String
    Public Property DescripcionDepartamento As String

    Public Overridable Property PERFILES_PAYIDS As ICollection(Of PERFILES_PAYIDS)
    Public Overridable Property PERFILES_USUARIOS As ICollection(Of PERFILES_USUARIOS)
End Class
