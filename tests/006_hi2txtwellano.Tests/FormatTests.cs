/*
 * Checks the format chain used by output fields. Each case builds an OutputField whose format
 * attribute names formats declared beside it under a hi2txt root, then formats one value with it.
 * Inline shorthands such as padl80, *10 and 0x are tested alongside declared formats. The declared
 * formats cover printf-style formatters, per-character operations, rounding, cases, and scripts
 * that read named data series.
 */
using System.Collections.Generic;
using System.Numerics;
using System.Xml;
using hi2txt.wellano.hi2txt.model;
using hi2txt.wellano.hi2txt.model.format;
using Xunit;

namespace hi2txt.Tests {
    public class FormatTests {
        /// <summary>
        /// Loads a field with the format attribute under a root holding the format elements, as a
        /// description file does, and formats the value with it.
        /// </summary>
        private static string format(string formats, string fieldFormat, object value, IDictionary<string, IList<object>> series = null) {
            XmlDocument document = new XmlDocument();
            document.LoadXml("<hi2txt>" + formats + "<field id=\"v\" format=\"" + fieldFormat + "\"/></hi2txt>");
            XmlNode root = document.DocumentElement;
            OutputField field = new OutputField().loadDescription(root.SelectSingleNode("field"), new Dictionary<string, Format>(), root);
            return field.format(value, series, 0, 0);
        }

        [Fact]
        public void AutoFormatPadsLeft() {
            // padl80 pads to 8 characters with '0' on the left, so "12" becomes "00000012".
            Assert.Equal("00000012", Format.createAutoFormat("padl80").format("12", null, 0, 0));
        }

        /// <summary>
        /// "*10;padl60" multiplies 12 by 10 and then pads 120 to six places, giving 000120.
        /// apply-to='char' runs the operations on each character, so "ab" gives A-B-. round takes
        /// 2.5 up to 3, and divide_round turns 7/2 = 3.5 into 4. The capitalised Uppercase element
        /// is not recognised, so only the suffix applies.
        /// </summary>
        [Theory]
        [InlineData("", "*10;padl60", "12", "000120")]
        [InlineData("<format id='p' formatter='%05d'/>", "p", "42", "00042")]
        [InlineData("<format id='f' formatter='%.2f'/>", "f", "3.14159", "3.14")]
        [InlineData("<format id='c' apply-to='char'><uppercase/><suffix>-</suffix></format>", "c", "ab", "A-B-")]
        [InlineData("<format id='r'><round/></format>", "r", "2.5", "3")]
        [InlineData("<format id='d'><divide_round>2</divide_round></format>", "d", "7", "4")]
        [InlineData("<format id='u'><Uppercase/><suffix>-</suffix></format>", "u", "ab", "ab-")]
        [InlineData("<format id='o' input-as-subcolumns-input='true'><uppercase/></format>", "o", "ab", "AB")]
        public void FormatsChainTheirOperations(string formats, string fieldFormat, string value, string expected) {
            Assert.Equal(expected, format(formats, fieldFormat, value));
        }

        [Theory]
        [InlineData("A", "hex A")]
        [InlineData("1", "one")]
        [InlineData("7", "other")]
        [InlineData("ABCDE", "other")]
        public void CasesMatchHexTextOrDefault(string value, string expected) {
            // "1" matches the decimal case and "A" the hex one; anything else, including a long
            // string, lands on the default case with an empty src.
            string cases = "<format id='s'><case src='0x80000000' dst='high'/><case src='0x411' dst='hex A'/><case src='1' dst='one'/><case src='' default='true' dst='other'/></format>";
            Assert.Equal(expected, format(cases, "s", value));
        }

        [Fact]
        public void HexadecimalShorthandPrintsBigIntegers() {
            // The 0x shorthand prints lower-case hex with a prefix, so 31 gives 0x1f.
            Assert.Equal("0x1f", format("", "0x", new BigInteger(31)));
        }

        [Fact]
        public void ScriptSeesNumbersAndArrays() {
            var series = new Dictionary<string, IList<object>> {
                { "x", new List<object> { new BigInteger(41) } },
                { "s", new List<object> { new BigInteger(1), new BigInteger(2), new BigInteger(3) } },
            };
            // Scripts read series by name: x holds 41, so x + 1 gives 42, and s[0] + s[2] is 1 + 3
            // = 4; the value being formatted is null.
            string scripts = "<format id='inc'><script>script:result = x + 1</script></format><format id='sum'><script>script:result = s[0] + s[2]</script></format>";

            Assert.Equal("42", format(scripts, "inc", null, series));
            Assert.Equal("4", format(scripts, "sum", null, series));
        }
    }
}
