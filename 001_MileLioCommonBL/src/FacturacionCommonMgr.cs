/*
 * Builds sales-by-item report rows from the invoice lines of non-suspended invoices, filtered by
 * branch, an optional date range and an optional SKU selection. Filters are added to a single
 * query on Context, which then groups and sums the lines. A SKU list longer than the
 * ContainsQueryMax property is not put into the query; it is applied to the grouped rows in memory
 * instead.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MileLio.Entities;
using System.Data.Objects;
using MileLio.Commons;
using MileLio.Commons.Exceptions;
using System.Data;
using MileLio.Commons.Properties;
using MileLio.Commons.Utils;
using System.Net.Mail;
using MileLio.Server.BL.Model.ReportsDTO;
namespace MileLio.Common.BL
{
    public partial class FacturacionCommonMgr : BLManager
    {
        /// <summary>
        /// Devuelve la lista de articulos vendidos según los parámetros de entrada. Puede ser en base al IMPORTE de la venta
        /// o el total de UNIDADES vendidas según el parámetro "incluirImporte"
        /// </summary>
        internal List<RptVentasPorArticulo> GetVentasPorArticulo(List<SKUEmpresaSelectionData> skusEmpresaSel, List<long> idsSucursales,
            DateTime? fechaDesde, DateTime? fechaHasta, bool incluirImporte)
        {
            List<RptVentasPorArticulo> result;
            List<long> idsSKUsEmpresa;
            IQueryable<FacturaLinea> flSetQuery;

            // The range is checked only when both dates are given; equal dates pass.
            if (fechaHasta.HasValue && fechaDesde.HasValue && fechaHasta < fechaDesde)
                throw new BusinessException(ExceptionsMsgs.RangoFechas_Invalido, ExceptionType.Warning);

            // Without branches there is nothing to report, so no query is run.
            if (idsSucursales == null || !idsSucursales.Any())
                return new List<RptVentasPorArticulo>();

            List<Sucursal> sucursales = Context.EmptySucursalSet.Where(x => idsSucursales.Contains(x.IDSucursal)).ToList();

            // A null or empty selection leaves the SKU filter off, so all SKUs are reported.
            idsSKUsEmpresa = skusEmpresaSel == null ? null : skusEmpresaSel.Select(x => x.ID).ToList();

            // Parsed from the application property on every call. A list over this limit is kept
            // out of the query's Contains.
            bool idsSKUsEmpresaCountLtMax = idsSKUsEmpresa != null && idsSKUsEmpresa.Count <= int.Parse(PropertiesManager.GetStaticApplicationProperty("ContainsQueryMax"));

            flSetQuery = Context.EmptyFacturaLineaSet.Where(fl => fl.Factura.Suspendida == false && idsSucursales.Contains(fl.Factura.IDSucursal));
            if (idsSKUsEmpresa != null && idsSKUsEmpresa.Any() && idsSKUsEmpresaCountLtMax)
                flSetQuery = flSetQuery.Where(fl => idsSKUsEmpresa.Contains(fl.IDSKUEmpresa));
            // Both bounds are inclusive.
            if (fechaDesde.HasValue)
                flSetQuery = flSetQuery.Where(fl => fl.Factura.FechaDocumento >= fechaDesde);
            if (fechaHasta.HasValue)
                flSetQuery = flSetQuery.Where(fl => fl.Factura.FechaDocumento <= fechaHasta);

            // Returns count negative: selling 5 and returning 2 gives Unidades 3. A line of 200 on
            // an invoice with a 10% total discount adds 200 × (1 − 10/100) = 180, or −180 if the
            // invoice is a return.
            if (incluirImporte)
            {
                // Grouping also by currency keeps amounts in different currencies apart. One SKU
                // can therefore give several rows per branch. The amount is net of the invoice's
                // total discount percentage; an invoice without one counts in full.
                result = flSetQuery.GroupBy(fl => new
                {
                    fl.Factura.IDSucursal,
                    fl.Factura.IDMoneda,
                    fl.IDSKUEmpresa
                })
                .Select(vtaSkuSuc => new RptVentasPorArticulo()
                {
                    IDSkuEmpresa = vtaSkuSuc.Key.IDSKUEmpresa,
                    IDSucursal = vtaSkuSuc.Key.IDSucursal,
                    MonedaID = (long)vtaSkuSuc.Key.IDMoneda,
                    Unidades = vtaSkuSuc.Sum(fl => fl.Cantidad * (fl.Factura.TipoDocumento.EsDevolucion ? -1 : 1)),
                    Importe = vtaSkuSuc.Sum(fl => fl.TotalLinea * (fl.Factura.TipoDocumento.EsDevolucion ? -1 : 1) * (1 - (fl.Factura.DescuentoTotalPorcentaje ?? 0) / 100))
                }).ToList();
            }
            else
            {
                // Without amounts there is one row per branch and SKU. MonedaID and Importe keep
                // their default values.
                result = flSetQuery.GroupBy(fl => new
                {
                    fl.Factura.IDSucursal,
                    fl.IDSKUEmpresa
                })
                .Select(vtaSkuSuc => new RptVentasPorArticulo()
                {
                    IDSkuEmpresa = vtaSkuSuc.Key.IDSKUEmpresa,
                    IDSucursal = vtaSkuSuc.Key.IDSucursal,
                    Unidades = vtaSkuSuc.Sum(fl => fl.Cantidad * (fl.Factura.TipoDocumento.EsDevolucion ? -1 : 1)),
                }).ToList();
            }

            if (idsSKUsEmpresa != null && idsSKUsEmpresa.Any() && !idsSKUsEmpresaCountLtMax)
            {
                // The join keeps only rows whose SKU is in the selection. A SKU listed twice
                // yields its rows twice.
                result = result.Join(idsSKUsEmpresa, x => x.IDSkuEmpresa, y => y, (x, y) => x).ToList();
            }

            return result;
        }
    }
}
