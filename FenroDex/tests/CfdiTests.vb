Imports System.Text
Imports System.Xml.Serialization
Imports Mictlanix.CFDv33

''' <summary>
''' xUnit builds a new instance for every test and disposes it afterwards, so
''' ConfiguracionDelPrograma runs once after each test in this class, whatever the test changed.
''' </summary>
Public Class CfdiTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ConfiguracionDelPrograma()
    End Sub

    <Fact>
    Sub LeerXMLLeeUnCfdi33EnBase64()
        Dim lector As New CFDIReader()
        lector.LeerXML(New enc_facturas With {.contenido_xml = Muestra.CfdiBase64()})

        Assert.Equal("3.3", lector.version)
        Assert.Equal("2024-03-15", lector.fecha_factura)
        Assert.Equal("EKU9003173C9", lector.e_rfc)
        Assert.Equal("URE180429TM6", lector.r_rfc)
        Assert.Equal("G03", lector.uso_cfdi)
        Assert.Equal("1069.33", lector.total)
        ' Fields with one value per concepto put a '|' after each value, the last one included, so
        ' two conceptos give two values and two bars.
        Assert.Equal("84111506|01010101|", lector.claveConcepto)
        Assert.Equal("Servicio de consultoria|Papeleria|", lector.descrConcepto)
        Assert.Equal("11111111-2222-3333-4444-555555555555|66666666-7777-8888-9999-AAAAAAAAAAAA|", lector.folioRelacionado)
        ' The total of retained taxes is the sum of the two per-tax figures below: 106.67 + 100.00
        ' = 206.67.
        Assert.Equal("206.67", lector.totalImpuestosRetenidos)
        Assert.Equal("176.00", lector.totalImpuestosTrasladados)
        ' Only the document's own Retenciones count, each under its tax.
        Assert.Equal("106.67", lector.retenciones_IVA)
        Assert.Equal("100.00", lector.retenciones_ISR)
        Assert.Equal("6F1E3B2A-9C4D-4E5F-8A7B-1C2D3E4F5A6B", lector.FOLIO_FISCAL)
        Assert.Equal("2024-03-15T10:21:00", lector.fecha_timbrado)
        Assert.Equal("30001000000400002495", lector.no_sertificado_sat)
        Assert.Equal("1.1", lector.version_tim)
    End Sub

    <Fact>
    Sub LeerXMLSumaRetencionesDelMismoImpuestoYLeeEscapesIvaYLocales()
        ' Four edits to the sample: an escaped ampersand in the issuer's name, a second Retencion
        ' with Impuesto 002 of 10.00, an extra Traslado with Impuesto 003 of 8.00, and a
        ' local-taxes complement retaining 5.00.
        Dim xml = Muestra.CfdiXml().Replace("ESCUELA KEMPER URGATE", "KEMPER &amp; URGATE").
            Replace("<cfdi:Retencion Impuesto=""001"" Importe=""100.00""/>", "<cfdi:Retencion Impuesto=""001"" Importe=""100.00""/><cfdi:Retencion Impuesto=""002"" Importe=""10.00""/>").
            Replace("Importe=""176.00""/>", "Importe=""176.00""/><cfdi:Traslado Impuesto=""003"" TipoFactor=""Tasa"" TasaOCuota=""0.080000"" Importe=""8.00""/>").
            Replace("</cfdi:Complemento>", "<implocal:ImpuestosLocales xmlns:implocal=""http://www.sat.gob.mx/implocal"" TotaldeRetenciones=""5.00""><implocal:RetencionesLocales ImpLocRetenido=""ISN"" TasadeRetencion=""0.50"" Importe=""5.00""/></implocal:ImpuestosLocales></cfdi:Complemento>")
        Dim lector As New CFDIReader()
        lector.LeerXML(New enc_facturas With {.contenido_xml = Convert.ToBase64String(Encoding.UTF8.GetBytes(xml))})

        ' The XML parser reads the entity &amp; back as a single '&'.
        Assert.Equal("KEMPER & URGATE", lector.e_nombre)
        ' The added 10.00 retention under 002 moves retenciones_IVA from 106.67 to 116.67, so
        ' retentions of the same tax are added together, not replaced.
        Assert.Equal("116.67", lector.retenciones_IVA)
        ' Still 176.00: the 8.00 Traslado under 003 does not count toward this figure.
        Assert.Equal("176.00", lector.traslado_importe_IVA)
        ' traslado_importe_ish is filled from the local-taxes complement's 5.00, not from any
        ' cfdi:Traslado.
        Assert.Equal("5.00", lector.traslado_importe_ish)
    End Sub

    <Fact>
    Sub LeerXMLSinBase64Lanza()
        ' Plain XML is not valid Base64, and LeerXML lets the FormatException escape instead of
        ' falling back to reading the text as XML.
        Assert.Throws(Of FormatException)(Sub() Call New CFDIReader().LeerXML(New enc_facturas With {.contenido_xml = Muestra.CfdiXml()}))
    End Sub

    <Fact>
    Sub ObtenerXMLValidoDecodificaYCortaEnElPrimerMenorQue()
        Dim lector As New CFDIReader()
        ' The Base64 text decodes to 'xx' plus an escaped element, and the expected result shows
        ' three steps: the call decodes it, turns &lt; and &gt; back into angle brackets and drops
        ' everything before the first '<'.
        Dim escapado = Convert.ToBase64String(Encoding.UTF8.GetBytes("xx&lt;cfdi:Comprobante Total=""1""/&gt;"))
        Assert.Equal("<cfdi:Comprobante Total=""1""/>", lector.ObtenerXMLValido(escapado))
        ' Input that is not Base64 is still accepted and is only cut at its first '<', which drops
        ' 'texto '.
        Assert.Equal("<a>b</a>", lector.ObtenerXMLValido("texto <a>b</a>"))
        ' With no '<' anywhere there is no place to cut, and the call throws instead of returning
        ' the text.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() lector.ObtenerXMLValido("sin marcas"))
    End Sub

    <Fact>
    Sub CatalogosLegibles()
        Assert.Equal("Transferencia electrónica de fondos", TranslateCFDICatalogsToLegible.TranslateFormaPagoToLegible(c_FormaPago._03))
        Assert.Equal("Gastos En General", TranslateCFDICatalogsToLegible.TranslateUSOCFDIToLegible(c_UsoCFDI.G03))
        ' A payment form with no label comes back as its name; an unknown use throws.
        Assert.Equal("-1", TranslateCFDICatalogsToLegible.TranslateFormaPagoToLegible(CType(-1, c_FormaPago)))
        Assert.Throws(Of NotSupportedException)(Function() TranslateCFDICatalogsToLegible.TranslateUSOCFDIToLegible(CType(99, c_UsoCFDI)))
    End Sub

    <Fact>
    Sub PrintCFDIPDFDeUnCfdiTimbrado()
        Dim texto = PdfEnEsMX(Muestra.CfdiXml())

        Assert.Contains("EKU9003173C9", texto)
        Assert.Contains("URE180429TM6", texto)
        Assert.Contains("6F1E3B2A-9C4D-4E5F-8A7B-1C2D3E4F5A6B", texto)
        Assert.Contains("Servicio de consultoria", texto)
        Assert.Contains("Papeleria", texto)
        ' Both amounts appear as es-MX 'C' formats them: a dollar sign, comma thousands separators
        ' and two decimals.
        Assert.Contains("$1,069.33", texto)
        Assert.Contains("$1,100.00", texto)
    End Sub

    <Fact>
    Sub PrintCFDIPDFSinComplementoUsaElGuidCero()
        Dim xml = Muestra.CfdiXml()
        ' Removes the whole Complemento element, timbre included: the count runs from the opening
        ' tag's index to the end of the closing tag.
        xml = xml.Remove(xml.IndexOf("<cfdi:Complemento>"), xml.IndexOf("</cfdi:Complemento>") + "</cfdi:Complemento>".Length - xml.IndexOf("<cfdi:Complemento>"))
        Dim texto = PdfEnEsMX(xml)

        ' With no timbre there is no UUID to print, and the PDF shows Guid.Empty in its place.
        Assert.Contains(Guid.Empty.ToString(), texto)
        Assert.DoesNotContain("6F1E3B2A", texto)
        Assert.Contains("EKU9003173C9", texto)
        Assert.Contains("Papeleria", texto)
    End Sub

    ''' <summary>Totals are printed with "C" in the current culture: fixed here to es-MX.</summary>
    Private Function PdfEnEsMX(xml As String) As String
        ' The culture is saved before it is changed and put back in Finally, so a failing
        ' PrintCFDIPDF cannot leave es-MX set on the thread for later tests.
        Dim anterior = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        Try
            Return TextoDelPdf(PrintPDFService.PrintCFDIPDF(Comprobante(xml)))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = anterior
        End Try
    End Function

    Private Function Comprobante(xml As String) As Comprobante
        Using lector As New StringReader(xml)
            Return CType(New XmlSerializer(GetType(Comprobante)).Deserialize(lector), Comprobante)
        End Using
    End Function

    ''' <summary>The PDF's text, as poppler's pdftotext reads it.</summary>
    Private Function TextoDelPdf(pdf As Byte()) As String
        ' Format 'N' gives 32 hex digits with no hyphens, so each call gets a fresh file name.
        Dim ruta = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
        File.WriteAllBytes(ruta, pdf)
        Try
            ' The path is quoted so spaces in the temp folder survive, and '-' as the output file
            ' makes pdftotext write to standard output; redirecting that output requires
            ' UseShellExecute to be False.
            Dim info As New System.Diagnostics.ProcessStartInfo("pdftotext", """" & ruta & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using p = System.Diagnostics.Process.Start(info)
                ' All output is read before WaitForExit, so a full pipe buffer cannot block the
                ' child while this thread waits for it to exit.
                Dim texto = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return texto
            End Using
        Finally
            File.Delete(ruta)
        End Try
    End Function

End Class
