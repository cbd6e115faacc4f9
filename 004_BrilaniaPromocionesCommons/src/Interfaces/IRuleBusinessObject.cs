/*
 * Entity whose properties are exposed as one string-keyed dictionary of untyped values.
 */
using System.Collections.Generic;

namespace Brilania.PromocionesCommons.Interfaces
{
    /// <summary>
    /// Una entidad
    /// </summary>
    public interface IRuleBusinessObject
    {
        Dictionary<string, object> Properties { get; }
    }
}
