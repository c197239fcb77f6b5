namespace TelneRel.Photoshop
{
    public partial class BinaryReverseReader
    {
        /// <summary>Reverses the order of the count bytes at the pointer.</summary>
        internal static unsafe void SwapBytes(byte* bytes, int count)
        {
            for (int i = 0; i < count / 2; i++)
            {
                byte b = bytes[i];
                bytes[i] = bytes[count - 1 - i];
                bytes[count - 1 - i] = b;
            }
        }
    }

    public partial class BinaryReverseWriter
    {
        private static unsafe void SwapBytes(byte* bytes, int count)
        {
            BinaryReverseReader.SwapBytes(bytes, count);
        }
    }
}
