/*
 * Holds an ordered list of BitmaskMask bit-selection patterns, read from the "character" children
 * of a bitmask XML element or from one string, and applies them to raw bytes. With byte completion
 * each mask produces its own byte array and the arrays are concatenated in mask order. Without it,
 * every mask writes into one shared bit stream, so kept bits pack across mask boundaries with no
 * padding between masks. Data comes back unchanged only in byte-completion mode with no masks.
 */
using System.Collections.Generic;
using System.Xml;
using BitOutputStream = hi2txt.wellano.common.io.BitOutputStream;
using XMLFactory = hi2txt.wellano.common.xml.XMLFactory;
using ByteArrayOutputStream = hi2txt.java.io.ByteArrayOutputStream;

namespace hi2txt.wellano.hi2txt.model
{
	public class Bitmask {

		protected string mId;
		protected List<BitmaskMask> mMasks;
		protected bool mByteCompletion = true;

		public Bitmask() {
		}

		/// <summary>
		/// This constructor leaves byte completion on, so format returns exactly the output of this
		/// single mask.
		/// </summary>
		public Bitmask(string pSimpleMask) {
			BitmaskMask mask = new BitmaskMask();
			mask.setValue(pSimpleMask);
			if (mMasks == null) {
				mMasks = new List<BitmaskMask>();
			}
			mMasks.Add(mask);
		}

		public bool loadDescription(XmlNode pXML) {
			mId = XMLTags.readAttribute(pXML, "bitmask", "id", null, XMLTags.Presence.MANDATORY);
			// When the attribute is absent the current value, true by default, is kept.
			mByteCompletion = XMLTags.readAttributeAsBoolean(pXML, "character", "byte-completion", mByteCompletion, XMLTags.Presence.OPTIONAL);
			List<XmlNode> characters = XMLFactory.getChildrenByTagName(pXML, "character");
			if (characters != null) {
				foreach (XmlNode character in characters) {
					BitmaskMask mask = new BitmaskMask();
					// BitmaskMask.loadDescription returns true in every case, so each character
					// child adds a mask, even one whose mask attribute is missing.
					if (mask.loadDescription(character)) {
						if (mMasks == null) {
							mMasks = new List<BitmaskMask>();
						}
						mMasks.Add(mask);
					}
				}
			}
			return true;
		}

		public string getId() {
			return mId;
		}

		public byte[] format(byte[] data) {
			ByteArrayOutputStream result = null;
			if (mByteCompletion) {
				if (mMasks != null) {
					foreach (BitmaskMask mask in mMasks) {
						// The stream is created lazily so that, with no masks, result stays null
						// and the input data is returned as is.
						if (result == null) {
							result = new ByteArrayOutputStream();
						}
						try {
							result.write(mask.format(data));
						} catch (System.IO.IOException e) {
							Log.err(e.Message);
						}
					}
				}
			} else {
				ByteArrayOutputStream byos = new ByteArrayOutputStream();
				BitOutputStream bos = new BitOutputStream(byos);
				if (mMasks != null) {
					foreach (BitmaskMask mask in mMasks) {
						try {
							// Each mask builds its own input stream over data, so every mask reads
							// from the first input bit rather than continuing where the previous
							// mask stopped.
							mask.format(data, bos);
						} catch (System.IO.IOException e) {
							Log.err(e.Message);
						}
					}
				}
				try {
					// Bits still buffered in bos are flushed into byos before toByteArray reads
					// it.
					bos.flush();
					byos.flush();
				} catch (System.IO.IOException e) {
					Log.err(e.Message);
				}
				// With no masks nothing was written, so an empty array is returned here rather
				// than the input data.
				result = byos;
			}
			if (result != null) {
				return result.toByteArray();
			}
			return data;
		}
	}
}
