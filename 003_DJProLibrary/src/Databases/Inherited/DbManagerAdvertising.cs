/*
 * Maps advertising records between the CODICE-keyed table, the Advertising structure and Djjprg
 * program entries, using the Odbm record manager inherited from Abstracts.DbManager. On insert,
 * FillDataUID calls AssignNewCode, which reads the highest stored CODICE and derives the next
 * four-character code. FillDataUID then puts that code into the key dictionary and onto the
 * current Odbm record. On modify or delete, it copies the current code into the dictionary, and
 * GetSQLAndCode later turns that dictionary into a WHERE clause. SetMultipleValue writes an
 * Advertising object into the current record between BeginEdit and EndEdit, while GetAllData and
 * GetAllDataFromDataRow read one back.
 */
using TelneRel.Data;
using TelneRel.Extensions;
using DJProLibrary.Data;
using DJProLibrary.Databases.Structures;
using DJProLibrary.DateTimes;
using System.Collections.Generic;
using System.Data;

namespace DJProLibrary.Databases.Inherited
{
    public class DbManagerAdvertising : Abstracts.DbManager
    {
        /// <summary>
        /// Upper limit on how many candidates AssignNewCode derives while the candidate still
        /// equals the highest stored code.
        /// </summary>
        private int mMaxNewCodeTries = 10;

        public override string AssignNewCode(string sDBTable)
        {
            string sNewCode, sMyCode;
            int icodetype;
            sNewCode = "";
            sMyCode = "";
            icodetype = 0;
            // The highest CODICE comes from the first row of a descending sort; an empty table or
            // empty value falls back to "0" below, so derivation starts from zero.
            sNewCode = Odbm.GetSingleDBField(Odbm.GetConnectionString(), "SELECT TOP 1 * FROM " + sDBTable + " ORDER BY CODICE DESC", "CODICE");
            if(string.IsNullOrEmpty(sNewCode))
                sNewCode = "0";
            // The code type is fixed here, while the audio manager reads it from CATEGORI; it is
            // parsed into the integer passed to NewStringCode.
            string sCodeType = "3";
            icodetype = int.Parse(sCodeType);
            sMyCode = sNewCode;
            // Each pass derives a candidate from the previous one and stops at the first candidate
            // that differs from the highest stored code; if all ten passes give that same value,
            // it is returned as is.
            for(int i = 0; i < mMaxNewCodeTries; i++)
            {
                sMyCode = new Common().NewStringCode(sMyCode, icodetype);
                // Left-pads with zeros and keeps the last four characters: "42" becomes
                // "000000042" and then "0042", while a five-character "12345" keeps only "2345".
                sMyCode = "0000000" + sMyCode;
                sMyCode = sMyCode.Substring(sMyCode.Length - 4);
                if(sMyCode != sNewCode)
                    break;
            }
            return sMyCode;
        }

        public override string AssignNewCode(string sDBTable, Dictionary<string, string> dictionary)
        {
            return AssignNewCode(sDBTable);
        }

        /// <summary>
        /// Fills the key dictionary that GetSQLAndCode reads, according to the pending Odbm action.
        /// </summary>
        public override void FillDataUID(ref Dictionary<string, string> dictionary)
        {
            switch(Odbm.Action)
            {
                case TelneRel.Data.DbManager.DbAction.Insert:
                    string code = "";
                    code = AssignNewCode(Odbm.Table);
                    // Dictionary.Add throws if CODICE is already present, so an insert needs a
                    // dictionary without it; the same code is also set on the record being
                    // inserted.
                    dictionary.Add("CODICE", code);
                    Odbm.SetValue("CODICE", code);
                    code = null;
                    break;
                case TelneRel.Data.DbManager.DbAction.Modify:
                case TelneRel.Data.DbManager.DbAction.Delete:
                    // A caller-supplied CODICE is kept; otherwise the current record's value is
                    // used, so the filter targets the row being changed.
                    if(!dictionary.ContainsKey("CODICE"))
                        dictionary.Add("CODICE", Odbm.GetValue("CODICE"));
                    break;
            }
        }

        public override bool SetMultipleValue(object obj)
        {
            // Empty or invalid fields get default values before writing, so the stored row never
            // gets an empty RETI, GIORNI or ORARI or a missing date.
            Advertising ad = (Advertising)obj;
            if(string.IsNullOrEmpty(ad.reti))
                ad.reti = "1000";
            if(string.IsNullOrEmpty(ad.giorni))
                ad.giorni = "1111111";
            // A string of 24 'A' characters is treated like an empty one and replaced by 80 '0'
            // characters.
            if(string.IsNullOrEmpty(ad.orari) || ad.orari == new string('A', 24))
                ad.orari = new string('0', 80);
            if(ad.datainizio.IsNullOrInvalid())
                ad.datainizio = System.DateTime.Now;
            if(ad.datafine.IsNullOrInvalid())
                ad.datafine = System.DateTime.Now;
            // All column writes sit between BeginEdit and EndEdit; numbers and dates are stored
            // through ToString, so their text follows the current culture.
            Odbm.BeginEdit();
            Odbm.SetValue("CASSETTA", ad.cassetta);
            Odbm.SetValue("CLIENTE", ad.cliente);
            Odbm.SetValue("DURATA", ad.durata.ToString());
            Odbm.SetValue("CATEGORIA", ad.categoria);
            Odbm.SetValue("DATAINIZIO", ad.datainizio.ToString());
            Odbm.SetValue("DATAFINE", ad.datafine.ToString());
            Odbm.SetValue("GIORNI", ad.giorni);
            Odbm.SetValue("ORARI", ad.orari);
            Odbm.SetValue("PRIORITA", ad.priorita);
            Odbm.SetValue("ROTAZIONE", ad.rotazione.ToString());
            Odbm.SetValue("RETI", ad.reti);
            Odbm.EndEdit();
            ad = null;
            // Returns true whenever the writes do not throw; an object of another type makes the
            // cast above throw InvalidCastException.
            return true;
        }

