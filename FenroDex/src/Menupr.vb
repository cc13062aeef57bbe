''' <summary>
''' Main window: asks the user to sign in, then opens the screens, each owned by this window so they
''' can read the signed-in user.
''' </summary>
Public Class Menupr

    Private _usuarioLoggeado As PERFILES_USUARIOS

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Menupr_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IniciarSesion() Then
            Me.Close()
            Return
        End If
        LblUsuario.Text = "Usuario: " & _usuarioLoggeado.Usuario
    End Sub

    ''' <summary>
    ''' Shows the sign-in dialog until the user name and password match a user of PERFILES_USUARIOS;
    ''' False when the user cancels.
    ''' </summary>
    Private Function IniciarSesion() As Boolean
        Using login As New LoginForm
            Do
                If login.ShowDialog() <> DialogResult.OK Then Return False

                Dim nombre As String = login.TxtUsuario.Text.Trim
                Using contexto As New PerfilesEntities
                    Dim usuario As PERFILES_USUARIOS = contexto.PERFILES_USUARIOS.Include("PERFILES_GRUPOS").FirstOrDefault(Function(x) x.Usuario = nombre)
                    If usuario IsNot Nothing AndAlso CryptoUtils.VerifyPassword(login.TxtPassword.Text, usuario.PasswordSalt, usuario.PasswordHash) Then
                        _usuarioLoggeado = usuario
                        Return True
                    End If
                End Using

                MessageBox.Show("El usuario o la contraseña no son correctos.", "Iniciar sesión", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                login.TxtPassword.Clear()
            Loop
        End Using
    End Function

    ''' <summary>
    ''' The signed-in user, with their groups loaded.
    ''' </summary>
    Public Function ObtenerUsuarioLoggeado() As PERFILES_USUARIOS
        Return _usuarioLoggeado
    End Function

    Private Sub BtnBusquedaFacturasTDC_Click(sender As Object, e As EventArgs) Handles BtnBusquedaFacturasTDC.Click
        Dim frm As New BusquedaFacturasTDC()
        frm.Show(Me)
    End Sub

    Private Sub BtnFacturasSAT_Click(sender As Object, e As EventArgs) Handles BtnFacturasSAT.Click
        Dim frm As New db_facturas_SAT()
        frm.Show(Me)
    End Sub

    Private Sub BtnTransferenciaPagos_Click(sender As Object, e As EventArgs) Handles BtnTransferenciaPagos.Click
        Dim frm As New TransferenciaPagosForm()
        frm.Show(Me)
    End Sub

End Class
