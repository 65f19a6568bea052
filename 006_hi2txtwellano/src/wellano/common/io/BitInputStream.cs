/*
 * Reads a byte stream one bit at a time, most significant bit first. readBit fetches the next byte
 * only once all eight bits of the buffered one are used, and iNextBit starting at 8 forces a fetch
 * on the first call. readBits packs successive bits so the first bit read becomes the highest bit
 * of the result, and after close any read throws an IOException.
 */
using hi2txt.wellano.common.io;
using hi2txt.java.io;
using System.Runtime.CompilerServices;

namespace hi2txt.wellano.common.io {
    public class BitInputStream {
        private const short BIG_ENDIAN = 0, LITTLE_ENDIAN = 1;

        private InputStream iIs;
        private short mBitOrder = LITTLE_ENDIAN;
        private int iBuffer, iNextBit = 8;

        public BitInputStream(InputStream aIs) : this(aIs, LITTLE_ENDIAN) {
        }

        public BitInputStream(InputStream aIs, short bitOrder) {
            iIs = aIs;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public int readBits(short aNumberOfBits) {
            int lReturnValue = 0;

            for (int i = aNumberOfBits - 1; i >= 0; i--) {
                lReturnValue |= readBit() << i;
            }
            return lReturnValue;
        }


        [MethodImpl(MethodImplOptions.Synchronized)]
        public int readBit() {
            if (iIs == null) {
                throw new System.IO.IOException("Already closed");
            } else {
                if (iNextBit == 8) {
                    iBuffer = iIs.read();
                    if (iBuffer == -1) {
                        throw new System.IO.EndOfStreamException();
                    }
                    iNextBit = 0;
                }
                // With mBitOrder at LITTLE_ENDIAN the mask is 1 << (7 - iNextBit); for byte 0xA0,
                // readBits(3) yields bits 1,0,1, which is 5.
                int lBit = iBuffer & (1 << (mBitOrder == LITTLE_ENDIAN ? 7 - iNextBit : iNextBit));
                iNextBit++;
                lBit = lBit == 0 ? 0 : 1;
                return lBit;
            }
        }

        public void close() {
            iIs.close();
            iIs = null;
        }
    }
}
