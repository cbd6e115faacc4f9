/*
 * Supplies plain implementations of the invoice, line and payment interfaces that the printing
 * plug-in reads, with defaults that give a consumer-final invoice in pesos at rate 1. Linea.De
 * derives a line's price, total and included tax from a quantity and unit price. Factura.Con takes
 * those lines, totals them and adds one cash payment that covers the total. Tests then change
 * single fields to reach the case they check.
 */
using System.Collections.Generic;
using System.Linq;
using MileLio.Commons.Interfaces;

namespace MileLio.Tests
{
    /// <summary>
    /// The invoice the point of sale would hand to the printing plug-in.
    /// </summary>
    public class Factura : IFactura
    {
        /// <summary>
        /// Referencia, SerieYNroInterno, VendedorNumero and VendedorNombreUsuario turn up in the
        /// printed output the tests expect, as "Ref fact: R-1", "Vend: 5 juan" and "FACTURA:
        /// 0001-00000100".
        /// </summary>
        public string Referencia { get; set; } = "R-1";
        public string SerieYNroInterno { get; set; } = "0001-00000100";
        public string TipoDocumentoNombre { get; set; } = "Factura";
        public bool TipoDocumentoEsDevolucion { get; set; }
        public CondicionIVA TipoDocumentoCondicionIVA { get; set; } = CondicionIVA.CONSUMIDOR_FINAL;
        public string NroFacturaAnulacion { get; set; }
        public string VendedorNumero { get; set; } = "5";
        public string VendedorNombreUsuario { get; set; } = "juan";
        public string Mensaje { get; set; }
        public string ClienteString { get; set; }
        public string ClienteNroDocumento { get; set; }
        public string ClienteTipoDocIdentidad { get; set; }
        public string NumRegImpositivo { get; set; }
        public string Direccion { get; set; }
        public string MonedaSimbolo { get; set; } = "$";
        public decimal ValorCotizacion { get; set; } = 1;
        public decimal TotalFinalIVAIncl { get; set; }
        public decimal TotalDescuentos { get; set; }
        public decimal DescuentoTotalPorcentaje { get; set; }
        public double DescuentoTotalPorcentajeSinConsiderarVales { get; set; }
        public decimal Redondeo { get; set; }
        public decimal Recargo { get; set; }
        public double ImpuestoEmpresaTasa { get; set; } = 21;
        /// <summary>
        /// Both lists start empty rather than null. Con replaces the lines and appends to the
        /// payments.
        /// </summary>
        public List<IFacturaLinea> LineasReales { get; set; } = new List<IFacturaLinea>();
        public List<IFacturaMedioPago> IFacturaMediosPagoSinVales { get; set; } = new List<IFacturaMedioPago>();

        /// <summary>
        /// The total is the sum of TotalLinea as it stands when Con is called, so any edit to a
        /// line's total must come before the call. For example, lines of 200 and 50 give
        /// TotalFinalIVAIncl 250 and one "Efectivo" payment of 250.
        /// </summary>
        public static Factura Con(params Linea[] lineas)
        {
            var factura = new Factura { LineasReales = lineas.Cast<IFacturaLinea>().ToList() };
            factura.TotalFinalIVAIncl = lineas.Sum(l => l.TotalLinea);
            factura.IFacturaMediosPagoSinVales.Add(new Pago { TipoMPago = TipoMPago.E, TipoMedioPagoDesc = "Efectivo", Monto = factura.TotalFinalIVAIncl });
            return factura;
        }
    }

    public class Linea : IFacturaLinea
    {
        public double Cantidad { get; set; }
        public string TextoLinea { get; set; }
        public string NombreProducto { get; set; }
        /// <summary>
        /// Every line defaults to this SKU, which shows up in change tickets as "SKU1-Camisa".
        /// </summary>
        public string CodigoSKU { get; set; } = "SKU1";
        public decimal PrecioUnitarioImpuestoInc { get; set; }
        public decimal PrecioLineaImpuestoInc { get; set; }
        public decimal TotalLinea { get; set; }
        /// <summary>
        /// De always overwrites this default with its own impuesto argument.
        /// </summary>
        public decimal Impuesto { get; set; } = 21;
        public decimal TotalImpuesto { get; set; }
        public decimal DescuentoUsuarioYPromoReglas { get; set; }
        public bool IsVale { get; set; }
        public bool IsValeAutoGenerado { get; set; }
        public bool IsValeMedioPago { get; set; }
        public long ID { get; set; }
        public long ValeID { get; set; }

        /// <summary>
        /// Prices include tax, so the tax is taken out of the total rather than added to it. For
        /// example, 2 units at 100 and rate 21 give total 200 and TotalImpuesto 200 × 21 / 121 ≈
        /// 34.71. A negative quantity, as used for returns, makes the total and the tax negative:
        /// -3 at 20 gives -60.
        /// </summary>
        public static Linea De(string texto, double cantidad, decimal precio, decimal impuesto = 21)
        {
            decimal total = precio * (decimal)cantidad;
            return new Linea
            {
                TextoLinea = texto, NombreProducto = texto, Cantidad = cantidad, PrecioUnitarioImpuestoInc = precio,
                PrecioLineaImpuestoInc = total, TotalLinea = total, Impuesto = impuesto, TotalImpuesto = total * impuesto / (100 + impuesto)
            };
        }
    }

    /// <summary>
    /// Defaults to the peso symbol and rate 1. A foreign-currency test sets both, and
    /// ValorCotizacion then scales Monto.
    /// </summary>
    public class Pago : IFacturaMedioPago
    {
        public TipoMPago TipoMPago { get; set; }
        public string TipoMedioPagoDesc { get; set; }
        public string Descripcion { get; set; }
        public string MonedaSimbolo { get; set; } = "$";
        public decimal Monto { get; set; }
        public decimal ValorCotizacion { get; set; } = 1;
    }
}
