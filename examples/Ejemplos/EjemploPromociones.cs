/*
 * Prints two promotion actions, one on the whole invoice and one on invoice line L-3, then tries
 * ReglasUtil's LIKE matching, its number parsing and its action catalogue for the en-US culture.
 * No value passes from one step to the next in this method.
 */
using System;
using System.Globalization;
using Brilania.PromocionesCommons;

namespace Ejemplos
{
    /// <summary>
    /// Part 004: promotion actions, a LIKE match, numbers and the English action catalogue.
    /// </summary>
    internal static class EjemploPromociones
    {
        public static void Run()
        {
            var factura = new PromoAction(PromoActionsEnum.InvoiceDiscount, 150m, null, true);
            var articulo = new PromoAction(PromoActionsEnum.ArticleDiscount, 12.5m, "L-3", true);
            Console.WriteLine("Acción: {0} (mensaje: {1})", factura, factura.ShowMessage);
            Console.WriteLine("Acción: {0} sobre {1} (mensaje: {2})", articulo, articulo.InvoiceArticleID, articulo.ShowMessage);

            Console.WriteLine("'CAMISA-AZUL' LIKE 'CAMISA-[^R]%': {0}", ReglasUtil.IsSqlLikeMatch("CAMISA-AZUL", "CAMISA-[^R]%"));

            foreach (var texto in new[] { "12,75", "doce" })
                Console.WriteLine("Número '{0}': {1}", texto, ReglasUtil.ToNumberOrNull(texto)?.ToString(CultureInfo.InvariantCulture) ?? "(no es un número)");

            Console.WriteLine("Acciones en en-US:");
            foreach (var accion in ReglasUtil.GetPromocionesAcciones(new CultureInfo("en-US")))
                Console.WriteLine("  {0}({1}{2})", accion.Codigo, accion.Param1, accion.Param2 == null ? "" : ", " + accion.Param2);
        }
    }
}
