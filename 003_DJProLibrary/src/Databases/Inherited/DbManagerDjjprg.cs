/*
 * Maps records of this table between the Djjprg structure and the current row held by Odbm, and
 * builds the GIORNO/ORA/CODICE key used to find a record. On insert, FillDataUID copies the
 * dictionary into the row and, if no CODICE was given, gets one from AssignNewCode. On modify or
 * delete, it fills in the key parts the caller left out, so that GetSQLAndCode can build the WHERE
 * clause. SetMultipleValue writes a whole Djjprg into the row, and GetAllData and
 * GetAllDataFromDataRow read one back. Odbm.Lock and Odbm.LockLastCode are shared state: under a
 * lock, successive AssignNewCode calls keep counting from the last code without querying.
 */
using DJProLibrary.Databases.Structures;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using TelneRel.Extensions;
using DJProLibrary.Databases.Abstracts;

namespace DJProLibrary.Databases.Inherited {
    public class DbManagerDjjprg : DbManager {

        #region PublicDbManager

        /// <summary>
        /// This overload always returns "0" and does not step the code or touch LockLastCode,
        /// unlike the dictionary overload.
        /// </summary>
        public override string AssignNewCode(string sDBTable) {
            return "0";
        }

        public override string AssignNewCode(string sDBTable, Dictionary<string, string> dictionary) {
            string sCode = "0";
            // The table is queried when there is no lock, or when there is a lock but no code has
            // been remembered yet. Otherwise numbering continues from LockLastCode. Example: if
            // the highest CODICE for that GIORNO and ORA is 15, this returns 20, and a second call
            // under the same lock returns 25 without a query.
            if(!Odbm.Lock || Odbm.LockLastCode == "") {
                // If GIORNO or ORA is missing from the dictionary, sCode stays "0", so the code
                // produced is 5.
                if(dictionary.ContainsKey("GIORNO") && dictionary.ContainsKey("ORA")) {
                    string sSQL = "SELECT TOP 1 * FROM " + sDBTable;
                    // GIORNO is quoted by QuoteField for this table's column, while ORA is
                    // inserted into the SQL text exactly as given.
                    sSQL += " WHERE GIORNO=" + DJProDBFunctions.QuoteField(sDBTable, "GIORNO", dictionary["GIORNO"]) + " AND ORA=" + dictionary["ORA"];
                    sSQL += " ORDER BY CODICE DESC";
                    sCode = Odbm.GetSingleDBField(Odbm.GetConnectionString(), sSQL, "CODICE");
                }
            }
            else {
                sCode = Odbm.LockLastCode;
            }
            // An empty result, such as no row for that GIORNO and ORA, counts as 0. A stored
            // CODICE that is not an integer string makes Convert.ToInt32 throw a FormatException.
            if(String.IsNullOrEmpty(sCode)) sCode = "0";
            sCode = (Convert.ToInt32(sCode) + 5).ToString();
            // Under a lock, the new code is remembered so that the next call continues from it.
            if(Odbm.Lock) Odbm.LockLastCode = sCode;
            return sCode;
        }

        public override void FillDataUID(ref Dictionary<string, string> dictionary) {
            switch(Odbm.Action) {
                case TelneRel.Data.DbManager.DbAction.Insert:
                    string sCode = "";
                    // The caller's CODICE is read before FillData runs. A new code is assigned
                    // only when it was absent or empty, and that code is computed from the GIORNO
                    // and ORA now in the dictionary.
                    if(dictionary.ContainsKey("CODICE")) sCode = dictionary["CODICE"];
                    Odbm.FillData(ref dictionary);
                    if(String.IsNullOrEmpty(sCode)) {
                        sCode = AssignNewCode(Odbm.Table, dictionary);
                        dictionary["CODICE"] = sCode;
                    }
                    // Under a lock, the code is written only into the dictionary and not into the
                    // row.
                    if(!Odbm.Lock) {
                        Odbm.SetValue("CODICE", sCode);
                    }
                    sCode = null;
                    break;
                case TelneRel.Data.DbManager.DbAction.Modify:
                case TelneRel.Data.DbManager.DbAction.Delete:
                    // Missing key parts are taken from the current row, so GetSQLAndCode later
                    // finds all three keys.
                    if(!dictionary.ContainsKey("GIORNO")) dictionary.Add("GIORNO", Odbm.GetValue("GIORNO"));
                    if(!dictionary.ContainsKey("ORA")) dictionary.Add("ORA", Odbm.GetValue("ORA"));
                    if(!dictionary.ContainsKey("CODICE")) dictionary.Add("CODICE", Odbm.GetValue("CODICE"));
                    break;
            }

        }

