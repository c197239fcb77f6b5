using TelneRel.Extensions;
using TelneRel.INI;
using DJProLibrary.Enumerations;
using System;
using System.IO;

namespace DJProLibrary
{
    public static class AudioFunctions
    {
        /// <summary>
        /// Inizializzazione della libreria
        /// </summary>
        /// <param name="cardkind">Tipo di Hardware da utilizzare (NA ,Bass or Vst)</param>
        public static void Init(EnumCardKind cardkind)
        {
            // Static for the whole process. Every format and extension list reads this value, so
            // Init should run before them.
            mCardkind = cardkind;
        }

        /// <summary>
        /// Tipo di Hardware impostato in inizializzazione
        /// </summary>
        static private EnumCardKind mCardkind = EnumCardKind.NotInitialized;

        /// <summary>
        /// Open-file dialog filter as description|pattern pairs. Until Init sets BASS, the short
        /// MP3/WAV list is used.
        /// </summary>
        public static string AudioFormats()
        {
            if (mCardkind == EnumCardKind.BASS)
                return "All Audio Types|*.aac;*.acm;*.flac;*.m4a;*.mp2;*.mp3;*.mp4;*.ogg;*.opus;*.wma;*.wav";
            else
                return "All Audio Types|*.mp3;*.wav|MP3|*.mp3|WAV|*.wav";
        }
        /// <summary>
        /// Patterns separated by '|' with no descriptions, chosen by the same card kind as
        /// AudioFormats.
        /// </summary>
        public static string AudioFormatsExt()
        {
            if (mCardkind == EnumCardKind.BASS)
                return "*.aac|*.acm|*.flac|*.m4a|*.mp2|*.mp3|*.mp4|*.ogg|*.opus|*.wma|*.wav";
            else
                return "*.mp3|*.wav";
        }

