/*
 * Plain data holder for a CFDI 3.3 voucher. Every member of Comprobante is an independent
 * auto-property with no checks, so until they are set, references stay null, decimals stay 0 and
 * Fecha stays DateTime.MinValue. The part types below have no members, so callers can only tell
 * two instances apart by reference identity.
 */
using System;

namespace Lorletia.Cfdv33
{
    /// <summary>
    /// A CFDI 3.3 Comprobante with the parts that CfdV33 reads.
    /// </summary>
    public class Comprobante
    {
        public ComprobanteAddenda Addenda { get; set; }
        public string Certificado { get; set; }
        public ComprobanteCfdiRelacionados CfdiRelacionados { get; set; }
        /// <summary>
        /// Null until set. The array itself is stored, so later changes to its elements show
        /// through this property.
        /// </summary>
        public ComprobanteConcepto[] Conceptos { get; set; }
        public string CondicionesDePago { get; set; }
        public string Confirmacion { get; set; }
        public decimal Descuento { get; set; }
        /// <summary>
        /// Each ...Specified flag is a separate property that nothing here ties to its value. For
        /// example, setting Descuento to 5 leaves DescuentoSpecified false until it is set as well.
        /// </summary>
        public bool DescuentoSpecified { get; set; }
        public ComprobanteEmisor Emisor { get; set; }
        public DateTime Fecha { get; set; }
        public string Folio { get; set; }
        public string FormaPago { get; set; }
        public bool FormaPagoSpecified { get; set; }
        public ComprobanteImpuestos Impuestos { get; set; }
        public string LugarExpedicion { get; set; }
        public string MetodoPago { get; set; }
        public bool MetodoPagoSpecified { get; set; }
        public string Moneda { get; set; }
        public string NoCertificado { get; set; }
        public ComprobanteReceptor Receptor { get; set; }
        public string Sello { get; set; }
        public string Serie { get; set; }
        public decimal SubTotal { get; set; }
        public decimal TipoCambio { get; set; }
        public bool TipoCambioSpecified { get; set; }
        public string TipoDeComprobante { get; set; }
        public decimal Total { get; set; }
        public string Version { get; set; }
    }

    public class ComprobanteAddenda { }

    public class ComprobanteCfdiRelacionados { }

    public class ComprobanteConcepto { }

    public class ComprobanteEmisor { }

    public class ComprobanteImpuestos { }

    public class ComprobanteReceptor { }
}

namespace Lorletia.Cfdv33.Complementos
{
    public class Complemento { }
}
