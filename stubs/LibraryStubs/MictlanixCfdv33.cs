// Stands in for Mictlanix.CFDv33 (CFDI 3.3 classes): Comprobante and its parts, the catalog enums and
// TimbreFiscalDigital, with the members the program calls and XmlSerializer attributes for CFDI 3.3 XML.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Mictlanix.CFDv33
{
    /// <summary>
    /// Only the attributes and elements declared in this stub are written or read. Other parts of a
    /// CFDI 3.3 document, such as the Descuento or CondicionesDePago attributes, have no property
    /// here, so XmlSerializer skips them when reading.
    /// </summary>
    [XmlRoot("Comprobante", Namespace = Ns)]
    public class Comprobante
    {
        internal const string Ns = "http://www.sat.gob.mx/cfd/3";
        [XmlAttribute] public string Version { get; set; } = "3.3";
        [XmlAttribute] public string Serie { get; set; }
        [XmlAttribute] public string Folio { get; set; }
        [XmlAttribute] public DateTime Fecha { get; set; }
        [XmlAttribute] public string Sello { get; set; }
        [XmlAttribute] public c_FormaPago FormaPago { get; set; }
        [XmlIgnore] public bool FormaPagoSpecified { get; set; }
        [XmlAttribute] public string NoCertificado { get; set; }
        [XmlAttribute] public string Certificado { get; set; }
        [XmlAttribute] public decimal SubTotal { get; set; }
        [XmlAttribute] public string Moneda { get; set; }
        [XmlAttribute] public decimal TipoCambio { get; set; }
        [XmlIgnore] public bool TipoCambioSpecified { get; set; }
        [XmlAttribute] public decimal Total { get; set; }
        [XmlAttribute] public c_TipoDeComprobante TipoDeComprobante { get; set; }
        [XmlAttribute] public c_MetodoPago MetodoPago { get; set; }
        [XmlIgnore] public bool MetodoPagoSpecified { get; set; }
        [XmlAttribute] public string LugarExpedicion { get; set; }
        public ComprobanteEmisor Emisor { get; set; }
        public ComprobanteReceptor Receptor { get; set; }
        [XmlArrayItem("Concepto")] public ComprobanteConcepto[] Conceptos { get; set; }
        public ComprobanteImpuestos Impuestos { get; set; }
        /// <summary>
        /// The only element type declared for this list is TimbreFiscalDigital. XmlSerializer
        /// throws when the list holds an object of any other type, so no other complement can be
        /// written through this stub.
        /// </summary>
        [XmlArray("Complemento")]
        [XmlArrayItem("TimbreFiscalDigital", typeof(TimbreFiscalDigital), Namespace = TimbreFiscalDigital.Ns)]
        public List<object> Complemento { get; set; } = new List<object>();
    }

    public class ComprobanteEmisor
    {
        [XmlAttribute] public string Rfc { get; set; }
        [XmlAttribute] public string Nombre { get; set; }
        [XmlAttribute] public c_RegimenFiscal RegimenFiscal { get; set; }
    }

    public class ComprobanteReceptor
    {
        [XmlAttribute] public string Rfc { get; set; }
        [XmlAttribute] public string Nombre { get; set; }
        [XmlAttribute] public c_UsoCFDI UsoCFDI { get; set; }
    }

    public class ComprobanteConcepto
    {
        [XmlAttribute] public string ClaveProdServ { get; set; }
        [XmlAttribute] public decimal Cantidad { get; set; }
        [XmlAttribute] public string ClaveUnidad { get; set; }
        [XmlAttribute] public string Descripcion { get; set; }
        [XmlAttribute] public decimal ValorUnitario { get; set; }
        [XmlAttribute] public decimal Importe { get; set; }
        public ComprobanteConceptoImpuestos Impuestos { get; set; }
    }

    public class ComprobanteConceptoImpuestos
    {
        [XmlArrayItem("Traslado")] public ComprobanteConceptoImpuestosTraslado[] Traslados { get; set; }
        [XmlArrayItem("Retencion")] public ComprobanteConceptoImpuestosRetencion[] Retenciones { get; set; }
    }

    public class ComprobanteConceptoImpuestosTraslado
    {
        [XmlAttribute] public decimal Base { get; set; }
        [XmlAttribute] public c_Impuesto Impuesto { get; set; }
        [XmlAttribute] public c_TipoFactor TipoFactor { get; set; }
        [XmlAttribute] public decimal TasaOCuota { get; set; }
        [XmlIgnore] public bool TasaOCuotaSpecified { get; set; }
        [XmlAttribute] public decimal Importe { get; set; }
        [XmlIgnore] public bool ImporteSpecified { get; set; }
    }

    public class ComprobanteConceptoImpuestosRetencion
    {
        [XmlAttribute] public decimal Base { get; set; }
        [XmlAttribute] public c_Impuesto Impuesto { get; set; }
        [XmlAttribute] public c_TipoFactor TipoFactor { get; set; }
        [XmlAttribute] public decimal TasaOCuota { get; set; }
        [XmlAttribute] public decimal Importe { get; set; }
    }

    public class ComprobanteImpuestos
    {
        [XmlArrayItem("Retencion")] public ComprobanteImpuestosRetencion[] Retenciones { get; set; }
        [XmlArrayItem("Traslado")] public ComprobanteImpuestosTraslado[] Traslados { get; set; }
        [XmlAttribute] public decimal TotalImpuestosRetenidos { get; set; }
        [XmlIgnore] public bool TotalImpuestosRetenidosSpecified { get; set; }
        [XmlAttribute] public decimal TotalImpuestosTrasladados { get; set; }
        [XmlIgnore] public bool TotalImpuestosTrasladadosSpecified { get; set; }
    }

    public class ComprobanteImpuestosRetencion
    {
        [XmlAttribute] public c_Impuesto Impuesto { get; set; }
        [XmlAttribute] public decimal Importe { get; set; }
    }

    public class ComprobanteImpuestosTraslado
    {
        [XmlAttribute] public c_Impuesto Impuesto { get; set; }
        [XmlAttribute] public c_TipoFactor TipoFactor { get; set; }
        [XmlAttribute] public decimal TasaOCuota { get; set; }
        [XmlAttribute] public decimal Importe { get; set; }
    }

    [XmlRoot("TimbreFiscalDigital", Namespace = Ns)]
    public class TimbreFiscalDigital
    {
        internal const string Ns = "http://www.sat.gob.mx/TimbreFiscalDigital";
        [XmlAttribute] public string Version { get; set; } = "1.1";
        [XmlAttribute] public string UUID { get; set; }
        [XmlAttribute] public DateTime FechaTimbrado { get; set; }
        [XmlAttribute] public string RfcProvCertif { get; set; }
        [XmlAttribute] public string Leyenda { get; set; }
        [XmlAttribute] public string SelloCFD { get; set; }
        [XmlAttribute] public string NoCertificadoSAT { get; set; }
        [XmlAttribute] public string SelloSAT { get; set; }

        // The stamp's original string as the SAT defines it for TFD 1.1: its fields in order, '|' separated.
        [XmlIgnore]
        public string CadenaOriginal =>
            "||" + string.Join("|", new[] { Version, UUID, FechaTimbrado.ToString("yyyy-MM-ddTHH:mm:ss"), RfcProvCertif, Leyenda, SelloCFD, NoCertificadoSAT }
                .Where(v => !string.IsNullOrEmpty(v))) + "||";
    }

    public enum c_FormaPago
    {
        [XmlEnum("01")] _01, [XmlEnum("02")] _02, [XmlEnum("03")] _03, [XmlEnum("04")] _04, [XmlEnum("05")] _05,
        [XmlEnum("06")] _06, [XmlEnum("08")] _08, [XmlEnum("12")] _12, [XmlEnum("13")] _13, [XmlEnum("14")] _14,
        [XmlEnum("15")] _15, [XmlEnum("17")] _17, [XmlEnum("23")] _23, [XmlEnum("24")] _24, [XmlEnum("25")] _25,
        [XmlEnum("26")] _26, [XmlEnum("27")] _27, [XmlEnum("28")] _28, [XmlEnum("29")] _29, [XmlEnum("30")] _30,
        [XmlEnum("31")] _31, [XmlEnum("99")] _99
    }

    public enum c_RegimenFiscal
    {
        [XmlEnum("601")] _601, [XmlEnum("603")] _603, [XmlEnum("605")] _605, [XmlEnum("606")] _606, [XmlEnum("607")] _607,
        [XmlEnum("608")] _608, [XmlEnum("609")] _609, [XmlEnum("610")] _610, [XmlEnum("611")] _611, [XmlEnum("612")] _612,
        [XmlEnum("614")] _614, [XmlEnum("615")] _615, [XmlEnum("616")] _616, [XmlEnum("620")] _620, [XmlEnum("621")] _621,
        [XmlEnum("622")] _622, [XmlEnum("623")] _623, [XmlEnum("624")] _624, [XmlEnum("625")] _625, [XmlEnum("626")] _626,
        [XmlEnum("628")] _628, [XmlEnum("629")] _629, [XmlEnum("630")] _630
    }

    public enum c_UsoCFDI { G01, G02, G03, I01, I02, I03, I04, I05, I06, I07, I08, D01, D02, D03, D04, D05, D06, D07, D08, D09, D10, P01 }

    public enum c_MetodoPago { PUE, PPD }

    public enum c_TipoDeComprobante { I, E, T, N, P }

    public enum c_Impuesto { [XmlEnum("001")] Item001, [XmlEnum("002")] Item002, [XmlEnum("003")] Item003 }

    public enum c_TipoFactor { Tasa, Cuota, Exento }
}
