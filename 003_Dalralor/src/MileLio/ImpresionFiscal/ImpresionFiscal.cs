/*
 * Drives a fiscal printer through DalralorTick to print invoices and credit notes, non-fiscal
 * exchange tickets and X/Z daily closes, and to read status, init data and the last document
 * number. Only printer model "715" is handled; any other model ends in
 * ErrorDeProgramacionException. Each method that talks to the printer opens its own DalralorTick
 * instance on the given port inside a using block, so no connection outlives a call. The only
 * instance state is Display, which is passed to most print commands. PrintFactura validates the
 * invoice, writes trailer and customer data, opens the document, prints items, rounding,
 * surcharge, a general discount and tenders, then closes it and reads the new number back from
 * status.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Dalralor;
using MileLio.Commons.Exceptions;
using MileLio.Commons.Interfaces;
using MileLio.Commons.Utils;

namespace MileLio.ImpresionFiscal
{
    public class ImpresionFiscal : Imprimible
    {
        /// <summary>
        /// Display value passed to every print command that takes one. It starts as "0" and is
        /// replaced by the first custom property's value.
        /// </summary>
        private string Display = "0";
        /// <summary>
        /// Footer lines go into trailer slots 11 through 20 inclusive, so at most 10 lines reach
        /// the printer and any extra lines are dropped.
        /// </summary>
        const short TrailerStartLine = 11;
        const short TrailerMaxLines = 20;
        /// <summary>
        /// After four tender lines have been printed, all remaining payments are summed into one
        /// "OTROS" line.
        /// </summary>
        const int MAX_TOTAL_TENDER_LINES = 4;
        /// <summary>
        /// Threshold on the total including VAT, and on the sum of positive lines, used to pick
        /// letter "B" over "T" and to decide when generic customer data is sent.
        /// </summary>
        const int MAX_TOTAL_SIN_CLIENTE = 1000;
        /// <summary>
        /// Documents whose positive lines add up to this amount or more are refused before the port
        /// is opened.
        /// </summary>
        const int MAX_TOTAL_MONTO = 10000;
        /// <summary>
        /// Number of decimals that prices, discounts, rounding and surcharge are rounded to before
        /// they are sent to the printer.
        /// </summary>
        private const int CIFRAS_REDONDEO = 2;

        /// <summary>
        /// StatusRequest throws if the printer reports an error. Otherwise the last invoice or
        /// credit-note number is picked by document kind and VAT condition, and then parsed. The
        /// Serie is the POS number zero-padded to four digits; for example, POS 7 gives "0007".
        /// </summary>
        public override RetornoPrintFactura GetLastPrintedDocument(CondicionIVA condicionIVA, bool esDevolucion, string printerModelo, string printerPuerto, long nroPos)
        {
            StatusResponse statusResponse = StatusRequest(printerModelo, printerPuerto);

            return new RetornoPrintFactura() { Numero = GetNumeroComprobante(statusResponse, esDevolucion, condicionIVA).ToString(), Serie = nroPos.ToString().PadLeft(4, '0') };
        }

        public override long GetImprimibleID() { return 3; }

        public override string GetDisplayName()
        {
            return "Impresión Fiscal";
        }

        public override bool PrintFacturaRetornaNroFactura
        {
            get { return true; }
        }

        /// <summary>
        /// A single text-box property is offered, and its value is later stored in Display by
        /// SetCustomizableProperties.
        /// </summary>
        public override List<Tuple<string, ImprimibleCustomPropertyType>> GetCustomizableProperties()
        {
            var PropertiesList = new List<Tuple<string, ImprimibleCustomPropertyType>>();
            PropertiesList.Add(new Tuple<string, ImprimibleCustomPropertyType>("Display [0/1/2]", ImprimibleCustomPropertyType.TextBox));
            return PropertiesList;
        }

        /// <summary>
        /// Only the first tuple's value is used, and it is not validated. A null or empty list
        /// leaves Display unchanged.
        /// </summary>
        public override void SetCustomizableProperties(List<Tuple<string, string>> properties)
        {
            if (properties != null)
            {
                if (properties.Count > 0)
                    Display = properties[0].Item2;

            }
        }


        /// <summary>
        /// Returns the number the printer assigned, read from status after the document is closed.
        /// The validations for model "715" run before any port is opened, so a rejected invoice
        /// leaves the printer untouched.
        /// </summary>
        public override RetornoPrintFactura PrintFactura(IFactura factura, int numeroVia, string textoVia, string printerName, List<string> footer, string printerModelo, string printerNroSerie, string printerPuerto, long nroPos)
        {
            // A null footer is treated as an empty list, so the Wrap call below always has a list
            // to work on.
            if (footer == null)
                footer = new List<string>();

            // The trailer is built in this order: reference, seller, the invoice message wrapped
            // at 40 characters with '#', then the caller's footer wrapped at 40. Only the first 10
            // of these lines fit the trailer slots.
            List<string> itemsFooter = new List<string>();
            itemsFooter.Add("Ref fact: {0}".FillArguments(factura.Referencia));
            itemsFooter.Add("Vend: {0} {1}".FillArguments(factura.VendedorNumero, factura.VendedorNombreUsuario));

            if (!string.IsNullOrWhiteSpace(factura.Mensaje))
            {
                itemsFooter.AddRange(factura.Mensaje.Wrap(40, '#'));
            }

            itemsFooter.AddRange(footer.Wrap(40));

            footer = itemsFooter;

            switch (printerModelo)
            {

                // A credit note must name the invoice it cancels, because that number is later
                // sent with SetEmbarkNumber.
                case "715":
                    if (factura.TipoDocumentoEsDevolucion && factura.NroFacturaAnulacion.IsNullOrWhiteSpace())
                        throw new ErrorDeProgramacionException("Se debe indicar en número de factura que anula en las notas de crédito.");

                    // HayIvaNegativo compares VAT per rate after the general discount. If any rate
                    // nets below zero, the invoice is refused with a message telling the user to
                    // split it.
                    if (HayIvaNegativo(factura))
                        throw new BusinessException("Error en factura fiscal. No puede realizar devoluciones con valores de IVA los cuales resulten negativos.\nElimine esta factura, luego realice una Nota de Crédito por las devoluciones y una Factura por la Venta.");

                    // Only positive-quantity lines count toward this limit, so returns do not
                    // lower the amount being checked.
                    if (SumaArticulosPositivosSinDtos(factura) >= MAX_TOTAL_MONTO)
                        throw new BusinessException("Error en factura fiscal. No puede emitir un comprobante mayor a {0}. \nDebe eliminar esta factura ({1})".FillArguments(MAX_TOTAL_MONTO, factura.SerieYNroInterno));

                    // Any exception whose message contains "Error en la respuesta de la impresora
                    // fiscal" becomes an ALARM BusinessException asking the user to check the
                    // printer. All other exceptions are rethrown as they are.
                    try
                    {
                        using (var impr = DalralorTick.OpenInstance(printerPuerto, 9600))
                        {
                            // Sincro is sent before any other command on the new connection.
                            impr.Sincro();

                            // The trailer is reset and refilled before the document is opened, so
                            // the footer printed belongs to this document.
                            impr.InicializarTrailer();
                            SetTrailer(footer, TrailerStartLine, TrailerMaxLines, impr);

                            // For a sale to a Responsable Inscripto the letter is "A"; for other
                            // sales it is "T", or "B" once the total including VAT reaches 1000.
                            // For example, 999.99 gives "T" and 1000.00 gives "B". Credit notes
                            // use "R" for a Responsable Inscripto and "S" otherwise.
                            string letraDoc = "";
                            if (!factura.TipoDocumentoEsDevolucion)
                            {
                                if (factura.TipoDocumentoCondicionIVA == CondicionIVA.RESPONSABLE_INSCRIPTO_IVA)
                                    letraDoc = "A";
                                else
                                {
                                    letraDoc = "T";//automático para clientes, letra B, C o T segun el precio final con impuestos
                                    if (factura.TotalFinalIVAIncl >= MAX_TOTAL_SIN_CLIENTE)
                                        letraDoc = "B"; //multiple impositivos
                                }
                            }
                            else
                            {
                                if (factura.TipoDocumentoCondicionIVA == CondicionIVA.RESPONSABLE_INSCRIPTO_IVA)
                                    letraDoc = "R";
                                else
                                    letraDoc = "S";
                            }

                            // El nro de registro impositivo es requerido para facturas A.
                            if (factura.TipoDocumentoCondicionIVA == CondicionIVA.RESPONSABLE_INSCRIPTO_IVA &&
                                string.IsNullOrWhiteSpace(factura.NumRegImpositivo))
                                throw new ErrorDeProgramacionException("No se controló ingreso el numero de registro impositivo en un documento a Resp. Inscripto");

                            // Together with the previous check, this enforces that a tax register
                            // number is present exactly when the VAT condition is Responsable
                            // Inscripto.
                            if (factura.TipoDocumentoCondicionIVA != CondicionIVA.RESPONSABLE_INSCRIPTO_IVA &&
                               !string.IsNullOrWhiteSpace(factura.NumRegImpositivo))
                                throw new ErrorDeProgramacionException("No se puede ingresar el número de registro impositivo en un documento a NO Resp. Inscripto");

                            // Explicit customer data is sent when there is a client name or a
                            // register number. Otherwise the else branch may send a generic
                            // consumer.
                            if (!string.IsNullOrWhiteSpace(factura.ClienteString) ||
                                !string.IsNullOrWhiteSpace(factura.NumRegImpositivo))
                            {
                                // Type "C" with the register number is used when one exists.
                                // Otherwise type "2" is used with the client's document number.
                                var tipoTributarioCliente = string.IsNullOrWhiteSpace(factura.NumRegImpositivo) ? "2" : "C"; //para C tengo que pasar CUIT en 3er param, para D DNI, para E L.E., para L L.C., para P Pasaporte
                                var nroCliente = string.IsNullOrWhiteSpace(factura.NumRegImpositivo) ? factura.ClienteNroDocumento : factura.NumRegImpositivo; //el nro de documento varia según el tipo (dni, lc, etc.)

                                // Spaces, dots, dashes and slashes are stripped, and
                                // ToUniversalCharacters is applied, before the number goes to the
                                // printer.
                                if (nroCliente != null)
                                    nroCliente = nroCliente.QuitSpaces_Dots_Dash().ToUniversalCharacters().Replace("/", ""); //debe ser sin puntos ni guiones

                                // Without a register number, the type drops to "3" when the
                                // document has any non-digit character or its type is PASAPORTE,
                                // compared case-insensitively after trimming. For example,
                                // "AB123456" gives type "3".
                                if (string.IsNullOrWhiteSpace(factura.NumRegImpositivo) && nroCliente != null &&
                                   (!nroCliente.IsDigitsOnly() ||
                                    (factura.ClienteTipoDocIdentidad.EqualsIgnoreCaseTrimmed("PASAPORTE"))))
                                    tipoTributarioCliente = "3"; //nunca podria ser cuit

                                // Only type "C" numbers are CUIT-checked. A failed check raises a
                                // BusinessException carrying the validator's message.
                                if (tipoTributarioCliente == "C")
                                {
                                    var resultValidacionDoc = nroCliente.ValidarCUIT();
                                    if (!resultValidacionDoc.IsValid)
                                        throw new BusinessException(resultValidacionDoc.Message);
                                }

                                // A null document number with type "2" is replaced by type "3" and
                                // number "1". This cannot happen with type "C", because there the
                                // number is the non-blank register number.
                                if (nroCliente == null && tipoTributarioCliente == "2")//Porque no puedo pasar una doc con nro null y "2" o "C"...
                                {
                                    tipoTributarioCliente = "3";
                                    nroCliente = "1";
                                }

                                // The responsibility argument is "C" without a register number and
                                // "I" with one. A missing address is sent as "-".
                                impr.SetCustomerData(factura.ClienteString, nroCliente, string.IsNullOrWhiteSpace(factura.NumRegImpositivo) ? "C" : "I", tipoTributarioCliente, factura.Direccion ?? "-");
                            }
                            else
                            {
                                // With no client, the generic "C.Final" customer is sent for
                                // credit notes, when the positive lines sum to 999 or more, or
                                // when that sum is under 1000 but the total is 999 or more. For
                                // example, positives 500 and total 500 send nothing, while
                                // positives 998 and total 999 send it.
                                decimal totalSumaPositivosSinDtos = SumaArticulosPositivosSinDtos(factura);

                                if (factura.TipoDocumentoEsDevolucion ||
                                    totalSumaPositivosSinDtos >= 999 ||
                                    (totalSumaPositivosSinDtos < MAX_TOTAL_SIN_CLIENTE && factura.TotalFinalIVAIncl >= 999)) //Porque si no se pasa nada en el vector de datos del cliente te pone todo a "DESCONOCIDO". Y la impresora valida que si el tipo tributario es "2" tiene que tener doc
                                    impr.SetCustomerData("C.Final", "1", "C", "2", "-");
                            }

                            //Arrancar a imprimir
                            if (factura.TipoDocumentoEsDevolucion)
                            {
                                // A credit note carries embark number "1" with the cancelled
                                // invoice number and opens as a DNFH; a sale opens a fiscal
                                // receipt. Both use the letter chosen above.
                                impr.SetEmbarkNumber("1", factura.NroFacturaAnulacion); //setear embarque sólo para NC
                                impr.OpenDNFH(letraDoc, "T");
                            }
                            else
                                impr.OpenFiscalReceipt(letraDoc, "T");

                            //orden muy importante que sean primero las ventas y despues las devoluciones para que la impresora no imprima mal
                            List<IFacturaLinea> lineas = OrdenarLineasFactura_PrimeroVentas_LuegoDevoluciones(factura);
                            // This flag makes rounding and surcharge print exactly once. Because
                            // lines are sorted by quantity descending, they print just before the
                            // first negative line, or after the loop if there is none.
                            bool isRecargoImprimido = false;
                            // True only when the general discount percentage is positive and the
                            // invoice has at least one returned line and at least one voucher
                            // line. In that case returned lines are reduced by their share of the
                            // general discount.
                            bool hayDtoGeneral = FacturaTieneValesDevolucionesYDescuentoGeneral(factura);
                            // Starts at minus the invoice's total discounts; per-line discounts
                            // printed below are added back. For example, total discounts 30 and
                            // one line discount of 10 leave -20, which is printed at the end as a
                            // general discount of 20.
                            decimal descuentoAcumulado = -1 * factura.TotalDescuentos;

                            foreach (var l in lineas)
                            {
                                if (!isRecargoImprimido)
                                {
                                    if (l.Cantidad < 0)
                                    {
                                        isRecargoImprimido = true;
                                        ImprimirRedondeoYRecargos(factura, impr);
                                    }
                                }

                                // The item description is limited to 20 characters.
                                String desc = l.TextoLinea.LimitMaxLength(20, true);
                                // A payment-voucher line is labelled "<ValeID> PAGO VALE". Its
                                // value is read by reflection, so the line's runtime type must
                                // expose a property named ValeID.
                                if (l.IsValeMedioPago)
                                {
                                    desc = "{0} PAGO VALE".FillArguments(l.GetType().GetProperty("ValeID").GetValue(l, null));
                                }
                                else if (l.IsValeAutoGenerado || l.IsVale)
                                {
                                    // Other voucher lines first print a fiscal text "<ID> (*)"
                                    // read by reflection from an ID property, then use the product
                                    // name as the item description.
                                    var TicketName = l.GetType().GetProperty("ID").GetValue(l, null) + "";
                                    var DescFiscalLine = string.Format("{0} (*)", TicketName);
                                    impr.PrintFiscalText(DescFiscalLine, Display, true);
                                    desc = l.NombreProducto;
                                }


                                // A blank description falls back to the SKU code.
                                if (desc.IsNullOrWhiteSpace())
                                    desc = l.CodigoSKU;

                                // Quantities below -1 are prefixed to the description; for
                                // example, -3 gives "[-3] " followed by the text. A quantity of
                                // exactly -1 gets no prefix.
                                if (l.Cantidad < -1)
                                    desc = "[" + l.Cantidad + "] " + desc;

                                // Lines with quantity zero or more print as items. The price is
                                // the unit price including tax, rounded to two decimals and sent
                                // as an absolute value, with the line's tax rate.
                                if (l.Cantidad >= 0)
                                {  //vale devolucion no se imprime
                                    impr.PrintLineItem(desc, l.Cantidad, System.Math.Abs(System.Math.Round((double)l.PrecioUnitarioImpuestoInc, CIFRAS_REDONDEO)), (double)l.Impuesto, "M", "0.0", Display, "T");

                                    // The discount is the rounded unit price times the quantity
                                    // minus the line total; for example, 100.00 × 2 − 180.00 =
                                    // 20.00, printed as "Dto 10.00%". If the printer rejects it,
                                    // the same discount is retried 0.01 lower with an " FX" label
                                    // suffix.
                                    if (l.DescuentoUsuarioYPromoReglas > 0)
                                    {
                                        decimal descPrecioLinea;
                                        descPrecioLinea = (decimal)(System.Math.Round((double)l.PrecioUnitarioImpuestoInc, CIFRAS_REDONDEO) * l.Cantidad) - l.TotalLinea;
                                        try
                                        {
                                            impr.LastItemDiscount(string.Format("Dto {0:0.00}%", l.DescuentoUsuarioYPromoReglas), System.Math.Abs(System.Math.Round((double)descPrecioLinea, CIFRAS_REDONDEO)), "m", Display, "T");
                                        } catch (Exception) { impr.LastItemDiscount(string.Format("Dto {0:0.00}% FX", l.DescuentoUsuarioYPromoReglas), System.Math.Abs(System.Math.Round((double)descPrecioLinea - 0.01, CIFRAS_REDONDEO)), "m", Display, "T"); }
                                        // The rounded line discount is added to the running total,
                                        // so it is not printed a second time as part of the
                                        // general discount.
                                        descuentoAcumulado = descuentoAcumulado + System.Math.Round(descPrecioLinea, CIFRAS_REDONDEO);
                                    }
                                }
                                else
                                {
                                    // Lines with negative quantity are sent as ReturnRecharge
                                    // using the absolute rounded line total. A result under 0.001
                                    // is not printed at all.
                                    var importe = System.Math.Abs(System.Math.Round((double)l.TotalLinea, CIFRAS_REDONDEO));
                                    // For example, a line total of -50 with a 10% general discount
                                    // gives impLinea = -50 × 0.10 × -1 = 5. The printed amount
                                    // becomes 50 − 5 = 45, and 5 is taken off the running
                                    // discount.
                                    if (hayDtoGeneral && !l.IsValeMedioPago)
                                    {
                                        //NOTA: En lineas que no son vales de pago el total de la linea está tomado ya con el descuento general pero los vales tienen el importe completo, no descontado.
                                        var impLinea = (double)l.TotalLinea * (factura.DescuentoTotalPorcentajeSinConsiderarVales / 100.0) * -1;
                                        descuentoAcumulado -= System.Convert.ToDecimal(impLinea);

                                        //Además el dto. especial de cada linea (dto carta) no está tomado por lo que debo sumarselo a la linea igual que el total de descuentos
                                        descuentoAcumulado -= (l.PrecioLineaImpuestoInc * ((l.DescuentoUsuarioYPromoReglas / 100) * -1));
                                        importe -= impLinea;
                                    }
                                    else
                                    {
                                        // Without the combined general-discount case, only the
                                        // line's own percentage discount moves the running total;
                                        // the printed amount stays the full line total.
                                        var impLinea = l.PrecioLineaImpuestoInc * ((l.DescuentoUsuarioYPromoReglas / 100) * -1);//Importante poner el importe solo si se calcula dto
                                        descuentoAcumulado -= impLinea;
                                    }

                                    if (System.Math.Abs(importe) > 0.001)
                                        impr.ReturnRecharge(desc, System.Convert.ToDouble(importe), (double)l.Impuesto, "m", "0.0", Display, "T", "B");
                                }
                            }

                            // Reached when no line had a negative quantity, so rounding and
                            // surcharge go after all the items.
                            if (!isRecargoImprimido)
                            {
                                isRecargoImprimido = true;
                                ImprimirRedondeoYRecargos(factura, impr);
                            }


                            // The remainder is rounded to two decimals, and a general discount is
                            // printed only when its magnitude is at least 0.01.
                            descuentoAcumulado = System.Math.Round(descuentoAcumulado, CIFRAS_REDONDEO);
                            if (System.Math.Abs(descuentoAcumulado) >= 0.01m)
                            {
                                // When the total is zero or equals the rounding, a value within
                                // 0.1 of an integer is snapped to it, then one within 0.6 of
                                // TotalDescuentos is replaced by it. For example, -19.95: the
                                // ceiling -19 is 0.95 away and left, the floor -20 is 0.05 away
                                // and taken.
                                if (factura.TotalFinalIVAIncl == factura.Redondeo || factura.TotalFinalIVAIncl == 0)
                                {
                                    decimal diferencia = System.Math.Abs(System.Math.Ceiling(descuentoAcumulado) - descuentoAcumulado);
                                    if (diferencia < 0.1M && diferencia > 0)
                                        descuentoAcumulado = System.Math.Ceiling(descuentoAcumulado);

                                    diferencia = System.Math.Abs(System.Math.Floor(descuentoAcumulado) - descuentoAcumulado);
                                    if (diferencia < 0.1M && diferencia > 0)
                                        descuentoAcumulado = System.Math.Floor(descuentoAcumulado);

                                    diferencia = System.Math.Abs(factura.TotalDescuentos - System.Math.Abs(descuentoAcumulado));
                                    if (diferencia < 0.6m && diferencia > 0)
                                        descuentoAcumulado = factura.TotalDescuentos;
                                }

                                // The discount is sent as an absolute amount, with a label showing
                                // the general percentage that ignores vouchers.
                                if (descuentoAcumulado != 0)
                                    impr.GeneralDiscount("Dto s/prod {0:0.00}%".FillArguments(factura.DescuentoTotalPorcentajeSinConsiderarVales), (double)System.Math.Abs(descuentoAcumulado), "m", Display, "T");
                            }


                            // Counts the tender lines printed so far. Payments whose description
                            // starts with "VUELTO" (compared in upper case) are skipped and not
                            // counted.
                            var i = 0;
                            foreach (var pago in factura.IFacturaMediosPagoSinVales)
                            {
                                if (pago.Descripcion != null && pago.Descripcion.ToUpper().StartsWith("VUELTO"))
                                    continue;

                                string tempMoneda = "";
                                // The payment's currency symbol is appended only when it differs
                                // from the invoice's currency.
                                if (pago.MonedaSimbolo != factura.MonedaSimbolo)
                                    tempMoneda = " (" + pago.MonedaSimbolo + ")";

                                //Payment lines above 5 is not allowed (unless you use 2) and see also the MAX_TOTAL_TENDER_LINES
                                if (i == MAX_TOTAL_TENDER_LINES) //Limita la cantidad de lineas a 4.
                                {
                                    // From the fifth printable payment on, every payment from this
                                    // one to the end, except "VUELTO" ones, is converted to
                                    // invoice currency and summed into one "OTROS" line, and the
                                    // loop stops. For example, six payments of 10 give four lines
                                    // plus "OTROS" 20.
                                    decimal total = 0;
                                    List<IFacturaMedioPago> mediosPago = factura.IFacturaMediosPagoSinVales;
                                    // The sum starts at this payment's place in the full list, so
                                    // no payment printed above is counted again.
                                    for (int j = mediosPago.IndexOf(pago); j < mediosPago.Count; j++)
                                    {
                                        if (mediosPago[j].Descripcion == null || !mediosPago[j].Descripcion.ToUpper().StartsWith("VUELTO"))
                                            total += mediosPago[j].Monto * mediosPago[j].ValorCotizacion / factura.ValorCotizacion;
                                    }

                                    impr.TotalTender("OTROS" + tempMoneda, System.Convert.ToDouble(total), "T", Display);
                                    break;
                                }

                                string descPago = "";
                                // Cash (E) uses the payment type description. Ch, CC and V use the
                                // payment's own description. TC and any other type join both with
                                // a space.
                                switch (pago.TipoMPago)
                                {
                                    case TipoMPago.E:
                                        descPago = pago.TipoMedioPagoDesc;
                                        break;
                                    case TipoMPago.Ch:
                                        descPago = pago.Descripcion;
                                        break;
                                    case TipoMPago.TC:
                                        descPago = pago.TipoMedioPagoDesc + " " + pago.Descripcion;                                           
                                        break;
                                    case TipoMPago.CC:
                                        descPago = pago.Descripcion;
                                        break;
                                    case TipoMPago.V:
                                        descPago = pago.Descripcion;
                                        break;
                                    default:
                                        descPago = pago.TipoMedioPagoDesc + " " + pago.Descripcion;
                                        break;
                                }
                                // The amount is converted to invoice currency as Monto ×
                                // ValorCotizacion / factura.ValorCotizacion. For example, 10 at
                                // rate 1000 on an invoice at rate 1 prints 10000.
                                impr.TotalTender(descPago + tempMoneda, System.Convert.ToDouble((pago.Monto * pago.ValorCotizacion / factura.ValorCotizacion)), "T", Display);

                                i++;
                            }

                            // The close command matches how the document was opened:
                            // CloseFiscalReceipt for sales and CloseDNFH for credit notes.
                            if (!factura.TipoDocumentoEsDevolucion)
                                impr.CloseFiscalReceipt();
                            else
                                impr.CloseDNFH();

                            // Status is read after closing. If the error flag is set, an exception
                            // is thrown (after a debugger break when one is attached), and no
                            // number is returned.
                            Tuple<bool, StatusResponse> statusResp = impr.StatusRequest();
                            StatusResponse statusRes = statusResp.Item2;

                            if (statusResp.Item1)
                            {
                                if (System.Diagnostics.Debugger.IsAttached)
                                    System.Diagnostics.Debugger.Break();

                                throw new ErrorDeProgramacionException("No implementado el manejo de errores fiscales");
                            }

                            // The number is chosen by the same sale/credit-note and A/B rules as
                            // GetNumeroComprobante, but is returned as the raw string without
                            // parsing.
                            if (!factura.TipoDocumentoEsDevolucion)
                            {
                                if (factura.TipoDocumentoCondicionIVA == CondicionIVA.RESPONSABLE_INSCRIPTO_IVA)
                                    return new RetornoPrintFactura() { Numero = statusRes.UltimaFacturaA, Serie = nroPos.ToString().PadLeft(4, '0') };
                                else
                                    return new RetornoPrintFactura() { Numero = statusRes.UltimaFacturaB, Serie = nroPos.ToString().PadLeft(4, '0') };
                            }
                            else
                            {
                                if (factura.TipoDocumentoCondicionIVA == CondicionIVA.RESPONSABLE_INSCRIPTO_IVA)
                                    return new RetornoPrintFactura() { Numero = statusRes.UltimaNCA, Serie = nroPos.ToString().PadLeft(4, '0') };
                                else
                                    return new RetornoPrintFactura() { Numero = statusRes.UltimaNCB, Serie = nroPos.ToString().PadLeft(4, '0') };
                            }
                        }//using
                    }
                    catch (Exception ex)
                    {
                        if (ex.Message.Contains("Error en la respuesta de la impresora fiscal"))
                        {
                            throw new BusinessException("Error en la comunicación con la impresora Fiscal." +
                                                 "\nCompruebe que está encendida, con papel y conectada al PC", ExceptionType.ALARM);
                        }
                        else
                            throw;
                    }
            }

            // Reached for any printer model other than "715".
            throw new ErrorDeProgramacionException("No está implementada la impresión de factura fiscal para el modelo de impresora: " + printerModelo);
        }

        /// <summary>
        /// Writes one line per slot from primerLinea up to maxLinea inclusive, stopping at the
        /// first line that would pass maxLinea. An empty list writes nothing.
        /// </summary>
        private void SetTrailer(List<string> headerFooter, short primerLinea, short maxLinea, DalralorTick impr)
        {
            short lineaHdrFtr = primerLinea;
            foreach (var line in headerFooter)
            {
                if (lineaHdrFtr <= maxLinea)
                {
                    impr.SetHeaderTrailer(lineaHdrFtr, line);
                }
                else
                {
                    break;
                }
                lineaHdrFtr++;
            }
        }

        /// <summary>
        /// Sums TotalLinea over lines with a positive quantity, which gives 0 when there are none.
        /// Discount lines are not involved, since each line's own total is used.
        /// </summary>
        private decimal SumaArticulosPositivosSinDtos(IFactura factura)
        {
            return factura.LineasReales.Where(l => l.Cantidad > 0).Sum(x => x.TotalLinea);
        }

        public override bool LastDocumentPrintedOK(string printerModelo, string printerPuerto)
        {
            return UltimoComprobanteImpresoOK(printerModelo, printerPuerto);
        }

        /// <summary>
        /// Returns true or throws, because StatusRequest throws on any reported printer error or on
        /// an unsupported model.
        /// </summary>
        public override bool GetStatus(string printerModelo, string printerPuerto)
        {
            StatusRequest(printerModelo, printerPuerto);
            return true;
        }

        /// <summary>
        /// Voucher lines and lines with quantity zero or less are skipped. In per-article mode one
        /// ticket is printed for each unit, showing quantity 1; for example, quantity 3 gives three
        /// tickets. Otherwise a single ticket lists every remaining line with its quantity.
        /// </summary>
        public override void PrintTicketCambio(IFactura factura, string printerName, bool imprimir1PorArticulo,  List<string> header, List<string> footer, string printerModelo, string printerNroSerie, string printerPuerto)
        {
            switch (printerModelo)
            {
                case "715":
                    using (var impr = DalralorTick.OpenInstance(printerPuerto, 9600))
                    {
                        try
                        {
                            impr.Sincro();

                            if (imprimir1PorArticulo)
                            {
                                foreach (var l in factura.LineasReales)
                                {
                                    if (l.IsVale || l.IsValeAutoGenerado || l.IsValeMedioPago)
                                        continue;

                                    if (l.Cantidad <= 0)
                                    {
                                        continue;
                                    }

                                    for (int i = 0; i < l.Cantidad; i++)
                                    {
                                        var lineasFacturasPrint = new List<IFacturaLinea>();
                                        lineasFacturasPrint.Add(l);

                                        PrintTicketDeCambioPrivate(impr, factura, header, footer, lineasFacturasPrint, false);
                                    }
                                }
                            }
                            else
                            {
                                List<IFacturaLinea> lineasFacturasPrint = new List<IFacturaLinea>();
                                foreach (var l in factura.LineasReales)
                                {
                                    if (l.IsVale || l.IsValeAutoGenerado || l.IsValeMedioPago)
                                        continue;

                                    if (l.Cantidad <= 0)
                                    {
                                        continue;
                                    }

                                    lineasFacturasPrint.Add(l);
                                }

                                PrintTicketDeCambioPrivate(impr, factura, header, footer, lineasFacturasPrint, true);
                            }
                        }
                        catch (Exception ex)
                        {
                            throw ex;
                        }
                        finally
                        {
                            // IF_CLOSE runs on success and on failure, before the using block
                            // disposes the instance.
                            impr.IF_CLOSE();
                        }
                    }
                    break;
                default:
                    throw new ErrorDeProgramacionException("No está implementada la impresión de ticket de cambio fiscal para el modelo de impresora: " + printerModelo);
            }
        }

        /// <summary>
        /// The trailer is reset, then a "Z" close is sent when cierreZ is true and an "X" close
        /// otherwise. No Sincro is sent first.
        /// </summary>
        public override void RealizarCierre(bool cierreZ, string printerName, string printerModelo, string printerNroSerie, string printerPuerto, long nroPos)
        {
            switch (printerModelo)
            {
                case "715":
                    using (var impr = DalralorTick.OpenInstance(printerPuerto, 9600))
                    {
                        try
                        {
                            impr.InicializarTrailer();
                            impr.DailyClose(cierreZ ? "Z" : "X");
                        }
                        catch (Exception ex)
                        {
                            throw ex;
                        }
                    }
                    break;
                default:
                    throw new ErrorDeProgramacionException("No está implementada la impresión de cierre fiscal para el modelo de impresora: " + printerModelo);
            }

        }

        /// <summary>
        /// If the error flag is set, an ALARM BusinessException names ErrorImpresora when it is not
        /// SIN_ERROR, and StatusFiscal otherwise. Both this method and GetLastPrintedDocument rely
        /// on it.
        /// </summary>
        public StatusResponse StatusRequest(string printerModelo, string printerPuerto)
        {
            switch (printerModelo)
            {
                case "715":
                    using (var impr = DalralorTick.OpenInstance(printerPuerto, 9600))
                    {
                        try
                        {
                            var status = impr.StatusRequest();
                            StatusResponse statusResp = status.Item2;

                            if (status.Item1)
                            {
                                if (statusResp.ErrorImpresora != FiscalError.SIN_ERROR)
                                    throw new BusinessException("Error en impresora Fiscal: {0}".FillArguments(statusResp.ErrorImpresora), ExceptionType.ALARM);
                                else
                                    throw new BusinessException("Error en impresora Fiscal: {0}".FillArguments(statusResp.StatusFiscal), ExceptionType.ALARM);
                            }

                            return statusResp;
                        }
                        catch (Exception ex)
                        {
                            // This substring is shorter than the one PrintFactura checks, so any
                            // message containing it becomes a plain Exception asking the user to
                            // check the connection. Other exceptions are rethrown.
                            if (ex.Message.Contains("Error en la respuesta de la impresora"))
                                throw new Exception("Error en la comunicación con la impresora Fiscal. Compruebe que esté encendida y conectada correctamente.");
                            else
                                throw ex;
                        }
                    }
            }
            throw new ErrorDeProgramacionException("No está implementado StatusRequest para el modelo de impresora: " + printerModelo);
        }

        /// <summary>
        /// Reads status and then init data, and requires the printer's serial (compared
        /// case-insensitively) and point of sale to match the configuration. The status error flag
        /// is not checked here; the status is only used in the message when reading init data
        /// fails.
        /// </summary>
        public Tuple<StatusResponse, InitDataResponse> GetInitData(long nroPos, string printerModelo, string printerNroSerie, string printerPuerto)
        {
            switch (printerModelo)
            {
                case "715":
                    using (var impr = DalralorTick.OpenInstance(printerPuerto, 9600))
                    {
                        try
                        {
                            // status is read first so its ErrorImpresora is available if
                            // GetInitData throws.
                            Tuple<bool, StatusResponse> status = null;
                            InitDataResponse initData = null;
                            string versionImpresora = null;

                            status = impr.StatusRequest();

                            try
                            {
                                initData = impr.GetInitData();
                            }
                            catch
                            {
                                throw new BusinessException("Error en la impresora Fiscal: {0}".FillArguments(status.Item2.ErrorImpresora));
                            }

                            if (!(initData.NumeroSerie.ToUpper().Equals(printerNroSerie.ToUpper())))
                                throw new BusinessException("El número de serie de la impresora ({0}) no concuerda con el configurado ({1})".FillArguments(initData.NumeroSerie, printerNroSerie));

                            if (!(initData.PuntoVenta == nroPos))
                                throw new BusinessException("El número de Punto de Venta de la impresora ({0}) no concuerda con el número de POS ({1})".FillArguments(initData.PuntoVenta, nroPos));


                            // A failure while reading the version is swallowed, but an empty
                            // version is an alarm. After a swallowed failure, or when the text is
                            // not a number, the minimum-version check is skipped.
                            var versionStr = "";
                            try
                            {
                                versionImpresora = impr.GetPrinterVersion();
                                if (versionImpresora.IsNullOrEmpty())
                                    throw new BusinessException("Error al obtener la versión de la impresora fiscal.", ExceptionType.ALARM);

                                // The version is taken from the last 5 characters, with a comma
                                // read as a decimal point, and parsed with en-US culture and no
                                // thousands separators. A shorter string is taken whole.
                                versionStr = versionImpresora.Substring(Math.Max(0, versionImpresora.Length - 5)).Replace(',', '.');
                            }
                            catch (BusinessException) { throw; }
                            catch { }

                            double version;
                            if (!versionStr.IsNullOrEmpty() && Double.TryParse(versionStr, System.Globalization.NumberStyles.Any & ~System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.GetCultureInfo("en-US"), out version))
                            {
                                // For example, a version ending in "03,01" becomes "03.01", which
                                // parses as 3.01 and is refused, while "03.02" passes.
                                if (version < 3.02)
                                    throw new BusinessException("La version de la impresora debe ser mayor a 3.02. Actual {0}".FillArguments(versionImpresora));
                            }

                            // The status and init data are returned together to the caller.
                            return new Tuple<StatusResponse, InitDataResponse>(status.Item2, initData);
                        }
                        catch (Exception ex)
                        {
                            throw ex;
                        }
                    }
            }
            throw new ErrorDeProgramacionException("No está implementado StatusRequest para el modelo de impresora: " + printerModelo);
        }

        /// <summary>
        /// Returns false at once when all lines share one rate, and also for an invoice with no
        /// lines. Otherwise it groups by rate and voucher flag, scales non-voucher tax by (1 −
        /// general % / 100), then sums per rate. For example, at 10% off, a 21% sale with tax 21
        /// (18.9) plus a 21% voucher with tax -20 nets -1.1, which returns true.
        /// </summary>
        public static bool HayIvaNegativo(IFactura factura)
        {
            var tasasInfact = factura.LineasReales.Select(x => x.Impuesto).Distinct();

            //Comparar los importes iva agrupados por tasa porque podria ser que el total de lineas tenga iva 0 pero no cada una
            if (tasasInfact.Count() == 1)
                return false;

            List<Tuple<decimal, double>> listImportesPorTasa = factura.LineasReales.GroupBy(l => new Tuple<decimal, bool>(l.Impuesto, (l.IsVale || l.IsValeAutoGenerado || l.IsValeMedioPago))).Select(g => new Tuple<decimal, double>(g.Key.Item1, g.Sum(x => Convert.ToDouble(x.TotalImpuesto) * (g.Key.Item2 ? 1 : 1 - factura.DescuentoTotalPorcentajeSinConsiderarVales/ 100)))).ToList();//porque el valor de los vales viene con dto.gral aplicado incorrectamente

            var detalleImportePorTasa = listImportesPorTasa.GroupBy(s => s.Item1)
                                                 .Select(g => new Tuple<decimal, double>(g.Key, g.Sum(x => x.Item2)))
                                                 .ToList();

            // A rate counts as negative only when its sum, rounded to two decimals, is below zero,
            // so tiny negative residues do not trigger the refusal.
            var conImpuestoNegativo = detalleImportePorTasa.Where(x => Math.Round(x.Item2, CIFRAS_REDONDEO) < 0).ToList();

            if (conImpuestoNegativo.Count == 0)
                return false;

            return true;
        }

        /// <summary>
        /// Sends ConfigureControllerByOne("8", "N"). If that fails, the printer version is read and
        /// added to the error message together with the required version 3.02.
        /// </summary>
        public void ConfigureForNotSelfPrint(string printerModelo, string printerPuerto)
        {
            switch (printerModelo)
            {
                case "715":
                    using (var impr = DalralorTick.OpenInstance(printerPuerto, 9600))
                    {
                        try
                        {
                            try
                            {
                                impr.ConfigureControllerByOne("8", "N");
                            }
                            catch (Exception ex)
                            {
                                string version = impr.GetPrinterVersion();
                                throw new Exception(ex.Message + "\nVersión Fiscal Requerida: 3.02." + "\nVersión Fiscal Actual: " + version);
                            }
                        }
                        catch (Exception ex)
                        {
                            throw ex;
                        }
                    }
                    break;
                default:
                    throw new ErrorDeProgramacionException("No está implementado StatusRequest para el modelo de impresora: " + printerModelo);
            }
        }

        /// <summary>
        /// Throws on a reported printer error, like StatusRequest. Otherwise it returns true only
        /// when the last document was not cancelled and no document is still open.
        /// </summary>
        public bool UltimoComprobanteImpresoOK(string printerModelo, string printerPuerto)
        {
            switch (printerModelo)
            {
                case "715":
                    using (var impr = DalralorTick.OpenInstance(printerPuerto, 9600))
                    {
                        try
                        {
                            //foto del estado de la impresora
                            var status = impr.StatusRequest();
                            StatusResponse statusResp = status.Item2;

                            if (status.Item1)
                            {
                                if (statusResp.ErrorImpresora != FiscalError.SIN_ERROR)
                                    throw new BusinessException("Error en impresora Fiscal: {0}".FillArguments(statusResp.ErrorImpresora), ExceptionType.ALARM);
                                else
                                    throw new BusinessException("Error en impresora Fiscal: {0}".FillArguments(statusResp.StatusFiscal), ExceptionType.ALARM);
                            }

                            return !statusResp.UltimoDocCancelado && !statusResp.DocumentoAbierto;
                        }
                        catch (Exception ex)
                        {
                            if (ex.Message.Contains("Error en la respuesta de la impresora"))
                                throw new Exception("Error en la comunicación con la impresora Fiscal. Compruebe que esté encendida y conectada correctamente.");
                            else
                                throw ex;
                        }
                    }
            }

            throw new ErrorDeProgramacionException("No está implementado StatusRequest para el modelo de impresora: " + printerModelo);
        }

        /// <summary>
        /// All three conditions must hold: a positive general discount, at least one returned line,
        /// and at least one voucher line of any kind.
        /// </summary>
        private bool FacturaTieneValesDevolucionesYDescuentoGeneral(IFactura factura)
        {
            if (factura.DescuentoTotalPorcentaje > 0 && factura.LineasReales.Where(x => x.Cantidad < 0).Any() && factura.LineasReales.Where(x => x.IsVale || x.IsValeAutoGenerado || x.IsValeMedioPago).Any())
                return true;
            else
                return false;
        }

        /// <summary>
        /// Unlike PrintFactura, the trailer is reset and filled after the non-fiscal receipt is
        /// opened. The header is centred to 40 characters, and the footer is rebuilt from the
        /// invoice message followed by the given footer.
        /// </summary>
        private void PrintTicketDeCambioPrivate(DalralorTick impr, IFactura factura, List<string> header, List<string> footer, List<IFacturaLinea> lineasFacturas, bool useCantidad)
        {
            impr.OpenNonFiscalReceipt();

            impr.InicializarTrailer();

            if (header != null)
            {
                foreach (var line in header)
                {
                    impr.PrintNonFiscalText(line.CenterWithSpaces(40), Display, false, false);
                }
            }

            List<string> itemsFooter = new List<string>();
            if (!string.IsNullOrWhiteSpace(factura.Mensaje))
            {
                itemsFooter.AddRange(factura.Mensaje.Wrap(40, '#'));
            }

            itemsFooter.AddRange(footer.Wrap(40));
            footer = itemsFooter;

            SetTrailer(footer, TrailerStartLine, TrailerMaxLines, impr);
            // Uses the current local time, not the invoice date.
            impr.PrintNonFiscalText("FECHA: {0:dd/MM/yyyy HH:mm}".FillArguments(System.DateTime.Now), Display, false, false);
            impr.PrintNonFiscalText("REF: {0}".FillArguments(factura.Referencia), Display, true, false);
            impr.PrintNonFiscalText("{0}: {1}".FillArguments(factura.TipoDocumentoNombre.ToUpper(), factura.SerieYNroInterno), Display, false, false);
            impr.PrintNonFiscalText("VEND: {0} {1}".FillArguments(factura.VendedorNumero, factura.VendedorNombreUsuario), Display, false, false);
            impr.PrintNonFiscalText("CANT".PadRight(5) + "PRODUCTO", Display, false, false);

            foreach (var l in lineasFacturas)
            {
                if (l.Cantidad <= 0)
                {
                    continue;
                }

                // In per-article mode each ticket shows quantity 1. For example, quantity 2 with
                // SKU "ABC" gives " 2   ABC-" followed by the product name, cut to 40 characters.
                double cantidad = useCantidad ? l.Cantidad : 1;
                string line = " " + cantidad.ToString().PadRight(4) + l.CodigoSKU + "-" + l.NombreProducto;
                if (line.Length > 40)
                    line = line.Substring(0, 40);

                impr.PrintNonFiscalText(line, Display, false, false);
            }

            impr.CloseNonFiscalReceipt();
        }

        /// <summary>
        /// Rounding prints as an item of quantity 1 and surcharge as a ReturnRecharge, both at the
        /// company tax rate. Each is printed only when its rounded value is at least 0.01, so a
        /// negative rounding is never printed.
        /// </summary>
        private void ImprimirRedondeoYRecargos(IFactura factura, Dalralor.DalralorTick impr)
        {
            double impTasa = factura.ImpuestoEmpresaTasa;

            if (System.Math.Round(factura.Redondeo, CIFRAS_REDONDEO) >= 0.01M)
                impr.PrintLineItem("REDONDEO", 1, System.Math.Round(System.Convert.ToDouble(factura.Redondeo), CIFRAS_REDONDEO), impTasa, "M", "0.0", Display, "T");

            if (System.Math.Round(factura.Recargo, CIFRAS_REDONDEO) >= 0.01M)
                impr.ReturnRecharge("RECARGO", System.Convert.ToDouble(System.Math.Round(factura.Recargo, CIFRAS_REDONDEO)), impTasa, "M", "0.0", Display, "T", "B");
        }

        /// <summary>
        /// Sorts by quantity descending, then by line total descending. For example, quantities 2,
        /// -1 and 1 come out as 2, 1, -1, so sales always precede returns.
        /// </summary>
        private List<IFacturaLinea> OrdenarLineasFactura_PrimeroVentas_LuegoDevoluciones(IFactura factura)
        {
            return factura.LineasReales.OrderByDescending(x => x.Cantidad).ThenByDescending(x => x.TotalLinea).ToList();
        }

        /// <summary>
        /// long.Parse throws when the chosen field is empty or not numeric. Leading zeros are
        /// dropped; for example, "00001234" gives 1234.
        /// </summary>
        public static long GetNumeroComprobante(StatusResponse status, bool esDevolucion, CondicionIVA condicionIVA)
        {
            string numeroStr = "";
            if (!esDevolucion)
            {
                if (condicionIVA == CondicionIVA.RESPONSABLE_INSCRIPTO_IVA)
                    numeroStr = status.UltimaFacturaA; // [Opcional] Informa el número del último comprobante de Factura A impreso.
                else
                    numeroStr = status.UltimaFacturaB;// [Opcional] Informa el número del último comprobante de Factura B impreso.
            }
            else
            {
                if (condicionIVA == CondicionIVA.RESPONSABLE_INSCRIPTO_IVA)
                    numeroStr = status.UltimaNCA; //[Opcional] Informa el número del último Documento No Fiscal Homologado A impreso.
                else
                    numeroStr = status.UltimaNCB;
            }
            return long.Parse(numeroStr);
        }
    }
}
