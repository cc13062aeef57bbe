Imports System.Reflection
Imports System.Text

' The forms and the database tests share one configuration and one SQL Server stand-in: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The sample stamped CFDI 3.3 (cfdi33.xml) shared by the tests, as the database stores it.
''' </summary>
Module Muestra

    Function CfdiXml() As String
        Return File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cfdi33.xml"), Encoding.UTF8)
    End Function

    Function CfdiBase64() As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(CfdiXml()))
    End Function

    ''' <summary>
    ''' Under Mono, outside the default AppDomain (as in the test host), System.Web's HttpUtility
    ''' (CFDIReader.ObtenerXMLValido) puts in a web configuration system that has no connection
    ''' strings, once, and it can come in after a test has put the configuration back. It is made
    ''' to come in here, before the program's own (client) configuration is put back.
    ''' </summary>
    Sub ConfiguracionDelPrograma()
        Web.HttpUtility.HtmlDecode("&lt;")
        Dim campo = GetType(Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.Static Or BindingFlags.NonPublic)
        If campo Is Nothing OrElse campo.GetValue(Nothing).GetType().Name = "ClientConfigurationSystem" Then Return
        campo.SetValue(Nothing, Activator.CreateInstance(campo.FieldType.Assembly.GetType("System.Configuration.ClientConfigurationSystem"), True))
    End Sub

    ''' <summary>
    ''' Under Mono, WindowsFormsSynchronizationContext posts every await's continuation to one control
    ''' made on the first thread that used it, while xunit may run a later test on another thread,
    ''' the one whose messages the test pumps: the control is made again on this thread.
    ''' </summary>
    Sub FormulariosEnEsteHilo()
        Dim campo = GetType(WindowsFormsSynchronizationContext).GetField("invoke_control", BindingFlags.Static Or BindingFlags.NonPublic)
        Dim actual = If(campo Is Nothing, Nothing, CType(campo.GetValue(Nothing), Control))
        If actual IsNot Nothing AndAlso actual.InvokeRequired Then
            Dim nuevo As New Control()
            nuevo.CreateControl()
            campo.SetValue(Nothing, nuevo)
        End If
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
    End Sub

    ''' <summary>
    ''' A Menupr whose signed-in user is the one given, as the sign-in leaves it, to own a screen.
    ''' </summary>
    Function MenuConUsuario(usuario As PERFILES_USUARIOS) As Menupr
        Dim menu As New Menupr
        GetType(Menupr).GetField("_usuarioLoggeado", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(menu, usuario)
        Return menu
    End Function

End Module
