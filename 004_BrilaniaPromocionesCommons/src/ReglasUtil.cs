/*
 * Static helpers for rule evaluation: numeric checks and conversions that accept comma or dot
 * decimals, SQL LIKE matching through regular expressions, and fixed catalogs of function and
 * action names with parameter labels in Spanish (null culture) or English ("en-US"). The two
 * conversions differ only in failure handling: ToNumber throws, ToNumberOrNull returns null.
 */
using System;
using Brilania.PromocionesCommons.Interfaces;
using System.Collections.Generic;
using Brilania.PromocionesCommons.Exceptions;
using System.Globalization;

namespace Brilania.PromocionesCommons
{
    public class ReglasUtil
    {
        /// <summary>
        /// Convert.ToDecimal yields 0 for null, so null counts as numeric; strings are parsed with
        /// the current culture, unlike ToNumber, which swaps commas for dots first.
        /// </summary>
        public static bool IsNumeric(Object o)
        {
            try
            {
                Convert.ToDecimal(o);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }


        public static decimal ToNumber(object objNum)
        {
            if (objNum == null)
                throw new ArgumentNullException("objNum");
            else if (objNum is decimal)
                return (decimal)objNum;
            else
            {
                // Non-decimal values go through their text, so a double 3.5 written as "3,5" by
                // the current culture and the string "3.5" both parse invariantly to 3.5; "1,234"
                // becomes 1.234, not 1234, and text holding both separators, such as "1.234,5",
                // fails with a FormatException.
                string str = objNum.ToString();
                //reemplazamos las comas por puntos
                str = str.Replace(",", ".");
                //ahora cambiamos a formato invariante
                return decimal.Parse(str, NumberFormatInfo.InvariantInfo);
            }
        }

        /// <summary>
        /// Same normalization as ToNumber, but null input or unparsable text yields null instead of
        /// an exception.
        /// </summary>
        public static decimal? ToNumberOrNull(object objNum)
        {
            if (objNum == null)
                return null;
            else if (objNum is decimal)
                return (decimal)objNum;
            else
            {
                string str = objNum.ToString();
                //reemplazamos las comas por puntos
                str = str.Replace(",", ".");
                //ahora cambiamos a formato invariante
                decimal result;
                // NumberStyles.Number allows surrounding whitespace and a leading or trailing
                // sign, so " -2.5 " parses; after the comma swap "1,5" reads as 1.5, and "abc"
                // returns null.
                if (decimal.TryParse(str, NumberStyles.Number, NumberFormatInfo.InvariantInfo, out result))
                    return result;

                return null;
            }
        }

        /// <summary>
        /// Matching is case-sensitive, since no RegexOptions are passed, and "." does not match a
        /// line break, so "%" cannot span lines; "%" becomes a lazy ".*?", so "AB%" matches "ABCD".
        /// </summary>
        public static bool IsSqlLikeMatch(string input, string pattern)
        {
            // Turn "off" all regular expression related syntax in the pattern string.
            pattern = System.Text.RegularExpressions.Regex.Escape(pattern);
            // Replace the SQL LIKE wildcard metacharacters with the
            // equivalent regular expression metacharacters.
            pattern = pattern.Replace("%", ".*?").Replace("_", ".");
            // The previous call to Regex.Escape actually turned off
            // too many metacharacters, i.e. those which are recognized by
            // both the regular expression engine and the SQL LIKE
            // statement ([...] and [^...]). Those metacharacters have
            // to be manually unescaped here.
            pattern = pattern.Replace(@"\[", "[").Replace(@"\]", "]").Replace(@"\^", "^");
            // Anchored, as SQL LIKE matches the whole value: "A_" matches "AB" but not "XAB".
            return System.Text.RegularExpressions.Regex.IsMatch(input, "^" + pattern + "$");
        }


        /// <summary>
        /// Returns a fresh list per call. A null culture gives Spanish labels, exactly "en-US"
        /// gives English ones, and any other culture, such as "es-AR" or "en-GB", gets an empty
        /// list. The function codes are the same in both languages; only the labels differ.
        /// </summary>
        public static List<ReglaFuncion> GetPromocionesFunciones(CultureInfo culture)
        {
            if (culture == null)
            {
                //por defecto devolvemos la cultura local
                List<ReglaFuncion> funcs = new List<ReglaFuncion>();
                funcs.Add(new ReglaFuncion( "DateFunctions.IsWeekDay", "fecha", null));
                funcs.Add(new ReglaFuncion( "DateFunctions.IsWeekend", "fecha", null));
                funcs.Add(new ReglaFuncion( "DateFunctions.Now", null, null));
                funcs.Add(new ReglaFuncion( "DateFunctions.ToDate", "texto fecha", null));
                funcs.Add(new ReglaFuncion( "DateFunctions.Today", null, null));
                return funcs;
            }
            else if (culture.Name == "en-US")
            {
                List<ReglaFuncion> funcs = new List<ReglaFuncion>();
                funcs.Add(new ReglaFuncion( "DateFunctions.IsWeekDay", "date", null));
                funcs.Add(new ReglaFuncion( "DateFunctions.IsWeekend", "date", null));
                funcs.Add(new ReglaFuncion( "DateFunctions.Now", null, null));
                funcs.Add(new ReglaFuncion( "DateFunctions.ToDate", "date text", null));
                funcs.Add(new ReglaFuncion( "DateFunctions.Today", null, null));
                return funcs;
            }
            else return new List<ReglaFuncion>();
        }


        /// <summary>
        /// Same culture choice as GetPromocionesFunciones, but here the action codes themselves are
        /// translated, and the English list puts the cheapest-item discount before the
        /// selected-items one; entries given only a first label keep Param2 null.
        /// </summary>
        public static List<ReglaFuncion> GetPromocionesAcciones(CultureInfo culture)
        {
            if (culture == null)
            {
                //por defecto devolvemos la cultura local
                List<ReglaFuncion> funcs = new List<ReglaFuncion>();
                funcs.Add(new ReglaFuncion( "AplicarDescuentoFactura", "% descuento"));
                funcs.Add(new ReglaFuncion( "AplicarDescuentoArticulo", "% descuento", "condición"));
                funcs.Add(new ReglaFuncion( "AplicarDescuentoArticulosSeleccionados", "% descuento"));
                funcs.Add(new ReglaFuncion( "AplicarDescuentoArticuloMasBarato", "% descuento", "condición"));
                funcs.Add(new ReglaFuncion( "AplicarDescuentoTodosArticulos", "% descuento", "condición"));

                funcs.Add(new ReglaFuncion( "SetearPrecioTodosArticulos", "precio", "condición"));
                funcs.Add(new ReglaFuncion( "SetearPrecioArticuloMasBarato", "precio", "condición"));
                funcs.Add(new ReglaFuncion( "SetearPreciosArticulosSeleccionados", "precio"));
                return funcs;
            }
            else if (culture.Name == "en-US")
            {
                List<ReglaFuncion> funcs = new List<ReglaFuncion>();
                funcs.Add(new ReglaFuncion( "ApplyInvoiceDiscount", "% discount"));
                funcs.Add(new ReglaFuncion( "ApplyItemDiscount", "% discount", "condition"));
                funcs.Add(new ReglaFuncion( "ApplyCheapestaItemDiscount", "% discount", "condition"));
                funcs.Add(new ReglaFuncion( "ApplySelectedItemsDiscount", "% discount"));
                funcs.Add(new ReglaFuncion( "ApplyAllItemDiscount", "% discount", "condition"));

                funcs.Add(new ReglaFuncion( "SetAllItemPrice", "price", "condition"));
                funcs.Add(new ReglaFuncion( "SetCheapestItemPrice", "price", "condition"));
                funcs.Add(new ReglaFuncion( "SetSelectedItemsPrice", "price"));
                return funcs;
            }
            else return new List<ReglaFuncion>();
        
        }
    }
}
