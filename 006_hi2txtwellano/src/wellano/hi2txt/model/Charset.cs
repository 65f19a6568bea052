/*
 * Maps source character codes to output strings through an ordered list of CharsetChar entries,
 * added in code or loaded from the "char" children of a charset XML element. One entry can be
 * marked as the default. formatAsString uses the first matching entry, then the default, then the
 * character itself. isMatching is true exactly when formatAsString would take its text from an
 * entry rather than from the raw character. clone derives a new charset whose entries are
 * re-created from an offset and step.
 */
using System.Collections.Generic;
using System.Xml;
using XMLFactory = hi2txt.wellano.common.xml.XMLFactory;

namespace hi2txt.wellano.hi2txt.model
{
	public class Charset {

		private string mId;
		private List<CharsetChar> mChars;
		private CharsetChar mCharDefault;

		public Charset() {
		}

		public Charset(string pId) {
			setId(pId);
		}

		public void setId(string pId) {
			mId = pId;
		}

		public Charset addChar(CharsetChar pChar) {
			if (mChars == null) {
				mChars = new List<CharsetChar>();
			}
			mChars.Add(pChar);
			// If several entries are flagged as default, the last one added wins.
			if (pChar.isDefault()) {
				mCharDefault = pChar;
			}
			// Returning this lets calls be chained, as in new Charset(id).addChar(a, b).addChar(c,
			// d).
			return this;
		}

		public Charset addChar(string pSrc, string pDst, bool pDefault) {
			return addChar(new CharsetChar(pSrc, pDst, pDefault));
		}

		public Charset addChar(string pSrc, string pDst) {
			return addChar(new CharsetChar(pSrc, pDst));
		}

		public bool loadDescription(XmlNode pXML) {
			setId(XMLTags.readAttribute(pXML, "charset", "id", null, XMLTags.Presence.MANDATORY));
			List<XmlNode> chars = XMLFactory.getChildrenByTagName(pXML, "char");
			if (chars != null) {
				for (int i = 0; i < chars.Count; i++) {
					XmlNode node = chars[i];
					CharsetChar charsetChar = new CharsetChar();
					if (charsetChar.loadDescription(node)) {
						addChar(charsetChar);
					}
				}
			}
			return true;
		}

		public string getId() {
			return mId;
		}

		public bool isMatching(int pChar) {
			if (mChars != null) {
				foreach (CharsetChar charsetChar in mChars) {
					if (charsetChar.isMatching(pChar)) {
						return true;
					}
				}
				// A default entry makes every code match once at least one entry exists.
				if (mCharDefault != null) {
					return true;
				}
			}
			return false;
		}

		public string formatAsString(int pCharSrc) {
			// This is the fallback when nothing matches and there is no default, e.g. code 65
			// gives "A".
			string result = ((char)pCharSrc).ToString();
			if (mChars != null) {
				bool found = false;
				// The first match in insertion order wins when entries overlap.
				foreach (CharsetChar charsetChar in mChars) {
					if (charsetChar.isMatching(pCharSrc)) {
						result = charsetChar.getDst();
						found = true;
						break;
					}
				}
				if (!found && mCharDefault != null) {
					result = mCharDefault.getDst();
				}
			}
			return result;
		}

		public Charset clone(int pOffset, int pStep) {
			// Entry i is cloned with pOffset + i * pStep, e.g. offset 10 and step 2 give 10, 12,
			// 14 for the first three entries. Entries whose clone returns null are left out. The
			// new id gets a "_10_2" suffix.
			Charset result = new Charset(getId() + "_" + pOffset + "_" + pStep);
			if (mChars != null) {
				for (int i = 0; i < mChars.Count; i++) {
					CharsetChar charsetChar = mChars[i];
					CharsetChar cloned = charsetChar.clone(pOffset + i * pStep);
					if (cloned != null) {
						result.addChar(cloned);
					}
				}
			}
			return result;
		}
	}
}
