/*
 * Manages configuration rows keyed by the two-character FONTE column, using NOMEFONTE as both
 * description and file name, through the shared Odbm record manager. AssignNewCode derives the
 * next FONTE from the highest positive one. FillDataUID puts that code into the key dictionary and
 * onto the inserted record, unless the caller already supplied one, and GetSQLAndCode turns the
 * dictionary into a WHERE clause. The data-mapping methods return null or empty values, so these
 * rows are only keyed and named here.
 */
using TelneRel.Data;
using DJProLibrary.Data;
using DJProLibrary.Databases.Structures;
using DJProLibrary.DateTimes;
using System;
using System.Collections.Generic;
using System.Data;

namespace DJProLibrary.Databases.Inherited
{
    public class DbManagerConfig : Abstracts.DbManager
    {
        private int mMaxNewCodeTries = 10;

        public override string AssignNewCode(string sDBTable)
        {
            string sNewCode, sMyCode;
            int icodetype;
            string db;
            sNewCode = "";
            sMyCode = "";
            icodetype = 0;
            db = Odbm.GetConnectionString();
            // Takes the largest FONTE among rows where VAL(FONTE) is positive; an empty result
            // falls back to "0" below.
            sNewCode = Odbm.GetSingleDBField(db, "SELECT TOP 1 * FROM " + sDBTable + " WHERE VAL(FONTE)>0 ORDER BY FONTE DESC ", "FONTE");
            if(string.IsNullOrEmpty(sNewCode))
                sNewCode = "0";
            string sCodeType = "2";
            icodetype = int.Parse(sCodeType);
            sMyCode = sNewCode;
            // Stops at the first candidate that differs from the highest stored FONTE, making at
            // most mMaxNewCodeTries passes.
            for(int i = 0; i < mMaxNewCodeTries; i++)
            {
                sMyCode = new Common().NewStringCode(sMyCode, icodetype);
                // Pads with two zeros and keeps the last two characters, so "5" becomes "005" and
                // then "05"; longer results keep only their last two characters.
                sMyCode = "00" + sMyCode;
                sMyCode = sMyCode.Substring(sMyCode.Length - 2);
                if(sMyCode != sNewCode)
                    break;
            }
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
                    // A FONTE the caller already supplied is kept, and no new code is assigned or
                    // set on the record.
                    if(dictionary.ContainsKey("FONTE"))
                        return;
                    string code = "";
                    code = AssignNewCode(Odbm.Table);
                    dictionary.Add("FONTE", code);
                    Odbm.SetValue("FONTE", code);
                    code = null;
                    break;
                case TelneRel.Data.DbManager.DbAction.Modify:
                case TelneRel.Data.DbManager.DbAction.Delete:
                    // Modify and delete keep a supplied FONTE, or else take the current record's
                    // value.
                    if(!dictionary.ContainsKey("FONTE"))
                        dictionary.Add("FONTE", Odbm.GetValue("FONTE"));
                    break;
            }
        }

        public override bool SetMultipleValue(object obj)
        {
            return true;
        }

        public override void UpdateFileName(Abstracts.DbManager.UpdateFileNameOperation operation)
        {
            Odbm.UpdateFileName("NOMEFONTE", "FONTE", operation);
        }

        public override string GetCode()
        {
            return Odbm.GetValue("FONTE");
        }

        public override string GetDescription()
        {
            return Odbm.GetValue("NOMEFONTE");
        }

        public override string GetFullFileName()
        {
            return Odbm.GetValue("NOMEFONTE");
        }

        /// <summary>
        /// These rows have no structure mapping, so null is returned.
        /// </summary>
        public override object GetAllData()
        {
            return null;
        }

        public override object GetAllDataFromDataRow(DataRow row)
        {
            return null;
        }

        public override string GetGenreFromDataRow(DataRow row)
        {
            return "";
        }

        public override string GetSQLAndCode(Dictionary<string, string> dictionary)
        {
            // An empty dictionary means no filter; otherwise FONTE must be present, since the
            // indexer throws when it is missing.
            if(dictionary.Count == 0)
                return "";
            else
            {
                string code = dictionary["FONTE"];
                // A non-empty FONTE is quoted with single quotes doubled; a null or empty value
                // selects rows whose FONTE is null.
                if(!string.IsNullOrEmpty(code))
                    return " WHERE FONTE='" + code.Replace("'", "''") + "'";
                else
                    return " WHERE ISNULL(FONTE)";
            }
        }

        public override Djjprg DataRowToDjjprg(DataRow row)
        {
            return null;
        }

        public override string GetCodeField()
        {
            return "FONTE";
        }

        public override string GetGenreField()
        {
            return "TIPOFONTE";
        }

        public override string GetArtistField()
        {
            return "";
        }

        public override string GetFilenameField()
        {
            return "NOMEFONTE";
        }

        public override string GetDescriptionField()
        {
            return "NOMEFONTE";
        }
    }
}
