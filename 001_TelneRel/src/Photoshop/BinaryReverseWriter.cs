/*
 * A BinaryWriter whose integer overloads pass the parameter's bytes to SwapBytes in place, then
 * write the result through the base writer. WritePascalString writes a one-byte length, the
 * characters, and a zero byte when needed to reach an even size.
 */
using System.IO;

namespace TelneRel.Photoshop
{
    public partial class BinaryReverseWriter : BinaryWriter
    {
        /// <summary>
        /// When true, each integer overload flushes after writing. WritePascalString flushes only
        /// when it wrote a filler byte, because its even-length path returns before the flush.
        /// </summary>
        public bool AutoFlush
        {
            get;
            set;
        }

        public BinaryReverseWriter(Stream a_stream)
            : base(a_stream)
        {
        }

        public unsafe override void Write(short val)
        {
            // Only the parameter copy is swapped, so the caller's variable keeps its value.
            SwapBytes((byte*)&val, 2);
            base.Write(val);
            if (AutoFlush) Flush();
        }

        public unsafe override void Write(int val)
        {
            SwapBytes((byte*)&val, 4);
            base.Write(val);
            if (AutoFlush) Flush();
        }

        public unsafe override void Write(long val)
        {
            SwapBytes((byte*)&val, 8);
            base.Write(val);
            if (AutoFlush) Flush();
        }


        [System.CLSCompliant(false)]
        public unsafe override void Write(ushort val)
        {
            SwapBytes((byte*)&val, 2);
            base.Write(val);
            if (AutoFlush) Flush();
        }


        [System.CLSCompliant(false)]
        public unsafe override void Write(uint val)
        {
            SwapBytes((byte*)&val, 4);
            base.Write(val);
            if (AutoFlush) Flush();
        }


        [System.CLSCompliant(false)]
        public unsafe override void Write(ulong val)
        {
            SwapBytes((byte*)&val, 8);
            base.Write(val);
            if (AutoFlush) Flush();
        }


        public void WritePascalString(string s)
        {
            char[] ca;

            // Anything past 255 chars is cut so the count fits the single length byte.
            if (s.Length > 255)
                ca = s.Substring(0, 255).ToCharArray();
            else
                ca = s.ToCharArray();

            base.Write((byte)ca.Length);
            base.Write(ca);
            int tot_len = ca.Length + 1;
            // Example: 3 chars plus the length byte make 4 bytes, which is even, so nothing is
            // added. With 4 chars, 5 bytes give 2 - 1 = 1 zero byte.
            if ((tot_len % 2) == 0)
                return;

            for (int i = 0; i < 2 - (tot_len % 2); i++)
                base.Write((byte)0);

            if (AutoFlush) Flush();
        }
    }
}
