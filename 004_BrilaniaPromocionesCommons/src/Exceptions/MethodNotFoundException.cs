/*
 * Exception types for the rule parser, all derived from RulesParserMainException so one catch
 * covers them. Most fix their text in the constructor, while TypesErrorException keeps the values
 * and an optional operation name and builds Message on each read, naming each value's kind through
 * ReglasUtil.IsNumeric.
 */
using System;

namespace Brilania.PromocionesCommons.Exceptions
{
    public class RulesParserMainException : ApplicationException
    {

        public RulesParserMainException() : base() { }
        public RulesParserMainException(string message) : base(message) { }
        /// <summary>
        /// The inner message follows a newline, so "Fallo" with an inner "x" gives "Fallo" and "x"
        /// on two lines.
        /// </summary>
        public RulesParserMainException(string message, Exception innerException) : base(message + "\n" + innerException.Message, innerException) { }
    }

    public class TypesErrorException : RulesParserMainException
    {
        private object val1, val2;
        private string operacion;

        public TypesErrorException(object val1, object val2)
        {
            this.val1 = val1;
            this.val2 = val2;
        }

        public TypesErrorException(object val1, string expectedType) 
        {
            this.val1 = val1;
            this.val2 = null;
        }

        public TypesErrorException(object val1, object val2, string operacion)
        {
            this.val1 = val1;
            this.val2 = val2;
            this.operacion = operacion;
        }

        /// <summary>
        /// Without an operation name the text reports a failed comparison; with one, values 5 and
        /// "a" under "+" give "La operación + no puede aplicarse entre Number y String(5 con a)".
        /// </summary>
        public override string Message
        {
            get
            {
                if (operacion == null)
                    return "No se puede comparar los tipos "
                    + getClassNameForMessage(val1) + " con " + getClassNameForMessage(val2)
                    + " (" + val1 + " con " + val2 + ")";
                else
                    return "La operación " + operacion + " no puede aplicarse entre "
                    + getClassNameForMessage(val1) + " y " + getClassNameForMessage(val2)
                    + "(" + val1 + " con " + val2 + ")";
            }
        }

        /// <summary>
        /// Null gives "-NULL-"; anything Convert.ToDecimal accepts gives "Number", so the string
        /// "12" reports as Number, not String.
        /// </summary>
        private string getClassNameForMessage(object val)
        {
            if (val == null)
                return "-NULL-";
            else  if (ReglasUtil.IsNumeric(val))
                return "Number";
            else
                return val.GetType().Name;
        }
    }

    

    public class MethodNotFoundException : RulesParserMainException
    {

        /// <summary>
        /// parent is read through ToString() while the message is built, so it must not be null.
        /// </summary>
        public MethodNotFoundException(string methodName, object parent)
            : base("No se encontró la definición de: " + methodName + " en " + parent.ToString())
        { 
        }
    }

    public class NullPropertyException : RulesParserMainException
    {
        private string property;

        /// <summary>
        /// The full call text is also kept in Property, so handlers can read it without parsing the
        /// message.
        /// </summary>
        public NullPropertyException(string propertyFullCall)
            : base("No está definida la propiedad " + propertyFullCall)
        {
            this.property = propertyFullCall;
        }

        public string Property
        {
            get { return this.property; }
        }
    }

    public class ObjectNotFoundException : RulesParserMainException
    {

        public ObjectNotFoundException(string objectNotFound, object parent)
            : base("No se encontró la definición de: " + objectNotFound + " en " + parent.ToString())
        { 
        }

        public ObjectNotFoundException(Type EntityType, string info)
            : base("No se encontró la entidad ")
        {   
        }
    }
}
