''' <summary>
''' Each function maps one catalog value to a display label. Unlisted values fall back to their own
''' name, except TranslateUSOCFDIToLegible, which throws.
''' </summary>
Module TranslateCFDICatalogsToLegible

    ''' <summary>
    ''' Returns a fixed label for each use code from G01 to P01. Unlike the labels in the other
    ''' functions here, these have no accents and no commas. It is the only translator in the module
    ''' with no text fallback.
    ''' </summary>
    Public Function TranslateUSOCFDIToLegible(ByVal usoCFDI As Mictlanix.CFDv33.c_UsoCFDI) As String


        ' Select Case checks the Cases in order and runs only the first match. Visual Basic has no
        ' fall-through, so each Return ends the function at once, and the order of the groups (G,
        ' I, D, P) does not change the result.
        Select Case usoCFDI


            Case Mictlanix.CFDv33.c_UsoCFDI.G01

                Return "Adquisicion De Mercancias"

            Case Mictlanix.CFDv33.c_UsoCFDI.G02

                Return "Devoluciones Descuentos O Bonificaciones"

            Case Mictlanix.CFDv33.c_UsoCFDI.G03

                Return "Gastos En General"

            Case Mictlanix.CFDv33.c_UsoCFDI.I01

                Return "Construcciones"

            Case Mictlanix.CFDv33.c_UsoCFDI.I02

                Return "Mobilario Y Equipo De Oficina Por Inversiones"

            Case Mictlanix.CFDv33.c_UsoCFDI.I03

                Return "Equipo De Transporte"

            Case Mictlanix.CFDv33.c_UsoCFDI.I04

                Return "Equipo De Computo Y Accesorios"

            Case Mictlanix.CFDv33.c_UsoCFDI.I05

                Return "Dados Troqueles Moldes Matrices Y Herramental"

            Case Mictlanix.CFDv33.c_UsoCFDI.I06

                Return "Comunicaciones Telefonicas"

            Case Mictlanix.CFDv33.c_UsoCFDI.I07

                Return "Comunicaciones Satelitales"

            Case Mictlanix.CFDv33.c_UsoCFDI.I08

                Return "Otra Maquinaria Y Equipo"

            Case Mictlanix.CFDv33.c_UsoCFDI.D01

                Return "Honorarios Medicos Dentales Y Gastos Hospitalarios"

            Case Mictlanix.CFDv33.c_UsoCFDI.D02

                Return "Gastos Medicos Por Incapacidad O Discapacidad"

            Case Mictlanix.CFDv33.c_UsoCFDI.D03

                Return "Gastos Funerales"

            Case Mictlanix.CFDv33.c_UsoCFDI.D04

                Return "Donativos"

            Case Mictlanix.CFDv33.c_UsoCFDI.D05

                Return "Intereses Reales Efectivamente Pagados Por Creditos Hipotecarios"

            Case Mictlanix.CFDv33.c_UsoCFDI.D06

                Return "Aportaciones Voluntarias Al SAR"

            Case Mictlanix.CFDv33.c_UsoCFDI.D07

                Return "Primas Por Seguros De Gastos Medicos"

            Case Mictlanix.CFDv33.c_UsoCFDI.D08

                Return "Gastos De Transportacion Escolar Obligatoria"

            Case Mictlanix.CFDv33.c_UsoCFDI.D09

                Return "Depositos En Cuentas Para El Ahorro Primas Que Tengan Como Base Planes De Pensiones"

            Case Mictlanix.CFDv33.c_UsoCFDI.D10

                Return "Pagos Por Servicios Educativos"

            Case Mictlanix.CFDv33.c_UsoCFDI.P01

                ' The label uses a capital D ("Por Definir"), while the payment-form placeholder
                ' below returns "Por definir". Code that compares labels across catalogs must not
                ' assume the same casing.
                Return "Por Definir"

            ' Any use not listed above raises NotSupportedException rather than returning a
            ' fallback label. Callers showing arbitrary invoices must catch it, or every use they
            ' can meet must have a case here.
            Case Else

                ' The message is fixed and does not include the value, so anything that logs this
                ' exception cannot tell which use code caused it without reading usoCFDI
                ' separately. An integer cast to the enum that matches no member also lands here.
                Throw New NotSupportedException("Tipo de uso de cfdi no soportado")


        End Select


    End Function


    ''' <summary>
    ''' Only the listed payment codes get a label. The numbering of the cases skips values such as
    ''' 07, 09 to 11, 16 and 18 to 22, so an enum member for any of those codes goes past the Select
    ''' Case to the final ToString return.
    ''' </summary>
    Public Function TranslateFormaPagoToLegible(ByVal FormaPago As Mictlanix.CFDv33.c_FormaPago) As String


        ' There is no Case Else here. Each matched Case returns from inside the block, and an
        ' unmatched value simply leaves End Select and goes on to the statement after it.
        Select Case FormaPago

            Case Mictlanix.CFDv33.c_FormaPago._01

                Return "Efectivo"

            Case Mictlanix.CFDv33.c_FormaPago._02

                Return "Cheque nominativo"

            Case Mictlanix.CFDv33.c_FormaPago._03

                Return "Transferencia electrónica de fondos"

            Case Mictlanix.CFDv33.c_FormaPago._04

                Return "Tarjeta de crédito"

            Case Mictlanix.CFDv33.c_FormaPago._05

                Return "Monedero electrónico"

            Case Mictlanix.CFDv33.c_FormaPago._06

                Return "Dinero electrónico"

            Case Mictlanix.CFDv33.c_FormaPago._08

                Return "Vales de despensa"

            Case Mictlanix.CFDv33.c_FormaPago._12

                Return "Dación en pago"

            Case Mictlanix.CFDv33.c_FormaPago._13

                Return "Pago por subrogación"

            Case Mictlanix.CFDv33.c_FormaPago._14

                Return "Pago por consignación"

            Case Mictlanix.CFDv33.c_FormaPago._15

                Return "Condonación"

            Case Mictlanix.CFDv33.c_FormaPago._17

                Return "Compensación"

            Case Mictlanix.CFDv33.c_FormaPago._23

                Return "Novación"

            Case Mictlanix.CFDv33.c_FormaPago._24

                Return "Confusión"

            Case Mictlanix.CFDv33.c_FormaPago._25

                Return "Remisión de deuda"

            Case Mictlanix.CFDv33.c_FormaPago._26

                Return "Prescripción o caducidad"

            Case Mictlanix.CFDv33.c_FormaPago._27

                Return "A satisfacción del acreedor"

            Case Mictlanix.CFDv33.c_FormaPago._28

                Return "Tarjeta de débito"

            Case Mictlanix.CFDv33.c_FormaPago._29

                Return "Tarjeta de servicios"

            Case Mictlanix.CFDv33.c_FormaPago._30

                Return "Aplicación de anticipos"

            Case Mictlanix.CFDv33.c_FormaPago._31

                Return "Intermediario pagos"

            ' The placeholder code _99 gets its own label rather than being left to the name
            ' fallback.
            Case Mictlanix.CFDv33.c_FormaPago._99

                Return "Por definir"


        End Select


        ' Payment forms with no case above reach this line and come back as the enum member name,
        ' not a readable label.
        Return FormaPago.ToString()


    End Function


    Public Function TranslateRegimenesFiscalesToLegible(ByVal RegimenFiscal As Mictlanix.CFDv33.c_RegimenFiscal) As String

        ' The cases skip codes such as 602, 604, 613, 617 to 619 and 625 to 627, so an enum member
        ' for any of those reaches Case Else.
        Select Case RegimenFiscal

            Case Mictlanix.CFDv33.c_RegimenFiscal._601

                Return "General de Ley Personas Morales"

            Case Mictlanix.CFDv33.c_RegimenFiscal._603

                Return "Personas Morales con Fines no Lucrativos"

            Case Mictlanix.CFDv33.c_RegimenFiscal._605

                Return "Sueldos y Salarios e Ingresos Asimilados a Salarios"

            Case Mictlanix.CFDv33.c_RegimenFiscal._606

                Return "Arrendamiento"

            Case Mictlanix.CFDv33.c_RegimenFiscal._607

                Return "Régimen de Enajenación o Adquisición de Bienes"

            Case Mictlanix.CFDv33.c_RegimenFiscal._608

                Return "Demás ingresos"

            Case Mictlanix.CFDv33.c_RegimenFiscal._609

                Return "Consolidación"

            Case Mictlanix.CFDv33.c_RegimenFiscal._610

                Return "Residentes en el Extranjero sin Establecimiento Permanente en México"

            Case Mictlanix.CFDv33.c_RegimenFiscal._611

                Return "Ingresos por Dividendos (socios y accionistas)"

            Case Mictlanix.CFDv33.c_RegimenFiscal._612

                Return "Personas Físicas con Actividades Empresariales y Profesionales"

            Case Mictlanix.CFDv33.c_RegimenFiscal._614

                Return "Ingresos por intereses"

            Case Mictlanix.CFDv33.c_RegimenFiscal._615

                Return "Régimen de los ingresos por obtención de premios"

            Case Mictlanix.CFDv33.c_RegimenFiscal._616

                Return "Sin obligaciones fiscales"

            Case Mictlanix.CFDv33.c_RegimenFiscal._620

                Return "Sociedades Cooperativas de Producción que optan por diferir sus ingresos"

            Case Mictlanix.CFDv33.c_RegimenFiscal._621

                Return "Incorporación Fiscal"

            Case Mictlanix.CFDv33.c_RegimenFiscal._622

                Return "Actividades Agrícolas, Ganaderas, Silvícolas y Pesqueras"

            Case Mictlanix.CFDv33.c_RegimenFiscal._623

                Return "Opcional para Grupos de Sociedades"

            Case Mictlanix.CFDv33.c_RegimenFiscal._624

                Return "Coordinados"

            Case Mictlanix.CFDv33.c_RegimenFiscal._628

                Return "Hidrocarburos"

            Case Mictlanix.CFDv33.c_RegimenFiscal._629

                Return "De los Regímenes Fiscales Preferentes y de las Empresas Multinacionales"

            Case Mictlanix.CFDv33.c_RegimenFiscal._630

                Return "Enajenación de acciones en bolsa de valores"

            ' Regimes not listed return the enum member name, so a new catalog entry shows up as
            ' its code instead of failing.
            Case Else

                ' ToString gives the member name, and these names carry a leading underscore, so
                ' an unlisted defined member comes back as text like "_602", not "602". A value
                ' that matches no member at all comes back as plain digits: CType(999,
                ' c_RegimenFiscal) gives "999".
                Return RegimenFiscal.ToString()


        End Select


    End Function


    ''' <summary>
    ''' Only PUE and PPD have labels. Any other value returns its enum member name.
    ''' </summary>
    Public Function TranslateMetodoPagoToLegible(ByVal MetodoPago As Mictlanix.CFDv33.c_MetodoPago) As String

        ' The two tests compare distinct enum values, so checking PPD before PUE does not affect
        ' the result, and at most one branch can match.
        If MetodoPago = Mictlanix.CFDv33.c_MetodoPago.PPD Then

            Return "Pago en parcialidades o diferido"

        ElseIf MetodoPago = Mictlanix.CFDv33.c_MetodoPago.PUE Then

            Return "Pago en una sola exhibición"

        Else

            ' For a defined member this is its name. For an integer cast that matches no member,
            ' ToString returns the number as text.
            Return MetodoPago.ToString()

        End If


    End Function


    ''' <summary>
    ''' Moneda is a free-text currency code, not an enum, so matching is done on lowercase text:
    ''' "USD", "usd" and "Usd" give the same label. A Nothing value throws NullReferenceException at
    ''' the first ToLower call.
    ''' </summary>
    Public Function TranslateMonedasToLegible(ByVal Moneda As String) As String

        ' Each branch lowercases the input again, so an unknown code is lowered four times before
        ' it reaches Else. Only exact three-letter matches count: " usd" with a leading space
        ' fails every test and is returned unchanged as " usd".
        If Moneda.ToLower() = "mxn" Then

            Return "Peso Mexicano"

        ElseIf Moneda.ToLower() = "usd" Then

            Return "Dólar Americano"

        ElseIf Moneda.ToLower() = "eur" Then

            Return "Euros"

        ElseIf Moneda.ToLower() = "gbp" Then

            Return "Libra Esterina"

        Else

            ' Unknown codes are returned exactly as given, with their original casing.
            Return Moneda

        End If

    End Function


    ''' <summary>
    ''' Like the other enum translators here, the fallback returns the member name, so an unlisted
    ''' receipt type shows up as its code rather than as a Spanish label.
    ''' </summary>
    Public Function TranslateTipoComprobanteToLegible(ByVal TipoDeComprobante As Mictlanix.CFDv33.c_TipoDeComprobante) As String


        ' Covers I, E, T and P. Any other value returns the enum member name.
        Select Case TipoDeComprobante

            Case Mictlanix.CFDv33.c_TipoDeComprobante.I

                Return "Ingreso"

            Case Mictlanix.CFDv33.c_TipoDeComprobante.E

                Return "Egreso"

            Case Mictlanix.CFDv33.c_TipoDeComprobante.T

                Return "Translado"

            Case Mictlanix.CFDv33.c_TipoDeComprobante.P

                Return "Pago"

            Case Else

                ' A value outside the enum's defined members returns its numeric text. The caller
                ' therefore always gets a string and never an exception.
                Return TipoDeComprobante.ToString()


        End Select

    End Function

End Module
