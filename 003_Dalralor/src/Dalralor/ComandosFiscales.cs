using System;
using System.Collections.Generic;
using System.Linq;
using MileLio.Commons.Utils;
using MileLio.Commons.Exceptions;

namespace Dalralor
{       
    /// <summary>
    /// Wraps the FiscalNET driver. Every command is sent as a pipe-separated string through
    /// IF_WRITE, and response fields are read by position with IF_READ. Where the code checks it,
    /// an IF_WRITE result of 0 means success.
    /// </summary>
    public class DalralorTick : FiscalNET.DriverFiscal, IDisposable
    {
        /// <summary>
        /// Character matched against the output of hex2binary, where each position holds '0' or
        /// '1'.
        /// </summary>
        private const char one = '1';
        private const string caracterDobleAncho = "[F4x;";

        private const string NumeroSerieDriverFiscalComprado = "SERIAL-NUMBER-PLACEHOLDER";

        /// <summary>
        /// Constructor de la clase
        /// </summary>        
        private DalralorTick()
        {
            // Set in the constructor, so it is already in place before OpenInstance assigns
            // SerialNumber and calls IF_OPEN.
            Printer = "H715";
        }

        /// <summary>
        /// Crea una instancia de la clase, y conecta con la impresora fiscal usando los parametros de puerto y velocidad
        /// </summary>
        /// <param name="printerPuerto"></param>
        /// <param name="speed"></param>
        /// <returns></returns>
        public static DalralorTick OpenInstance(string printerPuerto, int speed)
        {
            // The constructor is private, so this method is the only way to get an instance. Every
            // instance therefore has its serial number set and a connection opened, or no instance
            // is returned at all.
            DalralorTick impFiscal = new DalralorTick();
            // Assigned before IF_OPEN, so the connection opens with the serial number already set.
            impFiscal.SerialNumber = NumeroSerieDriverFiscalComprado;

            int err = impFiscal.IF_OPEN(printerPuerto, speed);            

            //Si hay error, intenta cerrar y abrir la conexiçon con la impresora Fiscal.
            if (err != 0)
            {
                err = impFiscal.IF_CLOSE();
                err = impFiscal.IF_OPEN(printerPuerto, speed);

                if (err != 0)
                {
                    // The port is closed before throwing, because the caller never receives this
                    // instance and could not close it later. The last IF_OPEN error code is
                    // appended to the message.
                    impFiscal.IF_CLOSE();
                    throw new BusinessException(String.Concat("Error en la comunicación con la impresora Fiscal (puerto ", printerPuerto, "). Compruebe que esté encendida y conectada correctamente.\n" +
                                                     "Si el error persiste, cierre y vuelva a abrir la aplicación. Error: ", err), ExceptionType.ConError);
                }
            }

            // Exceptions are switched on only after a successful open. The open and retry above
            // run with whatever NoEvents value the base class starts with.
            impFiscal.ThrowExceptionsOnError(true);

            return impFiscal;
        }

        /// <summary>
        /// Desactiva o activa el lanzamiento de eventos ante excepciones.
        /// </summary>
        /// <param name="throwExceptions"></param>
        private void ThrowExceptionsOnError(Boolean throwExceptions)
        {
            // NoEvents holds the inverse of the flag: true here means errors do not raise
            // exceptions.
            NoEvents = !throwExceptions;
        }

        #region IDisposable Members

        /// <summary>
        /// Explicit implementation, so it runs only when called through IDisposable, for example in
        /// a using block. Setting NoEvents first keeps IF_CLOSE from raising errors as exceptions
        /// while the port is closing.
        /// </summary>
        void IDisposable.Dispose()
        {
            NoEvents = true;
            IF_CLOSE();

            // This call cannot reach the explicit IDisposable.Dispose above, so it binds to the
            // inherited Dispose and does not recurse.
            Dispose();
        }
        #endregion

        #region "Comandos FiscalNET"

