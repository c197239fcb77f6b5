/*
 * Turns database records or a few given values into separator-delimited "INS" command strings for
 * songs, audio items, advertising, time signals, single files and external commands, and posts
 * them as window text to the handle in HWndCallerObj. Record-based builders ask the DbManagerDJPro
 * for either its current record or a given DataRow, cast the result to Song, Audio or Advertising,
 * and write the fields in a fixed positional order, scaling time values by 1000. The INI files and
 * Common held since construction fill the repetition flag, the last-played text and the average
 * durations. GetCommandString picks the builder by table name, and SendData posts only after
 * HWndCallerObj has been set.
 */
using TelneRel.API.Windows;
using TelneRel.Extensions;
using TelneRel.INI;
using DJProLibrary.Constants;
using DJProLibrary.Databases.Structures;
using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;

namespace DJProLibrary.Data
{
    /// <summary>
    /// Holds the target window handle and the collaborators that the command builders read; which
    /// of them are present depends on the constructor used, and the null checks below decide which
    /// defaults apply.
    /// </summary>
    public class ExchangeDataPrograms
    {
        #region [ Variabili ]
        /// <summary>
        /// Handle alla form chiamante (DJPro)
        /// </summary>
        public int HWndCallerObj = 0;
        /// <summary>
        /// Valori da passare alla form chiamante per il metodo SetMultiLstTitle
        /// </summary>
        public DataExchangeStruct Values = null;
        /// <summary>
        /// CATEGORI rows are loaded lazily by GetArchiveTypeByName; once a load succeeds the list
        /// is kept for the life of the object and is not reloaded.
        /// </summary>
        private List<DataRow> mCategories = null;
        /// <summary>
        /// Gives the current table name and records; every record-based builder and GetFullFileName
        /// dereference it, so it must be set before those are called.
        /// </summary>
        private DbManagerDJPro mDatabaseManager = null;
        /// <summary>
        /// Jingle settings; when null, the repetition field written by GetInsRepetitionValue is 0.
        /// </summary>
        protected INIFIle mIniJingle = null;
        /// <summary>
        /// On-air settings, the source of the FORMATLASTPLAYED value read by GetLastPassage.
        /// </summary>
        private INIFIle mIniOnair = null;
        /// <summary>
        /// Gives the average durations; without it the ByFields templates write 0 or an empty
        /// duration.
        /// </summary>
        private Common mCommon = null;
        /// <summary>
        /// Created by Init, which every constructor calls first, and exposed to derived classes.
        /// </summary>
        protected AudioTAGs mAudioTAGs = null;
        #endregion

        #region [ SubNew ]
        public ExchangeDataPrograms(DbManagerDJPro databaseManager, Common common)
        {
            // Init runs before any early exit so that mAudioTAGs exists whatever arguments are
            // passed.
            Init();
            mDatabaseManager = databaseManager;
            // The INI files are copied only when both common and its Config exist; otherwise they
            // stay null and the INI-driven fields fall back to their defaults.
            if(common != null && common.Config != null)
            {
                mIniJingle = common.Config.IniJingle;
                mIniOnair = common.Config.IniOnair;
            }
            mCommon = common;
        }

        /// <summary>
        /// Without Common, both INI fields and mCommon stay null: the repetition flag is 0,
        /// last-played text uses the long dd/MM/yy form (passageType 8), and average durations are
        /// 0 or empty.
        /// </summary>
        public ExchangeDataPrograms(DbManagerDJPro databaseManager)
        {
            Init();
            mDatabaseManager = databaseManager;
        }

        /// <summary>
        /// Crea l'oggetto partendo dall'oggetto Common
        /// </summary>
        /// <param name="common"></param>
        public ExchangeDataPrograms(Common common)
        {
            Init();
            // A null common leaves the manager, the INI files and mCommon all null, so only the
            // builders that need none of them can be used.
            if (common == null)
                return;

            mDatabaseManager = common.DataBaseManager;
            mIniJingle = common.Config.IniJingle;
            mIniOnair = common.Config.IniOnair;
            mCommon = common;
        }
        #endregion

