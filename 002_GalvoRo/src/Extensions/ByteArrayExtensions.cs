using System;
using System.Collections.Generic;

namespace GalvoRo.Extensions
{
    /// <summary>Checksums, slicing and hexadecimal text of byte arrays.</summary>
    public static class ByteArrayExtensions
    {
        /// <summary>The CRC-8 of the bytes: polynomial x^8 + x^2 + x + 1 (0x07), starting from 0, not reflected.</summary>
        public static byte CRC8(this byte[] data)
        {
            byte crc = 0;
            foreach (byte b in data)
            {
                crc ^= b;
                for (int bit = 0; bit < 8; bit++)
                    crc = (byte)((crc & 0x80) != 0 ? (crc << 1) ^ 0x07 : crc << 1);
            }
            return crc;
        }

        /// <summary>The bytes in consecutive pieces of the size given; the last may be shorter.</summary>
        public static IEnumerable<byte[]> Slices(this byte[] data, int size)
        {
            for (int i = 0; i < data.Length; i += size)
            {
                byte[] slice = new byte[Math.Min(size, data.Length - i)];
                Array.Copy(data, i, slice, 0, slice.Length);
                yield return slice;
            }
        }

        /// <summary>The bytes in upper-case hexadecimal, separated by spaces ("0A FF 10").</summary>
        public static string ToHexString(this byte[] data)
        {
            return BitConverter.ToString(data).Replace('-', ' ');
        }
    }
}
