/*
 * Drives DalralorTick against the printer model held in DriverFiscal.Impresora and checks both its
 * return values and the exact command strings the printer accepted, read from Journal. The
 * constructor opens COM1 at 9600 on a new printer, so each test starts with an empty Journal, zero
 * counters and clear status words. Dispose closes the port and puts back the culture and the
 * licence flag. Because the flag and the printer are static, the tests rely on xUnit running the
 * tests of one class one after another.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Dalralor;
using FiscalNET;
using MileLio.Commons.Exceptions;
using Xunit;

namespace MileLio.Tests
{
    /// <summary>
    /// Each test starts with the test licence switched on and a new printer on the port.
    /// </summary>
    public class DalralorTickTests : IDisposable
    {
        private readonly DalralorTick impr;
        private readonly CultureInfo cultura = CultureInfo.CurrentCulture;

        public DalralorTickTests()
        {
            // With the flag off, IF_OPEN answers ErrorLicencia for any serial, and OpenInstance
            // below would throw before any test ran.
            DriverFiscal.LicenciaDePrueba = true;
            DriverFiscal.Impresora = new ImpresoraFiscal();
            impr = DalralorTick.OpenInstance("COM1", 9600);
        }

        public void Dispose()
        {
            ((IDisposable)impr).Dispose();
            CultureInfo.CurrentCulture = cultura;
            DriverFiscal.LicenciaDePrueba = true;
        }

        /// <summary>
        /// Only commands the printer accepted with code 0 are added, so a refused command never
        /// shows here.
        /// </summary>
        private static List<string> Journal { get { return DriverFiscal.Impresora.Journal; } }

        [Fact]
        public void OpenInstance_OpensOnThePort_OrNamesThePortAndTheError()
        {
            Assert.Equal(0, impr.Sincro());
            // An empty port fails IF_OPEN's port check with ErrorPuerto before the licence is
            // looked at. The message must show the empty port in brackets and end with that code.
            var ex = Assert.Throws<BusinessException>(() => DalralorTick.OpenInstance("", 9600));
            Assert.Equal(ExceptionType.ConError, ex.ExceptionType);
            Assert.Contains("(puerto )", ex.Message);
            Assert.EndsWith("Error: " + DriverFiscal.ErrorPuerto, ex.Message);
        }

        [Fact]
        public void OpenInstance_WithoutTheLicence_IsRefused()
        {
            DriverFiscal.LicenciaDePrueba = false;
            var ex = Assert.Throws<BusinessException>(() => DalralorTick.OpenInstance("COM3", 9600));
            Assert.Equal(ExceptionType.ConError, ex.ExceptionType);
            Assert.Contains("(puerto COM3)", ex.Message);
            Assert.EndsWith("Error: " + DriverFiscal.ErrorLicencia, ex.Message);
        }

        [Fact]
        public void StatusRequest_ReadsNumbersAndOpenDocuments()
        {
            DriverFiscal.Impresora.UltimaFacturaA = 41;
            DriverFiscal.Impresora.UltimaFacturaB = 17;
            DriverFiscal.Impresora.UltimaNCA = 3;
            DriverFiscal.Impresora.UltimaNCB = 9;
            // Letter A is among the accepted letters. Opening answers the next number, 42, but
            // StatusRequest reports last closed numbers, so the counters still read as set. The
            // open fiscal document sets bits 12 and 13, read as both open flags.
            impr.OpenFiscalReceipt("A", "T");
            var status = impr.StatusRequest();
            Assert.False(status.Item1);
            Assert.Equal("00000041", status.Item2.UltimaFacturaA);
            Assert.Equal("00000017", status.Item2.UltimaFacturaB);
            Assert.Equal("00000003", status.Item2.UltimaNCA);
            Assert.Equal("00000009", status.Item2.UltimaNCB);
            Assert.True(status.Item2.DocumentoAbierto);
            Assert.True(status.Item2.DocumentoFiscalAbierto);
            Assert.Equal(FiscalError.SIN_ERROR, status.Item2.ErrorImpresora);
            Assert.Equal(StatusFiscal.SIN_ERROR, status.Item2.StatusFiscal);
            Assert.Empty(status.Item2.Alertas);

            // Cancel drops the document without counting it and sets the cancelled flag, which
            // StatusRequest sends as answer field 6.
            impr.Cancel();
            status = impr.StatusRequest();
            Assert.False(status.Item2.DocumentoAbierto);
            Assert.True(status.Item2.UltimoDocCancelado);

            // A non-fiscal document sets bit 13 but not bit 12, so it reads as open yet not
            // fiscal.
            impr.OpenNonFiscalReceipt();
            status = impr.StatusRequest();
            Assert.True(status.Item2.DocumentoAbierto);
            Assert.False(status.Item2.DocumentoFiscalAbierto);
            Assert.False(status.Item2.UltimoDocCancelado);
        }

        /// <summary>
        /// Every row sets a bit inside MascaraErrorImpresora (0x17C) or MascaraErrorFiscal (0x8FB),
        /// so the printer answers ErrorEnEstado and Item1 must be true. In row 3, fiscal bits 0 and
        /// 11 (0x801) must decode as the fiscal memory error, while bit 11 alone is the date error.
        /// </summary>
        [Theory]
        [InlineData(1 << 5, 0, true, FiscalError.SIN_PAPEL_TICKETS, StatusFiscal.SIN_ERROR)]
        [InlineData((1 << 8) | (1 << 2), 0, true, FiscalError.ERROR_IMPRESORA, StatusFiscal.SIN_ERROR)]
        [InlineData(0, 1 | (1 << 11), true, FiscalError.SIN_ERROR, StatusFiscal.ERROR_MEMORIA_FISCAL)]
        [InlineData(0, 1 << 11, true, FiscalError.SIN_ERROR, StatusFiscal.ERROR_FECHA)]
        [InlineData(0, 1 << 5, true, FiscalError.SIN_ERROR, StatusFiscal.COMANDO_NO_VALIDO)]
        public void StatusRequest_DecodesFlaggedStatusWords(int impresora, int fiscal, bool flagged, FiscalError error, StatusFiscal estado)
        {
            DriverFiscal.Impresora.EstadoImpresora = impresora;
            DriverFiscal.Impresora.EstadoFiscal = fiscal;
            var status = impr.StatusRequest();
            Assert.Equal(flagged, status.Item1);
            Assert.Equal(error, status.Item2.ErrorImpresora);
            Assert.Equal(estado, status.Item2.StatusFiscal);
        }

        [Fact]
        public void StatusRequest_ReportsAlerts_AndKeepsThrowingAfterwards()
        {
            // Fiscal bits 2 and 8 (0x104) fall outside MascaraErrorFiscal, so the status is not
            // flagged and both bits are listed as alerts, bit 2 first.
            DriverFiscal.Impresora.EstadoFiscal = (1 << 2) | (1 << 8);
            var status = impr.StatusRequest();
            Assert.False(status.Item1);
            Assert.Equal(2, status.Item2.Alertas.Count);
            Assert.StartsWith("Carga de batería baja", status.Item2.Alertas[0]);
            Assert.StartsWith("Memoria fiscal a punto de llenarse", status.Item2.Alertas[1]);
            // With no document open, Cerrar refuses the close with ComandoNoValido, and IF_WRITE
            // throws only while NoEvents is false. This checks that StatusRequest leaves the
            // driver throwing on refused commands.
            var ex = Assert.Throws<InvalidOperationException>(() => impr.CloseFiscalReceipt());
            Assert.StartsWith("Error en la respuesta de la impresora fiscal", ex.Message);
        }

        [Fact]
        public void GetInitData_AndGetPrinterVersion_ReadTheIdentity()
        {
            // PuntoVenta travels as text in answer field 7 and must come back as the number 7.
            DriverFiscal.Impresora.PuntoVenta = 7;
            var init = impr.GetInitData();
            Assert.Equal("30712345671", init.CUIT);
            Assert.Equal("COMERCIO DE PRUEBA", init.Razon_Social);
            Assert.Equal("DLR0000123", init.NumeroSerie);
            Assert.Equal(7, init.PuntoVenta);
            Assert.Equal("901-123456-7", init.NumIngresosBrutos);
            Assert.Equal("I", init.ResponsabilidadIVA);
            Assert.Equal("H715 03.02", impr.GetPrinterVersion());
        }

        [Fact]
        public void FiscalReceipt_SendsLimitedFiscalTextAndEnUsNumbers()
        {
            // es-AR writes 12.5 as 12,5. The printer parses the numeric fields of these commands
            // with the invariant culture and NumberStyles.Float, which rejects the comma, so a
            // culture-dependent format would be refused with DatosInvalidos.
            CultureInfo.CurrentCulture = new CultureInfo("es-AR");
            // For the first B invoice, UltimaFacturaB is 0, so the opening answers 0 + 1 in eight
            // digits.
            Assert.Equal("00000001", impr.OpenFiscalReceipt("B", "T"));
            impr.PrintFiscalText("Peña Álvarez 1234567890", "0", true);
            impr.PrintFiscalText("Texto de más de treinta caracteres largo", "0", false);
            impr.PrintLineItem("Café con leche grande x2", 2, 12.5, 21, "M", "0.0", "0", "T");
            impr.LastItemDiscount("Descuento por cliente frecuente", 2.47, "m", "0", "T");
            impr.ReturnRecharge("Devolución", 3.5, 21, "m", "0.0", "0", "T", "B");
            impr.ChargeNonRegisteredTax(1.25);
            impr.Perceptions("0", "Percepción IIBB | Bs As", 3.25);
            impr.GeneralDiscount("Dto gral", 1.5, "m", "0", "T");
            impr.Subtotal("P", "Subtotal", "0");
            impr.TotalTender("Efectivo", 1234.5, "T", "0");
            impr.CloseFiscalReceipt();

            // The expected strings show accents dropped, plain fiscal text cut to 30 characters,
            // and item and perception descriptions cut to 20. A '|' inside a description becomes a
            // space, so it can't split the command into extra fields.
            Assert.Equal(new[]
            {
                "@OpenFiscalReceipt|B|T",
                "@PrintFiscalText|[F4x;Pena Alvarez 1|0",
                "@PrintFiscalText|Texto de mas de treinta caract|0",
                "@PrintLineItem|Cafe con leche grand|2|12.5|21|M|0.0|0|T",
                "@LastItemDiscount|Descuento por client|2.47|m|0|T",
                "@ReturnRecharge|Devolucion|3.5|21|m|0.0|0|T|B",
                "@ChargeNonRegisteredTax|1.25",
                "@Perceptions|0|Percepcion IIBB   Bs|3.25",
                "@GeneralDiscount|Dto gral|1.5|m|0|T",
                "@Subtotal|P|Subtotal|0",
                "@TotalTender|Efectivo|1234.5|T|0",
                "@CloseFiscalReceipt",
            }, Journal);
            // Only the close counts the invoice: letter B moves UltimaFacturaB from 0 to 1.
            Assert.Equal(1, DriverFiscal.Impresora.UltimaFacturaB);
        }

        [Fact]
        public void FiscalCommands_OutOfOrder_AreRefused()
        {
            // With no document open, PrintLineItem is one of the commands that need a fiscal
            // document, so the printer answers ComandoNoValido and IF_WRITE throws.
            var ex = Assert.Throws<InvalidOperationException>(() => impr.PrintLineItem("X", 1, 1, 21, "M", "0.0", "0", "T"));
            Assert.StartsWith("Error en la respuesta de la impresora fiscal", ex.Message);
            // With a fiscal receipt open, the second opening, the no-document command, the wrong
            // close and the daily close are each refused, so none of them reaches Journal.
            impr.OpenFiscalReceipt("T", "T");
            Assert.Throws<InvalidOperationException>(() => impr.OpenNonFiscalReceipt());
            Assert.Throws<InvalidOperationException>(() => impr.SetCustomerData("A", "1", "C", "2", "-"));
            Assert.Throws<InvalidOperationException>(() => impr.CloseDNFH());
            Assert.Throws<InvalidOperationException>(() => impr.DailyClose("Z"));
            Assert.Equal(new[] { "@OpenFiscalReceipt|T|T" }, Journal);
        }

        [Fact]
        public void OtherDocuments_NonFiscalDnfhVoucherAndCancel()
        {
            impr.OpenNonFiscalReceipt();
            impr.PrintNonFiscalText("Cambio", "0", true, true);
            impr.PrintNonFiscalText("Línea normal", "0");
            impr.BarCode("1", "7791234567890", "N", "0");
            impr.CloseNonFiscalReceipt();
            impr.OpenNonFiscalSlip();
            impr.Cancel();
            // Letter R is a credit note A, so CloseDNFH moves UltimaNCA from 0 to 1.
            impr.OpenDNFH("R", "T");
            impr.DNFHFarmacias(1);
            impr.DNFHReparto(2);
            impr.CloseDNFH();
            impr.SetVoucherData1("Cliente de nombre muy largo para el cupón", "VISA", "C", "4507990000004905123", "12/29", "0", 3);
            impr.SetVoucherData2("1", "2", "3", "4", "0", "1", "1234567", "ABC", "Comercio", "Operador");
            impr.PrintVoucher("011");

            Assert.Equal(new[]
            {
                "@OpenNonFiscalReceipt",
                "@PrintNonFiscalText|    [F4x;Cambio     |0",
                "@PrintNonFiscalText|Linea normal|0",
                "@BarCode|1|7791234567890|N|0",
                "@CloseNonFiscalReceipt",
                "@OpenNonFiscalSlip",
                "@Cancel",
                "@OpenDNFH|R|T",
                "@DNFHFarmacias|1",
                "@DNFHReparto|2",
                "@CloseDNFH",
                "@SetVoucherData1|Cliente de nombre muy largo pa|VISA|C|4507990000004905|12/2|0|3",
                "@SetVoucherData2|1|2|3|4|0|1|123456|ABC|Comercio|Operador",
                "@PrintVoucher|011",
            }, Journal);
            Assert.Equal(1, DriverFiscal.Impresora.UltimaNCA);
        }

        [Fact]
        public void ReportsAndCloses()
        {
            // With no document open, a Z close moves UltimoZ from 0 to 1 and answers that number.
            Assert.Equal(0, impr.DailyClose("Z"));
            Assert.Equal(0, impr.DailyCloseByDate("2601011", "260131", "0"));
            Assert.Equal(0, impr.DailyCloseByNumber(1, 5, "0"));
            Assert.Equal(0, impr.GetDailyReport("2601011", "0"));
            Assert.Equal(0, impr.GetWorkingMemory());
            Assert.Equal(0, impr.HistoryCapacity());
            // NextIVATransmission is refused until SendFirstIVA has opened the session. The
            // refused call leaves no line in Journal, so the command appears there only once.
            Assert.Throws<InvalidOperationException>(() => impr.NextIVATransmission());
            Assert.Equal(0, impr.SendFirstIVA());
            Assert.Equal(0, impr.NextIVATransmission());
            Assert.Equal(1, DriverFiscal.Impresora.UltimoZ);
            Assert.Equal(new[] { "@DailyClose|Z", "@DailyCloseByDate|260101|260131|0", "@DailyCloseByNumber|1|5|0", "@GetDailyReport|260101|0",
                "@GetWorkingMemory", "@HistoryCapacity", "@SendFirstIVA", "@NextIVATransmission" }, Journal);
        }

        [Fact]
        public void Configuration()
        {
            CultureInfo.CurrentCulture = new CultureInfo("es-AR");
            impr.ConfigureControllerByBlock(1.5, 2, 3, "a", "b", "c", "d");
            impr.ConfigureControllerByOne("8", "N");
            impr.ChangeIVAResponsability("I");
            impr.ChangeIBNumber("901-123456-7 Ingresos Brutos");
            impr.SetDateTime("1230455", "2612161");
            impr.GetDateTime();
            Assert.Equal(0, impr.SetHeaderTrailer(20, "Gracias por su compra, vuelva pronto a visitarnos"));
            Assert.Equal(-1, impr.SetHeaderTrailer(21, "No entra"));
            impr.GetHeaderTrailer(20);
            impr.SetCustomerData("Compañía de Servicios Generales SA", "30-71234567-1", "I", "C", "Av. Siempreviva 742");
            impr.SetFantasyName("1", "Sucursal Centro");
            impr.GetFantasyName("1");
            // Unlike the other texts, the expected embark number keeps Ñ and ú; it is only cut to
            // 20 characters.
            impr.SetEmbarkNumber("1", "0001-00000012-Ñandú-largo");
            impr.GetEmbarkNumber("1");
            impr.GetConfigurationData();

            Assert.Equal(new[]
            {
                "@ConfigureControllerByBlock|1.5|2|3|a|b|c|d",
                "@ConfigureControllerByOne|8|N",
                "@ChangeIVAResponsability|I",
                "@ChangeIBNumber|901-123456-7 Ingreso",
                "@SetDateTime|123045|261216",
                "@GetDateTime",
                "@SetHeaderTrailer|20|Gracias por su compra, vuelva pronto a v",
                "@GetHeaderTrailer|20",
                "@SetCustomerData|Compania de Servicios Generale|30-71234567|I|C|Av. Siempreviva 742",
                "@SetFantasyName|1|Sucursal Centro",
                "@GetFantasyName|1",
                "@SetEmbarkNumber|1|0001-00000012-Ñandú-",
                "@GetEmbarkNumber|1",
                "@GetConfigurationData",
            }, Journal);
            // SetFantasyName stored the name under FantasyName|1, the command name minus its first
            // four characters plus field 1. GetFantasyName builds the same key, so the name comes
            // back in answer field 3, after the two status words.
            impr.GetFantasyName("1");
            Assert.Equal("Sucursal Centro", impr.IF_READ(3));
        }

        [Fact]
        public void Device_AndDisposeClosesThePort()
        {
            impr.OpenDrawer();
            impr.WriteDisplay("1", "Total a pagar: $ 1234,50");
            impr.FeedReceipt(3);
            impr.FeedJournal(4);
            impr.FeedReceiptJournal(5);
            impr.Sincro();
            Assert.Equal(new[] { "@OpenDrawer", "@WriteDisplay|1|Total a pagar: $", "@FeedReceipt|3", "@FeedJournal|4", "@FeedReceiptJournal|5", "@Sincro" }, Journal);

            ((IDisposable)impr).Dispose();
            // After Dispose, IF_CLOSE has closed the port, so IF_WRITE answers ErrorPuertoCerrado
            // without reaching the printer. The test expects a non-zero code rather than an
            // exception, and Journal stays at six lines.
            Assert.NotEqual(0, impr.OpenDrawer());
            Assert.Equal(6, Journal.Count);
        }
    }
}
