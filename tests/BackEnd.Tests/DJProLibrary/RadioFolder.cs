using System;
using System.IO;
using Mono.Data.Sqlite;

namespace BackEnd.Tests.DJProLibrary
{
    /// <summary>
    /// A radio installation in a folder of its own, made from the test data in Radio/: CONFIG with
    /// its INI files, DBPRO with the database built from DJPro.sql, and the category folders under
    /// AUDIO, which the categories point at.
    /// </summary>
    public sealed class RadioFolder : IDisposable
    {
        public readonly string Root = Path.Combine(Path.GetTempPath(), "radio" + Guid.NewGuid().ToString("N"));

        /// <summary>The radio's folder as the library takes it on its command line: with a final backslash.</summary>
        public string CommandLine { get { return Root + "\\"; } }

        public RadioFolder()
        {
            string data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DJProLibrary", "Radio");
            Directory.CreateDirectory(Path.Combine(Root, "CONFIG"));
            foreach (string file in Directory.GetFiles(Path.Combine(data, "CONFIG")))
                File.Copy(file, Path.Combine(Root, "CONFIG", Path.GetFileName(file)));
            Directory.CreateDirectory(Path.Combine(Root, "DBPRO"));
            using (SqliteConnection db = new SqliteConnection("Data Source=" + Path.Combine(Root, "DBPRO", "DJPro.db") + ";Enlist=N"))
            {
                db.Open();
                using (SqliteCommand create = db.CreateCommand())
                {
                    create.CommandText = File.ReadAllText(Path.Combine(data, "DJPro.sql"));
                    create.ExecuteNonQuery();
                }
                foreach (string category in new[] { "JINGLE", "SOCIAL" })
                    using (SqliteCommand folder = db.CreateCommand())
                    {
                        folder.CommandText = "UPDATE CATEGORI SET PERCORSO = @folder WHERE TABELLA = @table";
                        folder.Parameters.AddWithValue("@folder", Directory.CreateDirectory(Path.Combine(Root, "AUDIO", category)).FullName);
                        folder.Parameters.AddWithValue("@table", category);
                        folder.ExecuteNonQuery();
                    }
            }
        }

        public void Dispose()
        {
            SqliteConnection.ClearAllPools();
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }
    }
}
