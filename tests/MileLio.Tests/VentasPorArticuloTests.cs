/*
 * Seeds a fresh in-memory store per test with two document types (type 2 is a return), three
 * branches and five invoices. The tests then query FacturacionCommonMgr.GetVentasPorArticulo
 * through a SKU list, a branch list, an optional date range and a flag that splits rows by
 * currency with amounts. Rows are flattened to sorted strings, so comparisons ignore the order in
 * which the report returns them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MileLio.Common.BL;
using MileLio.Commons.Exceptions;
using MileLio.Entities;
using MileLio.Server.BL.Model.ReportsDTO;
using Xunit;

namespace MileLio.Tests
{
    /// <summary>
    /// The sales-by-article report on Effort. Branch 1 sells SKU 100 in pesos (1) and dollars (2)
    /// (no discount set) and SKU 200, takes back one SKU 100 and has a suspended invoice; branch 2
    /// sells SKU 100 with a 10 % total discount. ContainsQueryMax is 2 (App.config).
    /// </summary>
    public class VentasPorArticuloTests
    {
        private static readonly List<long> DosSucursales = new List<long> { 1, 2 };

        private static FacturacionCommonMgr Manager()
        {
            var contexto = new MileLioEntities(ModeloEnMemoria.Abrir());
            // Document type 2 has EsDevolucion set, so its lines count against the sales.
            var tipos = contexto.CreateObjectSet<TipoDocumento>("TipoDocumentoSet");
            tipos.AddObject(new TipoDocumento { IDTipoDocumento = 1, EsDevolucion = false });
            tipos.AddObject(new TipoDocumento { IDTipoDocumento = 2, EsDevolucion = true });
            // Branch 3 has no invoices; the tests query only branches 1 and 2.
            foreach (var id in new long[] { 1, 2, 3 })
                contexto.EmptySucursalSet.AddObject(new Sucursal { IDSucursal = id });
            // Arguments are id, branch, currency, document type, day of March, suspended flag and
            // total discount %, then lines of (SKU, quantity, line total).
            AgregarFactura(contexto, 1, 1, 1, 1, 1, false, 0m, Tuple.Create(100L, 2m, 20m), Tuple.Create(200L, 1m, 50m));
            AgregarFactura(contexto, 2, 1, 2, 1, 2, false, null, Tuple.Create(100L, 1m, 3m));
            AgregarFactura(contexto, 3, 2, 1, 1, 3, false, 10m, Tuple.Create(100L, 5m, 100m));
            // Invoice 4 is a return on day 4 taking back one SKU 100 worth 10.
            AgregarFactura(contexto, 4, 1, 1, 2, 4, false, 0m, Tuple.Create(100L, 1m, 10m));
            // Invoice 5 is suspended, so its 7 units never appear in any result.
            AgregarFactura(contexto, 5, 1, 1, 1, 2, true, 0m, Tuple.Create(100L, 7m, 70m));
            contexto.SaveChanges();
            return new FacturacionCommonMgr { Context = contexto };
        }

        private static void AgregarFactura(MileLioEntities contexto, long id, long sucursal, long moneda, long tipo, int dia, bool suspendida, decimal? descuento, params Tuple<long, decimal, decimal>[] lineas)
        {
            contexto.CreateObjectSet<Entities.Factura>("FacturaSet").AddObject(new Entities.Factura { IDFactura = id, IDSucursal = sucursal, IDMoneda = moneda, IDTipoDocumento = tipo, FechaDocumento = new DateTime(2026, 3, dia), Suspendida = suspendida, DescuentoTotalPorcentaje = descuento });
            // The line key id*10+SKU (e.g. invoice 1, SKU 200 gives 210) is unique for these five
            // invoices.
            foreach (var l in lineas)
                contexto.EmptyFacturaLineaSet.AddObject(new FacturaLinea { IDFacturaLinea = id * 10 + l.Item1, IDFactura = id, IDSKUEmpresa = l.Item1, Cantidad = l.Item2, TotalLinea = l.Item3 });
        }

        private static List<string> Filas(IEnumerable<RptVentasPorArticulo> filas)
        {
            // "0.##" drops trailing zeros, so 90.00 prints as 90.
            return filas.Select(f => string.Format("{0}/{1}/{2}: {3:0.##} {4:0.##}", f.IDSucursal, f.MonedaID, f.IDSkuEmpresa, f.Unidades, f.Importe)).OrderBy(f => f).ToList();
        }

        private static List<SKUEmpresaSelectionData> Skus(params long[] ids)
        {
            return ids.Select(id => new SKUEmpresaSelectionData { ID = id }).ToList();
        }

        [Fact]
        public void GetVentasPorArticulo_UnitsAndAmountsPerBranchCurrencyAndSku()
        {
            var manager = Manager();
            // Without the currency flag, currency and amount print as 0. Branch 1 SKU 100 is 2+1-1
            // returned = 2 units. With the flag it splits into currency 1 (2-1 units, 20-10 = 10)
            // and currency 2 (1 unit, 3). Branch 2 is 100 less 10 % = 90.
            Assert.Equal(new[] { "1/0/100: 2 0", "1/0/200: 1 0", "2/0/100: 5 0" }, Filas(manager.GetVentasPorArticulo(null, DosSucursales, null, null, false)));
            Assert.Equal(new[] { "1/1/100: 1 10", "1/1/200: 1 50", "1/2/100: 1 3", "2/1/100: 5 90" }, Filas(manager.GetVentasPorArticulo(null, DosSucursales, null, null, true)));
        }

        [Fact]
        public void GetVentasPorArticulo_DatesAreInclusive()
        {
            // Days 2 and 3 both count, keeping invoice 2 (branch 1) and invoice 3 (branch 2);
            // invoice 5 on day 2 is suspended.
            var filas = Manager().GetVentasPorArticulo(null, DosSucursales, new DateTime(2026, 3, 2), new DateTime(2026, 3, 3), false);
            Assert.Equal(new[] { "1/0/100: 1 0", "2/0/100: 5 0" }, Filas(filas));
        }

        [Fact]
        public void GetVentasPorArticulo_RangeAndBranchChecks()
        {
            // This manager has no Context, so both checks here return before any query runs.
            var manager = new FacturacionCommonMgr();
            // A start date after the end date throws a BusinessException at Warning level.
            var ex = Assert.Throws<BusinessException>(() => manager.GetVentasPorArticulo(null, null, new DateTime(2026, 3, 5), new DateTime(2026, 3, 4), false));
            Assert.Equal(ExceptionType.Warning, ex.ExceptionType);
            Assert.Empty(manager.GetVentasPorArticulo(null, null, null, null, true));
            // An empty branch list gives no rows, even with a SKU and a date set.
            Assert.Empty(Manager().GetVentasPorArticulo(Skus(100), new List<long>(), new DateTime(2026, 3, 4), new DateTime(2026, 3, 4), false));
        }

        [Fact]
        public void GetVentasPorArticulo_SkuListFiltersInTheQueryOrInMemory()
        {
            var manager = Manager();
            // Two SKUs are within ContainsQueryMax, while three exceed it; both paths must give
            // the same single row, since SKUs 300 and 400 were never sold.
            var enConsulta = manager.GetVentasPorArticulo(Skus(200, 300), DosSucursales, null, null, true);
            var enMemoria = manager.GetVentasPorArticulo(Skus(200, 300, 400), DosSucursales, null, null, true);
            Assert.Equal(new[] { "1/1/200: 1 50" }, Filas(enConsulta));
            Assert.Equal(Filas(enConsulta), Filas(enMemoria));
            // An empty SKU list does not filter, giving all four rows of the per-currency report.
            Assert.Equal(4, manager.GetVentasPorArticulo(Skus(), DosSucursales, null, null, true).Count);
        }
    }
}
