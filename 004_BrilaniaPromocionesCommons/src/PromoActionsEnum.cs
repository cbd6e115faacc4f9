/*
 * Serializable kinds of promotion action: invoice discount, article discount or commission.
 */
using System.Runtime.Serialization;

namespace Brilania.PromocionesCommons
{
    [DataContract]
    public enum PromoActionsEnum
    {
        [EnumMember]
        InvoiceDiscount,
        [EnumMember]
        ArticleDiscount,
        [EnumMember]
        Comission
    }
}
