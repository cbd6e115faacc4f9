// Stand-in for FiscalNET.DriverFiscal, the fiscal printer's driver, which can't be had here. It
// holds only the members DalralorTick calls and talks to ImpresoraFiscal, the stand-in of the
// printer attached to the port.
//
// Licence: the real driver opens only with the serial number of a purchased driver. This
// stand-in knows no valid serial, so IF_OPEN refuses every serial number with
// ErrorLicencia, unless a test has switched on LicenciaDePrueba. That static member is for
// tests alone: no example, setting or product code sets it.
using System;

namespace FiscalNET
{
    public class DriverFiscal : IDisposable
    {
        public const int ErrorPuerto = 1;
        public const int ErrorLicencia = 2;
        public const int ErrorPuertoCerrado = 3;

        /// <summary>
        /// Set by tests only: lets IF_OPEN accept the serial number it is given.
        /// </summary>
        public static bool LicenciaDePrueba;

        /// <summary>
        /// The printer attached to every port.
        /// </summary>
        public static ImpresoraFiscal Impresora = new ImpresoraFiscal();

        private bool abierto;
        private string[] respuesta = new string[0];

        /// <summary>
        /// Printer model the driver talks to.
        /// </summary>
        public string Printer { get; set; }

        /// <summary>
        /// Serial number of the purchased driver.
        /// </summary>
        public string SerialNumber { get; set; }

        /// <summary>
        /// False: a command the printer refuses throws an exception; true: only its code is returned.
        /// </summary>
        public bool NoEvents { get; set; }

        public int IF_OPEN(string port, int speed)
        {
            if (string.IsNullOrWhiteSpace(port) || speed <= 0)
                return ErrorPuerto;
            if (!LicenciaDePrueba)
                return ErrorLicencia;
            abierto = true;
            return 0;
        }

        public int IF_CLOSE()
        {
            abierto = false;
            return 0;
        }

        /// <summary>
        /// Sends one command, "@Command|field|...", and keeps the answer for IF_READ. Returns 0 when
        /// the printer accepts it.
        /// </summary>
        public int IF_WRITE(string command)
        {
            int codigo = ErrorPuertoCerrado;
            respuesta = new string[0];
            if (abierto)
                codigo = Impresora.Ejecutar(command, out respuesta);
            if (codigo != 0 && !NoEvents)
                throw new InvalidOperationException("Error en la respuesta de la impresora fiscal: código " + codigo + " en " + command);
            return codigo;
        }

        /// <summary>
        /// Field of the last answer, from 1; an absent field reads as empty text.
        /// </summary>
        public string IF_READ(int field)
        {
            return field >= 1 && field <= respuesta.Length ? respuesta[field - 1] : "";
        }

        public void Dispose()
        {
            IF_CLOSE();
        }
    }
}
