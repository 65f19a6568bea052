/*
 * A byte source read one byte at a time, with -1 once exhausted; the array-backed reader moves a
 * position through its buffer and never resets it.
 */
namespace hi2txt.java.io {
    public abstract class InputStream {
        /// <summary>
        /// The next byte, 0 to 255, or -1 at the end.
        /// </summary>
        public abstract int read();

        public virtual void close() {
        }
    }

    public class ByteArrayInputStream : InputStream {
        private readonly byte[] mBuffer;
        private int mPosition;

        public ByteArrayInputStream(byte[] buffer) {
            mBuffer = buffer;
        }

        public override int read() {
            return mPosition < mBuffer.Length ? mBuffer[mPosition++] : -1;
        }
    }
}
