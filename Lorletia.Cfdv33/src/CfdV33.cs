/*
 * Wraps a Comprobante and mostly exposes its fields as read-only properties that read straight
 * through to it. It also adds a separately held Complemento, a settable MonedaDescripcion and a
 * lazily copied list of line items. Both constructors run Init, which clears the list cache and
 * creates an empty Complemento. After the parameterless constructor, nearly every property throws
 * NullReferenceException until Comprobante is assigned.
 */
using System;
using System.Collections.Generic;

namespace Lorletia.Cfdv33
{
    public class CfdV33
    {
        /// <summary>
        /// Wrapped document. It is null after the parameterless constructor, and stays null if null
        /// is passed in.
        /// </summary>
        private Comprobante _comprobante;
        /// <summary>
        /// Cache behind Conceptos. Null means the items have not been copied from the current
        /// Comprobante yet.
        /// </summary>
        private List<ComprobanteConcepto> _lstConceptos;
        /// <summary>
        /// Held only by this wrapper. Assigning a new Comprobante does not reset it, so it can
        /// outlive the document it was built for.
        /// </summary>
        private Complementos.Complemento _complemento;

        #region Interfaz pública. Creador/constructor

        public CfdV33()
        {
            Init();
        }

        public CfdV33(Comprobante comprobante)
        {
            // Init runs before the assignment, so the cache starts null and is filled from this
            // Comprobante on the first read of Conceptos.
            Init();

            _comprobante = comprobante;
        }

        private void Init()
        {
            _lstConceptos = null;

            _complemento = new Complementos.Complemento();
        }

        #endregion

        #region Propiedades/Interfaz pública

        public Comprobante Comprobante
        {
            get { return _comprobante; }
            // A new Comprobante drops the line items copied from the old one.
            set { _comprobante = value; _lstConceptos = null; }
        }

        public ComprobanteAddenda Addenda
        {
            get { return _comprobante.Addenda; }
        }

        public string Certificado
        {
            get { return _comprobante.Certificado; }
        }

        public ComprobanteCfdiRelacionados CfdiRelacionados
        {
            get { return _comprobante.CfdiRelacionados; }
        }

        public Complementos.Complemento Complemento
        {
            get { return _complemento; }
            set { _complemento = value; }
        }

        public List<ComprobanteConcepto> Conceptos
        {
            // The first read copies Comprobante.Conceptos into a list and keeps it until a new
            // Comprobante is assigned. Edits to this list do not reach the Comprobante. A null
            // Conceptos array makes the copy throw.
            get { if (_lstConceptos == null)
                    _lstConceptos = new List<ComprobanteConcepto>(_comprobante.Conceptos);
                
                return _lstConceptos; }
        }

        public string CondicionesDePago
        {
            get { return _comprobante.CondicionesDePago; }
        }

        public string Confirmacion
        {
            get { return _comprobante.Confirmacion; }
        }

        public decimal Descuento
        {
            get { return _comprobante.Descuento; }
        }

        /// <summary>
        /// Reads DescuentoSpecified despite the spelling of this property's name.
        /// </summary>
        public bool DescuenctoSpecified
        {
            get { return _comprobante.DescuentoSpecified; }
        }

        public ComprobanteEmisor Emisor
        {
            get { return _comprobante.Emisor; }
        }

        public DateTime Fecha
        {
            get { return _comprobante.Fecha; }
        }

        public string Folio
        {
            get { return _comprobante.Folio; }
        }

        public string FormaPago
        {
            get { return _comprobante.FormaPago; }
        }

        public bool FormaPagoSpecified
        {
            get { return _comprobante.FormaPagoSpecified; }
        }

        public ComprobanteImpuestos Impuestos
        {
            get { return _comprobante.Impuestos; }
        }

        public string LugarExpedicion
        {
            get { return _comprobante.LugarExpedicion; }
        }

        public string MetodoPago
        {
            get { return _comprobante.MetodoPago; }
        }

        public bool MetodoPagoSpecified
        {
            get { return _comprobante.MetodoPagoSpecified; }
        }

        public string Moneda
        {
            get { return _comprobante.Moneda; }
        }

        /// <summary>
        /// Returns the same text as Moneda. When Moneda is null, though, Moneda yields null while
        /// this ToString call throws.
        /// </summary>
        public string MonedaClave
        {
            get { return _comprobante.Moneda.ToString(); }
        }

        /// <summary>
        /// Kept only in the wrapper. Constructors never set it, and replacing Comprobante does not
        /// clear it.
        /// </summary>
        public string MonedaDescripcion { get; set; }

        public string NoCertificado
        {
            get { return _comprobante.NoCertificado; }
        }

        public ComprobanteReceptor Receptor
        {
            get { return _comprobante.Receptor; }
        }

        public string Sello
        {
            get { return _comprobante.Sello; }
        }

        public string Serie
        {
            get { return _comprobante.Serie; }
        }

        /// <summary>
        /// Returns the stored value. It is not recomputed from Conceptos, so edits to that list
        /// leave it unchanged.
        /// </summary>
        public decimal SubTotal
        {
            get { return _comprobante.SubTotal; }
        }

        public decimal TipoCambio
        {
            get { return _comprobante.TipoCambio; }
        }

        public bool TipoCambioSpecified
        {
            get { return _comprobante.TipoCambioSpecified; }
        }

        public string TipoDeComprobante
        {
            get { return _comprobante.TipoDeComprobante; }
        }

        /// <summary>
        /// Same as SubTotal: the stored figure is returned as is, whatever the copied line items
        /// now hold.
        /// </summary>
        public decimal Total
        {
            get { return _comprobante.Total; }
        }

        /// <summary>
        /// Like the other read-through properties, this throws when no Comprobante has been
        /// assigned.
        /// </summary>
        public string Version
        {
            get { return _comprobante.Version; }
        }

        #endregion
    }
}
