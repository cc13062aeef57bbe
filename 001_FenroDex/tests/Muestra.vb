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

End Module