        public override bool SetMultipleValue(object obj) {
            // Throws InvalidCastException if obj is not a Djjprg. Every field is written between
            // BeginEdit and EndEdit, and the method always returns true.
            Djjprg rDjjprg = (Djjprg)obj;
            Odbm.BeginEdit();
            Odbm.SetValue("GIORNO", rDjjprg.giorno.ToString());
            Odbm.SetValue("ORA", rDjjprg.ora.ToString());
            Odbm.SetValue("CODICE", rDjjprg.codice.ToString());
            Odbm.SetValue("TIPO", rDjjprg.tipo.ToString());
            Odbm.SetValue("GENERE", rDjjprg.genere);
            Odbm.SetValue("DAGRADMUS", rDjjprg.dagradmus.ToString());
            Odbm.SetValue("AGRADMUS", rDjjprg.agradmus.ToString());
            Odbm.SetValue("NOMEFILE", rDjjprg.nomefile);
            Odbm.SetValue("DESCRIZ", rDjjprg.descriz);
            Odbm.SetValue("ORARIO", rDjjprg.orario.ToString());
            Odbm.SetValue("CODICEA", rDjjprg.codicea.ToString());
            Odbm.SetValue("CODICEB", rDjjprg.codiceb.ToString());
            Odbm.SetValue("DURATA", rDjjprg.durata.ToString());
            Odbm.SetValue("ATTACCO", rDjjprg.attacco.ToString());
            Odbm.SetValue("STACCO", rDjjprg.stacco.ToString());
            Odbm.SetValue("AUX", rDjjprg.aux);
            Odbm.SetValue("NOTE", rDjjprg.note);
            Odbm.SetValue("FILEVOLUMI", rDjjprg.filevolumi);
            Odbm.SetValue("SCHRULES1", rDjjprg.schRules1);
            Odbm.SetValue("ALIASNAME", rDjjprg.AliasName);
            // The colour is stored as its OLE integer, as text. GetAllData and
            // GetAllDataFromDataRow turn the stored text back into a colour with ToColor.
            Odbm.SetValue("ALIASCOLOR", ColorTranslator.ToOle(rDjjprg.AliasColor).ToString());
            Odbm.EndEdit();
            rDjjprg = null;
            return true;
        }

        /// <summary>
        /// Does nothing for this table.
        /// </summary>
        public override void UpdateFileName(UpdateFileNameOperation operation) {
        }

        public override string GetCode() {
            return Odbm.GetValue("CODICE");
        }

        public override string GetDescription() {
            return Odbm.GetValue("DESCRIZ");
        }

        public override string GetFullFileName() {
            return Odbm.GetValue("NOMEFILE");
        }

        public override object GetAllData() {
            Djjprg rDjjprg = new Djjprg();
            rDjjprg.giorno = Odbm.GetValue("GIORNO").ToDouble();
            rDjjprg.ora = Odbm.GetValue("ORA").ToDouble();
            rDjjprg.codice = Odbm.GetValue("CODICE").ToDouble();
            rDjjprg.tipo = Odbm.GetValue("TIPO").ToDouble();
            rDjjprg.genere = Odbm.GetValue("GENERE");
            rDjjprg.dagradmus = Odbm.GetValue("DAGRADMUS").ToDouble();
            rDjjprg.agradmus = Odbm.GetValue("AGRADMUS").ToDouble();
            rDjjprg.nomefile = Odbm.GetValue("NOMEFILE");
            rDjjprg.descriz = Odbm.GetValue("DESCRIZ");
            rDjjprg.orario = Odbm.GetValue("ORARIO").ToDouble();
            rDjjprg.codicea = Odbm.GetValue("CODICEA").ToDouble();
            rDjjprg.codiceb = Odbm.GetValue("CODICEB").ToDouble();
            rDjjprg.durata = Odbm.GetValue("DURATA").ToDouble();
            rDjjprg.attacco = Odbm.GetValue("ATTACCO").ToDouble();
            rDjjprg.stacco = Odbm.GetValue("STACCO").ToDouble();
            rDjjprg.aux = Odbm.GetValue("AUX");
            rDjjprg.note = Odbm.GetValue("NOTE");
            rDjjprg.filevolumi = Odbm.GetValue("FILEVOLUMI");
            rDjjprg.schRules1 = Odbm.GetValue("SCHRULES1");
            rDjjprg.AliasName = Odbm.GetValue("ALIASNAME");
            rDjjprg.AliasColor = Odbm.GetValue("ALIASCOLOR").ToColor();
            return rDjjprg;
        }