        /// <summary>
        /// Builds an audio template with the same 23 separator-terminated positions as
        /// GetCommandStringAudio(Audio), filling only the table name, an average duration in the
        /// stacco position and the genre. For example, with no Common the result is "INS", the
        /// table, five empty fields, and then the genre in the thirteenth position.
        /// </summary>
        public string GetCommandStringAudioByFields(string table, string genre)
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            command = command + table + DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;    //codice
            command += DJProConsts.MTABSeparator;    //nome
            command += DJProConsts.MTABSeparator;    //percorso + filename
            command += DJProConsts.MTABSeparator;    //attacco in msec.
            if(mCommon != null)
            {
                var filter = new Dictionary<string, string>();
                // Restricts the average to rows whose GENERE_ equals the given genre.
                filter.Add("GENERE_", genre);
                command = command + mCommon.GetAverageDuration(table, filter).ToString() + DJProConsts.MTABSeparator;    //stacco in msec.
                filter = null;
            }
            else
                command += DJProConsts.MTABSeparator;    //stacco in msec.
            command += DJProConsts.MTABSeparator;    //mixout in msec.
            command += DJProConsts.MTABSeparator;    //intervento in msec.
            command += DJProConsts.MTABSeparator;    //loop
            command += DJProConsts.MTABSeparator;    //intro in msec.
            command += DJProConsts.MTABSeparator;    //outtro in msec.
            command = command + genre + DJProConsts.MTABSeparator;    //genere/(tipo da CATEGORI)si //Aggiunto GENERE_ se vuole passare il genre andare a modificare la struttura SendDataExchangeStruct
            command = command + DJProConsts.MTABSeparator + DJProConsts.MTABSeparator;   //float1, float2 (vuoti)
            command += DJProConsts.MTABSeparator;    //fadeinoff
            command += DJProConsts.MTABSeparator;    //fadeoutoff
            command += DJProConsts.MTABSeparator;    //non usato
            command += DJProConsts.MTABSeparator;    //cuepoints
            command += DJProConsts.MTABSeparator;    //bpm
            command += DJProConsts.MTABSeparator;    //mixdump1+mixdump2
            command += DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;    //mixin

            // Classe Dati DJPRO
            return command;
        }

        /// <summary>
        /// Recupera la stringa del comando da inviare a DJPro al set di Audio
        /// </summary>
        /// <returns></returns>
        public string GetCommandString()
        {

            // CANFONTI goes to the song layout and PUBBLI to the advertising layout; any other
            // table is treated as audio, and the cast inside that builder fails if the manager
            // returns another type.
            switch (mDatabaseManager.Table)
            {
                case "CANFONTI":
                    return GetCommandStringSong();
                case "PUBBLI":
                    return GetCommandStringAdvertising();
                default:
                    return GetCommandStringAudio();
            }
        }

        public string GetCommandString(DataRow dr)
        {
            // DataTable.ToString gives the TableName when no display expression is set, so the
            // row's own table picks the layout here, not the manager's current table.
            switch (dr.Table.ToString())
            {
                case "CANFONTI":
                    return GetCommandStringSong(dr);
                case "PUBBLI":
                    return GetCommandStringAdvertising(dr);
                default:
                    return GetCommandStringAudio(dr);
            }
        }

        /// <summary>
        /// Serializes the manager's current record; the cast assumes the manager is set to
        /// CANFONTI.
        /// </summary>
        public string GetCommandStringSong()
        {
            // Classe Dati DJPRO
            Song song = (Song)mDatabaseManager.GetAllData();
            return GetCommandStringSong(song);
        }

        public string GetCommandStringSong(DataRow dr)
        {
            // Classe Dati DJPRO
            Song song = (Song)mDatabaseManager.GetAllDataFromDataRow(dr);
            return GetCommandStringSong(song);
        }

