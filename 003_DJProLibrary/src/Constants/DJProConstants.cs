/*
 * Holds the library's shared constant values: integer colour values, the string markers that frame
 * TCP, UDP, script and advertising messages, fixed application identifiers, special category and
 * genre labels, and size limits. Nothing here computes anything; other code reads the fields
 * directly. Most members are public static fields rather than const, so they are read at run time
 * and any assignment to one changes the value every reader sees. The DEF_AppName* members are
 * const, so their values are fixed at build time in each assembly that uses them.
 */
namespace DJProLibrary.Constants
{
    /// <summary>
    /// Named colours stored as packed integers, for code that takes colours as plain int values;
    /// COL_NERO is 0 and COL_BIANCO is the largest value in the set.
    /// </summary>
    public static class DJProColors
    {
        public static int COL_ARANCIONE_CHIARO = 33023;
        public static int COL_BIANCO = 16777215;
        public static int COL_BLU = 11034163;
        public static int COL_BROWNBORDEAUX = 1052800;
        public static int COL_GIALLO_CHIARO = 8454143;
        public static int COL_GRIGIO = 8421504;
        public static int COL_GRIGIO1 = 15591915;
        public static int COL_NERO = 0;
        public static int COL_ROSSO_CHIARO = 8421631;
        public static int COL_ROSSO_SCURO = 128;
        public static int COL_VERDE = 65280;
        public static int COL_VERDE_CHIARO = 8454016;
    }
    /// <summary>
    /// Two string pieces: a "CODE=" prefix and a fixed run of spaces.
    /// </summary>
    public static class VJProConsts
    {
        public static string FILLERBYCODE = "CODE=";
        public static string INDENTLOG = "                          ";
    }

    public static class DJProConsts
    {
        /// <summary>
        /// All four TCP headers are two characters long and begin with "$", so code that tells them
        /// apart has to compare both characters, not just the first.
        /// </summary>
        public static string TCPHeader1 = "$$";
        public static string TCPHeader2 = "$#";
        public static string TCPHeader3 = "$>";
        public static string TCPHeader4 = "$}";
        /// <summary>
        /// UDP and script messages get their own two-character headers, each different from the
        /// four TCP headers above.
        /// </summary>
        public static string UDPHeader = "+>";
        public static string ScriptHeader = "^^";
        public static string SplitFooter = "#/";
        /// <summary>
        /// This separator, like ADVCITSeparator below, lies outside ASCII, so its byte form depends
        /// on the text encoding used to write and read the data.
        /// </summary>
        public static string MTABSeparator = "•";
        public static string ADVHeader = "*"; // Header comandi pubblicità
        public static string ADVTagSeparator = ";";  // Separatore tra i comandi pubblicità
        public static string ADVRCSeparator = "|";  // Separatore di record
        public static string ADVCITSeparator = "§";  // Separatore campi di un comando in una stessa stringa
        /// <summary>
        /// A fixed descriptive text, kept as a plain string.
        /// </summary>
        public static string NETFramework = "Microsoft .NET Framework 4.0 Full";

        /// <summary>
        /// Fixed application identifiers; they are const, unlike the static fields above.
        /// </summary>
        public const string DEF_AppNameABrowser = "ABROWSER";
        public const string DEF_AppNameCanzoni = "CANZONI";
        public const string DEF_AppNameDJJPrg = "DJJPRG";
        public const string DEF_AppNameDJMTRACK = "DJMTRACK";
        public const string DEF_AppNameGestINI = "GESTINI";
        public const string DEF_AppNameJingle = "JINGLE";
        public const string DEF_AppNameMenu = "MENU";
        public const string DEF_AppNameNotiziar = "NOTIZIAR";
        public const string DEF_AppNameOnair = "DIRETTA";
        public const string DEF_AppNamePlayer = "DJPLAYER";
        public const string DEF_AppNameProadmin = "PROADMIN";
        public const string DEF_AppNamePubbli = "PUBBLI";
        public const string DEF_AppNameRecorder = "REGISTRA";
        public const string DEF_AppNameSetupDir = "SETUPDIR";
        public const string DEF_AppNameSplit = "DJSPlit";
        /// <summary>
        /// This value is identical to DEF_AppNameDETime, so a comparison by value cannot tell the
        /// two apart.
        /// </summary>
        public const string DEF_AppNameTime = "TIME";
        public const string DEF_AppNameViewLog = "VIEWLOG";

        /// <summary>
        /// Second set of application identifiers, one for each name in the set above; their values
        /// do not follow from the first set by any rule, for example DEF_AppNameDECanzoni is
        /// "DEAUDMGR".
        /// </summary>
        public const string DEF_AppNameDEABrowser = "DEABROWSER";
        public const string DEF_AppNameDECanzoni = "DEAUDMGR";
        public const string DEF_AppNameDEDJJPrg = "DESCHMGR";
        public const string DEF_AppNameDEDJMTRACK = "DEDJMTRACK";
        public const string DEF_AppNameDEGestINI = "DEINIMGR";
        public const string DEF_AppNameDEJingle = "DEJNGMGR";
        public const string DEF_AppNameDEMenu = "DEMENU";
        public const string DEF_AppNameDENotiziar = "DENWSMGR";
        public const string DEF_AppNameDEOnAir = "DEONAIR";
        public const string DEF_AppNameDEPlayer = "DEPLAY";
        public const string DEF_AppNameDEProadmin = "DEADMTLS";
        public const string DEF_AppNameDEPubbli = "DEADVMGR";
        public const string DEF_AppNameDERecorder = "DEREC";
        public const string DEF_AppNameDESetupDir = "DESTPDIR";
        public const string DEF_AppNameDETime = "TIME";
        public const string DEF_AppNameDEViewLog = "DEVIEWLOG";

        // 1.4.3 Aggiunta nuova custom category
        public static string KEYWORDVTBASE = "VT BASE";

        // 1.4.8 Aggiunta finta custom category solo per effetupare la ricerca dei messaggi di fine block
        public static string ADVERTISINGEND = "ADVERTISING END";

        // 1.4.8 Aggiunta finta custom category solo per effetuare i messaggi di spazi audio
        public static string INTROSPOT = "INTRO SPOT";
        /// <summary>
        /// Paired with INTROSPOT, a second label that is not a real category.
        /// </summary>
        public static string ENDSPOT = "END SPOT";

        // 1.4.8 INSERITO NUOVO GENERE
        public static string ADVGENRE = "JINGLESPOT";

        /*1.6.1 aggiornamento effettuato nel dajprolibrary*/
        public static int MAXVIEWS = 20;

        /*1.9.8 campi personalizzabili aumentati a 40*/
        public static int MAXUSERFIELDS20 = 20;
        /// <summary>
        /// DbManagerSong reads only CAMPO1 through CAMPO20, which matches MAXUSERFIELDS20 rather
        /// than this limit of 40.
        /// </summary>
        public static int MAXUSERFIELDS40 = 40;

        /*1.9.8 definizione numero dinamico dei file1 e file2 della tavola audio (da non usare x il campo FILE3 non ancora implementato)*/
        public static int MAXFILEFIELDS = 3;

        /*numero gates*/
        public static int MAXGATES = 9;
    }

}
