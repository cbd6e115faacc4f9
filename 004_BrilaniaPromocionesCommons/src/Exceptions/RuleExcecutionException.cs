using System;
using Brilania.PromocionesCommons.Interfaces;

namespace Brilania.PromocionesCommons.Exceptions
{
    public class RuleExcecutionException : Exception
    {
        private IComsRule Regla { get; set; }
        private IInvoice Factura { get; set; }
        private Exception innerException { get; set; }


        /// <summary>
        /// Keeps the rule, the invoice and the cause privately; the base message and InnerException
        /// are not set from them.
        /// </summary>
        public RuleExcecutionException(IComsRule reglaAAplicar, IInvoice factura, Exception e)
        {
            this.Regla = reglaAAplicar;
            this.Factura = factura;
            this.innerException = e;
        }
    }
}