        /// <summary>
        /// Builds a song template with the same 27 positions as GetCommandStringSong(Song). Only
        /// the author, the genre, the repetition flag and an average duration over the CANFONTI
        /// rows matching both genre and author are filled in.
        /// </summary>
        public string GetCommandStringSongByFields(string genre, string author)
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            command = command + "SONG" + DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;    //codice disco

            //IMPORTANTE la parte di codice dopo questa riga non potrà essere inserita, ma può rimandare in caso di disco vuoto
            command += DJProConsts.MTABSeparator;    //numero traccia
            command += DJProConsts.MTABSeparator;    //canzone
            command = command + author + DJProConsts.MTABSeparator;    //autore
            command += DJProConsts.MTABSeparator;    //path+file
            command = command + genre + DJProConsts.MTABSeparator;
            // GetAverageDurationGenreAuthor returns 0 when there is no Common, so this field is
            // "0" rather than empty in that case.
            command = command + GetAverageDurationGenreAuthor("CANFONTI", genre, author).ToString() + DJProConsts.MTABSeparator;    //durata in msec.
            command += DJProConsts.MTABSeparator;    //attacco in msec.
            command += DJProConsts.MTABSeparator;    //stacco in msec.
            command += DJProConsts.MTABSeparator;    //intro in msec.
            command += DJProConsts.MTABSeparator;    //outtro in msec.
            command += DJProConsts.MTABSeparator;    //iniziosec in msec.
            command += DJProConsts.MTABSeparator;    //finesec in msec.
            command += DJProConsts.MTABSeparator;    //anno;
            command += DJProConsts.MTABSeparator;    //ora_orario passaggio 
            // Uses the same jingle-INI flag as the record-based song layout, so templates and real
            // songs carry the same repetition setting.
            command = command + GetInsRepetitionValue() + DJProConsts.MTABSeparator;    //Ripetizione da INS
            command = command + DJProConsts.MTABSeparator + DJProConsts.MTABSeparator;   //DataCaption1, DataCaption2
            command += DJProConsts.MTABSeparator;    //fadeinretime
            command += DJProConsts.MTABSeparator;    //fadeoutretime
            command += DJProConsts.MTABSeparator;    //Non usato
            command += DJProConsts.MTABSeparator;    //cuepoints
            command += DJProConsts.MTABSeparator;    //grad_music
            command += DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;

