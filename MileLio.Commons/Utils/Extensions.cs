using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace MileLio.Commons.Utils
{
    /// <summary>
    /// Outcome of a validation: whether it passed, and why not.
    /// </summary>
    public class ValidationResult
    {
        public bool IsValid { get; set; }
        public string Message { get; set; }
    }

    /// <summary>
    /// Text and number helpers of the printing and business code. Null text stays null.
    /// </summary>
    public static class Extensions
    {
        private static readonly CultureInfo EnUs = CultureInfo.GetCultureInfo("en-US");
        private static readonly int[] PesosCUIT = { 5, 4, 3, 2, 7, 6, 5, 4, 3, 2 };

        public static string FillArguments(this string format, params object[] args)
        {
            return string.Format(format, args);
        }

        public static bool IsNullOrEmpty(this string value)
        {
            return string.IsNullOrEmpty(value);
        }

        public static bool IsNullOrWhiteSpace(this string value)
        {
            return string.IsNullOrWhiteSpace(value);
        }

        public static string LimitMaxLength(this string value, int maxLength)
        {
            if (value == null || value.Length <= maxLength)
                return value;
            return value.Substring(0, maxLength);
        }

        /// <summary>
        /// With trim, surrounding white space is dropped before the text is cut.
        /// </summary>
        public static string LimitMaxLength(this string value, int maxLength, bool trim)
        {
            return (trim && value != null ? value.Trim() : value).LimitMaxLength(maxLength);
        }

        /// <summary>
        /// Pads with spaces on both sides to the width; a longer text is left as it is.
        /// </summary>
        public static string CenterWithSpaces(this string value, int width)
        {
            if (value == null || value.Length >= width)
                return value;
            return value.PadLeft(value.Length + (width - value.Length) / 2).PadRight(width);
        }

        /// <summary>
        /// Splits the text at each line-break character, then wraps every line to the width.
        /// </summary>
        public static List<string> Wrap(this string text, int width, char lineBreak)
        {
            return text.Split(lineBreak).Wrap(width);
        }

        /// <summary>
        /// Wraps every line to the width at spaces; a word longer than the width is cut.
        /// </summary>
        public static List<string> Wrap(this IEnumerable<string> lines, int width)
        {
            var result = new List<string>();
            foreach (var line in lines)
            {
                string actual = "";
                foreach (var word in (line ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    string palabra = word;
                    if (actual.Length > 0 && actual.Length + 1 + palabra.Length <= width)
                    {
                        actual += " " + palabra;
                        continue;
                    }
                    if (actual.Length > 0)
                        result.Add(actual);
                    while (palabra.Length > width)
                    {
                        result.Add(palabra.Substring(0, width));
                        palabra = palabra.Substring(width);
                    }
                    actual = palabra;
                }
                result.Add(actual);
            }
            return result;
        }

        /// <summary>
        /// Drops the accents and other marks: "Peña Álvarez" gives "Pena Alvarez".
        /// </summary>
        public static string ToUniversalCharacters(this string value)
        {
            if (value == null)
                return null;
            var result = new StringBuilder();
            foreach (char c in value.Normalize(NormalizationForm.FormD))
                if (CharUnicodeInfo.GetUnicodeCategory(c) != UnicodeCategory.NonSpacingMark)
                    result.Append(c);
            return result.ToString().Normalize(NormalizationForm.FormC);
        }

        /// <summary>
        /// The characters a fiscal printer takes: printable ASCII without accents. The field
        /// separator '|' and any other character become a space.
        /// </summary>
        public static string ToFiscalCharacters(this string value)
        {
            if (value == null)
                return null;
            return new string(value.ToUniversalCharacters().Select(c => c >= ' ' && c <= '~' && c != '|' ? c : ' ').ToArray());
        }

        public static string ToEnUsString(this double value)
        {
            return value.ToString(EnUs);
        }

        public static string QuitSpaces_Dots_Dash(this string value)
        {
            return value.Replace(" ", "").Replace(".", "").Replace("-", "");
        }

        public static bool IsDigitsOnly(this string value)
        {
            return value.All(c => c >= '0' && c <= '9');
        }

        public static bool EqualsIgnoreCaseTrimmed(this string value, string other)
        {
            if (value == null || other == null)
                return value == other;
            return string.Equals(value.Trim(), other.Trim(), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// A CUIT has 11 digits; the last is 11 minus the sum of the first ten by the weights
        /// 5,4,3,2,7,6,5,4,3,2 modulo 11 (11 gives 0, and 10 is never valid).
        /// </summary>
        public static ValidationResult ValidarCUIT(this string cuit)
        {
            if (cuit == null || cuit.Length != 11 || !cuit.IsDigitsOnly())
                return new ValidationResult { IsValid = false, Message = "El CUIT ({0}) debe tener 11 dígitos.".FillArguments(cuit) };

            int suma = 0;
            for (int i = 0; i < 10; i++)
                suma += (cuit[i] - '0') * PesosCUIT[i];
            int verificador = 11 - suma % 11;
            if (verificador == 11)
                verificador = 0;

            if (verificador != cuit[10] - '0')
                return new ValidationResult { IsValid = false, Message = "El CUIT ({0}) no es válido: su dígito verificador no corresponde.".FillArguments(cuit) };
            return new ValidationResult { IsValid = true };
        }
    }
}