        public override object GetAllDataFromDataRow(DataRow row) {
            Djjprg rDjjprg = new Djjprg();
            // The first fifteen columns are read without a check, so the DataRow indexer throws if
            // the row's table lacks any of them.
            rDjjprg.giorno = row["GIORNO"].ToString().ToDouble();
            rDjjprg.ora = row["ORA"].ToString().ToDouble();
            rDjjprg.codice = row["CODICE"].ToString().ToDouble();
            rDjjprg.tipo = row["TIPO"].ToString().ToDouble();
            rDjjprg.genere = row["GENERE"].ToString();
            rDjjprg.dagradmus = row["DAGRADMUS"].ToString().ToDouble();
            rDjjprg.agradmus = row["AGRADMUS"].ToString().ToDouble();
            rDjjprg.nomefile = row["NOMEFILE"].ToString();
            rDjjprg.descriz = row["DESCRIZ"].ToString();
            rDjjprg.orario = row["ORARIO"].ToString().ToDouble();
            rDjjprg.codicea = row["CODICEA"].ToString().ToDouble();
            rDjjprg.codiceb = row["CODICEB"].ToString().ToDouble();
            rDjjprg.durata = row["DURATA"].ToString().ToDouble();
            rDjjprg.attacco = row["ATTACCO"].ToString().ToDouble();
            rDjjprg.stacco = row["STACCO"].ToString().ToDouble();
            // These six columns are read only if the row's table has them. Otherwise they get an
            // empty string, and for AliasColor, whatever ToColor returns for an empty string.
            rDjjprg.aux = (row.Table.Columns["AUX"] != null) ? row["AUX"].ToString() : "";
            rDjjprg.note = (row.Table.Columns["NOTE"] != null) ? row["NOTE"].ToString() : "";
            rDjjprg.filevolumi = (row.Table.Columns["FILEVOLUMI"] != null) ? row["FILEVOLUMI"].ToString() : "";
            rDjjprg.schRules1 = (row.Table.Columns["SCHRULES1"] != null) ? row["SCHRULES1"].ToString() : "";
            rDjjprg.AliasName = (row.Table.Columns["ALIASNAME"] != null) ? row["ALIASNAME"].ToString() : "";
            rDjjprg.AliasColor = (row.Table.Columns["ALIASCOLOR"] != null) ? row["ALIASCOLOR"].ToString().ToColor() : "".ToColor();
            return rDjjprg;
        }

        public override string GetGenreFromDataRow(DataRow row) {
            // The genre is read from the column named by GetGenreField, which is GENERE.
            return GetRowValue(row, GetGenreField());
        }

        public override string GetSQLAndCode(Dictionary<string, string> dictionary) {
            // An empty dictionary gives no filter at all. Any other dictionary must hold GIORNO,
            // ORA and CODICE, or the indexer throws KeyNotFoundException. The result looks like "
            // WHERE GIORNO=<quoted day> AND ORA=3 AND CODICE=20", with ORA and CODICE inserted
            // unquoted.
            if(dictionary.Count == 0) return "";
            else return " WHERE GIORNO=" + DJProDBFunctions.QuoteField(Odbm.Table, "GIORNO", dictionary["GIORNO"]) + " AND ORA=" + dictionary["ORA"] + " AND CODICE=" + dictionary["CODICE"];
        }

        public override Djjprg DataRowToDjjprg(DataRow row) {
            return (Djjprg)GetAllDataFromDataRow(row);
        }

        public override string GetCodeField() {
            return "CODICE";
        }

        public override string GetGenreField() {
            return "GENERE";
        }

        /// <summary>
        /// This table has no artist column, so the field name is empty.
        /// </summary>
        public override string GetArtistField() {
            return "";
        }

        public override string GetFilenameField() {
            return "NOMEFILE";
        }

        public override string GetDescriptionField() {
            return "DESCRIZ";
        }

        #endregion

    }
}
