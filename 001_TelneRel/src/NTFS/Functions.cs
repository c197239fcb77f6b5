namespace TelneRel.NTFS
{
    using System;
    using System.IO;
    using TelneRel.DOS;
    using System.Threading;

    /// <summary>
    /// Static helpers that read and write NTFS alternate data streams through FileSystem.
    /// </summary>
    public class Functions
    {
        /// <summary>
        /// Ottieni un oggetto TEXT da uno stream NTFS
        /// </summary>
        /// <param name="sFile">percorso del file</param>
        /// <param name="sMetadata">nome dello stream ALTERNATIVO del file</param>
        public static string GetTextFromNtfsStream(string sFile, string sMetadata)
        {
            string sRet = string.Empty;


            // A missing file or stream gives an empty string. Errors after this check are not
            // caught here, unlike in GetByteFromNtfsStream.
            if (!IsStreamPresent(sFile, sMetadata))
                return sRet;

            FileInfo fi = new FileInfo(sFile);
            AlternateDataStreamInfo meta = FileSystem.GetAlternateDataStream(fi, sMetadata);
            using (TextReader rdr = meta.OpenText())
            {
                sRet = rdr.ReadToEnd();
                rdr.Close();
            }

            // Every successful read blocks the caller for 100 ms.
            Thread.Sleep(100);


            return sRet;
        }


        /// <summary>
        /// Ottieni un oggetto BYTE da uno stream NTFS
        /// </summary>
        /// <param name="sFile">percorso del file</param>
        /// <param name="sMetadata">nome dello stream ALTERNATIVO del file</param>
        public static byte[] GetByteFromNtfsStream(string sFile, string sMetadata)
        {
            // Returns null if the file or stream is missing, or if any exception occurs while
            // reading.
            byte[] aRet = null;

            if (!IsStreamPresent(sFile, sMetadata))
                return aRet;


            try
            {
                FileInfo fi = new FileInfo(sFile);
                AlternateDataStreamInfo meta = FileSystem.GetAlternateDataStream(fi, sMetadata);
                using (FileStream fs = meta.OpenRead())
                {
                    aRet = new byte[fs.Length];
                    fs.Read(aRet, 0, aRet.Length);
                    fs.Close();
                }

                Thread.Sleep(100);
            }
            catch (Exception)
            {
                return aRet;
            }

            return aRet;
        }


        /// <summary>
        /// Ottieni un oggetto STREAM da uno stream NTFS
        /// </summary>
        /// <param name="sFile">percorso del file</param>
        /// <param name="sMetadata">nome dello stream ALTERNATIVO del file</param>
        public static Stream GetStreamFromNtfsStream(string sFile, string sMetadata)
        {
            // The caller owns the returned MemoryStream. The result is null whenever the byte read
            // returns null.
            byte[] aImage = Functions.GetByteFromNtfsStream(sFile, sMetadata);
            if (aImage == null)
                return null;

            return new MemoryStream(aImage);       
        }


        /// <summary>
        /// Verifica se uno stream ALTERNATIVO è presente dentro un file
        /// </summary>
        /// <param name="sFile">percorso del file</param>
        /// <param name="sStreamName">nome dello stream ALTERNATIVO del file</param>
        public static bool IsStreamPresent(string sFile, string sStreamName)
        {
            // Any exception during the check counts as the stream being absent.
            if (!File.Exists(sFile))
                return false;

            try
            {
                FileInfo fi = new FileInfo(sFile);
                if (!FileSystem.AlternateDataStreamExists(fi, sStreamName))
                    return false;
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }


        /// <summary>
        /// Inserisci un oggetto BYTE dentro lo stream NTFS specificato
        /// </summary>
        /// <param name="sFile">percorso del file</param>
        /// <param name="sStreamName">nome dello stream ALTERNATIVO del file</param>
        /// <param name="bBytes">byte da inserire</param>
        public static bool PutToNtfsStream(string sFile, string sStreamName, byte[] bBytes)
        {
            if (string.IsNullOrEmpty(sStreamName))
                return false;

            if (!File.Exists(sFile))
                return false;

            // An empty array returns false and nothing is written.
            if (bBytes.Length == 0)
                return false;


            FileInfo fi = new FileInfo(sFile);

            AlternateDataStreamInfo meta;
            try
            {
                meta = FileSystem.GetAlternateDataStream(fi, sStreamName);
            }
            catch (Exception)
            {
                return false;
            }


            // Only the lookup failure above returns false. Exceptions from opening or writing
            // propagate to the caller.
            using (FileStream fs = meta.OpenWrite())
            {
                using (BinaryWriter wr = new BinaryWriter(fs))
                {
                    wr.Write(bBytes);
                    wr.Flush();
                }
            }


            Thread.Sleep(100);


            return true;
        }
    }
}
