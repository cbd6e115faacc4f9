// Stand-in for the fiscal printer (model 715) behind the FiscalNET driver: a device that can't
// be had here. It parses "@Command|field|...", keeps every command it accepted in Journal, tracks
// the open document and refuses commands out of order with a non-zero code, counts the last
// invoice A/B and credit note A/B numbers as documents close, and answers from the identity
// below, which a caller can set.
//
// Answer fields: 1 is the printer status word and 2 the fiscal status word (bit 12 fiscal
// document open, bit 13 document open), each four hex digits; from 3 on, what the command gives.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace FiscalNET
{
    public class ImpresoraFiscal
    {
        public const int ComandoDesconocido = 10;
        public const int DatosInvalidos = 11;
        public const int ComandoNoValido = 12;
        public const int ErrorEnEstado = 13;

        /// <summary>
        /// Bits of the status words that are errors: printer bits 2 to 6 and 8; fiscal bits 0, 1,
        /// 3 to 7 and 11 (bits 2 and 8 are alerts).
        /// </summary>
        public const int MascaraErrorImpresora = 0x17C;
        public const int MascaraErrorFiscal = 0x8FB;

        private const string Numero = "00000000";
        private enum Documento { Ninguno, Fiscal, DNFH, NoFiscal }

        private static readonly Dictionary<string, int[]> CamposNumericos = new Dictionary<string, int[]>
        {
            { "@PrintLineItem", new[] { 2, 3, 4 } },
            { "@LastItemDiscount", new[] { 2 } },
            { "@GeneralDiscount", new[] { 2 } },
            { "@ReturnRecharge", new[] { 2, 3 } },
            { "@ChargeNonRegisteredTax", new[] { 1 } },
            { "@Perceptions", new[] { 3 } },
            { "@TotalTender", new[] { 2 } },
            { "@ConfigureControllerByBlock", new[] { 1, 2, 3 } },
        };

        private static readonly string[] ComandosDeDocumentoFiscal = { "@PrintFiscalText", "@PrintLineItem", "@LastItemDiscount", "@GeneralDiscount", "@ReturnRecharge", "@ChargeNonRegisteredTax", "@Perceptions", "@Subtotal", "@TotalTender" };
        private static readonly string[] ComandosSinDocumento = { "@SetCustomerData", "@DailyCloseByDate", "@DailyCloseByNumber", "@ConfigureControllerByBlock", "@ConfigureControllerByOne", "@ChangeIVAResponsability", "@ChangeIBNumber", "@SetDateTime", "@SetFantasyName" };
        private static readonly string[] ComandosLibres = { "@GetConfigurationData", "@HistoryCapacity", "@GetDailyReport", "@GetWorkingMemory", "@SetHeaderTrailer", "@SetEmbarkNumber", "@GetDateTime", "@OpenDrawer", "@WriteDisplay", "@FeedReceipt", "@FeedJournal", "@FeedReceiptJournal", "@Sincro", "@PrintVoucher", "@SetVoucherData1", "@SetVoucherData2", "@DNFHFarmacias", "@DNFHReparto" };

        private Documento documento = Documento.Ninguno;
        private string letra;
        private bool ultimoCancelado;
        private bool sesionIVA;
        private readonly Dictionary<string, string> guardados = new Dictionary<string, string>();

        public string Modelo { get; set; } = "H715";
        public string NumeroSerie { get; set; } = "DLR0000123";
        public int PuntoVenta { get; set; } = 1;
        public string CUIT { get; set; } = "30712345671";
        public string RazonSocial { get; set; } = "COMERCIO DE PRUEBA";
        public string Version { get; set; } = "03.02";
        public string FechaInicializacion { get; set; } = "260101";
        public string NumIngresosBrutos { get; set; } = "901-123456-7";
        public string FechaInicioActividades { get; set; } = "200101";
        public string ResponsabilidadIVA { get; set; } = "I";

        /// <summary>
        /// Printer and fiscal conditions, as the bits of their status words.
        /// </summary>
        public int EstadoImpresora { get; set; }
        public int EstadoFiscal { get; set; }

        public long UltimaFacturaA { get; set; }
        public long UltimaFacturaB { get; set; }
        public long UltimaNCA { get; set; }
        public long UltimaNCB { get; set; }
        public long UltimoZ { get; set; }

        /// <summary>
        /// Every command the printer accepted, in order.
        /// </summary>
        public List<string> Journal { get; } = new List<string>();

        /// <summary>
        /// Unlike the printer, this stub prints nothing and sends nothing over a port; a command is
        /// only checked against the open-document state kept in these fields, added to Journal if
        /// accepted, and answered with the two status words followed by its data.
        /// </summary>
        internal int Ejecutar(string comando, out string[] respuesta)
        {
            string[] campos = comando.Split('|');
            var datos = new List<string>();
            int codigo = Procesar(campos, datos);
            if (codigo == 0)
                Journal.Add(comando);
            int palabraFiscal = EstadoFiscal
                | (documento == Documento.Fiscal || documento == Documento.DNFH ? 1 << 12 : 0)
                | (documento != Documento.Ninguno ? 1 << 13 : 0);
            respuesta = new[] { EstadoImpresora.ToString("X4"), palabraFiscal.ToString("X4") }.Concat(datos).ToArray();
            return codigo;
        }

        private int Procesar(string[] c, List<string> datos)
        {
            string nombre = c[0];
            int[] numericos;
            double valor;
            if (CamposNumericos.TryGetValue(nombre, out numericos) &&
                numericos.Any(i => i >= c.Length || !double.TryParse(c[i], NumberStyles.Float, CultureInfo.InvariantCulture, out valor)))
                return DatosInvalidos;

            if (ComandosDeDocumentoFiscal.Contains(nombre))
                return documento == Documento.Fiscal || documento == Documento.DNFH ? 0 : ComandoNoValido;
            if (ComandosSinDocumento.Contains(nombre) && documento != Documento.Ninguno)
                return ComandoNoValido;
            if (nombre.StartsWith("@Set") && c.Length > 2)
                guardados[nombre.Substring(4) + "|" + c[1]] = c[2];

            switch (nombre)
            {
                case "@StatusRequest":
                    datos.AddRange(new[] { UltimaFacturaB.ToString(Numero), UltimoZ.ToString(Numero), UltimaFacturaA.ToString(Numero),
                        (ultimoCancelado ? 1 : 0).ToString("X4"), UltimaNCB.ToString(Numero), UltimaNCA.ToString(Numero) });
                    return (EstadoImpresora & MascaraErrorImpresora) != 0 || (EstadoFiscal & MascaraErrorFiscal) != 0 ? ErrorEnEstado : 0;
                case "@GetInitData":
                    datos.AddRange(new[] { CUIT, RazonSocial, NumeroSerie, FechaInicializacion, PuntoVenta.ToString(), NumIngresosBrutos, FechaInicioActividades, ResponsabilidadIVA });
                    return 0;
                case "@GetPrinterVersion":
                    datos.Add(Modelo + " " + Version);
                    return 0;
                case "@OpenFiscalReceipt":
                    return Abrir(Documento.Fiscal, c, "ABT", datos);
                case "@OpenDNFH":
                    return Abrir(Documento.DNFH, c, "RS", datos);
                case "@OpenNonFiscalReceipt":
                case "@OpenNonFiscalSlip":
                    return Abrir(Documento.NoFiscal, c, null, datos);
                case "@PrintNonFiscalText":
                case "@BarCode":
                    return documento == Documento.NoFiscal ? 0 : ComandoNoValido;
                case "@CloseFiscalReceipt":
                    return Cerrar(Documento.Fiscal, datos);
                case "@CloseDNFH":
                    return Cerrar(Documento.DNFH, datos);
                case "@CloseNonFiscalReceipt":
                    return Cerrar(Documento.NoFiscal, datos);
                case "@Cancel":
                    if (documento == Documento.Ninguno)
                        return ComandoNoValido;
                    documento = Documento.Ninguno;
                    ultimoCancelado = true;
                    return 0;
                case "@DailyClose":
                    if (documento != Documento.Ninguno)
                        return ComandoNoValido;
                    if (c.Length > 1 && c[1] == "Z")
                        datos.Add((++UltimoZ).ToString(Numero));
                    return c.Length > 1 && (c[1] == "Z" || c[1] == "X") ? 0 : DatosInvalidos;
                case "@SendFirstIVA":
                    sesionIVA = true;
                    return 0;
                case "@NextIVATransmission":
                    return sesionIVA ? 0 : ComandoNoValido;
                case "@GetHeaderTrailer":
                case "@GetEmbarkNumber":
                case "@GetFantasyName":
                    string guardado;
                    guardados.TryGetValue(nombre.Substring(4) + "|" + (c.Length > 1 ? c[1] : ""), out guardado);
                    datos.Add(guardado ?? "");
                    return 0;
            }
            return ComandosSinDocumento.Contains(nombre) || ComandosLibres.Contains(nombre) ? 0 : ComandoDesconocido;
        }

        private int Abrir(Documento tipo, string[] c, string letras, List<string> datos)
        {
            if (documento != Documento.Ninguno)
                return ComandoNoValido;
            string letraPedida = c.Length > 1 ? c[1] : "";
            if (letras != null && (letraPedida.Length != 1 || !letras.Contains(letraPedida)))
                return DatosInvalidos;
            documento = tipo;
            letra = letraPedida;
            datos.Add((UltimoNumero() + 1).ToString(Numero));
            return 0;
        }

        private int Cerrar(Documento tipo, List<string> datos)
        {
            if (documento != tipo)
                return ComandoNoValido;
            // A fiscal printer keeps these counters in its own fiscal memory. Here they are plain
            // properties, which start at zero on each new ImpresoraFiscal unless the caller sets
            // them, and only a close raises them.
            if (letra == "A") UltimaFacturaA++;
            if (letra == "B" || letra == "T") UltimaFacturaB++;
            if (letra == "R") UltimaNCA++;
            if (letra == "S") UltimaNCB++;
            datos.Add(UltimoNumero().ToString(Numero));
            documento = Documento.Ninguno;
            ultimoCancelado = false;
            return 0;
        }

        private long UltimoNumero()
        {
            if (documento == Documento.NoFiscal) return 0;
            return letra == "A" ? UltimaFacturaA : letra == "R" ? UltimaNCA : letra == "S" ? UltimaNCB : UltimaFacturaB;
        }
    }
}
