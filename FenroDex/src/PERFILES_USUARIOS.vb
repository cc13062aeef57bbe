Public Class PERFILES_USUARIOS
    Public Sub New()
        Me.PERFILES_GRUPOS = New HashSet(Of PERFILES_GRUPOS)
        Me.PERFILES_MIS_PERFILES = New HashSet(Of PERFILES_MIS_PERFILES)
    End Sub

    Public Property IdUsuario As Integer
    ''' <summary>
    ''' The name the user signs in with.
    ''' </summary>
    Public Property Usuario As String
    ''' <summary>
    ''' Salt and hash that CryptoUtils.ComputeHash gave for the user's password.
    ''' </summary>
    Public Property PasswordSalt As Byte()
    Public Property PasswordHash As Byte()
    Public Property IdDepartamento As Nullable(Of Integer)

    Public Overridable Property PERFILES_DEPARTAMENTOS As PERFILES_DEPARTAMENTOS
    Public Overridable Property PERFILES_GRUPOS As ICollection(Of PERFILES_GRUPOS)
    Public Overridable Property PERFILES_MIS_PERFILES As ICollection(Of PERFILES_MIS_PERFILES)
End Class