        public override void UpdateFileName(Abstracts.DbManager.UpdateFileNameOperation operation)
        {
            Odbm.UpdateFileName("CASSETTA", "CODICE", operation);
        }

        public override string GetCode()
        {
            return Odbm.GetValue("CODICE");
        }

        public override string GetDescription()
        {
            return Odbm.GetValue("CLIENTE");
        }

        public override string GetFullFileName()
        {
            return Odbm.GetValue("CASSETTA");
        }

        public override object GetAllData()
        {
            Advertising data = new Advertising();
            data.cassetta = Odbm.GetValue("CASSETTA");
            data.cliente = Odbm.GetValue("CLIENTE");
            data.durata = Odbm.GetValue("DURATA").ToDouble();
            data.categoria = Odbm.GetValue("CATEGORIA");
            data.datainizio = Odbm.GetValue("DATAINIZIO").ToDateTime();
            data.datafine = Odbm.GetValue("DATAFINE").ToDateTime();
            data.giorni = Odbm.GetValue("GIORNI");
            data.orari = Odbm.GetValue("ORARI");
            data.priorita = Odbm.GetValue("PRIORITA");
            data.rotazione = Odbm.GetValue("ROTAZIONE").ToDouble();
            data.reti = Odbm.GetValue("RETI");
            data.codice = Odbm.GetValue("CODICE");
            return data;
        }

        /// <summary>
        /// Indexes the row directly by column name, so each listed column must exist in the row's
        /// table; DBNull values become empty strings through ToString before the numeric and date
        /// conversions.
        /// </summary>
        public override object GetAllDataFromDataRow(DataRow row)
        {
            Advertising data = new Advertising();
            data.cassetta = row["CASSETTA"].ToString();
            data.cliente = row["CLIENTE"].ToString();
            data.durata = row["DURATA"].ToString().ToDouble();
            data.categoria = row["CATEGORIA"].ToString();
            data.datainizio = row["DATAINIZIO"].ToString().ToDateTime();
            data.datafine = row["DATAFINE"].ToString().ToDateTime();
            data.giorni = row["GIORNI"].ToString();
            data.orari = row["ORARI"].ToString();
            data.priorita = row["PRIORITA"].ToString();
            data.rotazione = row["ROTAZIONE"].ToString().ToDouble();
            data.reti = row["RETI"].ToString();
            data.codice = row["CODICE"].ToString();
            return data;
        }

        public override string GetGenreFromDataRow(DataRow row)
        {
            return GetRowValue(row, GetGenreField());
        }

        /// <summary>
        /// An empty dictionary yields no filter; otherwise CODICE must be present because the
        /// indexer throws when it is missing, and a null value gives CODICE=''. Single quotes are
        /// doubled, so O'K becomes 'O''K'.
        /// </summary>
        public override string GetSQLAndCode(Dictionary<string, string> dictionary)
        {
            if(dictionary.Count == 0)
                return "";
            else
                return " WHERE CODICE='" + (dictionary["CODICE"] ?? "").Replace("'", "''") + "'";
        }

        /// <summary>
        /// The archive type is looked up from the DataTable's name, so the row must belong to a
        /// table named after its archive.
        /// </summary>
        public override Djjprg DataRowToDjjprg(DataRow row)
        {
            Djjprg prg = new Djjprg();
            prg.codice = row["CODICE"].ToString().ToDouble();
            prg.tipo = new ExchangeDataPrograms(Odbm).GetArchiveTypeByName(row.Table.TableName);
            prg.genere = row["CATEGORIA"].ToString();
            prg.nomefile = row["CASSETTA"].ToString();
            prg.descriz = row["CLIENTE"].ToString();
            prg.durata = row["DURATA"].ToString().ToDouble();
            return prg;
        }

        public override string GetCodeField()
        {
            return "CODICE";
        }

        public override string GetGenreField()
        {
            return "CATEGORIA";
        }

        public override string GetArtistField()
        {
            return "CLIENTE";
        }

        public override string GetFilenameField()
        {
            return "CASSETTA";
        }

        public override string GetDescriptionField()
        {
            return "CASSETTA";
        }
    }
}
