/*
 * Read-only named value, exposing just a name and an untyped object.
 */
using Brilania.PromocionesCommons.Attributes;

namespace Brilania.PromocionesCommons.Interfaces
{
    public interface IBusinessVariable
    {
        object Value { get; }
        string Name { get; }
    }
}
