''' <summary>
''' Gives the signed-in user (Menupr.ObtenerUsuarioLoggeado) to the screens that Menupr owns.
''' </summary>
Public Delegate Function ObtenerUsuarioLoggeadoCallback() As PERFILES_USUARIOS
