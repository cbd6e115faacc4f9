/*
 * Parser exceptions for malformed rule text and for a node of an unexpected type.
 */
namespace Brilania.PromocionesCommons.Exceptions
{
    public class SyntaxisException : RulesParserMainException
    {

        public SyntaxisException(string message) : base(message)
        { 
        }
    }


    public class NodeTypeNotExpectedException : RulesParserMainException
    {
        private object val;
        /// <summary>
        /// Tipo esperado, no puede convertirse desde code a exepectedType.
        /// </summary>
        private string expectedType;

        /// <summary>
        /// The message names only the expected type; the offending value is stored but not included
        /// in it.
        /// </summary>
        public NodeTypeNotExpectedException(object val, string expectedType):
            base("no es de tipo " + expectedType)
        {
            this.val = val;
            this.expectedType = expectedType;
        }
    }
}
