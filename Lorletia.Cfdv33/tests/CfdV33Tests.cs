/*
 * xUnit tests of the CfdV33 wrapper. They check that it reads values straight from the Comprobante
 * it holds, keeps its first copy of Conceptos until a different Comprobante is assigned, and
 * throws NullReferenceException where the needed data is missing.
 */
using System;
using Lorletia.Cfdv33;
using Xunit;

public class CfdV33Tests
{
    [Fact]
    public void ReadsThroughToItsComprobante()
    {
        var emisor = new ComprobanteEmisor();
        var c = new Comprobante { Emisor = emisor, Total = 116.5m, Moneda = "MXN", Folio = "F1", Fecha = new DateTime(2021, 3, 4) };
        var view = new CfdV33(c);
        Assert.Same(emisor, view.Emisor);
        Assert.Equal(116.5m, view.Total);
        Assert.Equal("MXN", view.MonedaClave);
        Assert.Equal("F1", view.Folio);
        Assert.Equal(new DateTime(2021, 3, 4), view.Fecha);
        Assert.Null(view.MonedaDescripcion);
        Assert.NotNull(view.Complemento);
    }

    [Fact]
    public void ConceptosIsCopiedOnFirstReadAndKeptUntilAnotherComprobante()
    {
        var first = new ComprobanteConcepto();
        var c = new Comprobante { Conceptos = new[] { first } };
        var view = new CfdV33(c);
        var list = view.Conceptos;
        // Replacing the array after the first read must not change the list the view already
        // returned.
        c.Conceptos = new[] { new ComprobanteConcepto(), new ComprobanteConcepto() };
        Assert.Same(list, view.Conceptos);
        Assert.Single(view.Conceptos);
        Assert.Same(first, view.Conceptos[0]);

        var other = new ComprobanteConcepto();
        // Assigning a different Comprobante drops the kept list, so the next read takes the new
        // one's Conceptos.
        view.Comprobante = new Comprobante { Conceptos = new[] { other } };
        Assert.Same(other, Assert.Single(view.Conceptos));
    }

    [Fact]
    public void WithoutComprobanteReadThroughThrows()
    {
        var view = new CfdV33();
        Assert.Throws<NullReferenceException>(() => view.Total);
        Assert.Throws<NullReferenceException>(() => view.Conceptos);
        // MonedaClave also throws for a Comprobante whose Moneda was never set.
        Assert.Throws<NullReferenceException>(() => new CfdV33(new Comprobante()).MonedaClave);
    }
}
