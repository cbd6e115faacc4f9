/*
 * Pins the observable behaviour of the promotions library through its public surface. It checks
 * discount capping, message flags and serialization of PromoAction, number parsing and SQL LIKE
 * matching in ReglasUtil, and the culture-dependent function and action catalogues. It also covers
 * the messages built by the parser exceptions and reading the rule attributes back by reflection.
 * The tests share no state.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using Brilania.PromocionesCommons;
using Brilania.PromocionesCommons.Attributes;
using Brilania.PromocionesCommons.Exceptions;
using Xunit;

namespace MileLio.Tests
{
    public class PromocionesTests
    {
        [Fact]
        public void PromoAction_CapsDiscount_FlagsMessage_AndRoundTripsWithoutTag()
        {
            // Built with no article and the message flag set: the 150 discount is capped to 100,
            // and this is the only shown case where ShowMessage comes out true.
            var capped = new PromoAction(PromoActionsEnum.ArticleDiscount, 150m, null, true) { PromoID = 7, Message = "hola", Tag = "x" };
            Assert.Equal(100m, capped.Discount);
            Assert.True(capped.ShowMessage);
            // string.Format is used so the expected decimal renders with the same current culture
            // as ToString.
            Assert.Equal(string.Format("ArticleDiscount {0}%", 100m), capped.ToString());

            var serializer = new DataContractSerializer(typeof(PromoAction));
            var stream = new MemoryStream();
            serializer.WriteObject(stream, capped);
            stream.Position = 0;
            var copy = (PromoAction)serializer.ReadObject(stream);
            Assert.Equal(7, copy.PromoID);
            Assert.Equal(PromoActionsEnum.ArticleDiscount, copy.Action);
            Assert.Equal(100m, copy.Discount);
            Assert.True(copy.ShowMessage);
            Assert.Equal("hola", copy.Message);
            // Tag is set to "x" above but reads back null after the DataContractSerializer round
            // trip, so it is not part of the serialized contract; the other four members survive.
            Assert.Null(copy.Tag);
        }

        [Fact]
        public void PromoAction_KeepsNegativeDiscount_AndShowsMessageOnlyWhenAskedWithoutArticle()
        {
            // The cap only limits from above, so -5 stays -5.
            Assert.Equal(-5m, new PromoAction(PromoActionsEnum.InvoiceDiscount, -5m).Discount);
            // ShowMessage stays false when an article ("L1") is given, when the flag is false, and
            // for an invoice discount.
            Assert.False(new PromoAction(PromoActionsEnum.ArticleDiscount, 10m, "L1", true).ShowMessage);
            Assert.False(new PromoAction(PromoActionsEnum.ArticleDiscount, 10m, null, false).ShowMessage);
            Assert.False(new PromoAction(PromoActionsEnum.InvoiceDiscount, 10m).ShowMessage);
        }

        [Fact]
        public void Numbers_ReadCommaAsDecimalPoint()
        {
            // A null input counts as numeric.
            Assert.True(ReglasUtil.IsNumeric("12.5"));
            Assert.True(ReglasUtil.IsNumeric(null));
            Assert.False(ReglasUtil.IsNumeric("abc"));
            // A comma is read as the decimal point, so "1,5" gives 1.5; a value that is already a
            // decimal passes through unchanged.
            Assert.Equal(1.5m, ReglasUtil.ToNumber("1,5"));
            Assert.Equal(3m, ReglasUtil.ToNumber(3m));
            Assert.Equal(2.25m, ReglasUtil.ToNumberOrNull("2,25"));
        }

        [Fact]
        public void Numbers_ErrorPaths()
        {
            // On bad input ToNumber throws, while ToNumberOrNull returns null for the same input.
            // "1,000.5", which has both a comma and a point, is rejected by both.
            Assert.Throws<ArgumentNullException>(() => ReglasUtil.ToNumber(null));
            Assert.Throws<FormatException>(() => ReglasUtil.ToNumber("1,000.5"));
            Assert.Null(ReglasUtil.ToNumberOrNull("1,000.5"));
            Assert.Null(ReglasUtil.ToNumberOrNull("abc"));
            Assert.Null(ReglasUtil.ToNumberOrNull(null));
        }

        /// <summary>
        /// % matches any run of characters and _ exactly one. The match is anchored at both ends,
        /// so "XAB" and "XA" fail "A_". [ABC] is a character set and [^ABC] its negation. "." is a
        /// literal point, not any character, so "axb" fails "a.b".
        /// </summary>
        [Theory]
        [InlineData("ABC123", "AB%", true)]
        [InlineData("AB", "A_", true)]
        [InlineData("XAB", "A_", false)]
        [InlineData("XA", "A_", false)]
        [InlineData("B7", "[ABC]7", true)]
        [InlineData("D7", "[ABC]7", false)]
        [InlineData("D7", "[^ABC]7", true)]
        [InlineData("A7", "[^ABC]7", false)]
        [InlineData("a.b", "a.b", true)]
        [InlineData("axb", "a.b", false)]
        public void IsSqlLikeMatch_HandlesWildcardsAndSets(string input, string pattern, bool expected)
        {
            Assert.Equal(expected, ReglasUtil.IsSqlLikeMatch(input, pattern));
        }

        [Fact]
        public void Catalogues_DependOnCulture()
        {
            // A null culture yields the Spanish catalogue, e.g. "fecha" as the parameter name.
            var funcEs = ReglasUtil.GetPromocionesFunciones(null);
            var funcEn = ReglasUtil.GetPromocionesFunciones(new CultureInfo("en-US"));
            Assert.Equal("fecha", funcEs.First(f => f.Codigo == "DateFunctions.IsWeekDay").Param1);
            Assert.Equal("date", funcEn.First(f => f.Codigo == "DateFunctions.IsWeekDay").Param1);
            // A function without a first parameter reports Param1 as null.
            Assert.Null(funcEn.First(f => f.Codigo == "DateFunctions.Now").Param1);
            // Cultures other than null and en-US, including es-AR, yield an empty list.
            Assert.Empty(ReglasUtil.GetPromocionesFunciones(new CultureInfo("es-AR")));

            var accEs = ReglasUtil.GetPromocionesAcciones(null);
            var accEn = ReglasUtil.GetPromocionesAcciones(new CultureInfo("en-US"));
            // Both languages list eight actions, but the codes themselves are translated, e.g.
            // AplicarDescuentoArticulo and ApplyItemDiscount.
            Assert.Equal(8, accEs.Count);
            Assert.Equal(8, accEn.Count);
            Assert.Equal("condición", accEs.First(a => a.Codigo == "AplicarDescuentoArticulo").Param2);
            Assert.Equal("condition", accEn.First(a => a.Codigo == "ApplyItemDiscount").Param2);
            Assert.Null(accEn.First(a => a.Codigo == "SetSelectedItemsPrice").Param2);
            Assert.Empty(ReglasUtil.GetPromocionesAcciones(new CultureInfo("fr-FR")));
        }

        [Fact]
        public void ParserExceptions_BuildTheirMessages()
        {
            // The message names both runtime types and then both values in parentheses.
            Assert.Equal("No se puede comparar los tipos Number con String (5 con abc)", new TypesErrorException(5, (object)"abc").Message);
            Assert.Equal("La operación + no puede aplicarse entre String y Number(abc con 3)", new TypesErrorException("abc", 3, "+").Message);
            Assert.Equal("No se encontró la definición de: Foo en Bar", new MethodNotFoundException("Foo", "Bar").Message);
            var nulo = new NullPropertyException("Factura.Cliente");
            Assert.Equal("Factura.Cliente", nulo.Property);
            Assert.Equal("No está definida la propiedad Factura.Cliente", nulo.Message);
            Assert.Equal("No se encontró la definición de: X en Y", new ObjectNotFoundException("X", "Y").Message);
            // With a type argument the message ends after "entidad ", keeping the trailing space
            // and carrying neither the type nor the info text.
            Assert.Equal("No se encontró la entidad ", new ObjectNotFoundException(typeof(string), "info").Message);
            Assert.Equal("mal", new SyntaxisException("mal").Message);
            Assert.Equal("no es de tipo Decimal", new NodeTypeNotExpectedException("x", "Decimal").Message);
            var inner = new InvalidOperationException("interno");
            var main = new RulesParserMainException("principal", inner);
            // The outer message and the inner exception's message are joined with a newline.
            Assert.Equal("principal\ninterno", main.Message);
            Assert.Same(inner, main.InnerException);
            Assert.Same(inner, new RuleExcecutionException(null, null, inner).InnerException);
        }

        /// <summary>
        /// The expected-type form reports the second type as -NULL- and leaves the second value
        /// empty. A null inner exception for RulesParserMainException, or a null second argument
        /// for MethodNotFoundException, ends in a NullReferenceException.
        /// </summary>
        [Fact]
        public void TypesErrorException_ExpectedTypeFormReportsNull_AndNullInnerThrows()
        {
            Assert.Equal("No se puede comparar los tipos String con -NULL- (abc con )", new TypesErrorException("abc", "Decimal").Message);
            Assert.Throws<NullReferenceException>(() => new RulesParserMainException("m", null));
            Assert.Throws<NullReferenceException>(() => new MethodNotFoundException("m", null));
        }

        /// <summary>
        /// Exists only to carry the two rule attributes that the next test reads back.
        /// </summary>
        private class Regla
        {
            [RuleProperty(Description = "Total")]
            public decimal Total { get; set; }

            [RuleFunction(Description = "Es fin de semana", ParamsDesc = new[] { "fecha" }, Ignore = true)]
            public bool IsWeekend(DateTime fecha) { return false; }
        }

        [Fact]
        public void RuleAttributes_ReadBackByReflection()
        {
            var prop = (RulePropertyAttribute)Attribute.GetCustomAttribute(typeof(Regla).GetProperty("Total"), typeof(RulePropertyAttribute));
            Assert.Equal("Total", prop.Description);
            // Ignore is false when it is not set in the attribute.
            Assert.False(prop.Ignore);
            var func = (RuleFunctionAttribute)Attribute.GetCustomAttribute(typeof(Regla).GetMethod("IsWeekend"), typeof(RuleFunctionAttribute));
            Assert.True(func.Ignore);
            Assert.Equal(new[] { "fecha" }, func.ParamsDesc);
            Assert.Equal("Es fin de semana", func.Description);
        }
    }
}
