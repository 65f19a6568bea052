/*
 * A byte sink in which every write, the array overload included, goes through the single-byte
 * write; the array-backed writer collects bytes until toByteArray copies them out.
 */
using System.IO;

namespace hi2txt.java.io {
    public abstract class OutputStream {
        /// <summary>
        /// Writes the low eight bits of b.
        /// </summary>
        public abstract void write(int b);

        public virtual void write(byte[] b) {
            foreach (byte value in b) {
                write(value);
            }
        }

        public virtual void flush() {
        }

        public virtual void close() {
        }
    }

    public class ByteArrayOutputStream : OutputStream {
        private readonly MemoryStream mBuffer = new MemoryStream();

        public override void write(int b) {
            // The cast keeps the low eight bits, so 256 is stored as 0 and -1 as 255.
            mBuffer.WriteByte((byte)b);
        }

        public byte[] toByteArray() {
            return mBuffer.ToArray();
        }
    }
}
