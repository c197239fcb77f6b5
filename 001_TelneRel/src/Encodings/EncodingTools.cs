using System.IO;
using System.Text;

namespace TelneRel.Encodings
{
    /// <summary>
    /// Opens text files whose encoding is not known in advance.
    /// </summary>
    public static class EncodingTools
    {
        /// <summary>
        /// A reader in the file's encoding: the one its byte order mark names; else UTF-8 when the
        /// bytes are valid UTF-8; else Windows-1252. CurrentEncoding tells which.
        /// </summary>
        public static StreamReader OpenTextFile(string fileName)
        {
            byte[] bytes = File.ReadAllBytes(fileName);
            Encoding encoding = DetectEncoding(bytes);
            return new StreamReader(new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), encoding, true);
        }

        private static Encoding DetectEncoding(byte[] bytes)
        {
            if (bytes.Length >= 3 && bytes[0] == 0xEF && bytes[1] == 0xBB && bytes[2] == 0xBF) return new UTF8Encoding(true);
            if (bytes.Length >= 2 && bytes[0] == 0xFF && bytes[1] == 0xFE) return Encoding.Unicode;
            if (bytes.Length >= 2 && bytes[0] == 0xFE && bytes[1] == 0xFF) return Encoding.BigEndianUnicode;
            try
            {
                new UTF8Encoding(false, true).GetString(bytes);
                return new UTF8Encoding(false);
            }
            catch (DecoderFallbackException)
            {
                return Encoding.GetEncoding(1252);
            }
        }
    }

    /// <summary>
    /// Conversions between encodings.
    /// </summary>
    public static class EncodingFunctions
    {
        /// <summary>
        /// Text whose UTF-8 bytes were read one byte per character (as Windows-1252) read back as
        /// the UTF-8 it is, e.g. "CittÃ " gives "Città".
        /// </summary>
        public static string GetUnicodeFromASCII(string text)
        {
            if (string.IsNullOrEmpty(text)) return text;
            return Encoding.UTF8.GetString(Encoding.GetEncoding(1252).GetBytes(text));
        }
    }
}
