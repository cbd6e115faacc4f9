/*
 * Attribute for classes and properties that carries a free-text Description and an Ignore flag, at
 * most one per target; the constructor sets Ignore to false explicitly, matching the bool default.
 */
using System;

namespace Brilania.PromocionesCommons.Attributes
{
    [AttributeUsage( AttributeTargets.Class | AttributeTargets.Property,
    AllowMultiple = false )]
    public class RulePropertyAttribute : Attribute
    {
        private string _description;
        private bool _ignore;

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        public bool Ignore
        {
            get { return _ignore; }
            set { _ignore = value; }
        }

        public RulePropertyAttribute()
        {
            this.Ignore = false;
        }
    }
}
