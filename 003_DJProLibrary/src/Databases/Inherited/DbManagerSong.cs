/*
 * Maps song records between the database layer and the Song and Djjprg structures, as the
 * song-specific subclass of DbManager. All record access goes through the inherited Odbm object:
 * SetMultipleValue writes columns as strings between BeginEdit and EndEdit, and the read methods
 * turn column strings back into typed values with the TelneRel extension methods. A song is
 * identified by the pair CODICEDISC plus TRACCIA. FillDataUID assigns a new record the next
 * seven-digit CODICEDISC and track 1, and GetSQLAndCode turns the pair into the WHERE clause that
 * finds the row again. GetCode and DataRowToDjjprg both render the pair as a ten-character code.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TelneRel.Extensions;
using DJProLibrary.Databases.Abstracts;
using static DJProLibrary.Databases.Abstracts.DbManager;
using DJProLibrary.Databases.Structures;
using DbAction = TelneRel.Data.DbManager.DbAction;

namespace DJProLibrary.Databases.Inherited
{
    /// <summary>
    /// The base class decides when each override is called; this class only supplies the song
    /// table's column names, key rules and field mapping.
    /// </summary>
    public class DbManagerSong : DbManager
    {
        #region METODI
        #region OVERRIDE
        /// <summary>
        /// Computes the next disc code by reading the highest stored CODICEDISC and adding one.
        /// </summary>
        public override string AssignNewCode(string sDBTable)
        {
            string sNewCode = "";
            // GetSQLAndCode quotes CODICEDISC as text, so this descending order is a text order;
            // it agrees with numeric order only while every stored code has the same seven-digit
            // zero padding.
            sNewCode = Odbm.GetSingleDBField(Odbm.GetConnectionString(), "SELECT TOP 1 * FROM " + sDBTable + " ORDER BY CODICEDISC DESC", "CODICEDISC");
            // An empty table yields an empty value, so counting starts from zero and the first
            // code becomes "0000001".
            if (string.IsNullOrEmpty(sNewCode))
                sNewCode = "0";
            // Example: a top value of "0000041" parses to 41, becomes 42 and is formatted as
            // "0000042". A non-numeric stored value makes Convert.ToInt32 throw FormatException,
            // and a result above seven digits is written longer than seven characters.
            sNewCode = string.Format("{0:D7}", Convert.ToInt32(sNewCode) + 1);
            return sNewCode;
        }

        /// <summary>
        /// The dictionary is ignored, because the song code depends only on the table's current
        /// maximum.
        /// </summary>
        public override string AssignNewCode(string sDBTable, Dictionary<string, string> dictionary)
        {
            return AssignNewCode(sDBTable);
        }

        /// <summary>
        /// Makes sure the key pair CODICEDISC and TRACCIA is in the dictionary before GetSQLAndCode
        /// reads it, since that method indexes both keys directly.
        /// </summary>
        public override void FillDataUID(ref Dictionary<string, string> dictionary)
        {
            switch (Odbm.Action)
            {
                // For inserts the key is set both in the dictionary and on the current record, so
                // the stored row and any WHERE clause built later agree. Dictionary.Add throws if
                // either key is already present.
                case DbAction.Insert:
                    string uid = "";
                    uid = AssignNewCode(Odbm.Table);
                    dictionary.Add("CODICEDISC", uid);
                    dictionary.Add("TRACCIA", "1");
                    Odbm.SetValue("CODICEDISC", uid);
                    Odbm.SetValue("TRACCIA", "1");
                    uid = null;
                    break;

                // For deletes and modifies, missing key values come from the record currently
                // loaded in Odbm, and keys the caller already supplied are kept. Other actions
                // leave the dictionary unchanged.
                case DbAction.Delete:
                case DbAction.Modify:
                    if (!dictionary.ContainsKey("CODICEDISC"))
                        dictionary.Add("CODICEDISC", Odbm.GetValue("CODICEDISC"));
                    if (!dictionary.ContainsKey("TRACCIA"))
                        dictionary.Add("TRACCIA", Odbm.GetValue("TRACCIA"));
                    break;
            }
        }
        /// <summary>
        /// Copies a Song object's editable fields onto the current Odbm record. The key columns
        /// come from FillDataUID and are not set here, and neither are columns such as CAMPO1 to
        /// CAMPO20 or CUEPOINTS.
        /// </summary>
        public override bool SetMultipleValue(Object obj)
        {
            Song ampObj;
            // The cast throws InvalidCastException if obj is not a Song.
            ampObj = (Song)obj;
            // A null source is stored as "00" rather than left empty.
            if (ampObj.fonte == null)
                ampObj.fonte = "00";
            // Every SetValue below must stay between BeginEdit and EndEdit.
            Odbm.BeginEdit();
            Odbm.SetValue("AUTORE", ampObj.autore);
            Odbm.SetValue("DISCO", ampObj.disco);
            Odbm.SetValue("CANZONE", ampObj.canzone);
            Odbm.SetValue("DURATA", ampObj.durata.ToString());
            Odbm.SetValue("FONTE", ampObj.fonte);
            Odbm.SetValue("ATTACCO", ampObj.attacco.ToString());
            Odbm.SetValue("STACCO", ampObj.stacco.ToString());
            Odbm.SetValue("GENERE_", ampObj.genere_);
            // The flag is stored as the text of a bool, "True" or "False", which GetAllData reads
            // back with ToBool.
            if (ampObj.italiana)
                Odbm.SetValue("ITALIANA", true.ToString());
            else
                Odbm.SetValue("ITALIANA", false.ToString());
            Odbm.SetValue("POSIZ", ampObj.posiz.ToString());
            Odbm.SetValue("INTRO", ampObj.intro.ToString());
            Odbm.SetValue("NOMEFILE", ampObj.nomefile);
            Odbm.SetValue("INIZIOSEC", ampObj.iniziosec.ToString());
            Odbm.SetValue("FINESEC", ampObj.finesec.ToString());
            Odbm.SetValue("ANNO", ampObj.anno.ToString());
            Odbm.SetValue("MESE", ampObj.mese);
            Odbm.SetValue("ORARIO", ampObj.orario);
            Odbm.SetValue("FILEGRAFIC", ampObj.filegrafic);
            // The insertion time is written only on insert, so later edits keep the original
            // DATAINS.
            if (Odbm.Action == DbAction.Insert)
                Odbm.SetValue("DATAINS", DateTime.Now.ToString());
            Odbm.SetValue("LASTCHANGE", DateTime.Now.ToOADate().ToString());
            Odbm.EndEdit();
            ampObj = null;
            // Returns true in every case that reaches this line; failures show up only as
            // exceptions.
            return true;
        }
        /// <summary>
        /// Updates both the audio file column and the graphic file column, each keyed by
        /// CODICEDISC.
        /// </summary>
        public override void UpdateFileName(UpdateFileNameOperation operation)
        {
            Odbm.UpdateFileName("NOMEFILE", "CODICEDISC", operation);
            Odbm.UpdateFileName("FILEGRAFIC", "CODICEDISC", operation);
        }
        public override string GetCode()
        {
            // Example: CODICEDISC "42" and TRACCIA "1" give "0000042001". PadLeft only adds zeros
            // and never cuts, so longer values give a longer code.
            return Odbm.GetValue("CODICEDISC").PadLeft(7, '0') + Odbm.GetValue("TRACCIA").PadLeft(3, '0');
        }
        public override string GetDescription()
        {
            return Odbm.GetValue("CANZONE");
        }
        /// <summary>
        /// Returns the stored NOMEFILE value exactly as stored, with no path built around it.
        /// </summary>
        public override string GetFullFileName()
        {
            return Odbm.GetValue("NOMEFILE");
        }

        /// <summary>
        /// Reads the record currently loaded in Odbm into a new Song. GetAllDataFromDataRow keeps
        /// the same column-to-field mapping, so a column added in one should be added in the other.
        /// </summary>
        public override object GetAllData()
        {
            Song retValue = new Song();

            retValue.autore=Odbm.GetValue("AUTORE");
            retValue.codicedisc=Odbm.GetValue("CODICEDISC");
            retValue.disco=Odbm.GetValue("DISCO");
            retValue.canzone=Odbm.GetValue("CANZONE");
            retValue.grad=Odbm.GetValue("GRAD").ToDouble();
            retValue.durata=Odbm.GetValue("DURATA").ToDouble();
            retValue.fonte=Odbm.GetValue("FONTE");
            retValue.traccia=Odbm.GetValue("TRACCIA").ToDouble();
            retValue.attacco=Odbm.GetValue("ATTACCO").ToDouble();
            retValue.stacco=Odbm.GetValue("STACCO").ToDouble();
            retValue.codiceauto=Odbm.GetValue("CODICEAUTO");
            retValue.genere_=Odbm.GetValue("GENERE_");
            retValue.grad_music=Odbm.GetValue("GRAD_MUSIC").ToDouble();
            retValue.italiana=Odbm.GetValue("ITALIANA").ToBool();
            retValue.posiz=Odbm.GetValue("POSIZ").ToDouble();
            retValue.intro=Odbm.GetValue("INTRO").ToDouble();
            retValue.nomefile=Odbm.GetValue("NOMEFILE");
            retValue.iniziocod=Odbm.GetValue("INIZIOCOD").ToDouble();
            retValue.iniziosec=Odbm.GetValue("INIZIOSEC").ToDouble();
            retValue.iniziodesc=Odbm.GetValue("INIZIODESC");
            retValue.finecod=Odbm.GetValue("FINECOD").ToDouble();
            retValue.finesec=Odbm.GetValue("FINESEC").ToDouble();
            retValue.finedesc=Odbm.GetValue("FINEDESC");
            retValue.ultpass=Odbm.GetValue("ULTPASS").ToDateTime();
            retValue.ora_ultpas=Odbm.GetValue("ORA_ULTPAS").ToDouble();
            retValue.outtro = Odbm.GetValue("OUTTRO").ToDouble();
            retValue.iniziolap = Odbm.GetValue("INIZIOLAP").ToDouble();
            retValue.finelap = Odbm.GetValue("FINELAP").ToDouble();
            retValue.anno = Odbm.GetValue("ANNO").ToDouble();
            retValue.mese = Odbm.GetValue("MESE");
            retValue.orario = Odbm.GetValue("ORARIO");
            retValue.campo1 = Odbm.GetValue("CAMPO1");
            retValue.campo2 = Odbm.GetValue("CAMPO2");
            retValue.campo3 = Odbm.GetValue("CAMPO3");
            retValue.campo4 = Odbm.GetValue("CAMPO4");
            retValue.campo5 = Odbm.GetValue("CAMPO5");
            retValue.campo6 = Odbm.GetValue("CAMPO6");
            retValue.campo7 = Odbm.GetValue("CAMPO7");
            retValue.campo8 = Odbm.GetValue("CAMPO8");
            retValue.campo9 = Odbm.GetValue("CAMPO9");
            retValue.campo10 = Odbm.GetValue("CAMPO10");
            retValue.campo11 = Odbm.GetValue("CAMPO11");
            retValue.campo12 = Odbm.GetValue("CAMPO12");
            retValue.campo13 = Odbm.GetValue("CAMPO13");
            retValue.campo14 = Odbm.GetValue("CAMPO14");
            retValue.campo15 = Odbm.GetValue("CAMPO15");
            retValue.campo16 = Odbm.GetValue("CAMPO16");
            retValue.campo17 = Odbm.GetValue("CAMPO17");
            retValue.campo18 = Odbm.GetValue("CAMPO18");
            retValue.campo19 = Odbm.GetValue("CAMPO19");
            retValue.campo20 = Odbm.GetValue("CAMPO20");
            retValue.file1 = Odbm.GetValue("FILE1");
            retValue.file2 = Odbm.GetValue("FILE2");
            retValue.file3 = Odbm.GetValue("FILE3");
            retValue.durataeffe = Odbm.GetValue("DURATAEFFE").ToDouble();
            retValue.layer = Odbm.GetValue("LAYER").ToDouble();
            retValue.tipoinizio = Odbm.GetValue("TIPOINIZIO").ToDouble();
            retValue.tipofine = Odbm.GetValue("TIPOFINE").ToDouble();
            retValue.filegrafic = Odbm.GetValue("FILEGRAFIC");
            retValue.datains = Odbm.GetValue("DATAINS").ToDateTime();
            retValue.durfile1 = Odbm.GetValue("DURFILE1").ToDouble();
            retValue.durfile2 = Odbm.GetValue("DURFILE2").ToDouble();
            retValue.durfile3 = Odbm.GetValue("DURFILE3").ToDouble();
            retValue.ultpass1 = Odbm.GetValue("ULTPASS1").ToDateTime();
            retValue.ultpass2 = Odbm.GetValue("ULTPASS2").ToDateTime();
            retValue.ultpass3 = Odbm.GetValue("ULTPASS3").ToDateTime();
            retValue.ultpasso1 = Odbm.GetValue("ULTPASSO1").ToDouble();
            retValue.ultpasso2 = Odbm.GetValue("ULTPASSO2").ToDouble();
            retValue.ultpasso3 = Odbm.GetValue("ULTPASSO3").ToDouble();
            retValue.ultpaskey = Odbm.GetValue("ULTPASKEY");
            retValue.ultpaskey1 = Odbm.GetValue("ULTPASKEY1");
            retValue.ultpaskey2 = Odbm.GetValue("ULTPASKEY2");
            retValue.ultpaskey3 = Odbm.GetValue("ULTPASKEY3");
            retValue.cuepoints = Odbm.GetValue("CUEPOINTS");
            retValue.fadeinoff = Odbm.GetValue("FADEINOFF").ToDouble();
            retValue.fadeoutoff = Odbm.GetValue("FADEOUTOFF").ToDouble();
            retValue.cmdstart = Odbm.GetValue("CMDSTART");
            retValue.cmdmiddle1 = Odbm.GetValue("CMDMIDDLE1");
            retValue.cmdstop = Odbm.GetValue("CMDSTOP");
            retValue.drientro = Odbm.GetValue("DRIENTRO").ToDateTime();
            retValue.duscita = Odbm.GetValue("DUSCITA").ToDateTime();
            retValue.lastchange = Odbm.GetValue("LASTCHANGE").ToDouble();
            return retValue;
        }

        /// <summary>
        /// Does the same mapping as GetAllData, but takes its values from a DataRow, for example
        /// one row of a query result.
        /// </summary>
        public override object GetAllDataFromDataRow(DataRow row)
        {
            Song retValue = new Song();

            retValue.autore = GetRowValue(row,"AUTORE");
            retValue.codicedisc = GetRowValue(row, "CODICEDISC");
            retValue.disco = GetRowValue(row, "DISCO");
            retValue.canzone = GetRowValue(row, "CANZONE");
            retValue.grad = GetRowValue(row, "GRAD").ToDouble();
            retValue.durata = GetRowValue(row, "DURATA").ToDouble();
            retValue.fonte = GetRowValue(row, "FONTE");
            retValue.traccia = GetRowValue(row, "TRACCIA").ToDouble();
            retValue.attacco = GetRowValue(row, "ATTACCO").ToDouble();
            retValue.stacco = GetRowValue(row, "STACCO").ToDouble();
            retValue.codiceauto = GetRowValue(row, "CODICEAUTO");
            retValue.genere_ = GetRowValue(row, "GENERE_");
            retValue.grad_music = GetRowValue(row, "GRAD_MUSIC").ToDouble();
            retValue.italiana = GetRowValue(row, "ITALIANA").ToBool();
            retValue.posiz = GetRowValue(row, "POSIZ").ToDouble();
            retValue.intro = GetRowValue(row, "INTRO").ToDouble();
            retValue.nomefile = GetRowValue(row, "NOMEFILE");
            retValue.iniziocod = GetRowValue(row, "INIZIOCOD").ToDouble();
            retValue.iniziosec = GetRowValue(row, "INIZIOSEC").ToDouble();
            retValue.iniziodesc = GetRowValue(row, "INIZIODESC");
            retValue.finecod = GetRowValue(row, "FINECOD").ToDouble();
            retValue.finesec = GetRowValue(row, "FINESEC").ToDouble();
            retValue.finedesc = GetRowValue(row, "FINEDESC");
            retValue.ultpass = GetRowValue(row, "ULTPASS").ToDateTime();
            retValue.ora_ultpas = GetRowValue(row, "ORA_ULTPAS").ToDouble();
            retValue.outtro = GetRowValue(row, "OUTTRO").ToDouble();
            retValue.iniziolap = GetRowValue(row, "INIZIOLAP").ToDouble();
            retValue.finelap = GetRowValue(row, "FINELAP").ToDouble();
            retValue.anno = GetRowValue(row, "ANNO").ToDouble();
            retValue.mese = GetRowValue(row, "MESE");
            retValue.orario = GetRowValue(row, "ORARIO");
            retValue.campo1 = GetRowValue(row, "CAMPO1");
            retValue.campo2 = GetRowValue(row, "CAMPO2");
            retValue.campo3 = GetRowValue(row, "CAMPO3");
            retValue.campo4 = GetRowValue(row, "CAMPO4");
            retValue.campo5 = GetRowValue(row, "CAMPO5");
            retValue.campo6 = GetRowValue(row, "CAMPO6");
            retValue.campo7 = GetRowValue(row, "CAMPO7");
            retValue.campo8 = GetRowValue(row, "CAMPO8");
            retValue.campo9 = GetRowValue(row, "CAMPO9");
            retValue.campo10 = GetRowValue(row, "CAMPO10");
            retValue.campo11 = GetRowValue(row, "CAMPO11");
            retValue.campo12 = GetRowValue(row, "CAMPO12");
            retValue.campo13 = GetRowValue(row, "CAMPO13");
            retValue.campo14 = GetRowValue(row, "CAMPO14");
            retValue.campo15 = GetRowValue(row, "CAMPO15");
            retValue.campo16 = GetRowValue(row, "CAMPO16");
            retValue.campo17 = GetRowValue(row, "CAMPO17");
            retValue.campo18 = GetRowValue(row, "CAMPO18");
            retValue.campo19 = GetRowValue(row, "CAMPO19");
            retValue.campo20 = GetRowValue(row, "CAMPO20");
            retValue.file1 = GetRowValue(row, "FILE1");
            retValue.file2 = GetRowValue(row, "FILE2");
            retValue.file3 = GetRowValue(row, "FILE3");
            retValue.durataeffe = GetRowValue(row, "DURATAEFFE").ToDouble();
            retValue.layer = GetRowValue(row, "LAYER").ToDouble();
            retValue.tipoinizio = GetRowValue(row, "TIPOINIZIO").ToDouble();
            retValue.tipofine = GetRowValue(row, "TIPOFINE").ToDouble();
            retValue.filegrafic = GetRowValue(row, "FILEGRAFIC");
            retValue.datains = GetRowValue(row, "DATAINS").ToDateTime();
            retValue.durfile1 = GetRowValue(row, "DURFILE1").ToDouble();
            retValue.durfile2 = GetRowValue(row, "DURFILE2").ToDouble();
            retValue.durfile3 = GetRowValue(row, "DURFILE3").ToDouble();
            retValue.ultpass1 = GetRowValue(row, "ULTPASS1").ToDateTime();
            retValue.ultpass2 = GetRowValue(row, "ULTPASS2").ToDateTime();
            retValue.ultpass3 = GetRowValue(row, "ULTPASS3").ToDateTime();
            retValue.ultpasso1 = GetRowValue(row, "ULTPASSO1").ToDouble();
            retValue.ultpasso2 = GetRowValue(row, "ULTPASSO2").ToDouble();
            retValue.ultpasso3 = GetRowValue(row, "ULTPASSO3").ToDouble();
            retValue.ultpaskey = GetRowValue(row, "ULTPASKEY");
            retValue.ultpaskey1 = GetRowValue(row, "ULTPASKEY1");
            retValue.ultpaskey2 = GetRowValue(row, "ULTPASKEY2");
            retValue.ultpaskey3 = GetRowValue(row, "ULTPASKEY3");
            retValue.cuepoints = GetRowValue(row, "CUEPOINTS");
            retValue.fadeinoff = GetRowValue(row, "FADEINOFF").ToDouble();
            retValue.fadeoutoff = GetRowValue(row, "FADEOUTOFF").ToDouble();
            retValue.cmdstart = GetRowValue(row, "CMDSTART");
            retValue.cmdmiddle1 = GetRowValue(row, "CMDMIDDLE1");
            retValue.cmdstop = GetRowValue(row, "CMDSTOP");
            retValue.drientro = GetRowValue(row, "DRIENTRO").ToDateTime();
            retValue.duscita = GetRowValue(row, "DUSCITA").ToDateTime();
            retValue.lastchange = (row.Table.Columns["LASTCHANGE"]!=null ? GetRowValue(row, "LASTCHANGE") : "").ToDouble();
            return retValue;
        }

        /// <summary>
        /// The genre column name comes from GetGenreField, so it reads GENERE_.
        /// </summary>
        public override string GetGenreFromDataRow(DataRow row)
        {
            return GetRowValue(row, GetGenreField());
        }

        /// <summary>
        /// Builds a WHERE clause, with a leading space, from the key pair that FillDataUID put in
        /// the dictionary.
        /// </summary>
        public override string GetSQLAndCode(Dictionary<string, string> dictionary)
        {
            // An empty dictionary yields an empty string, so no WHERE clause is added.
            if (dictionary.Count == 0)
                return "";
            // If the dictionary is non-empty but has no CODICEDISC key, this indexer throws
            // KeyNotFoundException.
            string strCode = dictionary["CODICEDISC"];
            if (!string.IsNullOrEmpty(strCode))
            {
                // TRACCIA goes into the SQL unquoted, so any value that does not parse as a number
                // is replaced by "0" rather than inserted.
                string strTrack = dictionary["TRACCIA"];
                double dTrack;
                if (!double.TryParse(strTrack, out dTrack))
                    strTrack = "0";
                // Example: code "0000042" and track "1" give " WHERE CODICEDISC='0000042' AND
                // TRACCIA=1". A code of O'x is written as 'O''x', with the single quote doubled.
                return " WHERE CODICEDISC='" + strCode.Replace("'", "''") + "' AND TRACCIA=" + strTrack;
            }
            else
                return " WHERE ISNULL(CODICEDISC)";
        }

        /// <summary>
        /// Turns a song DataRow into a Djjprg entry. Indexing a column the row's table does not
        /// have throws ArgumentException, and a DBNull value becomes an empty string through
        /// ToString.
        /// </summary>
        public override Djjprg DataRowToDjjprg(DataRow row)
        {
            Djjprg r = new Djjprg();
            r.codice = row["CODICEDISC"].ToString().ToDouble();
            // Every song row gets the fixed type 5.
            r.tipo = 5;
            r.genere = row["GENERE_"].ToString();
            // This builds the same ten-character code as GetCode, for example "0000042001".
            r.nomefile = row["CODICEDISC"].ToString().PadLeft(7, '0') + row["TRACCIA"].ToString().PadLeft(3, '0');
            // Adds "song - artist" to whatever descriz already holds, rather than replacing it.
            r.descriz += row["CANZONE"].ToString() + " - " + row["AUTORE"].ToString();
            r.canzone = row["CANZONE"].ToString();
            r.autore = row["AUTORE"].ToString();
            r.durata = row["DURATA"].ToString().ToDouble();
            r.attacco = row["ATTACCO"].ToString().ToDouble();
            r.stacco = row["STACCO"].ToString().ToDouble();
            return r;
        }

        /// <summary>
        /// The key is two columns, returned as one comma-joined string of names.
        /// </summary>
        public override string GetCodeField() { return "CODICEDISC,TRACCIA"; }
        public override string GetGenreField() { return "GENERE_"; }
        public override string GetArtistField() { return "AUTORE"; }
        public override string GetFilenameField() { return "NOMEFILE"; }
        public override string GetDescriptionField() { return "CANZONE"; }
        #endregion
        #endregion
    }
}
