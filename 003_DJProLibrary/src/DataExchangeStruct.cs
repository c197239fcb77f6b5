/*
 * Carries one record's fields between callers as plain settable properties, with no checks or
 * defaults. Strings stay null and numbers stay zero until they are assigned.
 */
namespace DJProLibrary
{
    public class DataExchangeStruct
    {
        public string Table { get; set; }
        public string Code { get; set; }
        public string Description { get; set; } 
        public string Filename { get; set; } 
        public double MarkIn { get; set; } 
        public double MarkOut { get; set; } 
        public double MixOut { get; set; } 
        /// <summary>
        /// IsVT and IsLoop are strings rather than booleans, so callers set and compare their text
        /// as it stands.
        /// </summary>
        public string IsVT { get; set; } 
        public string IsLoop { get; set; } 
        public double Intro { get; set; } 
        public double Outtro { get; set; } 
        public string Genre { get; set; } 
        public double FadeInOffset { get; set; } 
        public double FadeOutOffset { get; set; } 
        public string ImageFile { get; set; } 
        public string CUEPoints { get; set; } 
        public int BPM { get; set; } 
        public string MixDump { get; set; } 
        public string MultipleArtists { get; set; } 
        public string FilenameParsed { get; set; }
        public string PodcastHeader { get; set; }
        public int NLoop { get; set; }
    }
}
