/*
 * A named promotion rule kept as three texts: its condition, a for-each part and an action.
 */
namespace Brilania.PromocionesCommons.Interfaces
{
    public interface IPromoRule
    {
        string Nombre
        {
            get;
        }

        string ConditionText
        {
            get;
        }

        string ForEachText
        {
            get;
        }

        string ActionText
        {
            get;
        }
    }
}
