/*
 * Read-only contracts through which a printing plug-in sees an invoice. IFactura gives the header,
 * customer data and totals, and hands out its lines as IFacturaLinea and its payments as
 * IFacturaMedioPago. Every member is get-only, so a plug-in cannot set these values through the
 * interfaces. Most amounts are decimal, but a few quantities and rates are double.
 */
using System.Collections.Generic;

namespace MileLio.Commons.Interfaces
{
    /// <summary>
    /// The invoice the point of sale hands to a printing plug-in.
    /// </summary>
    public interface IFactura
    {
        string Referencia { get; }
        string SerieYNroInterno { get; }
        string TipoDocumentoNombre { get; }
        bool TipoDocumentoEsDevolucion { get; }
        CondicionIVA TipoDocumentoCondicionIVA { get; }
        string NroFacturaAnulacion { get; }
        string VendedorNumero { get; }
        string VendedorNombreUsuario { get; }
        string Mensaje { get; }
        string ClienteString { get; }
        string ClienteNroDocumento { get; }
        string ClienteTipoDocIdentidad { get; }
        string NumRegImpositivo { get; }
        string Direccion { get; }
        string MonedaSimbolo { get; }
        decimal ValorCotizacion { get; }
        decimal TotalFinalIVAIncl { get; }
        decimal TotalDescuentos { get; }
        decimal DescuentoTotalPorcentaje { get; }
        /// <summary>
        /// A double, unlike DescuentoTotalPorcentaje. Extensions.ToEnUsString can format it for a
        /// printer with a dot as the decimal separator.
        /// </summary>
        double DescuentoTotalPorcentajeSinConsiderarVales { get; }
        decimal Redondeo { get; }
        decimal Recargo { get; }
        /// <summary>
        /// Also a double, so it formats through ToEnUsString like the discount percentage.
        /// </summary>
        double ImpuestoEmpresaTasa { get; }
        List<IFacturaLinea> LineasReales { get; }
        List<IFacturaMedioPago> IFacturaMediosPagoSinVales { get; }
    }

    /// <summary>
    /// One line of an invoice; a negative quantity is a return.
    /// </summary>
    public interface IFacturaLinea
    {
        double Cantidad { get; }
        string TextoLinea { get; }
        string NombreProducto { get; }
        string CodigoSKU { get; }
        decimal PrecioUnitarioImpuestoInc { get; }
        decimal PrecioLineaImpuestoInc { get; }
        decimal TotalLinea { get; }
        decimal Impuesto { get; }
        decimal TotalImpuesto { get; }
        decimal DescuentoUsuarioYPromoReglas { get; }
        bool IsVale { get; }
        bool IsValeAutoGenerado { get; }
        bool IsValeMedioPago { get; }
    }

    /// <summary>
    /// One payment of an invoice, in its own currency.
    /// </summary>
    public interface IFacturaMedioPago
    {
        TipoMPago TipoMPago { get; }
        string TipoMedioPagoDesc { get; }
        string Descripcion { get; }
        string MonedaSimbolo { get; }
        decimal Monto { get; }
        /// <summary>
        /// Each payment carries its own exchange rate next to its currency symbol, separate from
        /// the invoice-level ValorCotizacion.
        /// </summary>
        decimal ValorCotizacion { get; }
    }
}
