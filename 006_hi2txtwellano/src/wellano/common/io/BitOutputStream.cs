/*
 * Packs single bits into bytes, filling each byte from its most significant bit down and writing
 * it out once it holds eight bits. writeBits emits the low aNumBits bits of a value, highest
 * first, which matches how BitInputStream.readBits reassembles them. flush and close pad a partial
 * byte with zero bits, so writeBits(5, 3) followed by flush writes 0xA0. getRequiredNumOfBits
 * sizes such fields.
 */
using hi2txt.wellano.common.io;
using hi2txt.java.io;
using System.Runtime.CompilerServices;

namespace hi2txt.wellano.common.io {
    public class BitOutputStream {
        private const short BIG_ENDIAN = 0, LITTLE_ENDIAN = 1;

        private OutputStream iOs;
        private short mBitOrder = LITTLE_ENDIAN;
        private int iBuffer, iBitCount;

        public BitOutputStream(OutputStream aOs) : this(aOs, LITTLE_ENDIAN) {
        }

        public BitOutputStream(OutputStream aOs, short bitOrder) {
            iOs = aOs;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public void writeBit(int aBit) {
            if (iOs == null) {
                throw new System.IO.IOException("Already closed");
            } else {
                if (aBit != 0 && aBit != 1) {
                    throw new System.IO.IOException(aBit + " is not a bit");
                }
                iBuffer |= aBit << (mBitOrder == LITTLE_ENDIAN ? 7 - iBitCount : iBitCount);

                iBitCount++;
                if (iBitCount == 8) {
                    flush();
                }
            }
        }

        public void flush() {
            if (iBitCount > 0) {
                iOs.write((byte) iBuffer);
                iBitCount = 0;
                iBuffer = 0;
            }
        }

        public void close() {
            flush();
            iOs.close();
            iOs = null;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public void writeBits(int aValue, short aNumBits) {
            for (int i = aNumBits - 1; i >= 0; i--) {
                writeBit((aValue >> i) & 1);
            }
        }

        /// <summary>
        /// Returns the position of the highest set bit plus one, so 5 needs 3 bits and 8 needs 4;
        /// zero is given 1 bit and any negative value 32.
        /// </summary>
        public static int getRequiredNumOfBits(int aMaxValue) {
            if (aMaxValue == 0) {
                return 1;
            }

            int lNumBits = 31;
            for (; lNumBits >= 0; lNumBits--) {
                if ((aMaxValue & (1 << lNumBits)) != 0) {
                    break;
                }
            }
            return lNumBits + 1;
        }
    }
}
