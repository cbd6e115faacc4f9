/*
 * Read-only view of a named rule: its text and a decimal commission.
 */
using Brilania.PromocionesCommons.Interfaces;

namespace Brilania.PromocionesCommons.Interfaces
{
    public interface IComsRule
    {
       decimal Comision { get; }
       string Nombre { get; }
       string TextoRegla { get; }
    }

}
