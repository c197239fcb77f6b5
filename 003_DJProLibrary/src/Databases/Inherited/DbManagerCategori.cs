/*
 * Maps CATEGORI rows, keyed by the numeric CODICETIPI column, to the Categori structure through
 * the shared Odbm record manager. AssignNewCode gives each new row a key one higher than the
 * largest positive CODICETIPI. FillDataUID puts that key into the dictionary and onto the inserted
 * record, and GetSQLAndCode builds an unquoted numeric WHERE clause from it. SetMultipleValue
 * writes nothing and DataRowToDjjprg yields no program entry, so these records are only read and
 * keyed here.
 */
using TelneRel.Data;
using TelneRel.Extensions;
using DJProLibrary.Data;
using DJProLibrary.Databases.Structures;
using DJProLibrary.DateTimes;
using System;
using System.Collections.Generic;
using System.Data;

namespace DJProLibrary.Databases.Inherited
{
    public class DbManagerCategori : Abstracts.DbManager
    {
        private int mMaxNewCodeTries = 10;

        public override string AssignNewCode(string sDBTable)
        {
            string sNewCode, sMyCode;
            sNewCode = "";
            sMyCode = "";
            // VAL(CODICETIPI)>0 skips rows whose key is zero or not numeric before taking the
            // largest; an empty result falls back to "0".
            sNewCode = Odbm.GetSingleDBField(Odbm.GetConnectionString(), "SELECT TOP 1 * FROM " + sDBTable + " WHERE VAL(CODICETIPI)>0 ORDER BY CODICETIPI DESC", "CODICETIPI");
            if(string.IsNullOrEmpty(sNewCode))
                sNewCode = "0";
            // The next key is the largest plus one: "7" becomes "8", and an empty table gives "1".
            // Unlike the text-coded archives, there is no padding or retry loop.
            sMyCode = (sNewCode.ToInt() + 1).ToString();
            return sMyCode;
        }

        public override string AssignNewCode(string sDBTable, Dictionary<string, string> dictionary)
        {
            return AssignNewCode(sDBTable);
        }

        public override void FillDataUID(ref Dictionary<string, string> dictionary)
        {
            switch(Odbm.Action)
            {
                case TelneRel.Data.DbManager.DbAction.Insert:
                    string code = "";
                    code = AssignNewCode(Odbm.Table);
                    // Add throws if CODICETIPI is already in the dictionary, so an insert expects
                    // it to be absent; the key is also set on the inserted record.
                    dictionary.Add("CODICETIPI", code);
                    Odbm.SetValue("CODICETIPI", code);
                    code = null;
                    break;
                case TelneRel.Data.DbManager.DbAction.Modify:
                case TelneRel.Data.DbManager.DbAction.Delete:
                    // Modify and delete keep a supplied key, or else take the current record's
                    // key.
                    if(!dictionary.ContainsKey("CODICETIPI"))
                        dictionary.Add("CODICETIPI", Odbm.GetValue("CODICETIPI"));
                    break;
            }
        }

        /// <summary>
        /// Reports success without writing any column.
        /// </summary>
        public override bool SetMultipleValue(object obj)
        {
            return true;
        }

        public override void UpdateFileName(Abstracts.DbManager.UpdateFileNameOperation operation)
        {
            Odbm.UpdateFileName("PERCORSO", "CODICETIPI", operation);
        }

        public override string GetCode()
        {
            return Odbm.GetValue("CODICETIPI");
        }

        public override string GetDescription()
        {
            return Odbm.GetValue("DESCRIZ");
        }

        public override string GetFullFileName()
        {
            return Odbm.GetValue("PERCORSO");
        }

        public override object GetAllData()
        {
            Categori data = new Categori();
            data.Table = Odbm.GetValue("TABELLA");
            data.Description = Odbm.GetValue("DESCRIZ");
            data.Genre = Odbm.GetValue("GENERE_");
            data.Path = Odbm.GetValue("PERCORSO");
            data.MaxCode = Odbm.GetValue("MAX_CODICE").ToDouble();
            data.Extension = Odbm.GetValue("EXT_FILE");
            data.UseCode = Odbm.GetValue("USA_CODICE").ToDouble();
            data.CodeType = Odbm.GetValue("TIPOCODICE").ToDouble();
            data.TypesCode = Odbm.GetValue("CODICETIPI").ToDouble();
            data.Scheduling = Odbm.GetValue("PROGRAMMAZ");
            data.Color = Odbm.GetValue("COLOR").ToDouble();
            return data;
        }

        public override object GetAllDataFromDataRow(DataRow row)
        {
            Categori data = new Categori();
            data.Table = GetRowValue(row, "TABELLA");
            data.Description = GetRowValue(row, "DESCRIZ");
            data.Genre = GetRowValue(row, "GENERE_");
            data.Path = GetRowValue(row, "PERCORSO");
            data.MaxCode = GetRowValue(row, "MAX_CODICE").ToDouble();
            data.Extension = GetRowValue(row, "EXT_FILE");
            data.UseCode = GetRowValue(row, "USA_CODICE").ToDouble();
            data.CodeType = GetRowValue(row, "TIPOCODICE").ToDouble();
            data.TypesCode = GetRowValue(row, "CODICETIPI").ToDouble();
            data.Scheduling = GetRowValue(row, "PROGRAMMAZ");
            data.Color = GetRowValue(row, "COLOR").ToDouble();
            return data;
        }

        public override string GetGenreFromDataRow(DataRow row)
        {
            return GetRowValue(row, GetGenreField());
        }

        public override string GetSQLAndCode(Dictionary<string, string> dictionary)
        {
            // An empty dictionary means no filter; otherwise CODICETIPI must be present, because
            // the indexer throws when it is missing.
            if(dictionary.Count == 0)
                return "";
            else
            {
                string code = dictionary["CODICETIPI"];
                // A non-empty key is converted with ToInt and written unquoted, so "12" gives
                // WHERE CODICETIPI=12; a null or empty key selects rows whose CODICETIPI is null.
                if(!string.IsNullOrEmpty(code))
                    return " WHERE CODICETIPI=" + code.ToInt();
                else
                    return " WHERE ISNULL(CODICETIPI)";
            }
        }

        /// <summary>
        /// A category row has no program entry, so callers get null here and must handle it.
        /// </summary>
        public override Djjprg DataRowToDjjprg(DataRow row)
        {
            return null;
        }

        public override string GetCodeField()
        {
            return "CODICETIPI";
        }

        public override string GetGenreField()
        {
            return "GENERE_";
        }

        public override string GetArtistField()
        {
            return "";
        }

        public override string GetFilenameField()
        {
            return "PERCORSO";
        }

        public override string GetDescriptionField()
        {
            return "DESCRIZ";
        }
    }
}
