using System;
using System.Collections.Generic;

namespace MileLio.Commons.Interfaces
{
    /// <summary>
    /// A printing plug-in of the point of sale: it prints invoices, exchange tickets and closes on
    /// the printer the host names by model and port.
    /// </summary>
    public abstract class Imprimible
    {
        public abstract long GetImprimibleID();
        public abstract string GetDisplayName();
        public abstract bool PrintFacturaRetornaNroFactura { get; }
        public abstract List<Tuple<string, ImprimibleCustomPropertyType>> GetCustomizableProperties();
        public abstract void SetCustomizableProperties(List<Tuple<string, string>> properties);
        public abstract RetornoPrintFactura PrintFactura(IFactura factura, int numeroVia, string textoVia, string printerName, List<string> footer, string printerModelo, string printerNroSerie, string printerPuerto, long nroPos);
        public abstract void PrintTicketCambio(IFactura factura, string printerName, bool imprimir1PorArticulo, List<string> header, List<string> footer, string printerModelo, string printerNroSerie, string printerPuerto);
        public abstract void RealizarCierre(bool cierreZ, string printerName, string printerModelo, string printerNroSerie, string printerPuerto, long nroPos);
        public abstract bool GetStatus(string printerModelo, string printerPuerto);
        public abstract bool LastDocumentPrintedOK(string printerModelo, string printerPuerto);
        public abstract RetornoPrintFactura GetLastPrintedDocument(CondicionIVA condicionIVA, bool esDevolucion, string printerModelo, string printerPuerto, long nroPos);
    }

    /// <summary>
    /// The number and series of the document a printer issued.
    /// </summary>
    public class RetornoPrintFactura
    {
        public string Numero { get; set; }
        public string Serie { get; set; }
    }

    public enum ImprimibleCustomPropertyType
    {
        TextBox
    }

    /// <summary>
    /// The customer's standing before VAT, as the document type states it.
    /// </summary>
    public enum CondicionIVA
    {
        RESPONSABLE_INSCRIPTO_IVA,
        CONSUMIDOR_FINAL
    }

    /// <summary>
    /// Kind of payment: cash, cheque, card, current account, voucher.
    /// </summary>
    public enum TipoMPago
    {
        E,
        Ch,
        TC,
        CC,
        V
    }
}
