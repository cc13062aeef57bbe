' Turns a CFDI invoice stored as Base64 text into flat properties on a CFDIReader instance.
' LeerXML decodes factura.contenido_xml and passes the text to ObtenerXMLValido, which can strip a
' second Base64 layer, unescape HTML entities and drop everything before the first '<'. It then
' loads the result into an XmlDocument and walks every node with an XmlNodeReader, copying the
' attributes of recognised CFDI, complement and stamp elements into properties. Most properties
' are overwritten, so repeated elements leave the last values, while related UUIDs, concept keys,
' concept descriptions and IVA and ISR retention totals accumulate and are never cleared, so a
' second LeerXML call on one instance adds onto the first.
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Xml

Public Class CFDIReader

    ''' <summary>
    ''' Apart from partidas_1, partidas_2, cuenta_veces, FECHA_RE and the conceptos list, every
    ''' member is a String and starts as Nothing. LeerXML writes a property only when it meets the
    ''' matching attribute, so absent attributes leave Nothing, which VB string comparisons treat as
    ''' equal to "".
    ''' </summary>
    Public Property version As String
    Public Property lugar_expedicion As String
    ''' <summary>
    ''' Holds only the first ten characters of the Comprobante Fecha attribute, the yyyy-MM-dd part
    ''' of a yyyy-MM-ddTHH:mm:ss value.
    ''' </summary>
    Public Property fecha_factura As String
    Public Property folio As String
    Public Property serie As String
    Public Property forma_pago As String
    Public Property metodopago As String
    Public Property no_certificado As String
    Public Property subtotal As String
    Public Property tipo_comprobante As String
    Public Property total As String
    Public Property tipo_cambio As String
    Public Property moneda As String
    Public Property descuento As String
    Public Property certificado As String
    Public Property condicionesPago As String
    Public Property motivo_descuento As String
    Public Property NumCtaPago As String
    Public Property FolioFiscalOrig As String
    Public Property SerieFolioFiscalOrig As String
    ''' <summary>
    ''' Cut to 19 characters, the length of yyyy-MM-ddTHH:mm:ss, so anything after the seconds is
    ''' dropped.
    ''' </summary>
    Public Property FechaFolioFiscalOrig As String
    Public Property MontoFolioFiscalOrig As String
    Public Property sello As String
    ''' <summary>
    ''' Holds the ClaveProdServ of the most recent Concepto read; the full list across concepts is
    ''' built in claveConcepto.
    ''' </summary>
    Public Property claveprodserv As String
    Public Property e_nombre As String
    Public Property e_rfc As String
    Public Property d_calle As String
    Public Property d_codigo_postal As String
    Public Property d_colonia As String
    Public Property d_estado As String
    Public Property d_municipio As String
    Public Property d_numero_exterior As String
    Public Property d_pais As String
    Public Property d_numero_interior As String
    Public Property d_localidad As String
    Public Property d_referencia As String
    Public Property e_calle As String
    Public Property e_codigo_postal As String
    Public Property e_colonia As String
    Public Property e_estado As String
    Public Property e_municipio As String
    Public Property e_numero_exterior As String
    Public Property e_pais As String
    Public Property e_numero_interior As String
    Public Property e_localidad As String
    Public Property e_referencia As String
    Public Property regimen_fiscal As String
    Public Property r_nombre As String
    Public Property r_rfc As String
    Public Property uso_cfdi As String
    'DOMICILIO RECEPTOR
    Public Property dr_calle As String
    Public Property dr_codigo_postal As String
    Public Property dr_localidad As String
    Public Property dr_pais As String
    Public Property dr_numero_exterior As String
    Public Property dr_numero_interior As String
    Public Property dr_colonia As String
    Public Property dr_referencia As String
    Public Property dr_municipio As String
    Public Property dr_estado As String
    Public Property folio_p As String
    Public Property serie_P As String
    ''' <summary>
    ''' cantidad, descripcion, importe, unidad, valor_unitario and identificacion are overwritten by
    ''' each Concepto, so after parsing they describe the last concept in document order.
    ''' </summary>
    Public Property cantidad As String
    Public Property descripcion As String
    Public Property importe As String
    Public Property unidad As String
    Public Property valor_unitario As String
    Public Property identificacion As String
    ''' <summary>
    ''' claveConcepto and descrConcepto grow by one "value|" entry per Concepto with attributes; for
    ''' keys A and B they end as "A|B|", trailing pipe included.
    ''' </summary>
    Public Property claveConcepto As String
    Public Property descrConcepto As String
    Public Property totalImpuestosTrasladados As String
    Public Property totalImpuestosRetenidos As String
    Public Property TotaldeTraslados As String
    Public Property TotaldeRetenciones As String
    ''' <summary>
    ''' These three are not reset between Traslado elements, so each keeps its value until a later
    ''' Traslado supplies the same attribute.
    ''' </summary>
    Public Property traslado_importe As String
    Public Property traslado_importe_IVA As String
    Public Property traslado_importe_ish As String
    Public Property traslado_impuesto As String
    Public Property tralado_tasa As String
    ''' <summary>
    ''' Collects UUIDs from cfdi:CfdiRelacionado and IdDocumento values from pago10:DoctoRelacionado
    ''' into one pipe-separated list, each entry followed by "|".
    ''' </summary>
    Public Property folioRelacionado As String
    Public Property fecha_timbrado As String
    Public Property no_sertificado_sat As String
    ''' <summary>
    ''' Filled from the UUID attribute of tfd:TimbreFiscalDigital.
    ''' </summary>
    Public Property FOLIO_FISCAL As String
    Public Property ESTATUS As String
    Public Property estatusXML As String
    Public conceptos As New ArrayList
    Public Property partidas_1 As Int32
    Public Property partidas_2 As Int32
    Public Property version_aero As String
    Public Property tua_aero As String
    Public Property otroscargos_aero As String
    ''' <summary>
    ''' retenciones_IVA and retenciones_ISR receive Decimal sums from LeerXML, so they hold the
    ''' total as text such as "14.75" rather than any one attribute value.
    ''' </summary>
    Public Property retenciones_IVA As String
    Public Property retenciones_ISR As String
    Public Property retenciones_NU As String
    Public Property retenciones_IVA_TEX As String
    Public Property retenciones_ISR_TEX As String
    ''' <summary>
    ''' Scratch fields for the Retencion element being read; LeerXML empties them at the start of
    ''' each such element and again after adding an amount to a total.
    ''' </summary>
    Public Property retencion_impuesto As String
    Public Property retencion_importe As String
    Public Property retencion_tasa As String
    Public Property FECHA_RE As DateTime
    Public Property cuenta_veces As Int32
    Public Property rfc As String
    Public Property SELLOCFD As String
    Public Property SELLOSAT As String
    Public Property version_tim As String

    ''' <summary>
    ''' Writes s into a new MemoryStream using the StreamWriter's default encoding, UTF-8 without a
    ''' byte order mark, and returns the stream ready for reading from its start.
    ''' </summary>
    Public Function GenerateStreamFromString(s As String) As Stream
        Dim stream As MemoryStream = New MemoryStream()
        ' The writer is left open because closing a StreamWriter also closes the MemoryStream the
        ' caller receives.
        Dim writer As StreamWriter = New StreamWriter(stream)
        writer.Write(s)
        writer.Flush()
        ' Writing leaves the position at the end; resetting it to 0 lets the first read of the
        ' returned stream start at the first byte.
        stream.Position = 0
        Return stream
    End Function
    ''' <summary>
    ''' Normalises raw invoice text into a string that starts at its first '&lt;' so
    ''' XmlDocument.LoadXml can parse it. It accepts Base64 text, entity-escaped markup or plain
    ''' XML, and LeerXML relies on it after its own Base64 decode.
    ''' </summary>
    Public Function ObtenerXMLValido(XMLString As String) As String
        ' Converting to UTF-8 and back leaves ordinary text unchanged; only unpaired surrogate
        ' characters come back as the U+FFFD replacement character.
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(XMLString)
        Dim textoXML As String = Encoding.UTF8.GetString(bytes)
        Dim cadena As String = String.Empty
        Dim newtexto As String = String.Empty

        ' Base64Utils.IsBase64 decides whether the text gets one more Base64 decode; text that
        ' already holds markup goes down the Else branch.
        If Base64Utils.IsBase64(textoXML) Then

            ' FromBase64String throws FormatException if the text is not valid Base64 despite
            ' passing the check above.
            Dim data As Byte() = System.Convert.FromBase64String(textoXML)
            Dim decodedString As String = System.Text.Encoding.UTF8.GetString(data)
            ' HtmlDecode turns entity-escaped markup such as "&lt;cfdi:Comprobante" back into real
            ' tags before parsing. Text that already holds tags is left as it is, so escaped values
            ' such as "&amp;" stay escaped.
            cadena = If(decodedString.Contains("<"), decodedString, HttpUtility.HtmlDecode(decodedString))
            newtexto = cadena.Substring(cadena.IndexOf("<"))
        Else
            ' Same unescape-then-trim rule as the Base64 branch: "&lt;cfdi:Comprobante ..." is
            ' decoded to "<cfdi:Comprobante ..." before the text is cut at its first '<'.
            cadena = If(textoXML.Contains("<"), textoXML, HttpUtility.HtmlDecode(textoXML))
            newtexto = cadena.Substring(cadena.IndexOf("<"))
        End If

        Return newtexto
    End Function
    ''' <summary>
    ''' Parses the invoice in factura.contenido_xml and fills this instance's properties in one
    ''' forward pass over the document. Each element is tested by its lowercased qualified name,
    ''' prefix included, so a match depends on the prefix written in the file, not on its namespace
    ''' URI.
    ''' </summary>
    Public Sub LeerXML(factura As enc_facturas)
        ' contenido_xml must be Base64 text; a Nothing value throws ArgumentNullException and
        ' malformed Base64 throws FormatException before any property is set.
        Dim data As Byte() = System.Convert.FromBase64String(factura.contenido_xml)
        Dim decodedString As String = System.Text.Encoding.UTF8.GetString(data)

        ' A second pass through ObtenerXMLValido handles content that was Base64-encoded twice or
        ' stored as entity-escaped markup.
        Dim newtexto As String = ObtenerXMLValido(decodedString)
        Dim document As New XmlDocument()
        ' LoadXml throws XmlException on malformed markup, which leaves every property untouched
        ' because parsing has not started.
        document.LoadXml(newtexto)

        Dim reader As New XmlNodeReader(document)

        ' Read visits elements in document order, so values from earlier elements, such as
        ' totalImpuestosRetenidos, are already set when later elements that test them are reached.
        While reader.Read()

            Select Case reader.NodeType

                ' Only element nodes are examined; text, comments and end tags pass through
                ' without effect, because all the values come from attributes.
                Case XmlNodeType.Element

                    ' The Comprobante attributes below are matched in lowercase, so both spellings
                    ' such as "formaDePago" and "FormaPago" reduce to the names tested here.
                    If reader.Name.ToLower.Equals("cfdi:comprobante") Or reader.Name.ToLower.Equals("comprobante") Then
                        If reader.HasAttributes Then
                            ' MoveToNextAttribute moves the reader onto each attribute in turn and
                            ' stays on the last one when none remain. From then on, reader.Name is
                            ' that attribute's name, so the element-name tests further down in
                            ' this pass compare against it rather than the element's name.
                            While reader.MoveToNextAttribute()
                                If reader.Name.ToLower.Equals("lugarexpedicion") Then
                                    Me.lugar_expedicion = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("sello") Then
                                    Me.sello = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("fecha") Then
                                    ' A Fecha shorter than ten characters makes Substring throw
                                    ' ArgumentOutOfRangeException, and parsing stops there.
                                    Me.fecha_factura = reader.Value.Substring(0, 10)
                                End If
                                If reader.Name.ToLower.Equals("folio") Then
                                    Me.folio = reader.Value
                                End If
                                ' Both the "formaDePago" and the "FormaPago" spelling land in
                                ' forma_pago; whichever comes later among the attributes wins.
                                If reader.Name.ToLower.Equals("formadepago") Or reader.Name.ToLower.Equals("formapago") Then
                                    Me.forma_pago = reader.Value
                                End If
                                ' Same for "metodoDePago" and "MetodoPago", both stored in
                                ' metodopago.
                                If reader.Name.ToLower.Equals("metododepago") Or reader.Name.ToLower.Equals("metodopago") Then
                                    Me.metodopago = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("nocertificado") Then
                                    Me.no_certificado = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("certificado") Then
                                    Me.certificado = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("condicionesdepago") Then
                                    Me.condicionesPago = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("serie") Then
                                    Me.serie = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("subtotal") Then
                                    Me.subtotal = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("tipodecomprobante") Then
                                    Me.tipo_comprobante = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("total") Then
                                    Me.total = reader.Value
                                End If
                                ' This version is the Comprobante's own; the stamp's Version
                                ' attribute goes to version_tim.
                                If reader.Name.ToLower.Equals("version") Then
                                    Me.version = reader.Value
                                End If
                                'tipo de cambio
                                If reader.Name.ToLower.Equals("tipocambio") Then
                                    Me.tipo_cambio = reader.Value
                                End If

                                If reader.Name.ToLower.Equals("moneda") Then
                                    Me.moneda = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("descuento") Then
                                    Me.descuento = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("motivodescuento") Then
                                    Me.motivo_descuento = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("numctapago") Then
                                    Me.NumCtaPago = reader.Value
                                End If

                                If reader.Name.ToLower.Equals("foliofiscalorig") Then
                                    Me.FolioFiscalOrig = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("seriefoliofiscalorig") Then
                                    Me.SerieFolioFiscalOrig = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("fechafoliofiscalorig") Then
                                    ' Values shorter than 19 characters make Substring throw
                                    ' ArgumentOutOfRangeException.
                                    Me.FechaFolioFiscalOrig = reader.Value.Substring(0, 19)
                                End If
                                If reader.Name.ToLower.Equals("montofoliofiscalorig") Then
                                    Me.MontoFolioFiscalOrig = reader.Value
                                End If
                            End While

                        End If
                    End If

                    ' CFDi relacionados
                    If reader.Name.ToLower.Equals("cfdi:cfdirelacionado") Then
                        ' Only the prefixed name cfdi:CfdiRelacionado is recognised here; an
                        ' unprefixed CfdiRelacionado element is not.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()
                                If reader.Name.ToLower.Equals("uuid") Then
                                    ' Concatenating onto Nothing yields just the right-hand side,
                                    ' so the first UUID "A" gives "A|" and a second one "B" gives
                                    ' "A|B|".
                                    Me.folioRelacionado &= reader.Value & "|"

                                End If
                            End While
                        End If
                    End If
                    'emisor
                    If reader.Name.ToLower.Equals("cfdi:emisor") Or reader.Name.ToLower.Equals("emisor") Then
                        ' Rfc and Nombre of the issuer overwrite e_rfc and e_nombre on every
                        ' matching Emisor element.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()
                                If reader.Name.ToLower.Equals("rfc") Then
                                    Me.e_rfc = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("nombre") Then
                                    Me.e_nombre = reader.Value
                                End If

                            End While
                        End If
                    End If
                    ' domicilio fiscal
                    If reader.Name.ToLower.Equals("cfdi:domiciliofiscal") Or reader.Name.ToLower.Equals("domiciliofiscal") Then
                        ' DomicilioFiscal attributes go into the d_ properties, while ExpedidoEn
                        ' below maps the same attribute names into the e_ properties.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()
                                If reader.Name.ToLower.Equals("calle") Then
                                    Me.d_calle = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("codigopostal") Then
                                    Me.d_codigo_postal = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("colonia") Then
                                    Me.d_colonia = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("estado") Then
                                    Me.d_estado = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("municipio") Then
                                    Me.d_municipio = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("noexterior") Then
                                    Me.d_numero_exterior = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("nointerior") Then
                                    Me.d_numero_interior = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("pais") Then
                                    Me.d_pais = reader.Value
                                End If

                                If reader.Name.ToLower.Equals("localidad") Then
                                    Me.d_localidad = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("referencia") Then
                                    Me.d_referencia = reader.Value
                                End If
                            End While
                        End If
                    End If
                    ' expedido en
                    If reader.Name.ToLower.Equals("cfdi:expedidoen") Or reader.Name.ToLower.Equals("expedidoen") Then
                        ' Unlike DomicilioFiscal, this block has no Referencia branch, so
                        ' e_referencia is never written by LeerXML.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()
                                If reader.Name.ToLower.Equals("calle") Then
                                    Me.e_calle = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("codigopostal") Then
                                    Me.e_codigo_postal = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("colonia") Then
                                    Me.e_colonia = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("estado") Then
                                    Me.e_estado = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("municipio") Then
                                    Me.e_municipio = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("noexterior") Then
                                    Me.e_numero_exterior = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("nointerior") Then
                                    Me.e_numero_interior = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("pais") Then
                                    Me.e_pais = reader.Value
                                End If

                                If reader.Name.ToLower.Equals("localidad") Then
                                    Me.e_localidad = reader.Value
                                End If
                            End While
                        End If
                    End If
                    'regimen fiscal
                    If reader.Name.ToLower.Equals("cfdi:regimenfiscal") Or reader.Name.ToLower.Equals("regimenfiscal") Then
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()
                                ' Reads the Regimen attribute of a RegimenFiscal element; the last
                                ' such element read sets regimen_fiscal.
                                If reader.Name.ToLower.Equals("regimen") Then
                                    Me.regimen_fiscal = reader.Value

                                End If
                            End While
                        End If
                    End If
                    ' receptor

                    If reader.Name.ToLower.Equals("cfdi:receptor") Or reader.Name.ToLower.Equals("receptor") Then
                        ' Nombre, Rfc and UsoCFDI of the recipient, each overwritten by any later
                        ' Receptor element.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()
                                If reader.Name.ToLower.Equals("nombre") Then
                                    Me.r_nombre = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("rfc") Then
                                    Me.r_rfc = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("usocfdi") Then
                                    Me.uso_cfdi = reader.Value

                                End If
                            End While
                        End If
                    End If
                    'DOMICILIO RECEPTOR
                    If reader.Name.ToLower.Equals("cfdi:domicilio") Or reader.Name.ToLower.Equals("domicilio") Then
                        ' Recipient address attributes go into the dr_ properties; the element
                        ' name tested is "domicilio", which differs from the issuer's
                        ' "domiciliofiscal".
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()
                                If reader.Name.ToLower.Equals("calle") Then
                                    Me.dr_calle = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("codigopostal") Then
                                    Me.dr_codigo_postal = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("localidad") Then
                                    Me.dr_localidad = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("pais") Then
                                    Me.dr_pais = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("noexterior") Then
                                    Me.dr_numero_exterior = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("nointerior") Then
                                    Me.dr_numero_interior = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("colonia") Then
                                    Me.dr_colonia = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("referencia") Then
                                    Me.dr_referencia = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("municipio") Then
                                    Me.dr_municipio = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("estado") Then
                                    Me.dr_estado = reader.Value

                                End If
                            End While
                        End If
                    End If
                    ' conceptos

                    If reader.Name.ToLower.Equals("cfdi:concepto") Or reader.Name.ToLower.Equals("concepto") Then
                        ' Concept attributes are gathered first and appended to the lists only
                        ' after the attribute loop, so each Concepto adds exactly one entry to
                        ' each list.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()

                                If reader.Name.ToLower.Equals("cantidad") Then
                                    Me.cantidad = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("descripcion") Then
                                    Me.descripcion = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("importe") Then
                                    Me.importe = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("unidad") Then
                                    Me.unidad = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("valorunitario") Then
                                    Me.valor_unitario = reader.Value
                                End If

                                If reader.Name.ToLower.Equals("noidentificacion") Then
                                    Me.identificacion = reader.Value

                                End If
                                If reader.Name.ToLower.Equals("claveprodserv") Then
                                    Me.claveprodserv = reader.Value

                                End If
                            End While
                            ' If a Concepto lacks ClaveProdServ or Descripcion, the previous
                            ' concept's value is still in the property and is appended again; with
                            ' keys A then none, claveConcepto becomes "A|A|".
                            Me.claveConcepto &= Me.claveprodserv & "|"
                            Me.descrConcepto &= Me.descripcion & "|"
                        End If


                    End If

                    ' Payment-complement related documents share folioRelacionado with
                    ' CfdiRelacionado UUIDs, so one list can mix both sources. Only the pago10
                    ' prefix is matched.
                    If reader.Name.ToLower.Equals("pago10:doctorelacionado") Then
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()
                                If reader.Name.ToLower.Equals("iddocumento") Then
                                    Me.folioRelacionado &= reader.Value & "|"
                                End If
                            End While
                        End If
                    End If

                    'impuestos
                    If reader.Name.ToLower.Equals("cfdi:impuestos") Or reader.Name.ToLower.Equals("impuestos") Then
                        ' Matches any Impuestos element, at concept level or document level; a
                        ' later one carrying these attributes overwrites the totals.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()

                                If reader.Name.ToLower.Equals("totalimpuestostrasladados") Then
                                    Me.totalImpuestosTrasladados = reader.Value
                                End If
                                ' totalImpuestosRetenidos must be non-empty before the Retencion
                                ' block will add anything to retenciones_IVA or retenciones_ISR.
                                If reader.Name.ToLower.Equals("totalimpuestosretenidos") Then
                                    Me.totalImpuestosRetenidos = reader.Value
                                End If

                            End While
                        End If
                    End If
                    ' Matches Retencion elements at any depth; amounts are summed per tax, not
                    ' kept per element.
                    If reader.Name.ToLower.Equals("cfdi:retencion") Or reader.Name.ToLower.Equals("retencion") Then
                        If reader.HasAttributes Then
                            ' Clearing the scratch fields first stops values from a previous
                            ' Retencion from completing the test for this one.
                            Me.retencion_impuesto = "" : Me.retencion_importe = "" : Me.retencion_tasa = ""
                            While reader.MoveToNextAttribute()
                                ' retencion_impuesto, retencion_importe and retencion_tasa hold Impuesto,
                                ' Importe and Tasa of the Retencion currently being read.
                                If reader.Name.ToLower.Equals("impuesto") Then
                                    Me.retencion_impuesto = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("importe") Then
                                    Me.retencion_importe = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("tasa") Then
                                    Me.retencion_tasa = reader.Value
                                End If
                                ' The test runs after every attribute, so it fires as soon as
                                ' Impuesto and Importe have both been read. It is skipped when a
                                ' Tasa attribute was read earlier, or when no earlier Impuestos
                                ' element set TotalImpuestosRetenidos, since Nothing compares
                                ' equal to "". IVA is accepted by name or by the code "002".
                                If (Me.retencion_impuesto = "IVA" Or Me.retencion_impuesto = "002") And Me.retencion_importe <> "" And Me.retencion_tasa = "" And Me.totalImpuestosRetenidos <> "" Then
                                    ' CDec parses with the current culture. Two IVA retentions of
                                    ' 10.50 and 4.25 give 0 + 10.50 = 10.50, then 10.50 + 4.25 =
                                    ' 14.75, stored back as the string "14.75".
                                    Me.retenciones_IVA = CDec(If(Me.retenciones_IVA, "0")) + CDec(Me.retencion_importe)
                                    ' Emptying impuesto and importe after adding them keeps the
                                    ' remaining attribute iterations of the same element from
                                    ' adding the amount a second time.
                                    Me.retencion_impuesto = ""
                                    Me.retencion_importe = ""
                                End If
                                ' Same rule for ISR, accepted by name or by the code "001".
                                If (Me.retencion_impuesto = "ISR" Or Me.retencion_impuesto = "001") And Me.retencion_importe <> "" And Me.retencion_tasa = "" And Me.totalImpuestosRetenidos <> "" Then
                                    Me.retenciones_ISR = CDec(If(Me.retenciones_ISR, "0")) + CDec(Me.retencion_importe)
                                    Me.retencion_impuesto = ""
                                    Me.retencion_importe = ""
                                End If
                            End While
                        End If
                    End If
                    ' Matches Traslado elements anywhere, whether under a Concepto or under the
                    ' document's Impuestos.
                    If reader.Name.ToLower.Equals("cfdi:traslado") Or reader.Name.ToLower.Equals("traslado") Then
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()

                                If reader.Name.ToLower.Equals("importe") Then
                                    ' traslado_importe, traslado_impuesto and tralado_tasa keep
                                    ' the last element's values. traslado_importe_IVA takes only
                                    ' the Importe of an IVA Traslado at 16%.
                                    Me.traslado_importe = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("impuesto") Then
                                    Me.traslado_impuesto = reader.Value
                                End If

                                ' "Tasa" and "TasaOCuota" are treated as the same value, so both
                                ' attribute spellings fill tralado_tasa.
                                If reader.Name.ToLower.Equals("tasa") Or reader.Name.ToLower.Equals("tasaocuota") Then
                                    Me.tralado_tasa = reader.Value
                                End If
                                ' The rate is compared as literal text: "16.00" and "0.160000"
                                ' match, but "0.16" or "16" do not. The match overwrites
                                ' traslado_importe_IVA instead of adding to it, so the last
                                ' matching Traslado in document order decides the value.
                                If (Me.traslado_impuesto = "IVA" Or Me.traslado_impuesto = "002") And (Me.tralado_tasa = "16.00" Or Me.tralado_tasa = "0.160000") And Me.traslado_importe <> "" Then
                                    Me.traslado_importe_IVA = Me.traslado_importe
                                End If

                            End While
                        End If
                    End If
                    ' Unlike the other tests, this one compares the name exactly and with case, so
                    ' only "implocal:ImpuestosLocales" spelled that way matches.
                    If reader.Name = "implocal:ImpuestosLocales" Then
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()

                                If reader.Name.ToLower.Equals("totaldetraslados") Then

                                    Me.TotaldeTraslados = reader.Value
                                End If
                                If reader.Name.ToLower.Equals("totalderetenciones") Then

                                    Me.TotaldeRetenciones = reader.Value
                                End If


                            End While
                        End If
                    End If
                    ' traslado_importe_ish ends with the Importe of the last local retention or
                    ' transfer read.
                    If reader.Name.ToLower.Equals("implocal:retencioneslocales") Or reader.Name.ToLower.Equals("implocal:trasladoslocales") Then
                        ' Both local retention and local transfer elements write the same
                        ' property, so they cannot be told apart afterwards.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()

                                If reader.Name.ToLower.Equals("importe") Then
                                    Me.traslado_importe_ish = reader.Value
                                End If

                            End While
                        End If
                    End If
                    ' Reads Version and TUA from the airline complement element.
                    If reader.Name.ToLower.Equals("aerolineas:aerolineas") Then
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()

                                If reader.Name.ToLower.Equals("version") Then
                                    Me.version_aero = reader.Value
                                End If

                                If reader.Name.ToLower.Equals("tua") Then
                                    Me.tua_aero = reader.Value
                                End If
                            End While


                        End If
                    End If
                    ' otros cargos
                    If reader.Name.ToLower.Equals("aerolineas:otroscargos") Then
                        ' TotalCargos of the airline OtrosCargos element ends up in
                        ' otroscargos_aero.
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()


                                If reader.Name.ToLower.Equals("totalcargos") Then
                                    Me.otroscargos_aero = reader.Value

                                End If

                            End While
                        End If
                    End If
                    ' Stamp data: FechaTimbrado, NoCertificadoSAT, SelloCFD, SelloSAT, UUID and
                    ' Version of tfd:TimbreFiscalDigital.
                    If reader.Name.ToLower.Equals("tfd:timbrefiscaldigital") Then
                        If reader.HasAttributes Then
                            While reader.MoveToNextAttribute()

                                If reader.Name.ToLower.Equals("fechatimbrado") Then
                                    ' Truncated to 19 characters like FechaFolioFiscalOrig; a
                                    ' shorter value makes Substring throw
                                    ' ArgumentOutOfRangeException.
                                    Me.fecha_timbrado = reader.Value.Substring(0, 19)
                                End If

                                If reader.Name.ToLower.Equals("nocertificadosat") Then
                                    Me.no_sertificado_sat = reader.Value
                                End If

                                If reader.Name.ToLower.Equals("sellocfd") Then
                                    Me.SELLOCFD = reader.Value
                                End If

                                If reader.Name.ToLower.Equals("sellosat") Then
                                    Me.SELLOSAT = reader.Value
                                End If
                                ' Comparing in upper case matches "UUID" in any letter case, just
                                ' like the lowercase tests elsewhere.
                                If reader.Name.ToUpper.Equals("UUID") Then
                                    Me.FOLIO_FISCAL = reader.Value
                                End If
                                'VERSION DEL TIMBRE
                                If reader.Name.ToLower.Equals("version") Then
                                    ' The stamp's Version goes here so it does not overwrite the
                                    ' Comprobante version read earlier.
                                    Me.version_tim = reader.Value
                                End If
                            End While


                        End If
                    End If
            End Select
        End While

        ' Reached only when the whole walk succeeds; an exception from Substring or CDec leaves
        ' the properties already set in place and skips this call.
        reader.Dispose()
    End Sub

End Class
