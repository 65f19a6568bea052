/*
 * Holds one charset entry: an integer source value parsed from hex text, the output string it maps
 * to, and a default flag. Charset builds these from XML or strings, calls isMatching for each
 * input value, reads getDst on a match, and uses clone to shift sources.
 */
using System.Numerics;
using System.Xml;
using Character = hi2txt.java.lang.Character;
using StringUtil = hi2txt.java.lang.StringUtil;
using BigIntegerUtil = hi2txt.java.math.BigIntegerUtil;

namespace hi2txt.wellano.hi2txt.model
{
	public class CharsetChar {

		private const bool DEFAULT_DEFAULT = false;

		private bool mDefault;
		private int mSrc;
		private string mDst;

		public CharsetChar() {
		}

		public CharsetChar(string pSrc, string pDst) : this(pSrc, pDst, DEFAULT_DEFAULT) {
		}

		public CharsetChar(string pSrc, string pDst, bool pDefault) {
			setSrc(pSrc);
			setDst(pDst);
			setDefault(pDefault);
		}

		/// <summary>
		/// The source is hex with "0x" removed anywhere; an odd trailing digit is not read, and the
		/// bytes combine big-endian into one unsigned value.
		/// </summary>
		public void setSrc(string pSrc) {
			if (pSrc != null) {
				pSrc = StringUtil.replaceAll(pSrc, "0x", "");
				// For example "0x1A2B" becomes "1A2B", giving bytes 0x1A and 0x2B and a source of
				// 6699.
				byte[] bytes = new byte[pSrc.Length / 2];
				for (int i = 0; i + 1 < pSrc.Length; i += 2) {
					string hex = StringUtil.substring(pSrc, i, i + 2);
					bytes[i / 2] = (byte)((Character.digit(StringUtil.charAt(hex, 0), 16) << 4) + Character.digit(StringUtil.charAt(hex, 1), 16));
				}
				BigInteger value = BigIntegerUtil.createUnsigned(bytes);
				// Values wider than an int make this cast throw OverflowException.
				mSrc = (int)value;
			}
		}

		public void setDst(string pDst) {
			mDst = pDst;
		}

		public void setDefault(bool pDefault) {
			mDefault = pDefault;
		}

		public bool loadDescription(XmlNode pXML) {
			setSrc(XMLTags.readAttribute(pXML, "char", "src", null, XMLTags.Presence.MANDATORY));
			setDst(XMLTags.readAttribute(pXML, "char", "dst", null, XMLTags.Presence.OPTIONAL, XMLTags.Content.EMPTY_ALLOWED));
			setDefault(XMLTags.readAttributeAsBoolean(pXML, "char", "default", DEFAULT_DEFAULT, XMLTags.Presence.OPTIONAL));
			// Always reports success, so Charset adds every entry it parses.
			return true;
		}

		public bool isDefault() {
			return mDefault;
		}

		public string getDst() {
			return mDst;
		}

		public bool isMatching(int pInput) {
			// Matching is exact equality; the default flag plays no part here.
			return mSrc == pInput;
		}

		public CharsetChar clone(int pOffset) {
			// Fields are set directly, bypassing setSrc, so the offset adds to the parsed value:
			// source 0x41 with offset 2 becomes 0x43.
			return new CharsetChar() { mSrc = mSrc + pOffset, mDst = mDst, mDefault = mDefault };
		}
	}
}