        /// <summary>
        /// Permite configurar el equipo mediante la carga de los parámetros correspondientes. Este comando se 
        /// encuentra restringido para su realización por parte del usuario y solo puede ser configurado en fabrica
        /// </summary>
        /// <param name="dblVar1"></param>
        /// <param name="dblVar2"></param>
        /// <param name="dblVar3"></param>
        /// <param name="byVar4"></param>
        /// <param name="byVar5"></param>
        /// <param name="byVar6"></param>
        /// <param name="byVar7"></param>
        /// <returns></returns>
        public int ConfigureControllerByBlock(Double dblVar1, Double dblVar2, Double dblVar3, String byVar4, String byVar5, String byVar6, String byVar7)
        {
            // The command is a pipe-separated string. The raw String parameters are inserted
            // unchanged, so a "|" inside any of them would shift every following field by one
            // position.
            String comando = "@ConfigureControllerByBlock" + "|" + dblVar1.ToEnUsString() + "|" + dblVar2.ToEnUsString() + "|" + dblVar3.ToEnUsString() + "|"
                          + byVar4 + "|" + byVar5 + "|" + byVar6 + "|" + byVar7;

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Permite configurar el equipo mediante la carga de los parámetros correspondientes. Este comando se encuentra
        /// restringido para su realización por parte del usuario y solo puede ser configurado en fabrica. 
        /// </summary>
        /// <param name="byVar1"></param>
        /// <param name="strVar2"></param>
        /// <returns></returns>
        public int ConfigureControllerByOne(String byVar1, String strVar2)
        {
            String comando = "@ConfigureControllerByOne" + "|" + byVar1 + "|" + strVar2;

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Se encuentra restringido para su realización y solo puede ser comandado por el Representante Técnico Autorizado. 
        /// ó Este comando permite que el usuario del equipo cambie su perfil impositivo frente al I.V.A..
        /// </summary>
        /// <param name="byVar1">Responsabilidad impositiva del IVA</param>
        /// <returns></returns>
        public int ChangeIVAResponsability(String byVar1)
        {
            String comando = "@ChangeIVAResponsability" + "|" + byVar1;

            
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Se encuentra restringido para su realización y solo puede ser comandado por el Representante Técnico Autorizado.
        /// </summary>
        /// <param name="strVar1">Número de Ingresos Brutos</param>
        /// <returns></returns>
        public int ChangeIBNumber(String strVar1)
        {
            // The text is cut to 20 characters before ToFiscalCharacters runs, so the limit
            // applies to the text before conversion.
            strVar1 = strVar1.LimitMaxLength(20).ToFiscalCharacters();
            String comando = "@ChangeIBNumber" + "|" + strVar1;
            
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Devuelve los estados de impresora, fiscal y último documento
        /// </summary>
        /// <returns></returns>
        public Tuple<bool, StatusResponse> StatusRequest()
        {
            StatusResponse respuesta = new StatusResponse();
            bool hayError = false;
            int value;
            try
            {
                // Exceptions are switched off while the command runs and the fields are read. The
                // finally block always switches them back on, so after this method the instance
                // throws on errors even if it did not before.
                ThrowExceptionsOnError(false);

                String comando = "@StatusRequest";
                value = IF_WRITE(comando);
                if (value != 0)
                    hayError = true;

                // Both status words are read before anything is decoded. The fiscal status word
                // feeds four decoders: status, alerts, open document and open fiscal document.
                String statusDocumento = IF_READ(6);
                String statusFiscalData = IF_READ(2);
                respuesta.UltimaFacturaB = IF_READ(3);
                respuesta.UltimaFacturaA = IF_READ(5);
                respuesta.UltimaNCB = IF_READ(7);
                respuesta.UltimaNCA = IF_READ(8);
                // Field 1 is the printer status word and goes only to GetPrinterError. Every
                // status word must hold at least four hex digits, or the decoders throw, and that
                // exception is rethrown below as a connection error.
                respuesta.ErrorImpresora = GetPrinterError(IF_READ(1));
                respuesta.StatusFiscal = GetStatusFiscal(statusFiscalData);
                respuesta.Alertas = GetAlerts(statusFiscalData);
                respuesta.DocumentoAbierto = HayDocumentoAbierto(statusFiscalData);
                respuesta.DocumentoFiscalAbierto = HayDocumentoFiscalAbierto(statusFiscalData);
                respuesta.CanceladoAnteriorSiDocCerrado = HayCanceladoAnteriorSiDocCerrado(statusDocumento);
                
            }
            catch (Exception ex)
            {
                // Any failure in the command, the reads or the bit decoding ends up here. The
                // original exception is kept as InnerException.
                throw new Exception("Error de Conexión con la impresora Fiscal." + "\n" + "Compruebe que está encendida.", ex);
            }
            finally
            {
                ThrowExceptionsOnError(true);
            }
            return new Tuple<bool, StatusResponse>(hayError, respuesta);
        }

        List<String> GetAlerts(String statusFiscalData)
        {
            var alertas = new List<String>();
            String binary = hex2binary(statusFiscalData);
            // Uses the same index layout as GetPrinterError: a1 - 2 is bit 2 (low battery) and a1
            // - 8 is bit 8 (fiscal memory nearly full). Both alerts can be added at once, and an
            // empty list means neither bit is set.
            int a1 = 15;
            if (binary[a1 - 2] == one)
                alertas.Add("Carga de batería baja - La carga de la batería de respaldo de la memoria de trabajo se encuentra baja.");
            if (binary[a1 - 8] == one)
                alertas.Add("Memoria fiscal a punto de llenarse -La memoria fiscal tiene 30 o menos registros libres.");
            return alertas;
        }

        public int GetConfigurationData()
        {
            String comando = "@GetConfigurationData";
            int nRetorno = IF_WRITE(comando);
            return nRetorno;
        }

        
        /// <summary>
        /// Este comando está previsto para su utilización en las unidades existentes (ej.: Fondo fijo), que han realizado el 
        /// procedimiento de Inicialización  
        /// de CUIT y Punto de Venta. El comando devuelve todos los datos cargados en dicho proceso.
        /// </summary>
        /// <returns></returns>
        public InitDataResponse GetInitData()
        {
            String comando = "@GetInitData";
            int value = IF_WRITE(comando);
            // A non-zero IF_WRITE result returns null and reads no fields. Callers must check for
            // null before using the response.
            if (value != 0)
                return null;
            InitDataResponse respuesta = new InitDataResponse();
            respuesta.CUIT = IF_READ(3);
            respuesta.Razon_Social = IF_READ(4);
            respuesta.NumeroSerie = IF_READ(5);
            respuesta.FechaInicialización = IF_READ(6);
            // Int32.Parse throws FormatException if field 7 is empty or not a plain integer. The
            // other fields are kept as text and are not checked.
            respuesta.PuntoVenta = Int32.Parse(IF_READ(7));
            respuesta.NumIngresosBrutos = IF_READ(8);
            respuesta.FechaInicioActividades = IF_READ(9);
            respuesta.ResponsabilidadIVA = IF_READ(10);
            return respuesta;
        }


        /// <summary>
        /// Este comando devuelve información referida al Modelo y Versión del equipo así como también en que moneda no habilitan operar.
        /// </summary>
        /// <returns></returns>
        public String GetPrinterVersion()
        {
            String comando = "@GetPrinterVersion";
            int value = IF_WRITE(comando);
            // Returns null on a failed write. Otherwise it returns response field 3 unchanged.
            if (value != 0)
                return null;
            return IF_READ(3);
        }

        
        /// <summary>
        /// Este comando devuelve la cantidad de documentos almacenados en el historial de la memoria fiscal.
        /// </summary>
        /// <returns></returns>
        public int HistoryCapacity()
        {
            String comando = "@HistoryCapacity";

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Realiza cierre "X" o "Z" del periodo fiscal desde el último generado. Si es "X", genera un informe de los
        /// acumulados sin imprimir, pero no limpia los acumulados. En cuanto a comando de "Z", dependiendo del 3er parámetro
        /// genera uno, previo imprimir un informe de los acumulados (se eliminan los acumulados del "x" relativo a ese "Z")
        /// o el mismo, pero sin imprimir, obligando a hacer cierre "X" para poder operar sobre dicho "Z"
        /// </summary>
        /// <param name="byVar1">Fiscal Z -> "Z", Fiscal X -> "X"</param>
        /// <returns></returns>
        public int DailyClose(String byVar1)
        {
            String comando = "@DailyClose" + "|" + byVar1;
           
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para que el usuario realice una búsqueda en la memoria fiscal para poder obtener: 
        /// 0) Un informe detallado de los montos acumulados en los cierres Z que se extraen de dicha memoria, o 
        /// 1) Un reporte detallado de los cierres "Z" solicitados del equipo, dentro de la franja de fecha indicada 
        /// 2) Un Reporte de auditoría de los montos acumulados de los cierres "Z" solicitados - Ej. Comando: @DailyCloseByDate|000001|256
        /// (60.256) Si desea conocer los super totales (.00) de documentos correspondientes a los cierres "Z" dentro de la 
        /// franja horaria seleccionada, deberá colocar en este tercer parámetro, la sumatoria de los valores 2 (Reporte 
        /// de Super totales) + 62 (Modalidad detallada)
        /// </summary>        
        /// <param name="strVar1">Fecha desde</param>
        /// <param name="strVar2">Fecha hasta</param>
        /// <param name="byVar3">Número de reporte</param>
        /// <returns></returns>
        public int DailyCloseByDate(String strVar1, String strVar2, String byVar3)
        {
            // Both dates are cut to 6 characters. Longer input is truncated, not rejected, and
            // shorter input is sent as it is.
            strVar1 = strVar1.LimitMaxLength(6); 
            strVar2 = strVar2.LimitMaxLength(6);
            String comando = "@DailyCloseByDate" + "|" + strVar1 + "|" + strVar2 + "|" + byVar3;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para que el usuario realice una búsqueda en la memoria fiscal para poder obtener: 
        /// 0) Un informe detallado de los montos acumulados en los cierres Z que se extraen de dicha memoria, o 
        /// 1) Un reporte detallado de los cierres "Z" solicitados del equipo, dentro de la franja de numero especificada
        /// 2) Un Reporte de auditoría de los montos acumulados de los cierres "Z" solicitados - Ej. Comando: @DailyCloseByDate|10|25
        /// (60.25) Si desea conocer los super totales (.00) de documentos correspondientes a los cierres "Z" dentro de la 
        /// franja horaria seleccionada, deberá colocar en este tercer parámetro, la sumatoria de los valores 2 (Reporte 
        /// de Super totales) + 62 (Modalidad detallada)
        /// </summary>        
        /// <param name="nVar1">Nro Cierre desde</param>
        /// <param name="nVar2">Nro Cierre hasta</param>
        /// <param name="byVar3">Número de reporte</param>
        /// <returns></returns>
        public int DailyCloseByNumber(Int16 nVar1, Int16 nVar2, String byVar3)
        {
            // Int16 values are written with ToString, so a negative number is sent with a leading
            // "-".
            String comando = "@DailyCloseByNumber" + "|" + nVar1.ToString() + "|" + nVar2.ToString() + "|" + byVar3;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Este comando está previsto para que el usuario realice una búsqueda en la memoria de trabajo para poder obtener:
        /// 0) Un reporte formal de los acumulados del día, o bien,
        /// 1) Un reporte para control del On-Line Fiscal que contenga los datos de los últimos cuatro cierres de Memoria Fiscal
        /// </summary>
        /// <param name="strVar1">Número de reporte</param>
        /// <returns></returns>
        public int GetDailyReport(String strVar1, String byVar2)
        {
            // Only the first parameter is truncated. The second is inserted raw.
            strVar1 = strVar1.LimitMaxLength(6);
            String comando = "@GetDailyReport" + "|" + strVar1 + "|" + byVar2;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para que el usuario pueda obtener los datos acumulados en la memoria RAM. La respuesta puede ordenarse en tres tipos:
        /// 0) Reporte formal de acumulados con un formato similar al del “cierre X” pero, sin impresión.
        /// 1) Reporte de control para clausuradoras
        /// 2) Registración fiscal de los acumulados. Mediante la respuesta en este método se envía la información necesaria para la carga en un archivo de texto y declaración jurada electrónica sobre la registración fiscal de los acumulados en la RAM.
        /// </summary>
        /// <returns></returns>
        public int GetWorkingMemory()
        {
            String comando = "@GetWorkingMemory";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Comenzar una sesión IVA. Para enviar los datos el comando a utilizar, es "@NextIVATransmission"
        /// </summary>
        /// <returns></returns>
        public int SendFirstIVA()
        {
            String comando = "@SendFirstIVA";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Permite, una vez inicializada la secuencia, continuar con la misma. El comando devuelve NAK (error 47, respuesta inválida) si no se inició el ciclo con "@SendFirstIVA"
        /// </summary>
        /// <returns></returns>
        public int NextIVATransmission()
        {
            String comando = "@NextIVATransmission";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Este comando inicia el procedimiento de apertura de un documento fiscal. Si la impresora se encuentra en estado de error, este comando lo inicia
        /// </summary>        
        /// <param name="byVar1">Tipo de Documento</param>
        /// <param name="byVar2">Tipo de documento a modificar</param>
        /// <returns></returns>
        public String OpenFiscalReceipt(String byVar1, String byVar2)
        {
            String comando = "@OpenFiscalReceipt" + "|" + byVar1 + "|" + byVar2;
            int nRetorno = IF_WRITE(comando);
            // Returns null when the write fails. On success it returns response field 3 as text.
            if (nRetorno != 0)
                return null;
            return IF_READ(3);
        }


        /// <summary>
        /// Este comando está previsto para imprimir en el documento fiscal un texto de hasta 25 caracteres sin importe que lo acompañe.           
        /// </summary>
        /// <param name="strVar1">Texto</param>
        /// <param name="byVar2">Atributo</param>        
        /// <param name="dobleAncho">Texto a Doble Ancho</param>
        /// <returns></returns>
        public int PrintFiscalText(String strVar1, String byVar2, Boolean dobleAncho)
        {
            // In double-width mode the text is cut to 14 characters and the "[F4x;" prefix is
            // added in front. The prefix is added after ToFiscalCharacters, so it is sent
            // unconverted. For example, "ABCDEFGHIJKLMNOPQ" becomes "[F4x;ABCDEFGHIJKLMN", which
            // is 19 characters.
            if (dobleAncho)
                strVar1 = caracterDobleAncho + strVar1.LimitMaxLength(14).ToFiscalCharacters();
            else
                strVar1 = strVar1.LimitMaxLength(30).ToFiscalCharacters();
            String comando = "@PrintFiscalText" + "|" + strVar1 + "|" + byVar2;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite imprimir un ítem con sus datos de código (hasta 20 caracteres), descripción (hasta 40), cantidad, precio unitario (hasta 7 enteros) , 
        /// tasa de impuesto interno, tipo de ajuste a practicar, valor a percibir y tasa de bebida
        /// </summary>
        /// <param name="strVar1"></param>
        /// <param name="dblVar2"></param>
        /// <param name="dblVar3"></param>
        /// <param name="dblVar4"></param>
        /// <param name="byVar5"></param>
        /// <param name="strVar6"></param>
        /// <param name="byVar7"></param>
        /// <param name="byVar8"></param>
        /// <returns></returns>
        public int PrintLineItem(String strVar1, Double dblVar2, Double dblVar3, Double dblVar4, String byVar5, String strVar6, String byVar7, String byVar8)
        {
            // Only the first text field is truncated to 20 characters and converted. strVar6 and
            // the by* fields are inserted raw, so they must not contain "|".
            String comando = "@PrintLineItem" + "|" + strVar1.LimitMaxLength(20).ToFiscalCharacters() + "|" + dblVar2.ToEnUsString() + "|" + dblVar3.ToEnUsString() + "|" + dblVar4.ToEnUsString() + "|" + byVar5 + "|" + strVar6 + "|" + byVar7 + "|" + byVar8;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Este comando permite practicar el descuento al último ítem.
        /// </summary>
        /// <param name="strVar1"></param>
        /// <param name="dblVar2"></param>
        /// <param name="byVar3"></param>
        /// <param name="byVar4"></param>
        /// <param name="byVar5"></param>
        /// <returns></returns>
        public int LastItemDiscount(String strVar1, Double dblVar2, String byVar3, String byVar4, String byVar5)
        {
            // The description is cut to 20 characters. The amount is formatted with ToEnUsString,
            // and the remaining fields are inserted raw.
            String comando = "@LastItemDiscount" + "|" + strVar1.LimitMaxLength(20).ToFiscalCharacters() + "|" + dblVar2.ToEnUsString() + "|" + byVar3 + "|" + byVar4 + "|" + byVar5;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite aplicar descuento o recargo a todos los ítems. 
        ///  
        /// Cuando el descuento es aplicado sobre una base neta, (por ej. en despachos realizados a playas fiscales), debe primero aplicarse un "recargo" en la Cláusula DNFH y luego emitir este comando.
        /// </summary>
        /// <param name="strVar1"></param>
        /// <param name="dblVar2"></param>
        /// <param name="byVar3"></param>
        /// <param name="byVar4"></param>
        /// <param name="byVar5"></param>
        /// <returns></returns>
        public int GeneralDiscount(String strVar1, Double dblVar2, String byVar3, String byVar4, String byVar5)
        {
            // Same field rules as LastItemDiscount: only the description is truncated and
            // converted.
            String comando = "@GeneralDiscount" + "|" + strVar1.LimitMaxLength(20).ToFiscalCharacters() + "|" + dblVar2.ToEnUsString() + "|" + byVar3 + "|" + byVar4 + "|" + byVar5;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite imprimir un ítem con sus datos de código (hasta 13 caracteres), descripción (hasta 40), descuento, 
        /// precio unitario (hasta 13 enteros), tipo de ajuste a practicar, valor a percibir y tasa de bebida.         
        /// Si el cliente emisor se encuentra categorizado como "Responsable Inscripto" acepta descuentos en ítems negativos y variación de precio en ítems positivos. 
        /// Si el cliente emisor se encuentra categorizado como "Responsable No Inscripto" acepta descuentos y recargos en ítems positivos.
        /// El descuento puede ser un valor sin decimales, numérico o alfanumérico. El precio por defecto es sin signo.
        /// Como valor máximo el precio puede contener 13 enteros y 2 decimales, mientras que las cantidades (descuento) pueden contener 5 enteros y 3 decimales.
        /// </summary>
        /// <param name="strVar1"></param>
        /// <param name="dblVar2"></param>
        /// <param name="dblVar3"></param>
        /// <param name="byVar4"></param>
        /// <param name="strVar5"></param>
        /// <param name="byVar6"></param>
        /// <param name="byVar7"></param>
        /// <param name="byVar8"></param>
        /// <returns></returns>
        public int ReturnRecharge(String strVar1, Double dblVar2, Double dblVar3, String byVar4, String strVar5, String byVar6, String byVar7, String byVar8)
        {
            // The code text is cut to 20 characters here. strVar5 and the by* fields are inserted
            // raw.
            String comando = "@ReturnRecharge" + "|" + strVar1.LimitMaxLength(20).ToFiscalCharacters() + "|" + dblVar2.ToEnUsString() + "|" + dblVar3.ToEnUsString() + "|" + byVar4 + "|" + strVar5 + "|" + byVar6 + "|" + byVar7 + "|" + byVar8;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite reintegrar al sistema como impuesto liquidado previamente pero sobre el cuál no se gravó el débito fiscal.
        /// </summary>
        /// <param name="dblVar1"></param>
        /// <returns></returns>
        public int ChargeNonRegisteredTax(Double dblVar1)
        {
            String comando = "@ChargeNonRegisteredTax" + "|" + dblVar1.ToEnUsString();
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite la impresión de percepciones. Para el caso que se desee agregar una percepción el comando será "Perceptions|0|…", 
        /// mientras que para que se desee eliminar una percepción el comando será "Perceptions|9|…"
        /// </summary>
        /// <param name="strVar1"></param>
        /// <param name="strVar2"></param>
        /// <param name="dblVar3"></param>
        /// <returns></returns>
        public int Perceptions(String strVar1, String strVar2, Double dblVar3)
        {
            // strVar1 is inserted raw, while the description in strVar2 is cut to 20 characters
            // and converted.
            String comando = "@Perceptions" + "|" + strVar1 + "|" + strVar2.LimitMaxLength(20).ToFiscalCharacters() + "|" + dblVar3.ToEnUsString();
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Subtotaliza el comprobante, lo que equivale a finalizar el ingreso de artículos y se imprime obligatoriamente el subtotal del documento fiscal
        /// </summary>
        /// <param name="byVar1"></param>
        /// <param name="strVar2"></param>
        /// <param name="byVar3"></param>
        /// <returns></returns>
        public int Subtotal(String byVar1, String strVar2, String byVar3) 
        {
            // Only the middle text field is limited, to 26 characters. The other two are inserted
            // raw.
            String comando = "@Subtotal" + "|" + byVar1 + "|" + strVar2.LimitMaxLength(26).ToFiscalCharacters() + "|" + byVar3;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }
        

        /// <summary>
        /// Este comando permite registrar un cobro y opcionalmente imprimir a su lado su descripción y monto.
        /// </summary>
        /// <param name="strVar1">Texto</param>
        /// <param name="dblVar2">Valor de la forma de pago</param>
        /// <param name="byVar3">Imprimir Texto</param>
        /// <param name="byVar4">Comentario</param>
        /// <returns></returns>
        public int TotalTender(String strVar1, Double dblVar2, String byVar3, String byVar4)
        {
            // The payment text is cut to 30 characters. byVar3 and byVar4 are inserted raw.
            String comando = "@TotalTender" + "|" + strVar1.LimitMaxLength(30).ToFiscalCharacters() + "|" + dblVar2.ToEnUsString() + "|" + byVar3 + "|" + byVar4;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Cierra el Comprobante Fiscal Actual
        /// </summary>
        /// <returns></returns>
        public int CloseFiscalReceipt()
        {
            String comando = "@CloseFiscalReceipt";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }
        #endregion

        #region "Comandos Dalralor"

        /// <summary>
        /// Este comando inicia el procedimiento de apertura de un documento no fiscal homologado
        /// </summary>
        /// <returns></returns>
        public int OpenNonFiscalReceipt()
        {
            String comando = "@OpenNonFiscalReceipt";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando inicia el procedimiento de apertura de un cupón no fiscal. Debe especificarse el tipo de cupón.
        /// </summary>
        /// <returns></returns>
        public int OpenNonFiscalSlip()
        {
            String comando = "@OpenNonFiscalSlip";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Este comando permite imprimir un mensaje no fiscal. Si el mensaje recibido es igual a "&lt;FIN&gt;", se realiza una "CloseNonFiscalReceipt".
        /// </summary>
        /// <param name="strVar1">texto</param>
        /// <param name="byVar2">Atributo</param>
        /// <param name="dobleAncho">Texto a Doble Ancho</param>
        /// <param name="centrado">Texto Centrado</param>
        /// <returns></returns>
        public int PrintNonFiscalText(String strVar1, String byVar2, Boolean dobleAncho = false, Boolean centrado = false)
        {
            Int32 longMax = 40;
            // In double-width mode the limit becomes 20 and the 5-character prefix is added on
            // top, so up to 25 characters are sent. Here the prefix goes through
            // ToFiscalCharacters together with the text in the command string below.
            if (dobleAncho)
            {
                longMax = 20;
                strVar1 = caracterDobleAncho + strVar1.LimitMaxLength(longMax);                
            }
            else
                strVar1 = strVar1.LimitMaxLength(longMax);

            // Centering runs after the prefix is added, so in double-width mode the prefix is
            // counted as part of the string centered to 20.
            if (centrado)
                strVar1 = strVar1.CenterWithSpaces(longMax);

            String comando = "@PrintNonFiscalText" + "|" + strVar1.ToFiscalCharacters() + "|" + byVar2;

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando cierra el recibo o cupón no fiscal activo.
        /// </summary>
        /// <returns></returns>
        public int CloseNonFiscalReceipt()
        {
            String comando = "@CloseNonFiscalReceipt";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando inicia el procedimiento para la impresión de una Declaración General de Cumplimiento (Res AFIP365)
        /// </summary>
        /// <param name="byVar1"></param>
        /// <param name="byVar2"></param>
        /// <returns></returns>
        public int OpenDNFH(String byVar1, String byVar2)
        {
            String comando = "@OpenDNFH" + "|" + byVar1 + "|" + byVar2;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando finaliza el documento no fiscal en curso y emite la copia del comprobante
        /// </summary>
        /// <returns></returns>
        public int CloseDNFH()
        {
            String comando = "@CloseDNFH";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite la impresión automática de la resolución 293 y de los datos del cliente
        /// </summary>
        /// <param name="nVar1"></param>
        /// <returns></returns>
        public int DNFHFarmacias(Int16 nVar1)
        {
            String comando = "@DNFHFarmacias" + "|" + nVar1.ToString();
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite la impresión automática de la resolución 355 y de los datos del deposito, cliente y conductor
        /// </summary>
        /// <param name="nVar1"></param>
        /// <returns></returns>
        public int DNFHReparto(Int16 nVar1)
        {
            String comando = "@DNFHReparto" + "|" + nVar1.ToString();
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando es utilizado para la carga de los datos de la primer línea del cupón de tarjeta de crédito.
        /// </summary>
        /// <param name="strVar1"></param>
        /// <param name="strVar2"></param>
        /// <param name="byVar3"></param>
        /// <param name="strVar4"></param>
        /// <param name="strVar5"></param>
        /// <param name="byVar6"></param>
        /// <param name="nVar7"></param>
        /// <returns></returns>
        public int SetVoucherData1(String strVar1, String strVar2, String byVar3, String strVar4, String strVar5, String byVar6, Int16 nVar7)
        {
            // Each text field has its own limit: 30, 20, 16 and 4 characters. byVar3, byVar6 and
            // the Int16 value are sent without any limit.
            String comando = "@SetVoucherData1" + "|" + strVar1.LimitMaxLength(30).ToFiscalCharacters() + "|" + strVar2.LimitMaxLength(20).ToFiscalCharacters()  + "|" + byVar3 + "|" + strVar4.LimitMaxLength(16).ToFiscalCharacters()  + "|" + strVar5.LimitMaxLength(4).ToFiscalCharacters()  + "|" + byVar6 + "|" + nVar7.ToString();
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando es utilizado para la carga de los datos de la segunda línea del cupón de tarjeta de crédito
        /// </summary>
        /// <param name="strVar1"></param>
        /// <param name="strVar2"></param>
        /// <param name="strVar3"></param>
        /// <param name="strVar4"></param>
        /// <param name="byVar5"></param>
        /// <param name="byVar6"></param>
        /// <param name="strVar7"></param>
        /// <param name="strVar8"></param>
        /// <param name="strVar9"></param>
        /// <param name="strVar10"></param>
        /// <returns></returns>
        public int SetVoucherData2(String strVar1, String strVar2, String strVar3, String strVar4, String byVar5, String byVar6, String strVar7, String strVar8, String strVar9, String strVar10)
        {
            // The field limits in order are 15, 8, 3, 4, 6, 15, 20 and 20 characters. byVar5 and
            // byVar6 are inserted raw.
            String comando = "@SetVoucherData2" + "|" + strVar1.LimitMaxLength(15).ToFiscalCharacters() + "|" + strVar2.LimitMaxLength(8).ToFiscalCharacters() + "|" + strVar3.LimitMaxLength(3).ToFiscalCharacters() + "|" + strVar4.LimitMaxLength(4).ToFiscalCharacters() + "|" + byVar5 + "|" + byVar6 + "|" + strVar7.LimitMaxLength(6).ToFiscalCharacters() + "|" + strVar8.LimitMaxLength(15).ToFiscalCharacters() + "|" + strVar9.LimitMaxLength(20).ToFiscalCharacters() + "|" + strVar10.LimitMaxLength(20).ToFiscalCharacters();
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Con este comando se obtiene la impresión del cupón de tarjeta. Con los valores "011" o "031" el comando se ejecuta, a los fines de identificar un cupón alternativo del original, y a su vez poder imprimir múltiples cupones de manera sucesiva.
        /// </summary>
        /// <param name="byVar1"></param>
        /// <returns></returns>
        public int PrintVoucher(String byVar1)
        {
            String comando = "@PrintVoucher" + "|" + byVar1;

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando no requiere parámetros y permite cancelar el comprobante fiscal activo.
        /// </summary>
        /// <returns></returns>
        public int Cancel()
        {
            String comando = "@Cancel";
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite imprimir el código de barras del valor del cupón no fiscal actual.
        /// </summary>
        /// <param name="byVar1"></param>
        /// <param name="strVar2"></param>
        /// <param name="byVar3"></param>
        /// <param name="byVar4"></param>
        /// <returns></returns>
        public int BarCode(String byVar1, String strVar2, String byVar3, String byVar4)
        {   
            // The bar-code text is cut to 32 characters. The three by* fields are inserted raw.
            String comando = "@BarCode" + "|" + byVar1 + "|" + strVar2.LimitMaxLength(32).ToFiscalCharacters() + "|" + byVar3 + "|" + byVar4;
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite realizar el avance de papel en la ranura del receipt. Por defecto se emite el corte del mismo y se realizan 10 avances de línea.
        /// </summary>        
        /// <param name="nVar1"></param>
        /// <returns></returns>
        public int FeedReceipt(Int16 nVar1)
        {
            String comando = "@FeedReceipt" + "|" + nVar1.ToString();

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Realiza el avance de papel en la ranura del Journal. Por defecto se realizan 50 avances de línea
        /// </summary>
        /// <param name="nVar1"></param>
        /// <returns></returns>
        public int FeedJournal(Int16 nVar1)
        {
            String comando = "@FeedJournal" + "|" + nVar1.ToString();

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando permite realizar el avance de papel en la ranura del receipt y del Journal. Por defecto se emite el corte del receipt.
        /// </summary>
        /// <param name="nVar1"></param>
        /// <returns></returns>
        public int FeedReceiptJournal(Int16 nVar1)
        {
            String comando = "@FeedReceiptJournal" + "|" + nVar1.ToString();

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }
        #endregion

        /// <summary>
        /// Este comando está previsto para la carga de la hora y fecha.
        /// </summary>
        /// <param name="strVar1">Hora</param>
        /// <param name="strVar2">Fecha</param>
        /// <returns></returns>
        public int SetDateTime(String strVar1, String strVar2)
        {
            // Time and date are each cut to 6 characters. Nothing else about their format is
            // checked here.
            strVar1 = strVar1.LimitMaxLength(6);
            strVar2 = strVar2.LimitMaxLength(6);

            String comando = "@SetDateTime" + "|" + strVar1 + "|" + strVar2;

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para la verificación de la hora y fecha cargada
        /// </summary>
        /// <returns></returns>
        public int GetDateTime()
        {
            String comando = "@GetDateTime";

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// se usa para inicializar los Trailer sin imprimir nada
        /// </summary>
        internal void InicializarTrailer()
        {
            // Line -2 with this text is sent as an ordinary SetHeaderTrailer command. It passes
            // the line check above because it is negative.
            SetHeaderTrailer(-2, "BORRAR");
        }

        /// <summary>
        /// Este comando está previsto para la carga de los dos renglones de encabezamiento y trailer, de los tickets y documentos no fiscales que soporta el equipo. 
        /// Es obligatoria la carga de los dos renglones de encabezado, si los mismos se encontrasen libres, será impreso el renglón de la "Descripción de Razón Social", establecido por el comando "GetInitData".
        /// </summary>
        /// <param name="nroLinea"></param>
        /// <param name="strVar2"></param>
        /// <returns></returns>
        public int SetHeaderTrailer(Int32 nroLinea, String strVar2)
        {
            // Lines above 20 return -1 without sending anything. Zero and negative numbers are
            // sent as they are: InicializarTrailer relies on -2.
            if (nroLinea > 20)
                return -1;

            String comando = "@SetHeaderTrailer" + "|" + nroLinea.ToString() + "|" + strVar2.LimitMaxLength(40).ToFiscalCharacters();

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para que el usuario del equipo visualice los mensajes de pie de página.
        /// </summary>
        /// <param name="nVar1">Numero de linea de Header o Trailer</param>
        /// <returns></returns>
        public int GetHeaderTrailer(Int16 nVar1)
        {
            String comando = "@GetHeaderTrailer" + "|" + nVar1.ToString();

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Permite ingresar las opciones correspondientes al cliente emisor a través del parámetro responsabilidadIVA. Previo a la carga de 
        /// los datos del cliente, debe verificarse que no haya ningún documento abierto y que no haya comenzado la autorización de ítems. 
        ///  
        /// Los parámetros nombre y tipoDoc pueden ir vacíos siempre y cuando en el cliente emisor (responsabilidadIVA) haya un 9.
        /// </summary>
        /// <param name="nombre">Nombre y apellido o denominación del cliente</param>
        /// <param name="cuit">CUIT</param>
        /// <param name="responsabilidadIVA">Opciones del cliente emisor</param>
        /// <param name="tipoDoc">Código o número de documento</param>
        /// <param name="domicilio">Domicilio del cliente</param>
        /// <returns></returns>
        public int SetCustomerData(String nombre, String cuit, String responsabilidadIVA, String tipoDoc, String domicilio)
        {
            // The name is limited to 30 characters, the CUIT to 11 and the address to 40.
            // responsabilidadIVA and tipoDoc are inserted raw and are not length-checked.
            String comando = "@SetCustomerData" + "|" + nombre.LimitMaxLength(30).ToFiscalCharacters()  + "|" + cuit.LimitMaxLength(11).ToFiscalCharacters()  + "|" + responsabilidadIVA + "|" + tipoDoc + "|" + domicilio.LimitMaxLength(40).ToFiscalCharacters();
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }


        /// <summary>
        /// Este comando está previsto para la carga de los nombres de fantasía para establecimientos, canales de venta, sucursales e instalaciones
        /// </summary>
        /// <param name="byVar1">Numero de identificador de sucursal</param>
        /// <param name="strVar2">Texto</param>
        /// <returns></returns>
        public int SetFantasyName(String byVar1, String strVar2)
        {
            // The name text is limited to 40 characters. The branch identifier is inserted raw.
            String comando = "@SetFantasyName" + "|" + byVar1 + "|" + strVar2.LimitMaxLength(40).ToFiscalCharacters();
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando devuelve la cantidad de sucursales configuradas, junto a sus identificadores y sus nombres de fantasía respectivos
        /// </summary>
        /// <param name="byVar1">Numero de identificador de sucursal</param>
        /// <returns></returns>
        public int GetFantasyName(String byVar1)
        {
            String comando = "@GetFantasyName" + "|" + byVar1;

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para la carga del número de embarque en el comprobante Retito de Productor y en el resumen de embarque "R"
        /// </summary>
        /// <param name="byVar1">Numero Identificador</param>
        /// <param name="strVar2">Número de embarque</param>
        /// <returns></returns>
        public int SetEmbarkNumber(String byVar1, String strVar2)
        {
            // The shipment number is cut to 20 characters but, unlike the other text fields, is
            // not passed through ToFiscalCharacters.
            String comando = "@SetEmbarkNumber" + "|" + byVar1 + "|" + strVar2.LimitMaxLength(20);
            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para la consulta del número de embarque, correspondiente a la impresión de los Retiros de Productor y en el resumen de embarque "R"
        /// </summary>
        /// <param name="byVar1">Numero Identificador</param>
        /// <returns></returns>
        public int GetEmbarkNumber(String byVar1)
        {
            String comando = "@GetEmbarkNumber" + "|" + byVar1;

            int nRetorno = IF_WRITE(comando);
            return nRetorno;
        }

        /// <summary>
        /// Este comando efectuará la apertura del cajón conectado a equipo.
        /// </summary>
        /// <returns></returns>
        public int OpenDrawer()
        {
            String comando = "@OpenDrawer";

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para la utilización del display que ofrece el equipo (si presenta) y puede usarse para ecos de operador (vendedor-cajero)
        /// </summary>
        /// <param name="byVar1"></param>
        /// <param name="strVar2"></param>
        /// <returns></returns>
        public int WriteDisplay(String byVar1, String strVar2)
        {
            // The display text is limited to 16 characters. byVar1 is inserted raw.
            String comando = "@WriteDisplay" + "|" + byVar1 + "|" + strVar2.LimitMaxLength(16).ToFiscalCharacters();

            int nRetorno = IF_WRITE(comando);

            return nRetorno;
        }

        /// <summary>
        /// Este comando está previsto para la sincronización vía cable Ethernet y por interfaces opcionales de otros equipos con un procesador, como ser una impresora fiscal.
        /// </summary>
        /// <returns></returns>
        public int Sincro()
        {
            String comando = "@Sincro";
            int nRetorno = IF_WRITE(comando);
            return nRetorno;
        }

        #region "Metodos privados"


        /// <summary>
        /// Turns a hex status word into a bit string padded to four bits per hex digit. For
        /// example, "0600" parses to 1536, which is "11000000000" (11 digits), and padding makes it
        /// "0000011000000000" (16 digits). Text that is not hex, or more than eight hex digits,
        /// makes Convert.ToInt32 throw.
        /// </summary>
        private static String hex2binary(String hexvalue)
        {
            String binval = Convert.ToString(Convert.ToInt32(hexvalue, 16), 2);
            while (binval.Length < hexvalue.Length * 4)
            {
                // Padding keeps the index-to-bit mapping fixed. Without it, leading zero bits
                // would be dropped and every index the callers use would point at the wrong bit.
                binval = "0" + binval;
            }
            return binval;
        }


        private static FiscalError GetPrinterError(String errCode)
        {
            String binary = hex2binary(errCode);
            // With a four-digit hex word the string has 16 characters, so index 15 is bit 0, the
            // lowest bit. Index f1 - n is bit n: f1 - 2 is bit 2, and f1 - 8 is bit 8. A word
            // shorter than four digits leaves the string shorter than 16, and these lookups throw
            // IndexOutOfRangeException.
            int f1 = 15;
            // The checks run from bit 2 upward and the first set bit decides the result. If
            // several error bits are set, only the lowest one is reported. Bit 7 is no error and
            // does not hide bit 8.
            if (binary[f1 - 2] == one)
                return FiscalError.ERROR_IMPRESORA;

            if (binary[(f1 - 3)] == one)
                return FiscalError.IMPRESORA_OFFLINE;

            if (binary[f1 - 4] == one)
                return FiscalError.SIN_PAPEL_DIARIO;

            if (binary[(f1 - 5)] == one)
                return FiscalError.SIN_PAPEL_TICKETS;

            if (binary[f1 - 6]== one)
                return FiscalError.BUFFER_IMPR_LLENO;

            if (binary[f1 - 7] == one && binary[f1 - 8] != one)
                return FiscalError.SIN_ERROR;

            if (binary[f1 - 8] == one)
                return FiscalError.TAPA_ABIERTA;

            return FiscalError.SIN_ERROR;
        }

        private StatusFiscal GetStatusFiscal(String errCode)
        {
            String binary = hex2binary(errCode);
            // Same layout as GetPrinterError: binary[f1] is bit 0 and binary[f1 - 11] is bit 11.
            // Bits 0, 1, 3 to 7 and 11 are checked in that order, and the first one set is the
            // only one returned.
            int f1 = 15;
            // When both bit 0 and bit 11 are set, ERROR_MEMORIA_FISCAL is returned and ERROR_FECHA
            // is not visible to the caller.
            if (binary[f1] == one)
                return StatusFiscal.ERROR_MEMORIA_FISCAL;

            if (binary[f1-1] == one)
                return StatusFiscal.ERROR_MEMORIA_TRABAJO;

            if (binary[f1 - 3] == one)
                return StatusFiscal.COMANDO_DESCONOCIDO;

            if (binary[f1 - 4] == one)
                return StatusFiscal.DATOS_INVALIDOS;

            if (binary[f1 - 5]== one)
                return StatusFiscal.COMANDO_NO_VALIDO;

            if (binary[f1 - 6]== one)
                return StatusFiscal.DESBORDE_DEL_TOTAL;

            if (binary[f1 - 7]== one)
                return StatusFiscal.MEMORIA_FISCAL_LLENA;

            if (binary[f1 - 11] == one)
                return StatusFiscal.ERROR_FECHA;

            return StatusFiscal.SIN_ERROR;
        }

        private Boolean HayCanceladoAnteriorSiDocCerrado(string statusDocumento)
        {
            String binary = hex2binary(statusDocumento);
            int f1 = 15;
            // Bit 0 of the document status word, the one read from response field 6. It is
            // combined with DocumentoAbierto in StatusResponse.UltimoDocCancelado.
            if (binary[f1-0] == one)
                return true;
            return false;
        }

        private Boolean HayDocumentoFiscalAbierto(String statusFiscalData)
        {
            String binary = hex2binary(statusFiscalData);
            int f1 = 15;
            // Bit 12 of the fiscal status word.
            if (binary[f1 - 12] == one)
                return true;
            return false;
        }

        private Boolean HayDocumentoAbierto(String statusFiscalData)
        {
            String binary = hex2binary(statusFiscalData);
            int f1 = 15;
            // Bit 13 of the fiscal status word. It is also used by
            // StatusResponse.UltimoDocCancelado.
            if (binary[f1 - 13] == one)
                return true;
            return false;
        }

        #endregion
    }

    /// <summary>
    /// Filled only by DalralorTick.StatusRequest. The setters are internal, so code outside this
    /// assembly can read the values but not change them.
    /// </summary>
    public class StatusResponse
    {
        public String UltimaFacturaB { get; internal set; }
        public String UltimaFacturaA { get; internal set; }
        public String UltimaNCB { get; internal set; }
        public String UltimaNCA { get; internal set; }
        public FiscalError ErrorImpresora { get; internal set; }        
        public StatusFiscal StatusFiscal { get; internal set; }
        /// <summary>
        /// True only when no document is open and bit 0 of the document status word is set. While a
        /// document is open this is always false, whatever that bit says.
        /// </summary>
        public Boolean UltimoDocCancelado { get { return (!DocumentoAbierto && CanceladoAnteriorSiDocCerrado); } }

        public override string ToString()
        {
            return String.Format("FB: {0} FA: {1} N/C B: {2} N/C A:{3}", UltimaFacturaB, UltimaFacturaA, UltimaNCB, UltimaNCA);
        }

        public List<String> Alertas { get; set; }
        public Boolean DocumentoAbierto { get; set; }
        public Boolean DocumentoFiscalAbierto { get; set; }
        internal Boolean CanceladoAnteriorSiDocCerrado { get; set; }
    }

    /// <summary>
    /// Filled only by DalralorTick.GetInitData. PuntoVenta is the only field parsed to a number; the
    /// rest keep the printer's text as it was returned.
    /// </summary>
    public class InitDataResponse
    {
        public String CUIT { get; internal set; }
        public String Razon_Social { get; internal set; }
        public String NumeroSerie { get; internal set; }
        public String FechaInicialización { get; internal set; }
        public Int32 PuntoVenta { get; internal set; }        
        public String NumIngresosBrutos { get; internal set; }
        public String FechaInicioActividades { get; internal set; }
        public String ResponsabilidadIVA { get; internal set; }

        public override string ToString()
        {
            return String.Format("PV: {0} Serie: {1} - {2} CUIT: {3}", PuntoVenta, NumeroSerie, Razon_Social, CUIT);
        }
    }
}
