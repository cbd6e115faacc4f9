/*
 * Describes one callable rule name with up to two parameter labels; labels left out of the
 * constructor default to null.
 */
namespace Brilania.PromocionesCommons
{
    public class ReglaFuncion
    {
        public string Codigo { get; set; }
        /// <summary>
        /// Texto que debe representar el primer parametro
        /// </summary>
        public string Param1 { get; set; }
        public string Param2 { get; set; }

        public ReglaFuncion(string codigo, string param1 = null, string param2 = null)
        { 
            this.Codigo = codigo;
            this.Param1 = param1;
            this.Param2 = param2;
        }
    }
}
