/*
 * A BinaryReader whose signed and unsigned 16-, 32- and 64-bit reads pass the value's bytes to
 * SwapBytes in place before returning it. It also reads length-prefixed strings padded to an even
 * size. Each override reads through the base reader first, so the stream advances as far as
 * BinaryReader would for that type.
 */
using System.IO;

namespace TelneRel.Photoshop
{
    public partial class BinaryReverseReader : BinaryReader
    {
        public BinaryReverseReader(Stream a_stream)
            : base(a_stream)
        {
        }

        public unsafe override int ReadInt32()
        {
            int val = base.ReadInt32();
            // The pointer lets SwapBytes work on the local copy in place, which is why the method
            // is unsafe; the width passed always equals the type's size.
            SwapBytes((byte*)&val, 4);
            return val;
        }

        public unsafe override long ReadInt64()
        {
            long val = base.ReadInt64();
            SwapBytes((byte*)&val, 8);
            return val;
        }

        public unsafe override short ReadInt16()
        {
            short val = base.ReadInt16();
            SwapBytes((byte*)&val, 2);
            return val;
        }

        public string ReadPascalString()
        {
            byte num_chars = base.ReadByte();
            char[] rv = ReadChars(num_chars);

            // Keeps the total even. A length byte plus 4 chars is 5 bytes, so one filler byte is
            // read to reach 6. With 3 chars the total is already 4 and nothing more is read.
            if ((num_chars % 2) == 0)
                ReadByte();
            return new string(rv);
        }


        [System.CLSCompliant(false)]
        public unsafe override uint ReadUInt32()
        {
            uint val = base.ReadUInt32();
            SwapBytes((byte*)&val, 4);
            return val;
        }

        [System.CLSCompliant(false)]
        public unsafe override ulong ReadUInt64()
        {
            ulong val = base.ReadUInt64();
            SwapBytes((byte*)&val, 8);
            return val;
        }

        [System.CLSCompliant(false)]
        public unsafe override ushort ReadUInt16()
        {
            ushort val = base.ReadUInt16();
            SwapBytes((byte*)&val, 2);
            return val;
        }
    }
}