            // Classe Dati DJPRO
            return command;
        }

        /// <summary>
        /// Writes the Song fields in a fixed order, and the receiver relies on that order. Time
        /// fields are multiplied by 1000, so a durata of 185 is written as 185000.
        /// </summary>
        private string GetCommandStringSong(Song values)
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            command = command + "SONG" + DJProConsts.MTABSeparator;
            command = command + values.codicedisc + DJProConsts.MTABSeparator;
            command = command + values.traccia.ToString() + DJProConsts.MTABSeparator;
            command = command + values.canzone + DJProConsts.MTABSeparator;
            command = command + values.autore + DJProConsts.MTABSeparator;
            command = command + values.nomefile + DJProConsts.MTABSeparator;
            command = command + values.genere_ + DJProConsts.MTABSeparator;
            command = command + (values.durata * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.attacco * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.stacco * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.intro * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.outtro * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.iniziosec * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.finesec * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + values.anno.ToString() + DJProConsts.MTABSeparator;
            // Combines the last-played time and date into a single field; its format depends on
            // FORMATLASTPLAYED.
            command = command + GetLastPassage(values.ora_ultpas, values.ultpass) + DJProConsts.MTABSeparator;
            command = command + GetInsRepetitionValue() + DJProConsts.MTABSeparator;
            // These two empty fields keep the caption positions that the template version also
            // leaves empty.
            command = command + DJProConsts.MTABSeparator + DJProConsts.MTABSeparator;
            command = command + (values.fadeinoff * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.fadeoutoff * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + values.filegrafic + DJProConsts.MTABSeparator;
            command = command + values.cuepoints + DJProConsts.MTABSeparator;
            command = command + values.grad_music.ToString() + DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;

            // Classe Dati DJPRO
            values = null;
            return command;
        }

        private string GetLastPassage(double time, DateTime date)
        {
            int passageType = 8;
            if (mIniJingle != null)
                passageType = mIniOnair.GetValue("GENERALE", "FORMATLASTPLAYED").ToInt();

            // The time is divided by 10000 and formatted with the invariant culture so the decimal
            // mark is always a point; for example, 143000 becomes "14.30 " before the date is
            // appended.
            string lastPassage = (time / 10000).ToString("00.00", System.Globalization.CultureInfo.InvariantCulture) + " ";
            // Only 0 selects the short day/month form; the default 8 and any other value give
            // day/month/two-digit year. The "/" in these custom formats is the current culture's
            // date separator.
            if (passageType == 0)
                //8 caratteri - 00.00 dd/mm
                lastPassage += string.Format("{0:dd/MM}", date);
            else
            {
                //10 caratteri - 00.00 dd/mm/yy
                lastPassage += string.Format("{0:dd/MM/yy}", date);
            }
            return lastPassage;
        }

        /// <summary>
        /// Returns the NOCTRLWHENSPOT setting as text; "0" when no jingle INI is loaded.
        /// </summary>
        private string GetInsRepetitionValue()
        {
            // NOCTRLWHENSPOT=0 significa che bisogna abilitare il controllo sulla ripetizione. 
            // CTRLWHENSPOT=1 significa che NON bisogna abilitare il controllo sulla ripetizione.
            var retVal = 0;
            if (mIniJingle != null)
                retVal = mIniJingle.GetValue("GENERALE", "NOCTRLWHENSPOT").ToInt();

            return retVal.ToString();
        }

        /// <summary>
        /// A three-field time-signal command made of INS, TIME and 0; the trailing separator is
        /// removed later by SendData.
        /// </summary>
        public string GetCommandStringTimeSignal()
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            command = command + "TIME" + DJProConsts.MTABSeparator;
            command = command + "0" + DJProConsts.MTABSeparator;

            return command;
        }

        /// <summary>
        /// Sends a bare file path under the "##" type, with no timing data.
        /// </summary>
        public string GetCommandStringAudioFile(string audiofile)
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            command = command + "##" + DJProConsts.MTABSeparator;
            command = command + audiofile + DJProConsts.MTABSeparator;

            return command;
        }

        private string GetCommandStringAudio()
        {
            // Classe Dati DJPRO
            Audio audio = (Audio)mDatabaseManager.GetAllData();
            return GetCommandStringAudio(audio);
        }

        private string GetCommandStringAudio(DataRow dr)
        {
            // Classe Dati DJPRO
            Audio audio = (Audio)mDatabaseManager.GetAllDataFromDataRow(dr);
            return GetCommandStringAudio(audio);
        }

        private string GetCommandStringAudio(Audio values)
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            // The table name comes from the manager's current Table, even when the record was read
            // from a passed DataRow.
            command = command + mDatabaseManager.Table + DJProConsts.MTABSeparator;
            command = command + values.codice + DJProConsts.MTABSeparator;
            command = command + values.nome + DJProConsts.MTABSeparator;
            command = command + values.percorso + DJProConsts.MTABSeparator;
            command = command + (values.attacco * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.stacco * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.mixout * 1000).ToString() + DJProConsts.MTABSeparator;
            // intervento and loop are written as they are stored, without the 1000 scaling applied
            // to the neighbouring time fields.
            command = command + values.intervento + DJProConsts.MTABSeparator;
            command = command + values.loop + DJProConsts.MTABSeparator;
            command = command + (values.intro * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.outtro * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + values.genere_ + DJProConsts.MTABSeparator;
            command = command + DJProConsts.MTABSeparator + DJProConsts.MTABSeparator;   //float1, float2
            command = command + (values.fadeinoff * 1000).ToString() + DJProConsts.MTABSeparator;
            command = command + (values.fadeoutoff * 1000).ToString() + DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;    //non usato
            command = command + values.cuepoints + DJProConsts.MTABSeparator;
            command = command + values.bpm.ToString() + DJProConsts.MTABSeparator;
            // mixdump1 and mixdump2 are concatenated into one field with no separator between
            // them, followed by one empty field before mixin.
            command = command + values.mixdump1 + values.mixdump2 + DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;
            command = command + (values.mixin * 1000).ToString() + DJProConsts.MTABSeparator;

            // Classe Dati DJPRO
            values = null;
            return command;
        }

        /// <summary>
        /// A minimal advertising command that carries only a time value; the full record layout is
        /// built by GetCommandStringAdvertising(Advertising).
        /// </summary>
        public string GetCommandStringAdvertising(string time)
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            command = command + "ADVERTISING" + DJProConsts.MTABSeparator;
            command = command + time + DJProConsts.MTABSeparator;

            return command;
        }

        private string GetCommandStringAdvertising(DataRow dr)
        {
            // Classe Dati DJPRO
            Advertising advertising = (Advertising)mDatabaseManager.GetAllDataFromDataRow(dr);
            return GetCommandStringAdvertising(advertising);
        }

        private string GetCommandStringAdvertising()
        {
            // Classe Dati DJPRO
            Advertising advertising = (Advertising)mDatabaseManager.GetAllData();
            return GetCommandStringAdvertising(advertising);
        }

        /// <summary>
        /// Only codice, cliente and cassetta come from the record. The counters, fades and
        /// gradmusic are fixed at 0, and the type position repeats "ADVERTISING", so the layout
        /// length matches the other record types.
        /// </summary>
        private string GetCommandStringAdvertising(Advertising values)
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            command = command + mDatabaseManager.Table + DJProConsts.MTABSeparator;
            command = command + values.codice + DJProConsts.MTABSeparator;
            command = command + values.cliente + DJProConsts.MTABSeparator;
            command = command + values.cassetta + DJProConsts.MTABSeparator;
            command = command + 0.ToString() + DJProConsts.MTABSeparator;     //NextInsertTotalHour
            command = command + 0.ToString() + DJProConsts.MTABSeparator;       //NextInsertHour
            command = command + 0.ToString() + DJProConsts.MTABSeparator;      //TotalSpot
            command = command + 0.ToString() + DJProConsts.MTABSeparator;      //MaxPassage
            command = command + 0.ToString() + DJProConsts.MTABSeparator;      //RemainingMaxPassage
            command = command + 0.ToString() + DJProConsts.MTABSeparator;      //RemainingPassage
            command = command + 0.ToString() + DJProConsts.MTABSeparator;
            command = command + "ADVERTISING" + DJProConsts.MTABSeparator;          //Generic Type
            command = command + DJProConsts.MTABSeparator;                  //DataCaption1
            command = command + DJProConsts.MTABSeparator;                  //DataCaption2
            command = command + 0.ToString() + DJProConsts.MTABSeparator;      //fadeinretime
            command = command + 0.ToString() + DJProConsts.MTABSeparator;      //fadeoutretime
            command += DJProConsts.MTABSeparator;                           //Non usato
            command += DJProConsts.MTABSeparator;                           //cuepoints
            command = command + 0.ToString() + DJProConsts.MTABSeparator;      //gradmusic
            command += DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;

            // Classe Dati DJPRO
            values = null;
            return command;
        }

        /// <summary>
        /// A bare EXIT, with no INS prefix or separator.
        /// </summary>
        public string GetCommandStringExit()
        {
            string command = "EXIT";
            return command;
        }

        /// <summary>
        /// Places the caller's strings into fixed positions after two empty code and name fields,
        /// without trimming or validating them.
        /// </summary>
        public string GetCommandStringComand(string description, string Durata, string CodiceA, string CodiceB)
        {
            string command = "";
            command = command + "INS" + DJProConsts.MTABSeparator;
            command = command + "EXTERNALCOMMAND" + DJProConsts.MTABSeparator;
            command += DJProConsts.MTABSeparator;                             //codice 
            command += DJProConsts.MTABSeparator;  //nome  
            command = command + description + DJProConsts.MTABSeparator;          //descrizione(nome) 
            command = command + Durata + DJProConsts.MTABSeparator;              //durata          
            command = command + CodiceA + DJProConsts.MTABSeparator;             //codice 
            command = command + CodiceB + DJProConsts.MTABSeparator;              //codice2 
            return command;
        }

        public void SendData(string text)
        {
            // Nothing is sent for empty text or while no window handle has been set.
            if (string.IsNullOrEmpty(text) || HWndCallerObj == 0)
                return;

            // Removes the last character when the text ends with the separator, so
            // "INS<sep>TIME<sep>0<sep>" is posted as "INS<sep>TIME<sep>0".
            if (text.EndsWith(DJProConsts.MTABSeparator.ToString()))
                text = text.Substring(0, text.Length - 1);

            modWindows.SetText((IntPtr)HWndCallerObj, text);
        }

        /// <summary>
        /// Split la stringa di testo in passata con la tiled come separatori
        /// </summary>
        /// <param name="text">Testo da splittare</param>
        /// <returns></returns>
        public string[] Split(string text)
        {
            // Returns null for empty input. Each character of MTABSeparator acts as a delimiter
            // and empty entries are kept, so a trailing separator yields a final empty element.
            if (string.IsNullOrEmpty(text))
                return null;
            else
                return text.Split(DJProConsts.MTABSeparator.ToCharArray());
        }

        /// <summary>
        /// Maps a table name to its CODICETIPI code from CATEGORI. Returns 0 when the table cannot
        /// be loaded or no TABELLA matches exactly (case-sensitive); int.Parse throws on a
        /// non-numeric code.
        /// </summary>
        public int GetArchiveTypeByName(string name)
        {
            if (mCategories == null)
                mCategories = mDatabaseManager.LoadTableToListDataRow("CATEGORI");

            if (mCategories == null)
                return 0;

            var category = mCategories.Find(drc => drc["TABELLA"].ToString() == name);
            if (category == null)
                return 0;

            return int.Parse(category["CODICETIPI"].ToString());
        }

        /// <summary>
        /// Recupera il nome di file completo del databse di riferimento
        /// </summary>
        /// <returns></returns>
        public string GetFullFileName()
        {
            return mDatabaseManager.GetFullFileName();
        }

        public Song GetSongFromCommandString(string text)
        {
            string[] retVal = text.Split(new char[] { DJProConsts.MTABSeparator[0] });
            Song values = new Song();

            return values;
        }

        private void Init()
        {
            mAudioTAGs = new AudioTAGs();
        }

        /// <summary>
        /// Moves any rules suffix out of the genere property.
        /// </summary>
        protected void ExtractScheduleRulesFromGenre(Djjprg d)
        {
            ExtractScheduleRulesFromField(d, "genere");
        }

        /// <summary>
        /// Moves any rules suffix out of the descriz property.
        /// </summary>
        protected void ExtractScheduleRulesFromArtist(Djjprg d)
        {
            ExtractScheduleRulesFromField(d, "descriz");
        }

        /// <summary>
        /// Finds the property by name through reflection, so a name that is not a public property
        /// makes prop null and GetValue throws. Non-string values become null through "as" and are
        /// ignored.
        /// </summary>
        private void ExtractScheduleRulesFromField(Djjprg d, string propertyName)
        {
            var myType = d.GetType();
            var prop = myType.GetProperty(propertyName);
            var fieldvalue = prop.GetValue(d, null) as String;
            if (string.IsNullOrEmpty(fieldvalue))
                return;

            var index = fieldvalue.IndexOf('|');
            // The bar must have at least two characters before it. "Rock|R1" sets schRules1 to
            // "|R1" (bar included) and leaves "Rock"; "A|x" stays as it is.
            if (index > 1)
            {
                d.schRules1 = fieldvalue.Substring(index);
                prop.SetValue(d, fieldvalue.Substring(0, index), null);
            }
        }

        /// <summary>
        /// Builds a display name of at most 50 characters. It starts from the description followed
        /// by "(A-B)" and appends the duration and then the delay while each length limit still
        /// holds. When everything fits within 45 characters, the name is rebuilt with up to two
        /// characters of each code's tail next to its number.
        /// </summary>
        protected string CreaNomeExternalCMD(string Descrizione, string CodiceA, string CodiceB, string Durata, string Ritardo)
        {
            string Nome;
            int A, B;
            string strA, strB;
            int AB;
            string s = "";

            Descrizione = Descrizione.Trim();
            Durata = Durata.Trim();
            Ritardo = Ritardo.Trim();

            // A and B are the numbers read from the leading part of each code through
            // Left(3).ToInt().
            A = CodiceA.Left(3).ToInt();
            B = CodiceB.Left(3).ToInt();

            if (CodiceA.Length > 4)
            {
                // Length - (Length - 4) is 4, so this takes everything after the first four
                // characters.
                strA = CodiceA.Substring(CodiceA.Length - (CodiceA.Length - 4)).Trim();
            }
            else
            {
                strA = "";
            }
            if (CodiceB.Length > 4)
            {
                strB = CodiceB.Substring(CodiceB.Length - (CodiceB.Length - 4)).Trim();
            }
            else
            {
                strB = "";
            }
            // The limit shrinks as A's digits fall short of B's. For example, A=12 and B=5 give 49
            // - (4 - 1) = 46, so the description must be shorter than 46 characters.
            if (Descrizione.Trim().Length < 49 - (4 - (A.ToString().Length - B.ToString().Length)))
            {
                Nome = Descrizione.Trim() + " (" + A.ToString() + "-" + B.ToString() + ")";
                s = Nome;
                if (Nome.Trim().Length < 48 - Durata.Trim().Length)
                {
                    Nome = Nome + " " + Durata;
                    s = Nome;
                    if (Nome.Trim().Length < 49 - Ritardo.Length)
                    {
                        Nome = Nome + " " + Ritardo;
                        s = Nome;
                        if (!(Nome.Trim().Length > 45))
                        {
                            AB = 47 - Nome.Length;
                            strA = strA.Left(2).Trim();
                            strB = strB.Left(2).Trim();
                            // The final form looks like "Desc (12 Mi-5 Ch) 10 2", where the
                            // letters are the first two characters of each code tail.
                            s = Descrizione + " (" + A.ToString() + " " + strA + "-" + B.ToString() + " " + strB + ") " + Durata + " " + Ritardo;
                        }
                    }
                }
            }
            else
            {
                // A description that is too long is used alone, with no codes, duration or delay.
                s = Descrizione.Left(50).Trim();
            }
            // Whichever stage was reached, the result is cut to 50 characters and trimmed.
            s = s.Left(50).Trim();
            return s;
        }

        /// <summary>
        /// Averages the durations of rows that match both GENERE_ and AUTORE; returns 0 without
        /// Common.
        /// </summary>
        protected double GetAverageDurationGenreAuthor(string table, string genre, string artist)
        {
            if (mCommon == null)
                return 0;

            var filter = new Dictionary<string, string>();
            filter.Add("GENERE_", genre);
            filter.Add("AUTORE", artist);

            return mCommon.GetAverageDuration(table, filter);
        }

        protected double GetAverageDurationGenre(string table, string genre)
        {
            // Passes an empty artist, which still adds an AUTORE entry to the filter.
            return GetAverageDurationGenreAuthor(table, genre, "");
        }
    }
}