        /// <summary>
        /// Ricava la durata del file tramite la libreria TaglibSharp
        /// </summary>
        /// <param name="filename">Nome del file da verificare</param>
        /// <returns>Se il file è inesistente ritorna -1; altrimienti verra tornatala durata (con precisione float) in Secondi.</returns>
        public static double GetFileDuration(string filename)
        {
            // -1 means no name, an unreadable file or a read error. Exceptions are swallowed so
            // callers only test the sign.
            double result = -1;
            if (string.IsNullOrEmpty(filename))
                return result;

            try
            {
                var f = TagLibFileCreate(filename);
                if (f == null) return result;

                result = f.Properties.Duration.TotalSeconds;
                f.Dispose();
                f = null;
            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// Ricava la durata del file tramite la libreria TaglibSharp
        /// </summary>
        /// <param name="filename">Nome del file da verificare</param>
        /// <returns>Se il file è inesistente ritorna -1; altrimienti verra tornatala durata (con precisione float) in Millisecondi.</returns>
        public static int GetFileDurationMs(string filename)
        {
            double result = GetFileDuration(filename);
            // Only positive values are scaled, so -1 stays -1 rather than becoming -1000. Example:
            // 3.25 s gives 3250 ms, truncated toward zero.
            if (result > 0)
                result = result * 1000;

            return (int)result;
        }

        /// <summary>
        /// Creates a new <see cref="TagLib.File" /> instance, guessing the mime
        /// type using the file extension.
        /// </summary>
        /// <param name="path">Path of the file to open.</param>
        /// <returns>A <see cref="TagLib.File" /> object, or null if the path is
        /// invalid or the file cannot be read.</returns>
        public static TagLib.File TagLibFileCreate(string path)
        {
            if (string.IsNullOrEmpty(path))
                return null;

            // Paths longer than 255 characters are rejected before TagLib opens them, and the
            // caller gets null.
            if (path.Length > 255)
                return null;

            try
            {
                string ext = Path.GetExtension(path).ToLower();
                
                // These extensions do not map to a known mime type, so they are opened as MPEG
                // audio with "taglib/mp2". Every other extension lets TagLib guess from the name.
                switch (ext)
                {
                    case ".mpg":
                    case ".son":
                    case ".aud":
                    case ".bwf":
                        return TagLib.File.Create(path, "taglib/mp2", TagLib.ReadStyle.Average);
                    default:
                        return TagLib.File.Create(path);
                }
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Picks the length that will actually play. A positive MarkOut wins as MarkOut - MarkIn,
        /// for example 180 - 5 = 175. Otherwise a positive MarkIn gives duration - MarkIn. If
        /// neither gives a positive value, it falls back to the stored duration and then to the
        /// length read from the file, which can still be -1.
        /// </summary>
        public static double GetRealDuration(double duration, double markIn, double markOut, string fileName)
        {
            double result = 0;

            if (markOut > 0)
            {
                if (markOut > markIn)
                    result = markOut - markIn;
            }
            else
            {
                if (markIn > 0)
                {
                    if (duration > markIn)
                        result = duration - markIn;
                }
            }

            if (result <= 0)
                result = duration;

            if (result <= 0)
                result = GetFileDuration(fileName);

            return result;
        }

        #region Metodi Statici
        /// <summary>
        /// Recupera tutte le estensioni supportate alle librerie audio
        /// </summary>
        /// <param name="iniFile">Oggetto IniFile per la lettura</param>
        /// <returns>Tutte le estensioni supportate</returns>
        public static string GetAudioExtensions(INIFIle iniFile)
        {
            string extensions = iniFile.GetValue("EXTENSION-FILE", "CANZ");
            // A stored value shorter than 3 characters counts as not set. The built-in default is
            // upper case with a leading dot and '|' between entries.
            if (string.IsNullOrEmpty(extensions) || extensions.Length < 3)
            {
                // The trailing '|' lets the BASS-only extensions be appended as further entries.
                extensions = ".MP3|.WAV|.MP2|.MPG|";

                if (mCardkind == EnumCardKind.BASS)
                    extensions += ".AAC|.ACM|.FLAC|.M4A|.MP4|.OGG|.OPUS|.WMA";
            }

            return extensions;
        }

        /// <summary>
        /// Recupera la prima estensione audio tra quelle supportate alle librerie audio, in organizer ini
        /// </summary>
        /// <param name="iniFile">Oggetto IniFile per la lettura</param>
        /// <returns>Estensione di default (la prima della lista)</returns>
        public static string GetAudioExtensionDefault(INIFIle iniFile)
        {
            string extensions = GetAudioExtensions(iniFile);
            // Empty entries, such as one left by a trailing or leading '|', are skipped. An empty
            // string is returned when no entry is found.
            string[] arrExtensions = extensions.Split('|');

            for (int index = 0; index < arrExtensions.Length; index++)
            {
                if(!string.IsNullOrEmpty(arrExtensions[index]))
                    return arrExtensions[index]; 
            }

            return "";
        }

        public static bool HasVideoByExtension(string fileName)
        {
            string result = "";
            return HasVideoByExtension(fileName, out result);
        }

        public static bool HasVideoByExtension(string fileName, out string result)
        {
            var ext = PathFunctions.GetExtensionSafe(fileName);
            if (string.IsNullOrEmpty(ext))
            {
                result = "Extension IsNullOrEmpty";
                return false;
            }

            switch (ext.ToLower())
            {
                case ".mp3":
                case ".mp2":
                case ".wav":
                case ".ogg":
                case ".aac":
                    result = "Standard audio Extension detected";
                    return false;
                // A bare "." comes back when a name ends in a dot. It is treated as special audio,
                // so IsMedia still reports it as media.
                case ".":
                case ".aud":
                case ".bwf":
                case ".sam":
                case ".son":
                case ".mus":
                    result = "Special audio Extension detected";
                    return false;
                // ".mpg" counts as video here, yet TagLibFileCreate reads it as MPEG audio.
                case ".mpg":
                    result = "Special video Extension detected";
                    return true;
                case ".mkv":
                case ".mov":
                case ".mp4":
                case ".avi":
                case ".mpeg":
                case ".ogv":
                case ".mxf":
                    result = "Standard video Extension detected";
                    return true;
            }

            // An unknown extension gives an empty result, which IsMediaResultUnknown treats as not
            // media.
            result = "";
            return false;
        }

        public static bool IsMediaResultUnknown(string result)
        {
            if (string.IsNullOrEmpty(result) || result == "Extension IsNullOrEmpty")
                return true;

            return false;
        }

        /// <summary>
        /// True for any recognised extension, audio or video. False only for an unknown or missing
        /// extension.
        /// </summary>
        public static bool IsMedia(string fileName)
        {
            string result = "";
            HasVideoByExtension(fileName, out result);
            if (!IsMediaResultUnknown(result))
                return true;

            return false;
        }

        public static string GetFFMpegCommandLine(string ffMpegEXE, string sourceFile, string destFile, int frequency, int channels, int bitRate)
        {
            if (string.IsNullOrEmpty(ffMpegEXE))
                return "";

            string cmd = ffMpegEXE;
            if (!File.Exists(cmd))
                return "";

            // The executable path is joined with no separator because the argument string always
            // starts with a space.
            return cmd + GetFFMpegCommandLine(sourceFile, destFile, frequency, channels, bitRate);
        }

        public static string GetFFMpegCommandLine(string sourceFile, string destFile, int frequency, int channels, int bitRate)
        {
            if (string.IsNullOrEmpty(sourceFile))
                return "";

            if (string.IsNullOrEmpty(destFile))
                return "";

            // The output format comes from the destination extension, lower-cased, so "Out.MP3"
            // gives -f mp3.
            string ext = Path.GetExtension(destFile).ToLower().ReplaceFirst(".", "").Trim();

            string line = "";
            line += " -i " + sourceFile.Quote();
            // -y lets ffmpeg overwrite an existing destination without asking.
            line += " -y";
            line += " -f " + ext;
            // The channel count is capped at stereo. Bit rate is passed in kbit/s, for example 192
            // becomes "-ab 192k", and frequency in Hz.
            if (channels > 2) channels = 2;
            line += " -ac " + channels.ToString();
            line += " -ab " + bitRate.ToString() + "k";
            line += " -ar " + frequency.ToString();
            line += " " + destFile.Quote();
            return line;
        }
        #endregion
    }

    /// <summary>
    /// Rappresenta le Info (TAGS) di un file Audio.
    /// </summary>
    public class AudioTAGs
    {
        /// <summary>
        /// Artista della Canzone di natura Testo.
        /// </summary>
        public string Artist
        {
            get { return mArtist; }
            set { mArtist = value; }
        }
        /// <summary>
        /// Titolo della Canzone di natura Testo
        /// </summary>
        public string Title
        {
            get { return mTitle; }
            set { mTitle = value; }
        }
        /// <summary>
        /// Album della Canzone di natura Testo
        /// </summary>
        public string Album
        {
            get { return mAlbum; }
            set { mAlbum = value; }
        }
        /// <summary>
        /// Genere della Canzone di natura testo
        /// </summary>
        public string Genre
        {
            get { return mGenre; }
            set { mGenre = value; }
        }
        /// <summary>
        /// Difinisce il nome del file mp3 nel caso quest'ultimo non venga trovato nel pc,
        /// in relazione al percorso in cui ci si trova.
        /// </summary>
        public string File
        {
            get { return mSourceFile; }
            set { mSourceFile = value; }
        }
        /// <summary>
        /// Nome del file di immagine associata alla traccia (Campo utilizzato nella composizione del CD VCD I-CD)
        /// </summary>
        public string ImageFile
        {
            get { return mImageFile; }
            set { mImageFile = value; }
        }
        /// <summary>
        /// Anno di pubblicazione della traccia.
        /// </summary>
        public double Year
        {
            get { return mYear; }
            set { mYear = value; }
        }
        /// <summary>
        /// Permette di far ricadere la progressione dei numeri negli interpreti nazionali,
        /// sfalsandoli rispetto a quelli internazionali.
        /// negli internazionali (false) nei nazionali (true)
        /// </summary>
        public bool National
        {
            get { return mNational; }
            set { mNational = value; }
        }

        /// <summary>
        /// Durata in secondi della canzone. 
        /// </summary>
        public double Duration
        {
            get { return mDuration; }
            set { mDuration = value; }
        }

        /// <summary>
        /// Definisce se i TAGS dei file audio acquisiti devono essere convertiti da ASCII.
        /// </summary>
        public bool FromASCII
        {
            get { return mFromASCII; }
            set { mFromASCII = value; }
        }
        private string mArtist = "";
        private string mTitle = "";
        private string mAlbum = "";
        private string mGenre = "";
        private string mSourceFile = "";
        private string mImageFile = "";
        private double mYear = 0;
        private double mDuration = 0;
        private bool mNational = false;
        /// <summary>
        /// Tag text read from files is converted by default unless this is set to false.
        /// </summary>
        private bool mFromASCII = true;

        /// <summary>
        /// Inizializza un nuovo oggetto della classe <see cref="AudioTAGs"/>.
        /// </summary>
        public AudioTAGs()
        {
        }

        public void CheckData()
        {
            // Fills in missing data, first from the file name, then with the "IMPORT" placeholder
            // and the current year. After this call, artist, title and genre are never empty.
            if (string.IsNullOrEmpty(mArtist) || string.IsNullOrEmpty(mTitle))
            {
                string nomeFile = Path.GetFileNameWithoutExtension(mSourceFile);
                // Both fields are passed by ref, so a filled-in artist or title can be replaced by
                // what is parsed from the file name when only the other one was empty.
                this.ParseArtistTitle(nomeFile, ref this.mArtist, ref this.mTitle);
                nomeFile = null;
            }

            if (string.IsNullOrEmpty(mArtist))
                mArtist = "IMPORT";

            if (string.IsNullOrEmpty(mTitle))
                mTitle = "IMPORT";

            if (string.IsNullOrEmpty(mGenre))
                mGenre = "IMPORT";

            if (mYear <= 0)
                mYear = DateTime.Now.Year;
        }


        public void ParseArtistTitle(string text, ref string artist, ref string title)
        {
            // Needs " - " after at least one character, so a name that starts with the separator
            // is not split. Only the first two pieces are used, so "A - B - C" gives artist "A"
            // and title "B".
            if(text.IndexOf(" - ") > 0)
            {
                string[] tokens = new string[] { " - " };
                string[] words = text.Split(tokens, StringSplitOptions.RemoveEmptyEntries);
                if (words.Length >= 2)
                {
                    artist = words[0]; title = words[1];

                    int temp = 0;
                    // Names like "01 - 02" are numbering rather than artist and title. The artist
                    // is cleared and the whole name becomes the title.
                    if (int.TryParse(artist, out temp) && int.TryParse(title, out temp))
                        { artist = ""; title = text; }
                }
            }

            if (string.IsNullOrEmpty(title))
            {
                title = text;
            }
        }

        /// <summary>
        /// Recupera informazioni da un oggetto TAGLIB.
        /// </summary>
        /// <param name="tlf"><see cref="TagLib.File"/> da cui caricare le informazioni TAGs di un file audio</param>
        /// <returns><see cref="AudioTAGs"/> Tags caricati </returns>
        public AudioTAGs GetAudioTAGsFromTagLibFile(TagLib.File tlf)
        {
            if (tlf == null)
                return null;

            // The ASCII conversion below uses this instance's FromASCII flag, not the flag of the
            // new object. The caller keeps ownership of tlf, which is not disposed here.
            AudioTAGs result = new AudioTAGs();

            if (tlf.Tag.Performers.Length >= 1)
                result.Artist = CheckUnicodeManage(tlf.Tag.Performers[0]);

            if (!string.IsNullOrEmpty(tlf.Tag.Title))
                result.mTitle = CheckUnicodeManage(tlf.Tag.Title);

            if (!string.IsNullOrEmpty(tlf.Tag.Album))
                result.Album = CheckUnicodeManage(tlf.Tag.Album);

            if (tlf.Tag.Genres.Length >= 1)
                result.Genre = CheckUnicodeManage(tlf.Tag.Genres[0]);

            if (!string.IsNullOrEmpty(tlf.Name))
                result.File = tlf.Name;

            if (tlf.Tag.Year >= 1)
                result.Year = tlf.Tag.Year;

            if (tlf.Properties != null)
                result.Duration = tlf.Properties.Duration.TotalSeconds;

            result.CheckData();

            return result;

        }


        /// <summary>
        /// Copies every public property of the runtime type to the destination property with the
        /// same name. The values must be assignable, and each matching destination property needs a
        /// setter, or SetValue throws. A null destination throws at GetType.
        /// </summary>
        public void CopyTo(ref object destination)
        {
            Type sourceType = this.GetType();
            Type destType = destination.GetType();


            foreach (var sourceProp in sourceType.GetProperties())
            {
                var destProp = destType.GetProperty(sourceProp.Name);
                if (destProp != null)
                {
                    destProp.SetValue(destination, sourceProp.GetValue(this, null), null);
                }
            }
        }

        private string CheckUnicodeManage(string text)
        {
            if (mFromASCII)
                return TelneRel.Encodings.EncodingFunctions.GetUnicodeFromASCII(text);
            else return text;
        }
    }

    /// <summary>
    /// Rappresenta le Info (TAGS) di un file Audio.
    /// </summary>
    public class AudioTAGsDJPro : AudioTAGs
    {
        /// <summary>
        /// Codice della Canzone di natura Testo
        /// </summary>
        public string Code { get; set; }
        /// <summary>
        /// Definisce le ore di applicabilità del Brano
        /// </summary>
        public string DisableHours
        {
            get { return disableHours; }
            set { disableHours = value; }
        }
        /// <summary>
        /// Definisce i giorni di applicabilità del Brano
        /// </summary>
        public string DisableDays
        {
            get { return disableDays; }
            set { disableDays = value; }
        }
        /// <summary>
        /// Definisce i mesi di applicabilità del Brano
        /// </summary>
        public string DisableMonths
        {
            get { return disableMonths; }
            set { disableMonths = value; }
        }
        /// <summary>
        /// Punto di partenza del Brano
        /// </summary>
        public string MarkIn
        {
            get { return markIn; }
            set { markIn = value; }
        }
        /// <summary>
        /// Intro del Brano
        /// </summary>
        public string Intro
        {
            get { return intro; }
            set { intro = value; }
        }
        /// <summary>
        /// Punto di uscita del Brano
        /// </summary>
        public string MarkOut
        {
            get { return markOut; }
            set { markOut = value; }
        }
        /// <summary>
        /// Punto di inizio dissolvenza in entrata del Brano
        /// </summary>
        public string FadeIn
        {
            get { return fadeIn; }
            set { fadeIn = value; }
        }
        /// <summary>
        /// Punto di inizio dissolvenza in uscita del Brano
        /// </summary>
        public string FadeOut
        {
            get { return fadeOut; }
            set { fadeOut = value; }
        }
        /// <summary>
        /// Data di inizio applicabilità del Brano
        /// </summary>
        public string DateFrom
        {
            get { return dateFrom; }
            set { dateFrom = value; }
        }
        /// <summary>
        /// Data di fine applicabilità del Brano
        /// </summary>
        public string DateTo
        {
            get { return dateTo; }
            set { dateTo = value; }
        }
        /// <summary>
        /// Registrazione vocale da mandare in strart sul VT1
        /// </summary>
        public string VoiceTrack
        {
            get { return voiceTrack; }
            set { voiceTrack = value; }
        }
        /// <summary>
        /// One character per hour of the day, 24 in all.
        /// </summary>
        private string disableHours = new string('A', 24);
        private string disableDays = "";
        /// <summary>
        /// One character per month, 12 in all.
        /// </summary>
        private string disableMonths = new string('A', 12);
        private string markIn = "";
        private string intro = "";
        private string markOut = "";
        private string fadeIn = "";
        private string fadeOut = "";
        private string dateFrom = "";
        private string dateTo = "";
        private string voiceTrack = "";

        /// <summary>
        /// Inizializza un nuovo oggetto della classe <see cref="AudioTAGsDJPro"/>.
        /// </summary>
        public AudioTAGsDJPro()
        {
        
        }
    }
}
