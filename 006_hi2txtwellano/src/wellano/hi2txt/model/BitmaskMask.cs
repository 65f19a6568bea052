/*
 * Applies a mask of '0' and '1' characters to input bits, reading one input bit per mask position
 * and keeping it only where the mask has '1'. One overload appends the kept bits to a
 * caller-supplied BitOutputStream and leaves flushing to the caller. The other collects them into
 * a new array and right-aligns the result through getByteArrayFromBitOutputStream. When the input
 * runs out, an error is logged and the loop still walks the remaining mask positions.
 */
using System;
using System.Numerics;
using System.Xml;
using BitInputStream = hi2txt.wellano.common.io.BitInputStream;
using BitOutputStream = hi2txt.wellano.common.io.BitOutputStream;
using XMLFactory = hi2txt.wellano.common.xml.XMLFactory;
using ByteArrayInputStream = hi2txt.java.io.ByteArrayInputStream;
using ByteArrayOutputStream = hi2txt.java.io.ByteArrayOutputStream;
using StringUtil = hi2txt.java.lang.StringUtil;
using BigIntegerUtil = hi2txt.java.math.BigIntegerUtil;

namespace hi2txt.wellano.hi2txt.model
{
	public class BitmaskMask {

		protected string mValue;

		public bool setValue(string mask) {
			if (mask == null) {
				Log.err("character mask attribute is invalid (missing)");
				return false;
			}
			// Every character other than 0 and 1 is stripped, so separators are allowed: "1111
			// 0000" or "1111-0000" both become "11110000".
			mValue = StringUtil.replaceAll(mask, "[^01]", "");
			return true;
		}

		public bool loadDescription(XmlNode pXML) {
			string mask = XMLFactory.getAttributeN(pXML, "mask");
			// True is returned whatever setValue reports, so on a fresh mask a missing attribute
			// leaves mValue null and format then emits no bits.
			setValue(mask);
			return true;
		}

		public void format(byte[] data, BitOutputStream bos) {
			ByteArrayInputStream byis = new ByteArrayInputStream(data);
			BitInputStream bis = new BitInputStream(byis);
			if (mValue != null) {
				// A bit is read for every position, '0' ones included, so mask position i always
				// lines up with input bit i.
				for (int index = 0; index < mValue.Length; index++) {
					char maskBit = StringUtil.charAt(mValue, index);
					try {
						int bit = bis.readBit();
						if (maskBit == '1') {
							bos.writeBit(bit);
						}
					} catch (System.IO.EndOfStreamException) {
						Log.err("mask defines too many bits (" + (mValue != null ? mValue.Length : 0) + ") for the selected input data (" + data.Length * 8 + "): try to use a bigger size for input data or less data for the mask");
					}
				}
			}
		}

		public byte[] format(byte[] data) {
			ByteArrayInputStream byis = new ByteArrayInputStream(data);
			BitInputStream bis = new BitInputStream(byis);
			ByteArrayOutputStream byos = new ByteArrayOutputStream();
			BitOutputStream bos = new BitOutputStream(byos);
			// Only bits actually written are counted, that is, '1' positions that found input; the
			// padding below depends on this count.
			int nbrOfBitsRead = 0;
			if (mValue != null) {
				for (int index = 0; index < mValue.Length; index++) {
					char maskBit = StringUtil.charAt(mValue, index);
					try {
						int bit = bis.readBit();
						if (maskBit == '1') {
							bos.writeBit(bit);
							nbrOfBitsRead++;
						}
					} catch (System.IO.EndOfStreamException) {
						Log.err("mask defines too many bits (" + (mValue != null ? mValue.Length : 0) + ") for the selected input data (" + data.Length * 8 + "): try to use a bigger size for input data or less data for the mask");
					}
				}
			}
			// The result is taken before close, from the data flushed inside the helper.
			byte[] result = getByteArrayFromBitOutputStream(bos, byos, nbrOfBitsRead);
			bos.close();
			return result;
		}

		public static byte[] getByteArrayFromBitOutputStream(BitOutputStream bos, ByteArrayOutputStream byos, int nbrOfBitsRead) {
			try {
				bos.flush();
				byos.flush();
			} catch (System.IO.IOException e) {
				Log.err(e.Message);
			}
			byte[] bytes = byos.toByteArray();
			// shift is the number of unused bits in the final byte. Example: 13 bits written gives
			// 8 - 5 = 3, and dividing by 2^3 moves the value right three bits so the written bits
			// end at the last bit. With 16 or 0 bits written, 8 - 0 = 8 is reset to 0 and the
			// bytes are returned unshifted.
			int shift = 8 - nbrOfBitsRead % 8;
			shift = shift == 8 ? 0 : shift;
			if (shift > 0) {
				BigInteger value = BigInteger.Divide(BigIntegerUtil.createUnsigned(bytes), BigIntegerUtil.valueOf((long)Math.Pow(2d, shift)));
				byte[] shifted = BigIntegerUtil.toByteArray(value);
				// If the shifted value comes back in fewer bytes than were written, zeros are
				// prepended so the length matches the written byte count.
				if (shifted.Length < bytes.Length) {
					byte[] padded = new byte[bytes.Length];
					for (int i = 0; i < bytes.Length; i++) {
						padded[i] = 0;
					}
					Array.Copy(shifted, 0, padded, bytes.Length - shifted.Length, shifted.Length);
					shifted = padded;
				}
				return shifted;
			}
			return bytes;
		}
	}
}
