/*
 * Runs one card payment from start to end. Merchant and till data are set before
 * IniciarComponente, and the amount and instalments before RealizarConsulta. Only an approved
 * request is confirmed, while the closing and Liberar run in either case. A sample card number
 * goes into the TRANSACT_TARJETA environment variable only when that variable is empty or unset,
 * and any value already there is kept.
 */
using System;
using System.Globalization;
using TransActLibVS2010;

namespace Ejemplos
{
    /// <summary>
    /// Part 005: one card payment through TransActLIB on the stand-in of the TransAct component.
    /// </summary>
    internal static class EjemploPagos
    {
        public static void Run(string monto)
        {
            // The customer presents a card at the terminal, unless one is already given.
            if (string.IsNullOrEmpty(Environment.GetEnvironmentVariable("TRANSACT_TARJETA")))
                Environment.SetEnvironmentVariable("TRANSACT_TARJETA", "4507990000004905");

            var pagos = new TransActLIB();
            pagos.Comercio = "Tienda Centro";
            pagos.RucComercio = "214567890017";
            pagos.Empresa = "EMP01";
            pagos.Caja = "CAJA3";
            pagos.IniciarComponente();

            // With the invariant culture, '100.5' reads as one hundred and a half whatever the
            // machine's locale; text that is not a number throws FormatException.
            pagos.Monto = decimal.Parse(monto, CultureInfo.InvariantCulture);
            pagos.Cuotas = 3;
            bool aprobado = pagos.RealizarConsulta();
            Console.WriteLine("Autorización: {0} - {1}", aprobado ? "aprobada" : "rechazada", pagos.Respuesta);
            if (aprobado)
            {
                Console.WriteLine("  Tarjeta {0} {1}, monto {2} en {3} cuotas, lote {4}, ticket {5}",
                    pagos.Tarjeta, pagos.NroTarjeta, pagos.Monto, pagos.Cuotas, pagos.Lote, pagos.Ticket);
                bool confirmada = pagos.ConfirmarTransaccion("0001-00000012");
                Console.WriteLine("Confirmación: {0} - {1}", confirmada, pagos.Respuesta);
            }

            pagos.ProcesarCierre();
            Console.WriteLine("Cierre: {0}", pagos.Respuesta);
            pagos.Liberar();
        }
    }
}
