/*
 * Maps audio records between the CODICE-keyed table, the Audio structure and Djjprg program
 * entries through the shared Odbm record manager. AssignNewCode takes the highest stored CODICE
 * and a code type read from the CATEGORI row whose TABELLA names this table, and from them derives
 * a four-character successor. FillDataUID puts that code into the key dictionary and onto the
 * record for inserts, or copies the current code for modify and delete, and GetSQLAndCode turns
 * the dictionary into the WHERE clause. SetMultipleValue writes the editable subset of columns and
 * stamps LASTCHANGE. GetAllData and GetAllDataFromDataRow read every column back from the current
 * record or from a DataRow.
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
    public class DbManagerAudio : Abstracts.DbManager
    {
        /// <summary>
        /// Upper limit on derivation passes in AssignNewCode while the candidate still equals the
        /// highest stored code.
        /// </summary>
        private int mMaxNewCodeTries = 10;

        public override string AssignNewCode(string sDBTable)
        {
            string sNewCode, sMyCode;
            int icodetype;
            sNewCode = "";
            sMyCode = "";
            icodetype = 0;
            // The highest existing CODICE comes from a descending sort; an empty table gives an
            // empty value, which is replaced by "0".
            sNewCode = Odbm.GetSingleDBField(Odbm.GetConnectionString(), "SELECT TOP 1 * FROM " + sDBTable + " ORDER BY CODICE DESC", "CODICE");
            if(string.IsNullOrEmpty(sNewCode))
                sNewCode = "0";
            // The per-table code type comes from CATEGORI.TIPOCODICE, with the table name quoted
            // and its single quotes doubled. A missing row or empty value falls back to "3", and a
            // non-numeric TIPOCODICE makes int.Parse throw FormatException.
            string sCodeType = Odbm.GetSingleDBField(Odbm.GetConnectionString(), "SELECT * FROM CATEGORI WHERE TABELLA='" + (sDBTable ?? "").Replace("'", "''") + "'", "TIPOCODICE");
            if(string.IsNullOrEmpty(sCodeType))
                sCodeType = "3";
            icodetype = int.Parse(sCodeType);
            sMyCode = sNewCode;
            // Candidates are derived one after another, stopping at the first that differs from
            // the highest stored code; after ten equal results the last candidate is returned
            // unchanged.
            for(int i = 0; i < mMaxNewCodeTries; i++)
            {
                sMyCode = new Common().NewStringCode(sMyCode, icodetype);
                // Zero-pads and keeps the rightmost four characters, so "7" becomes "00000007" and
                // then "0007", and longer results keep only their last four.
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
        /// Prepares the key dictionary for the pending Odbm action, before GetSQLAndCode builds its
        /// filter from it.
        /// </summary>
        public override void FillDataUID(ref Dictionary<string, string> dictionary)
        {
            switch(Odbm.Action)
            {
                case TelneRel.Data.DbManager.DbAction.Insert:
                    string code = "";
                    code = AssignNewCode(Odbm.Table);
                    // On insert, CODICE must not already be in the dictionary, since Add throws on
                    // a duplicate key; the new code is written both there and on the record.
                    dictionary.Add("CODICE", code);
                    Odbm.SetValue("CODICE", code);
                    code = null;
                    break;
                case TelneRel.Data.DbManager.DbAction.Modify:
                case TelneRel.Data.DbManager.DbAction.Delete:
                    // Modify and delete keep any code the caller supplied, and otherwise use the
                    // current record's CODICE.
                    if(!dictionary.ContainsKey("CODICE"))
                        dictionary.Add("CODICE", Odbm.GetValue("CODICE"));
                    break;
            }
        }

        /// <summary>
        /// Only the columns set below are written here; the CAMPO, cue, fade, command, loop and BPM
        /// columns that GetAllData reads are not touched by this method.
        /// </summary>
        public override bool SetMultipleValue(object obj)
        {
            // An object of another type makes this cast throw InvalidCastException.
            Audio a = (Audio)obj;
            Odbm.BeginEdit();
            Odbm.SetValue("NOME", a.nome);
            Odbm.SetValue("GENERE_", a.genere_);
            Odbm.SetValue("PERCORSO", a.percorso);
            Odbm.SetValue("ATTACCO", a.attacco.ToString());
            Odbm.SetValue("INTRO", a.intro.ToString());
            Odbm.SetValue("STACCO", a.stacco.ToString());
            Odbm.SetValue("DURATA", a.durata.ToString());
            Odbm.SetValue("MIXIN", a.mixin.ToString());
            Odbm.SetValue("MIXOUT", a.mixout.ToString());
            Odbm.SetValue("INTERVENTO", a.intervento);
            Odbm.SetValue("LASTCHANGE", DateTime.Now.ToOADate().ToString());
            Odbm.EndEdit();
            a = null;
            return true;
        }

        public override void UpdateFileName(Abstracts.DbManager.UpdateFileNameOperation operation)
        {
            Odbm.UpdateFileName("PERCORSO", "CODICE", operation);
        }

        public override string GetCode()
        {
            return Odbm.GetValue("CODICE");
        }

        public override string GetDescription()
        {
            return Odbm.GetValue("NOME");
        }

        public override string GetFullFileName()
        {
            return Odbm.GetValue("PERCORSO");
        }

        public override object GetAllData()
        {
            Audio data = new Audio();
            data.codice = Odbm.GetValue("CODICE");
            data.percorso = Odbm.GetValue("PERCORSO");
            data.attacco = Odbm.GetValue("ATTACCO").ToDouble();
            data.stacco = Odbm.GetValue("STACCO").ToDouble();
            data.nome = Odbm.GetValue("NOME");
            data.durata = Odbm.GetValue("DURATA").ToDouble();
            data.mixin = Odbm.GetValue("MIXIN").ToDouble();
            data.mixout = Odbm.GetValue("MIXOUT").ToDouble();
            data.genere_ = Odbm.GetValue("GENERE_");
            data.tipo = Odbm.GetValue("TIPO");
            data.campo1 = Odbm.GetValue("CAMPO1");
            data.campo2 = Odbm.GetValue("CAMPO2");
            data.campo3 = Odbm.GetValue("CAMPO3");
            data.campo4 = Odbm.GetValue("CAMPO4");
            data.campo5 = Odbm.GetValue("CAMPO5");
            data.campo6 = Odbm.GetValue("CAMPO6");
            data.campo7 = Odbm.GetValue("CAMPO7");
            data.campo8 = Odbm.GetValue("CAMPO8");
            data.campo9 = Odbm.GetValue("CAMPO9");
            data.campo10 = Odbm.GetValue("CAMPO10");
            data.campo11 = Odbm.GetValue("CAMPO11");
            data.campo12 = Odbm.GetValue("CAMPO12");
            data.campo13 = Odbm.GetValue("CAMPO13");
            data.campo14 = Odbm.GetValue("CAMPO14");
            data.campo15 = Odbm.GetValue("CAMPO15");
            data.campo16 = Odbm.GetValue("CAMPO16");
            data.campo17 = Odbm.GetValue("CAMPO17");
            data.campo18 = Odbm.GetValue("CAMPO18");
            data.campo19 = Odbm.GetValue("CAMPO19");
            data.campo20 = Odbm.GetValue("CAMPO20");
            data.intervento = Odbm.GetValue("INTERVENTO");
            data.loop = Odbm.GetValue("LOOP");
            data.tipoinizio = Odbm.GetValue("TIPOINIZIO").ToDouble();
            data.tipofine = Odbm.GetValue("TIPOFINE").ToDouble();
            data.intro = Odbm.GetValue("INTRO").ToDouble();
            data.outtro = Odbm.GetValue("OUTTRO").ToDouble();
            data.fadeinoff = Odbm.GetValue("FADEINOFF").ToDouble();
            data.fadeoutoff = Odbm.GetValue("FADEOUTOFF").ToDouble();
            data.cmdstart = Odbm.GetValue("CMDSTART");
            data.cmdmiddle1 = Odbm.GetValue("CMDMIDDLE1");
            data.cmdstop = Odbm.GetValue("CMDSTOP");
            data.mixdump1 = Odbm.GetValue("MIXDUMP1");
            data.mixdump2 = Odbm.GetValue("MIXDUMP2");
            data.cuepoints = Odbm.GetValue("CUEPOINTS");
            data.bpm = Odbm.GetValue("BPM").ToDouble();
            data.lastchange = Odbm.GetValue("LASTCHANGE").ToDouble();
            return data;
        }

        /// <summary>
        /// Same mapping as GetAllData, but it reads through GetRowValue from a DataRow, so rows
        /// from a query over this table can be converted.
        /// </summary>
        public override object GetAllDataFromDataRow(DataRow row)
        {
            Audio data = new Audio();
            data.codice = GetRowValue(row, "CODICE");
            data.percorso = GetRowValue(row, "PERCORSO");
            data.attacco = GetRowValue(row, "ATTACCO").ToDouble();
            data.stacco = GetRowValue(row, "STACCO").ToDouble();
            data.nome = GetRowValue(row, "NOME");
            data.durata = GetRowValue(row, "DURATA").ToDouble();
            data.mixin = GetRowValue(row, "MIXIN").ToDouble();
            data.mixout = GetRowValue(row, "MIXOUT").ToDouble();
            data.genere_ = GetRowValue(row, "GENERE_");
            data.tipo = GetRowValue(row, "TIPO");
            data.campo1 = GetRowValue(row, "CAMPO1");
            data.campo2 = GetRowValue(row, "CAMPO2");
            data.campo3 = GetRowValue(row, "CAMPO3");
            data.campo4 = GetRowValue(row, "CAMPO4");
            data.campo5 = GetRowValue(row, "CAMPO5");
            data.campo6 = GetRowValue(row, "CAMPO6");
            data.campo7 = GetRowValue(row, "CAMPO7");
            data.campo8 = GetRowValue(row, "CAMPO8");
            data.campo9 = GetRowValue(row, "CAMPO9");
            data.campo10 = GetRowValue(row, "CAMPO10");
            data.campo11 = GetRowValue(row, "CAMPO11");
            data.campo12 = GetRowValue(row, "CAMPO12");
            data.campo13 = GetRowValue(row, "CAMPO13");
            data.campo14 = GetRowValue(row, "CAMPO14");
            data.campo15 = GetRowValue(row, "CAMPO15");
            data.campo16 = GetRowValue(row, "CAMPO16");
            data.campo17 = GetRowValue(row, "CAMPO17");
            data.campo18 = GetRowValue(row, "CAMPO18");
            data.campo19 = GetRowValue(row, "CAMPO19");
            data.campo20 = GetRowValue(row, "CAMPO20");
            data.intervento = GetRowValue(row, "INTERVENTO");
            data.loop = GetRowValue(row, "LOOP");
            data.tipoinizio = GetRowValue(row, "TIPOINIZIO").ToDouble();
            data.tipofine = GetRowValue(row, "TIPOFINE").ToDouble();
            data.intro = GetRowValue(row, "INTRO").ToDouble();
            data.outtro = GetRowValue(row, "OUTTRO").ToDouble();
            data.fadeinoff = GetRowValue(row, "FADEINOFF").ToDouble();
            data.fadeoutoff = GetRowValue(row, "FADEOUTOFF").ToDouble();
            data.cmdstart = GetRowValue(row, "CMDSTART");
            data.cmdmiddle1 = GetRowValue(row, "CMDMIDDLE1");
            data.cmdstop = GetRowValue(row, "CMDSTOP");
            data.mixdump1 = GetRowValue(row, "MIXDUMP1");
            data.mixdump2 = GetRowValue(row, "MIXDUMP2");
            data.cuepoints = GetRowValue(row, "CUEPOINTS");
            data.bpm = GetRowValue(row, "BPM").ToDouble();
            data.lastchange = GetRowValue(row, "LASTCHANGE").ToDouble();
            return data;
        }

        public override string GetGenreFromDataRow(DataRow row)
        {
            return GetRowValue(row, GetGenreField());
        }

        /// <summary>
        /// An empty dictionary means no filter; otherwise CODICE must be present, since the indexer
        /// throws when it is missing.
        /// </summary>
        public override string GetSQLAndCode(Dictionary<string, string> dictionary)
        {
            if(dictionary.Count == 0)
                return "";
            else
            {
                string code = dictionary["CODICE"];
                // A non-empty code is quoted with single quotes doubled, so "12'3" gives WHERE
                // CODICE='12''3'; a null or empty code selects rows whose CODICE is null.
                if(!string.IsNullOrEmpty(code))
                    return " WHERE CODICE='" + code.Replace("'", "''") + "'";
                else
                    return " WHERE ISNULL(CODICE)";
            }
        }

        /// <summary>
        /// Besides the fields the advertising mapping fills, this also carries ATTACCO and STACCO
        /// into the Djjprg; the archive type is found from the row's DataTable name.
        /// </summary>
        public override Djjprg DataRowToDjjprg(DataRow row)
        {
            Djjprg prg = new Djjprg();
            prg.codice = GetRowValue(row, "CODICE").ToDouble();
            prg.tipo = new ExchangeDataPrograms(Odbm).GetArchiveTypeByName(row.Table.TableName);
            prg.genere = GetRowValue(row, "GENERE_");
            prg.nomefile = GetRowValue(row, "PERCORSO");
            prg.descriz = GetRowValue(row, "NOME");
            prg.durata = GetRowValue(row, "DURATA").ToDouble();
            prg.attacco = GetRowValue(row, "ATTACCO").ToDouble();
            prg.stacco = GetRowValue(row, "STACCO").ToDouble();
            return prg;
        }

        public override string GetCodeField()
        {
            return "CODICE";
        }

        public override string GetGenreField()
        {
            return "GENERE_";
        }

        /// <summary>
        /// Audio records have no artist column, so an empty name is returned.
        /// </summary>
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
            return "NOME";
        }
    }
}
