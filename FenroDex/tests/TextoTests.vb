Imports System.Globalization

Public Class TextoTests

    <Fact>
    Sub ExtraerRFCDevuelveElRFCHallado()
        Assert.Equal("EKU9003173C9", TextoUtils.ExtraerRFC("Pago factura EKU9003173C9 marzo"))
        ' Hyphens inside the RFC are kept and the period after it is dropped.
        Assert.Equal("ABC-800101-XY1", TextoUtils.ExtraerRFC("Proveedor ABC-800101-XY1."))
        ' Month 13 and lowercase letters are no RFC.
        Assert.Equal("", TextoUtils.ExtraerRFC("ABC801301XY1"))
        Assert.Equal("", TextoUtils.ExtraerRFC("eku9003173c9"))
    End Sub

    <Fact>
    Sub TryConvertDaElPrimerTipoQueLee()
        Dim mx As New CultureInfo("es-MX")
        ' Empty input comes back as String.Empty, not Nothing.
        Assert.Equal(String.Empty, TypeConverter.TryConvert("", mx))
        ' With es-MX the comma is read as a thousands separator, giving 1234.5.
        Assert.Equal(1234.5, TypeConverter.TryConvert("1,234.5", mx))
        ' Whole numbers also come back as Double, not an integer type.
        Assert.IsType(Of Double)(TypeConverter.TryConvert("42", mx))
        Assert.Equal(True, TypeConverter.TryConvert("true", mx))
        ' Dates come back as the same string, with or without leading zeros.
        Assert.Equal("05/03/2024", TypeConverter.TryConvert("05/03/2024", mx))
        Assert.Equal("5/3/2024", TypeConverter.TryConvert("5/3/2024", mx))
        Assert.Equal("hola", TypeConverter.TryConvert("hola", mx))
    End Sub

    <Fact>
    Sub GetNumbersDejaSoloDigitos()
        Assert.Equal("123", Utils.GetNumbers("ab-12 3"))
        ' Input with no digits gives an empty string, not Nothing.
        Assert.Equal("", Utils.GetNumbers("sin numeros"))
    End Sub

End Class
