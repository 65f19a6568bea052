/*
 * Checks two byte decoders loaded from inline XML description fragments: a Charset that maps byte
 * values to text, and a Bitmask that splits bytes by bit masks.
 */
using System.Xml;
using hi2txt.wellano.hi2txt.model;
using Xunit;

namespace hi2txt.Tests {
    public class DecodingTests {
        private static XmlNode load(string xml) {
            XmlDocument document = new XmlDocument();
            document.LoadXml(xml);
            return document.DocumentElement;
        }

        [Fact]
        public void CharsetMapsBytesAndFallsBackToDefault() {
            Charset charset = new Charset();
            charset.loadDescription(load("<charset id='c'><char src='0x00' dst=' '/><char src='0x01' dst='A'/>"
                + "<char src='0x102' dst='B'/><char src='0xff' dst='?' default='true'/></charset>"));

            // 0x55 has no char entry, so it falls back to the entry marked default.
            Assert.Equal(" AB?", charset.formatAsString(0x00) + charset.formatAsString(0x01)
                + charset.formatAsString(0x10) + charset.formatAsString(0x55));
        }

        [Theory]
        [InlineData("yes", new byte[] { 0x0A, 0x0B })]
        [InlineData("no", new byte[] { 0xAB })]
        public void BitmaskKeepsMaskedBits(string byteCompletion, byte[] expected) {
            Bitmask bitmask = new Bitmask();
            bitmask.loadDescription(load("<bitmask id='b' byte-completion='" + byteCompletion + "'>"
                + "<character mask='1111 0000'/><character mask='0000 1111'/></bitmask>"));

            // With byte-completion yes, each masked nibble fills its own byte: 0xAB & 0xF0 shifted
            // down gives 0x0A, and 0xAB & 0x0F gives 0x0B. With no, the result is the single byte
            // 0xAB.
            Assert.Equal(expected, bitmask.format(new byte[] { 0xAB }));
        }
    }
}
