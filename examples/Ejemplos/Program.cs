/*
 * Picks one example by the first argument and returns 0 when it finishes, or prints the usage and
 * returns 1 for a missing or unknown argument. Only pagos and fiscal read a second argument,
 * falling back to 100 and COM1 when it is absent. The match is exact and case-sensitive.
 */
using System;

namespace Ejemplos
{
    /// <summary>
    /// One short example per part; the first argument picks it.
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            string ejemplo = args.Length > 0 ? args[0] : "";
            switch (ejemplo)
            {
                case "promociones":
                    EjemploPromociones.Run();
                    return 0;
                case "pagos":
                    EjemploPagos.Run(args.Length > 1 ? args[1] : "100");
                    return 0;
                case "fiscal":
                    EjemploFiscal.Run(args.Length > 1 ? args[1] : "COM1");
                    return 0;
                case "depositos":
                    EjemploDepositos.Run();
                    return 0;
                case "ventas":
                    EjemploVentas.Run();
                    return 0;
                default:
                    Console.WriteLine("Uso: Ejemplos.exe promociones | pagos <monto> | fiscal <puerto> | depositos | ventas");
                    return 1;
            }
        }
    }
}
