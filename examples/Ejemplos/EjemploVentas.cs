/*
 * Fills an in-memory store with two document types, two branches, five invoices and six lines, and
 * saves them in one call. It then runs FacturacionCommonMgr.GetVentasPorArticulo twice on that
 * same context for branches 1 and 2. The first call passes a date range covering every invoice and
 * false. The second passes no dates and true, and its rows are printed with currency and amount as
 * well.
 */
using System;
using System.Collections.Generic;
using MileLio.Common.BL;
using MileLio.Entities;

namespace Ejemplos
{
    /// <summary>
    /// Part 001: the sales-by-article report for two branches, on a few invoices in Effort.
    /// </summary>
    internal static class EjemploVentas
    {
        public static void Run()
        {
            var contexto = new MileLioEntities(ModeloEnMemoria.Abrir());
            var tipos = contexto.CreateObjectSet<TipoDocumento>("TipoDocumentoSet");
            tipos.AddObject(new TipoDocumento { IDTipoDocumento = 1 });
            // Type 2 is the only return type, and invoice 4 is the only invoice that uses it.
            tipos.AddObject(new TipoDocumento { IDTipoDocumento = 2, EsDevolucion = true });
            contexto.EmptySucursalSet.AddObject(new Sucursal { IDSucursal = 1 });
            contexto.EmptySucursalSet.AddObject(new Sucursal { IDSucursal = 2 });
            var facturas = contexto.CreateObjectSet<Factura>("FacturaSet");
            facturas.AddObject(new Factura { IDFactura = 1, IDSucursal = 1, IDMoneda = 1, IDTipoDocumento = 1, FechaDocumento = new DateTime(2026, 12, 1), DescuentoTotalPorcentaje = 0 });
            // Invoice 2 is the only one in currency 2, so in the second report branch 1, SKU 100
            // can come out as two rows, one per currency.
            facturas.AddObject(new Factura { IDFactura = 2, IDSucursal = 1, IDMoneda = 2, IDTipoDocumento = 1, FechaDocumento = new DateTime(2026, 12, 2), DescuentoTotalPorcentaje = 0 });
            facturas.AddObject(new Factura { IDFactura = 3, IDSucursal = 2, IDMoneda = 1, IDTipoDocumento = 1, FechaDocumento = new DateTime(2026, 12, 3), DescuentoTotalPorcentaje = 10 });
            facturas.AddObject(new Factura { IDFactura = 4, IDSucursal = 1, IDMoneda = 1, IDTipoDocumento = 2, FechaDocumento = new DateTime(2026, 12, 4), DescuentoTotalPorcentaje = 0 });
            // Invoice 5 is suspended and holds the only SKU 200 line on branch 2, with 9 units; a
            // report row for branch 2, SKU 200 would mean suspended invoices are counted.
            facturas.AddObject(new Factura { IDFactura = 5, IDSucursal = 2, IDMoneda = 1, IDTipoDocumento = 1, FechaDocumento = new DateTime(2026, 12, 4), DescuentoTotalPorcentaje = 0, Suspendida = true });
            var lineas = contexto.EmptyFacturaLineaSet;
            lineas.AddObject(new FacturaLinea { IDFacturaLinea = 1, IDFactura = 1, IDSKUEmpresa = 100, Cantidad = 3, TotalLinea = 300 });
            lineas.AddObject(new FacturaLinea { IDFacturaLinea = 2, IDFactura = 1, IDSKUEmpresa = 200, Cantidad = 1, TotalLinea = 45 });
            lineas.AddObject(new FacturaLinea { IDFacturaLinea = 3, IDFactura = 2, IDSKUEmpresa = 100, Cantidad = 1, TotalLinea = 12 });
            lineas.AddObject(new FacturaLinea { IDFacturaLinea = 4, IDFactura = 3, IDSKUEmpresa = 100, Cantidad = 2, TotalLinea = 200 });
            // Branch 1 has SKU 100 on invoices 1, 2 and 4 with 3, 1 and 1 units, the last on the
            // return type. Subtracting the return gives 3 units; adding it gives 5.
            lineas.AddObject(new FacturaLinea { IDFacturaLinea = 5, IDFactura = 4, IDSKUEmpresa = 100, Cantidad = 1, TotalLinea = 100 });
            lineas.AddObject(new FacturaLinea { IDFacturaLinea = 6, IDFactura = 5, IDSKUEmpresa = 200, Cantidad = 9, TotalLinea = 405 });
            contexto.SaveChanges();

            var manager = new FacturacionCommonMgr { Context = contexto };
            var sucursales = new List<long> { 1, 2 };
            Console.WriteLine("Unidades por sucursal y SKU (devoluciones restan, suspendidas fuera):");
            foreach (var fila in manager.GetVentasPorArticulo(null, sucursales, new DateTime(2026, 12, 1), new DateTime(2026, 12, 31), false))
                Console.WriteLine("  sucursal {0}, SKU {1}: {2:0.##} u.", fila.IDSucursal, fila.IDSkuEmpresa, fila.Unidades);
            Console.WriteLine("Unidades e importe por sucursal, moneda y SKU:");
            foreach (var fila in manager.GetVentasPorArticulo(null, sucursales, null, null, true))
                Console.WriteLine("  sucursal {0}, moneda {1}, SKU {2}: {3:0.##} u., importe {4:0.00}", fila.IDSucursal, fila.MonedaID, fila.IDSkuEmpresa, fila.Unidades, fila.Importe);
        }
    }
}
