/*
 * Marks a method as a rule function, inheriting Description and Ignore from the property attribute
 * and adding per-parameter descriptions in ParamsDesc.
 */
using System;

namespace Brilania.PromocionesCommons.Attributes
{
    [AttributeUsage( AttributeTargets.Method,
    AllowMultiple = false )]
    public class RuleFunctionAttribute : RulePropertyAttribute
    {
        private string [] _paramsDesc;

        public string [] ParamsDesc
        {
            get { return _paramsDesc; }
            set { _paramsDesc = value; }
        }

        public RuleFunctionAttribute() : base()
        {
        }
    }
}
