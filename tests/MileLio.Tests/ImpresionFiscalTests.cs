/*
 * Drives the fiscal printing plug-in through its public methods and checks the command strings
 * that the printer object in DriverFiscal.Impresora records in its Journal. xUnit builds a new
 * instance of this class for every test, so the constructor gives each test a fresh printer with
 * an empty journal and new counters. It also switches to the invariant culture so amounts such as
 * 0.25 are written with a dot, and Dispose puts the caller's culture back. Tests set printer
 * counters, status words or version before a call and then compare either the whole journal or the
 * entries picked out by Comandos. Because DriverFiscal's printer is static, the tests depend on
 * xUnit running the tests of one class one after another.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Dalralor;
using FiscalNET;
using MileLio.Commons.Exceptions;
using MileLio.Commons.Interfaces;
using Xunit;
using Plugin = MileLio.ImpresionFiscal.ImpresionFiscal;

namespace MileLio.Tests
{
    /// <summary>
    /// The printing plug-in as the point of sale calls it, on the printer's stand-in.
    /// </summary>
    public class ImpresionFiscalTests : IDisposable
    {
        private readonly Plugin plugin = new Plugin();
        /// <summary>
        /// Field initializers run before the constructor body, so this captures the culture in
        /// force before the switch to invariant.
        /// </summary>
        private readonly CultureInfo cultura = CultureInfo.CurrentCulture;

        public ImpresionFiscalTests()
        {
            DriverFiscal.LicenciaDePrueba = true;
            DriverFiscal.Impresora = new ImpresoraFiscal();
            CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
        }

        public void Dispose()
        {
            CultureInfo.CurrentCulture = cultura;
        }

        private static List<string> Journal { get { return DriverFiscal.Impresora.Journal; } }

        private static List<string> Comandos(string nombre)
        {
            return Journal.Where(c => c.StartsWith(nombre + "|") || c == nombre).ToList();
        }

        /// <summary>
        /// Passes fixed values for every argument except the model. Tests pass "615" to reach the
        /// unsupported-model refusal, and the results they expect carry series "0007".
        /// </summary>
        private RetornoPrintFactura Imprimir(IFactura factura, string modelo = "715")
        {
            return plugin.PrintFactura(factura, 1, "Original", "Fiscal", new List<string> { "Gracias por su compra" }, modelo, "DLR0000123", "COM1", 7);
        }

        [Fact]
        public void PrintFactura_InvoiceA_ToRegisteredTaxpayer()
        {
            // The returned number is the counter plus one, padded to eight digits: 11 becomes
            // "00000012".
            DriverFiscal.Impresora.UltimaFacturaA = 11;
            var factura = Factura.Con(Linea.De("Camisa", 2, 100));
            factura.TipoDocumentoCondicionIVA = CondicionIVA.RESPONSABLE_INSCRIPTO_IVA;
            factura.ClienteString = "Compañía SA";
            factura.NumRegImpositivo = "30-71234567-1";
            factura.Direccion = "Av. Siempreviva 742";
            factura.Mensaje = "Cambios dentro de los 30 días#con ticket";

            var retorno = Imprimir(factura);

            Assert.Equal("00000012", retorno.Numero);
            Assert.Equal("0007", retorno.Serie);
            // The whole journal is compared, so the test also fixes the order: sync, clear
            // headers, header/trailer lines, customer, open, items, payment, close, then a status
            // request.
            Assert.Equal(new[]
            {
                "@Sincro",
                "@SetHeaderTrailer|-2|BORRAR",
                "@SetHeaderTrailer|11|Ref fact: R-1",
                "@SetHeaderTrailer|12|Vend: 5 juan",
                "@SetHeaderTrailer|13|Cambios dentro de los 30 dias",
                "@SetHeaderTrailer|14|con ticket",
                "@SetHeaderTrailer|15|Gracias por su compra",
                "@SetCustomerData|Compania SA|30712345671|I|C|Av. Siempreviva 742",
                "@OpenFiscalReceipt|A|T",
                "@PrintLineItem|Camisa|2|100|21|M|0.0|0|T",
                "@TotalTender|Efectivo|200|T|0",
                "@CloseFiscalReceipt",
                "@StatusRequest",
            }, Journal);
        }

        /// <summary>
        /// With no customer, a sale of 999.99 opens letter "T", a sale of 1000 opens "B", and a
        /// return opens a non-fiscal document "S".
        /// </summary>
        [Theory]
        [InlineData(false, 999.99, "@OpenFiscalReceipt|T|T")]
        [InlineData(false, 1000, "@OpenFiscalReceipt|B|T")]
        [InlineData(true, 50, "@OpenDNFH|S|T")]
        public void PrintFactura_LetterForOthers(bool devolucion, double total, string apertura)
        {
            var factura = Factura.Con(Linea.De("Pantalón", 1, (decimal)total));
            factura.TipoDocumentoEsDevolucion = devolucion;
            factura.NroFacturaAnulacion = devolucion ? "0007-00000003" : null;
            Imprimir(factura);
            Assert.Single(Comandos(apertura));
        }

        /// <summary>
        /// A return to a registered taxpayer takes the next credit-note number (4 becomes
        /// "00000005"), references the cancelled invoice through SetEmbarkNumber, and closes with
        /// CloseDNFH instead of CloseFiscalReceipt.
        /// </summary>
        [Fact]
        public void PrintFactura_CreditNoteR_ReferencesTheInvoiceAndReturnsItsNumber()
        {
            DriverFiscal.Impresora.UltimaNCA = 4;
            var factura = Factura.Con(Linea.De("Camisa", 1, 100));
            factura.TipoDocumentoEsDevolucion = true;
            factura.NroFacturaAnulacion = "0007-00000012";
            factura.TipoDocumentoCondicionIVA = CondicionIVA.RESPONSABLE_INSCRIPTO_IVA;
            factura.ClienteString = "Compañía SA";
            factura.NumRegImpositivo = "30712345671";

            Assert.Equal("00000005", Imprimir(factura).Numero);
            Assert.Equal("@SetEmbarkNumber|1|0007-00000012", Comandos("@SetEmbarkNumber").Single());
            Assert.Single(Comandos("@OpenDNFH|R|T"));
            Assert.Single(Comandos("@CloseDNFH"));
            Assert.Empty(Comandos("@CloseFiscalReceipt"));
        }

        /// <summary>
        /// Rows: dots and other non-digit characters are stripped from the document, a kind with a
        /// trailing space is still accepted, a missing document is sent as "1", and a missing name
        /// as "C.Final". The type code expected differs between rows as shown.
        /// </summary>
        [Theory]
        [InlineData("Juan Pérez", "20.123.456", "DNI", "@SetCustomerData|Juan Perez|20123456|C|2|-")]
        [InlineData("Juan Pérez", "AB-123/4", "DNI", "@SetCustomerData|Juan Perez|AB1234|C|3|-")]
        [InlineData("John Smith", "123456", "Pasaporte ", "@SetCustomerData|John Smith|123456|C|3|-")]
        [InlineData("Juan Pérez", null, null, "@SetCustomerData|Juan Perez|1|C|3|-")]
        [InlineData(null, null, null, "@SetCustomerData|C.Final|1|C|2|-")]
        public void PrintFactura_CustomerData(string cliente, string documento, string tipoDocumento, string esperado)
        {
            var factura = Factura.Con(Linea.De("Campera", 1, 999));
            factura.ClienteString = cliente;
            factura.ClienteNroDocumento = documento;
            factura.ClienteTipoDocIdentidad = tipoDocumento;
            Imprimir(factura);
            Assert.Equal(esperado, Comandos("@SetCustomerData").Single());
        }

        [Fact]
        public void PrintFactura_SmallSaleWithoutCustomer_SendsNoCustomerData()
        {
            // A sale of 3 × 10 = 30 with no customer sends no customer command at all, unlike the
            // 999 sale above with no customer.
            Imprimir(Factura.Con(Linea.De("Medias", 3, 10)));
            Assert.Empty(Comandos("@SetCustomerData"));
        }

        [Fact]
        public void PrintFactura_LineAndGeneralDiscounts()
        {
            // Lowering TotalLinea from 24.70 to 22.23 before Con makes the line discount 24.70 −
            // 22.23 = 2.47. The invoice total is then 22.23 + 50 = 72.23.
            var linea = Linea.De("Remera", 2, 12.35m);
            linea.DescuentoUsuarioYPromoReglas = 10;
            linea.TotalLinea = 22.23m;
            var factura = Factura.Con(linea, Linea.De("Gorra", 1, 50));
            factura.TotalDescuentos = 10m;
            factura.DescuentoTotalPorcentajeSinConsiderarVales = 5;

            Imprimir(factura);

            // The general discount printed is TotalDescuentos less the line discount: 10 − 2.47 =
            // 7.53. Its label shows the 5% percentage.
            Assert.Equal("@LastItemDiscount|Dto 10.00%|2.47|m|0|T", Comandos("@LastItemDiscount").Single());
            Assert.Equal("@GeneralDiscount|Dto s/prod 5.00%|7.53|m|0|T", Comandos("@GeneralDiscount").Single());
        }

        /// <summary>
        /// Expected order: sale items, rounding as an item, surcharge as a ReturnRecharge, then the
        /// voucher payment and the returned line. The return prints as a positive amount, 3 × 20 =
        /// 60, with its quantity in the text. The sale, rounding and surcharge carry "M" and the
        /// voucher and return carry "m".
        /// </summary>
        [Fact]
        public void PrintFactura_ReturnsAfterSales_WithRoundingAndSurchargeBetween()
        {
            var devolucion = Linea.De("Zapatilla", -3, 20);
            var vale = Linea.De("Vale", -1, 5);
            vale.IsValeMedioPago = true;
            vale.ValeID = 88;
            var factura = Factura.Con(devolucion, Linea.De("Bota", 1, 200), vale);
            factura.Redondeo = 0.25m;
            factura.Recargo = 1.5m;

            Imprimir(factura);

            var items = Journal.Where(c => c.StartsWith("@PrintLineItem") || c.StartsWith("@ReturnRecharge")).ToList();
            Assert.Equal(new[]
            {
                "@PrintLineItem|Bota|1|200|21|M|0.0|0|T",
                "@PrintLineItem|REDONDEO|1|0.25|21|M|0.0|0|T",
                "@ReturnRecharge|RECARGO|1.5|21|M|0.0|0|T|B",
                "@ReturnRecharge|88 PAGO VALE|5|21|m|0.0|0|T|B",
                "@ReturnRecharge|[-3] Zapatilla|60|21|m|0.0|0|T|B",
            }, items);
        }

        /// <summary>
        /// Four tender lines are printed. The foreign one shows 10 × 10 = 100 and the description
        /// gets its currency symbol. The account and voucher payments, 120 + 80, are merged into
        /// "OTROS" 200. The -20 change entry prints no line, and the printed amounts add up to the
        /// invoice's 600.
        /// </summary>
        [Fact]
        public void PrintFactura_FourTenderLinesThenOtros()
        {
            var factura = Factura.Con(Linea.De("Abrigo", 1, 600));
            factura.IFacturaMediosPagoSinVales = new List<IFacturaMedioPago>
            {
                new Pago { TipoMPago = TipoMPago.E, TipoMedioPagoDesc = "Efectivo", Monto = 100 },
                new Pago { TipoMPago = TipoMPago.TC, TipoMedioPagoDesc = "Tarjeta", Descripcion = "VISA", Monto = 100 },
                new Pago { TipoMPago = TipoMPago.E, TipoMedioPagoDesc = "Efectivo", Descripcion = "Vuelto", Monto = -20 },
                new Pago { TipoMPago = TipoMPago.Ch, Descripcion = "Cheque 123", Monto = 100 },
                new Pago { TipoMPago = TipoMPago.E, TipoMedioPagoDesc = "Dólares", MonedaSimbolo = "U$S", Monto = 10, ValorCotizacion = 10 },
                new Pago { TipoMPago = TipoMPago.CC, Descripcion = "Cuenta corriente", Monto = 120 },
                new Pago { TipoMPago = TipoMPago.V, Descripcion = "Vale 9", Monto = 80 },
            };

            Imprimir(factura);

            Assert.Equal(new[]
            {
                "@TotalTender|Efectivo|100|T|0",
                "@TotalTender|Tarjeta VISA|100|T|0",
                "@TotalTender|Cheque 123|100|T|0",
                "@TotalTender|Dolares (U$S)|100|T|0",
                "@TotalTender|OTROS|200|T|0",
            }, Comandos("@TotalTender"));
        }

        /// <summary>
        /// Each case fails before anything is printed. A return without NroFacturaAnulacion fails,
        /// as does a net-negative tax at 10.5% (−100 + 10) on an invoice whose total is positive. A
        /// total of exactly 10000 is refused. A registered taxpayer without a tax number fails, as
        /// does a consumer with one. A tax number that is not accepted is quoted without its
        /// dashes, and model "615" is refused.
        /// </summary>
        [Fact]
        public void PrintFactura_Refusals()
        {
            var nc = Factura.Con(Linea.De("Camisa", 1, 100));
            nc.TipoDocumentoEsDevolucion = true;
            Assert.Throws<ErrorDeProgramacionException>(() => Imprimir(nc));

            var ivaNegativo = Factura.Con(Linea.De("Camisa", 1, 100, 21), Linea.De("Libro", -1, 100, 10.5m), Linea.De("Agenda", 1, 10, 10.5m));
            Assert.Contains("valores de IVA los cuales resulten negativos", Assert.Throws<BusinessException>(() => Imprimir(ivaNegativo)).Message);

            Assert.Contains("mayor a 10000", Assert.Throws<BusinessException>(() => Imprimir(Factura.Con(Linea.De("TV", 1, 10000)))).Message);

            var sinCuit = Factura.Con(Linea.De("Camisa", 1, 100));
            sinCuit.TipoDocumentoCondicionIVA = CondicionIVA.RESPONSABLE_INSCRIPTO_IVA;
            Assert.Throws<ErrorDeProgramacionException>(() => Imprimir(sinCuit));

            var cuitSobrante = Factura.Con(Linea.De("Camisa", 1, 100));
            cuitSobrante.NumRegImpositivo = "30712345671";
            Assert.Throws<ErrorDeProgramacionException>(() => Imprimir(cuitSobrante));

            var cuitInvalido = Factura.Con(Linea.De("Camisa", 1, 100));
            cuitInvalido.TipoDocumentoCondicionIVA = CondicionIVA.RESPONSABLE_INSCRIPTO_IVA;
            cuitInvalido.NumRegImpositivo = "30-71234567-2";
            Assert.Contains("30712345672", Assert.Throws<BusinessException>(() => Imprimir(cuitInvalido)).Message);

            Assert.Throws<ErrorDeProgramacionException>(() => Imprimir(Factura.Con(Linea.De("Camisa", 1, 100)), "615"));
            // None of the refused invoices reached the point of opening a receipt.
            Assert.Empty(Comandos("@OpenFiscalReceipt"));
        }

        [Fact]
        public void PrintFactura_PrinterRefusal_BecomesAnAlarm()
        {
            // A second handle on the same port leaves a receipt open, so the plug-in's own
            // commands fail. The test expects that failure to come back as an ALARM business
            // exception.
            using (var impr = DalralorTick.OpenInstance("COM1", 9600))
                impr.OpenFiscalReceipt("B", "T");
            var ex = Assert.Throws<BusinessException>(() => Imprimir(Factura.Con(Linea.De("Camisa", 1, 100))));
            Assert.Equal(ExceptionType.ALARM, ex.ExceptionType);
            Assert.StartsWith("Error en la comunicación con la impresora Fiscal", ex.Message);
        }

        /// <summary>
        /// With one ticket per unit, only positive non-voucher lines count: 2 Camisa + 1 Gorra = 3
        /// tickets. Without it, one ticket lists each product with its quantity, the centred header
        /// and the invoice number. Journal.Clear keeps the two calls' commands apart.
        /// </summary>
        [Fact]
        public void PrintTicketCambio_OnePerUnitOrOneForAll()
        {
            var vale = Linea.De("Vale", 1, 10);
            vale.IsVale = true;
            var factura = Factura.Con(Linea.De("Camisa", 2, 100), Linea.De("Gorra", 1, 50), Linea.De("Media", -1, 5), vale);
            var header = new List<string> { "Tienda Centro" };

            plugin.PrintTicketCambio(factura, "Fiscal", true, header, new List<string>(), "715", "DLR0000123", "COM1");
            Assert.Equal(3, Comandos("@OpenNonFiscalReceipt").Count);
            Assert.Equal(2, Comandos("@PrintNonFiscalText| 1   SKU1-Camisa|0").Count);

            Journal.Clear();
            plugin.PrintTicketCambio(factura, "Fiscal", false, header, new List<string>(), "715", "DLR0000123", "COM1");
            Assert.Single(Comandos("@OpenNonFiscalReceipt"));
            Assert.Single(Comandos("@PrintNonFiscalText|             Tienda Centro              |0"));
            Assert.Single(Comandos("@PrintNonFiscalText| 2   SKU1-Camisa|0"));
            Assert.Single(Comandos("@PrintNonFiscalText| 1   SKU1-Gorra|0"));
            Assert.Single(Comandos("@PrintNonFiscalText|FACTURA: 0001-00000100|0"));
            Assert.Single(Comandos("@CloseNonFiscalReceipt"));
        }

        [Fact]
        public void RealizarCierre_XOrZ()
        {
            plugin.RealizarCierre(false, "Fiscal", "715", "DLR0000123", "COM1", 7);
            plugin.RealizarCierre(true, "Fiscal", "715", "DLR0000123", "COM1", 7);
            // Each close is preceded by the header clear. The "615" model is refused before
            // anything is sent.
            Assert.Equal(new[] { "@SetHeaderTrailer|-2|BORRAR", "@DailyClose|X", "@SetHeaderTrailer|-2|BORRAR", "@DailyClose|Z" }, Journal);
            Assert.Throws<ErrorDeProgramacionException>(() => plugin.RealizarCierre(true, "Fiscal", "615", "", "COM1", 7));
        }

        [Fact]
        public void Status_AndLastDocument()
        {
            DriverFiscal.Impresora.UltimaFacturaB = 20;
            Assert.True(plugin.GetStatus("715", "COM1"));
            // StatusRequest pads the counter to eight digits, while GetLastPrintedDocument below
            // returns it unpadded as "20".
            Assert.Equal("00000020", plugin.StatusRequest("715", "COM1").UltimaFacturaB);
            Assert.True(plugin.UltimoComprobanteImpresoOK("715", "COM1"));
            var ultimo = plugin.GetLastPrintedDocument(CondicionIVA.CONSUMIDOR_FINAL, false, "715", "COM1", 7);
            Assert.Equal("20", ultimo.Numero);
            Assert.Equal("0007", ultimo.Serie);

            // LastDocumentPrintedOK reports false both while another handle has a receipt open and
            // after that receipt is cancelled.
            using (var impr = DalralorTick.OpenInstance("COM1", 9600))
            {
                impr.OpenFiscalReceipt("B", "T");
                Assert.False(plugin.LastDocumentPrintedOK("715", "COM1"));
                impr.Cancel();
                Assert.False(plugin.LastDocumentPrintedOK("715", "COM1"));
            }
            Assert.Throws<ErrorDeProgramacionException>(() => plugin.GetStatus("615", "COM1"));
        }

        /// <summary>
        /// Each row sets one bit in one of the two status words. GetStatus and
        /// UltimoComprobanteImpresoOK both turn it into an ALARM carrying the message given in the
        /// row.
        /// </summary>
        [Theory]
        [InlineData(1 << 4, 0, "Error en impresora Fiscal: SIN_PAPEL_DIARIO")]
        [InlineData(0, 1 << 1, "Error en impresora Fiscal: ERROR_MEMORIA_TRABAJO")]
        public void Status_FlaggedError_IsAnAlarm(int impresora, int fiscal, string mensaje)
        {
            DriverFiscal.Impresora.EstadoImpresora = impresora;
            DriverFiscal.Impresora.EstadoFiscal = fiscal;
            var ex = Assert.Throws<BusinessException>(() => plugin.GetStatus("715", "COM1"));
            Assert.Equal(ExceptionType.ALARM, ex.ExceptionType);
            Assert.Equal(mensaje, ex.Message);
            Assert.Equal(mensaje, Assert.Throws<BusinessException>(() => plugin.UltimoComprobanteImpresoOK("715", "COM1")).Message);
        }

        [Fact]
        public void GetInitData_ChecksSerialPointOfSaleAndVersion()
        {
            DriverFiscal.Impresora.PuntoVenta = 7;
            // The serial number is matched regardless of case and returned in upper case. A wrong
            // serial is quoted in the error, as is a point of sale that does not match the
            // printer's.
            var init = plugin.GetInitData(7, "715", "dlr0000123", "COM1");
            Assert.Equal("DLR0000123", init.Item2.NumeroSerie);
            Assert.Equal(7, init.Item2.PuntoVenta);

            Assert.Contains("(OTRA)", Assert.Throws<BusinessException>(() => plugin.GetInitData(7, "715", "OTRA", "COM1")).Message);
            Assert.Contains("número de POS (8)", Assert.Throws<BusinessException>(() => plugin.GetInitData(8, "715", "DLR0000123", "COM1")).Message);
            DriverFiscal.Impresora.Version = "03.01";
            // A version below 3.02 is refused with the model and version in the message, while a
            // version string like "v3" is accepted.
            Assert.Equal("La version de la impresora debe ser mayor a 3.02. Actual H715 03.01", Assert.Throws<BusinessException>(() => plugin.GetInitData(7, "715", "DLR0000123", "COM1")).Message);
            DriverFiscal.Impresora.Version = "v3";
            Assert.NotNull(plugin.GetInitData(7, "715", "DLR0000123", "COM1"));
        }

        [Fact]
        public void ConfigureForNotSelfPrint_SendsTheSetting_OrReportsTheVersion()
        {
            // With the printer idle, exactly one configuration command is sent.
            plugin.ConfigureForNotSelfPrint("715", "COM1");
            Assert.Equal(new[] { "@ConfigureControllerByOne|8|N" }, Journal);

            using (var impr = DalralorTick.OpenInstance("COM1", 9600))
            {
                impr.OpenNonFiscalReceipt();
                // With a non-fiscal receipt left open by another handle, the failure arrives as a
                // plain Exception whose message ends with the required and current versions.
                var ex = Assert.Throws<Exception>(() => plugin.ConfigureForNotSelfPrint("715", "COM1"));
                Assert.EndsWith("\nVersión Fiscal Requerida: 3.02.\nVersión Fiscal Actual: H715 03.02", ex.Message);
            }
        }

        [Fact]
        public void PluginIdentity_AndDisplaySetting()
        {
            Assert.Equal(3, plugin.GetImprimibleID());
            Assert.Equal("Impresión Fiscal", plugin.GetDisplayName());
            Assert.True(plugin.PrintFacturaRetornaNroFactura);
            var propiedad = plugin.GetCustomizableProperties().Single();
            Assert.Equal(ImprimibleCustomPropertyType.TextBox, propiedad.Item2);

            // Setting the single customizable property to "2" changes the last-but-one field of
            // the item line and the last field of the tender line from 0 to 2.
            plugin.SetCustomizableProperties(new List<Tuple<string, string>> { Tuple.Create(propiedad.Item1, "2") });
            Imprimir(Factura.Con(Linea.De("Camisa", 1, 100)));
            Assert.Equal("@PrintLineItem|Camisa|1|100|21|M|0.0|2|T", Comandos("@PrintLineItem").Single());
            Assert.Equal("@TotalTender|Efectivo|100|T|2", Comandos("@TotalTender").Single());
        }

        /// <summary>
        /// A net-negative invoice at a single rate (100 − 200 at 21%) is not flagged. With two
        /// rates, a rate whose tax nets negative is flagged. A tax of -0.004 at one rate is not
        /// flagged.
        /// </summary>
        [Fact]
        public void HayIvaNegativo_ComparesTaxByRate()
        {
            Assert.False(Plugin.HayIvaNegativo(Factura.Con(Linea.De("A", 1, 100), Linea.De("B", -2, 100))));
            Assert.True(Plugin.HayIvaNegativo(Factura.Con(Linea.De("A", 1, 100), Linea.De("B", -2, 100, 10.5m), Linea.De("C", 1, 100, 10.5m))));
            var casiCero = Factura.Con(Linea.De("A", 1, 100), Linea.De("B", 1, 10, 10.5m));
            ((Linea)casiCero.LineasReales[1]).TotalImpuesto = -0.004m;
            Assert.False(Plugin.HayIvaNegativo(casiCero));
        }

        [Fact]
        public void GetNumeroComprobante_PicksTheDocumentKind()
        {
            // Four different counters make each pair of return flag and tax condition point to
            // exactly one of them.
            DriverFiscal.Impresora.UltimaFacturaA = 1;
            DriverFiscal.Impresora.UltimaFacturaB = 2;
            DriverFiscal.Impresora.UltimaNCA = 3;
            DriverFiscal.Impresora.UltimaNCB = 4;
            var status = plugin.StatusRequest("715", "COM1");
            Assert.Equal(1, Plugin.GetNumeroComprobante(status, false, CondicionIVA.RESPONSABLE_INSCRIPTO_IVA));
            Assert.Equal(2, Plugin.GetNumeroComprobante(status, false, CondicionIVA.CONSUMIDOR_FINAL));
            Assert.Equal(3, Plugin.GetNumeroComprobante(status, true, CondicionIVA.RESPONSABLE_INSCRIPTO_IVA));
            Assert.Equal(4, Plugin.GetNumeroComprobante(status, true, CondicionIVA.CONSUMIDOR_FINAL));
        }
    }
}
