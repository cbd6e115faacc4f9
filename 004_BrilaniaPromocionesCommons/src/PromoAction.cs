/*
 * Data-contract result of a promotion: the action kind, a percentage that the constructors cap at
 * 100, an optional target article line and a message flag, with Tag carried in memory only.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;
using Brilania.PromocionesCommons.Interfaces;

namespace Brilania.PromocionesCommons
{
    [DataContract]
    public class PromoAction
    {
        [DataMember]
        public long PromoID { get; set; }
        [DataMember]
        public PromoActionsEnum Action { get; set; }
        [DataMember]
        public decimal Discount { get; private set; }
        [DataMember]
        public string InvoiceArticleID { get; set; }
        [DataMember]
        public bool ShowMessage { get; set; }
        [DataMember]
        public string Message { get; set; }

        /// <summary>
        /// Lacking DataMember, Tag is skipped by DataContractSerializer, so it is lost when the
        /// action is serialized.
        /// </summary>
        public object Tag { get; set; }

        public PromoAction()
        {
        }

        public PromoAction(PromoActionsEnum action, decimal discount, string invoiceArticleID, bool showMessageIfInvoiceArticleIDIsNull)
        {
            this.Action = action;
            // Only the upper bound is enforced: 150 becomes 100, while -5 stays -5.
            this.Discount = Math.Min(discount, 100);
            this.InvoiceArticleID = invoiceArticleID;
            // ShowMessage turns on only when the flag is set and no article line was given;
            // otherwise it stays false.
            if (showMessageIfInvoiceArticleIDIsNull == true && invoiceArticleID == null)
                this.ShowMessage = true;
        }

        public PromoAction(PromoActionsEnum action, decimal discount)
        {
            this.Action = action;
            this.Discount = Math.Min(discount, 100);
            this.InvoiceArticleID = null;
            this.ShowMessage = false;
        }

        public override string ToString()
        {
            // Produces text such as "ArticleDiscount 10%".
            return string.Format("{0} {1}%", this.Action, this.Discount);
        }
    }
}
