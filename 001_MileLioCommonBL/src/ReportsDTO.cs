namespace MileLio.Server.BL.Model.ReportsDTO
{
    /// <summary>
    /// A row of the sales-by-article report: units, and with amounts the currency and amount, of a
    /// SKU in a branch.
    /// </summary>
    public class RptVentasPorArticulo
    {
        public long IDSkuEmpresa { get; set; }
        public long IDSucursal { get; set; }
        public long MonedaID { get; set; }
        public decimal Unidades { get; set; }
        public decimal Importe { get; set; }
    }

    /// <summary>
    /// A company SKU chosen for a report.
    /// </summary>
    public class SKUEmpresaSelectionData
    {
        public long ID { get; set; }
    }
}
