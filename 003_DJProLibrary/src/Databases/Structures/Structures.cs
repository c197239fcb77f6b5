using System;
using System.Drawing;

namespace DJProLibrary.Databases.Structures
{
    /// <summary>A song of the music archive (CANFONTI): one property for each column, as the song manager reads and writes them.</summary>
    public class Song
    {
        public string fonte { get; set; }
        public string autore { get; set; }
        public string disco { get; set; }
        public string canzone { get; set; }
        public double durata { get; set; }
        public double attacco { get; set; }
        public double stacco { get; set; }
        public string genere_ { get; set; }
        public bool italiana { get; set; }
        public double posiz { get; set; }
        public double intro { get; set; }
        public string nomefile { get; set; }
        public double iniziosec { get; set; }
        public double finesec { get; set; }
        public double anno { get; set; }
        public string mese { get; set; }
        public string orario { get; set; }
        public string filegrafic { get; set; }
        public string codicedisc { get; set; }
        public double grad { get; set; }
        public double traccia { get; set; }
        public string codiceauto { get; set; }
        public double grad_music { get; set; }
        public double iniziocod { get; set; }
        public string iniziodesc { get; set; }
        public double finecod { get; set; }
        public string finedesc { get; set; }
        public DateTime ultpass { get; set; }
        public double ora_ultpas { get; set; }
        public double outtro { get; set; }
        public double iniziolap { get; set; }
        public double finelap { get; set; }
        public string campo1 { get; set; }
        public string campo2 { get; set; }
        public string campo3 { get; set; }
        public string campo4 { get; set; }
        public string campo5 { get; set; }
        public string campo6 { get; set; }
        public string campo7 { get; set; }
        public string campo8 { get; set; }
        public string campo9 { get; set; }
        public string campo10 { get; set; }
        public string campo11 { get; set; }
        public string campo12 { get; set; }
        public string campo13 { get; set; }
        public string campo14 { get; set; }
        public string campo15 { get; set; }
        public string campo16 { get; set; }
        public string campo17 { get; set; }
        public string campo18 { get; set; }
        public string campo19 { get; set; }
        public string campo20 { get; set; }
        public string file1 { get; set; }
        public string file2 { get; set; }
        public string file3 { get; set; }
        public double durataeffe { get; set; }
        public double layer { get; set; }
        public double tipoinizio { get; set; }
        public double tipofine { get; set; }
        public DateTime datains { get; set; }
        public double durfile1 { get; set; }
        public double durfile2 { get; set; }
        public double durfile3 { get; set; }
        public DateTime ultpass1 { get; set; }
        public DateTime ultpass2 { get; set; }
        public DateTime ultpass3 { get; set; }
        public double ultpasso1 { get; set; }
        public double ultpasso2 { get; set; }
        public double ultpasso3 { get; set; }
        public string ultpaskey { get; set; }
        public string ultpaskey1 { get; set; }
        public string ultpaskey2 { get; set; }
        public string ultpaskey3 { get; set; }
        public string cuepoints { get; set; }
        public double fadeinoff { get; set; }
        public double fadeoutoff { get; set; }
        public string cmdstart { get; set; }
        public string cmdmiddle1 { get; set; }
        public string cmdstop { get; set; }
        public DateTime drientro { get; set; }
        public DateTime duscita { get; set; }
        public double lastchange { get; set; }
    }

    /// <summary>An audio item of a category table (jingles, spots, beds): one property for each column the audio manager reads and writes.</summary>
    public class Audio
    {
        public string nome { get; set; }
        public string genere_ { get; set; }
        public string percorso { get; set; }
        public double attacco { get; set; }
        public double intro { get; set; }
        public double stacco { get; set; }
        public double durata { get; set; }
        public double mixin { get; set; }
        public double mixout { get; set; }
        public string intervento { get; set; }
        public string codice { get; set; }
        public string tipo { get; set; }
        public string campo1 { get; set; }
        public string campo2 { get; set; }
        public string campo3 { get; set; }
        public string campo4 { get; set; }
        public string campo5 { get; set; }
        public string campo6 { get; set; }
        public string campo7 { get; set; }
        public string campo8 { get; set; }
        public string campo9 { get; set; }
        public string campo10 { get; set; }
        public string campo11 { get; set; }
        public string campo12 { get; set; }
        public string campo13 { get; set; }
        public string campo14 { get; set; }
        public string campo15 { get; set; }
        public string campo16 { get; set; }
        public string campo17 { get; set; }
        public string campo18 { get; set; }
        public string campo19 { get; set; }
        public string campo20 { get; set; }
        public string loop { get; set; }
        public double tipoinizio { get; set; }
        public double tipofine { get; set; }
        public double outtro { get; set; }
        public double fadeinoff { get; set; }
        public double fadeoutoff { get; set; }
        public string cmdstart { get; set; }
        public string cmdmiddle1 { get; set; }
        public string cmdstop { get; set; }
        public string mixdump1 { get; set; }
        public string mixdump2 { get; set; }
        public string cuepoints { get; set; }
        public double bpm { get; set; }
        public double lastchange { get; set; }
    }

    /// <summary>An advertising spot of an advertising table: one property for each column the advertising manager reads and writes.</summary>
    public class Advertising
    {
        public string reti { get; set; }
        public string giorni { get; set; }
        public string orari { get; set; }
        public DateTime datainizio { get; set; }
        public DateTime datafine { get; set; }
        public string cassetta { get; set; }
        public string cliente { get; set; }
        public double durata { get; set; }
        public string categoria { get; set; }
        public string priorita { get; set; }
        public double rotazione { get; set; }
        public string codice { get; set; }
    }

    /// <summary>A category of the archive (CATEGORI): its table, description, genre, folder, code settings and colour.</summary>
    public class Categori
    {
        public string Table { get; set; }
        public string Description { get; set; }
        public string Genre { get; set; }
        public string Path { get; set; }
        public double MaxCode { get; set; }
        public string Extension { get; set; }
        public double UseCode { get; set; }
        public double CodeType { get; set; }
        public double TypesCode { get; set; }
        public string Scheduling { get; set; }
        public double Color { get; set; }

        /// <summary>The type code as lists show it (their value member).</summary>
        public int TypeCode { get { return (int)TypesCode; } }
    }

    /// <summary>An entry of an on-air schedule (DJJPRG tables), also built from the rows of the archives it plays.</summary>
    public class Djjprg
    {
        public double codice { get; set; }
        public double tipo { get; set; }
        public string genere { get; set; }
        public string nomefile { get; set; }
        public string descriz { get; set; }
        public double durata { get; set; }
        public double attacco { get; set; }
        public double stacco { get; set; }
        public string canzone { get; set; }
        public string autore { get; set; }
        public double giorno { get; set; }
        public double ora { get; set; }
        public double dagradmus { get; set; }
        public double agradmus { get; set; }
        public double orario { get; set; }
        public double codicea { get; set; }
        public double codiceb { get; set; }
        public string aux { get; set; }
        public string note { get; set; }
        public string filevolumi { get; set; }
        public string schRules1 { get; set; }
        public string AliasName { get; set; }
        public Color AliasColor { get; set; }
    }
}
