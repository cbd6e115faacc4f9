using System;
using Brilania.PromocionesCommons.Interfaces;

namespace Brilania.PromocionesCommons.Exceptions
{
    public class RuleExcecutionException : Exception
    {
        public IComsRule Regla { get; private set; }
        public IInvoice Factura { get; private set; }

        /// <summary>
        /// Keeps the rule and the invoice; the cause becomes InnerException and gives the message.
        /// </summary>
        public RuleExcecutionException(IComsRule reglaAAplicar, IInvoice factura, Exception e)
            : base(e == null ? null : e.Message, e)
        {
            this.Regla = reglaAAplicar;
            this.Factura = factura;
        }
    }
}
