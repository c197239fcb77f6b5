using System;

namespace DJProLibrary.Enumerations
{
    /// <summary>
    /// Define method to convert an objects type to/from string
    /// </summary>
    public class EnumConversion
    {
        /// <summary>
        /// Convert a Djprg tipe to table name
        /// </summary>
        /// <param name="value">
        /// Type of djprg object
        /// </param>
        /// <returns>
        /// String of corresponding table name
        /// Empty if type not found
        /// </returns>
        public string GetTableFromTypeDjjprg(EnumTypeDjjprg value)
        {
            // Types with no library table (empty item, sequence, time signal, external command,
            // artist, note, audio file, automation) fall through to the empty string, so callers
            // must treat "" as "no table" rather than as a table name.
            switch (value)
            {
                case EnumTypeDjjprg.EmptyItem: break;
                case EnumTypeDjjprg.Sequence: break;
                // Table names are the stored library table identifiers and differ from the section
                // names; for example Song maps to "CANFONTI" here but to "SONG" as a section.
                case EnumTypeDjjprg.Advertising: return "PUBBLICI";
                case EnumTypeDjjprg.VoiceTrack: return "INTERVEN";
                case EnumTypeDjjprg.TimeSignal: break;
                case EnumTypeDjjprg.Program: return "PROGRAMM";
                case EnumTypeDjjprg.Song: return "CANFONTI";
                case EnumTypeDjjprg.Jingle: return "JINGLE";
                case EnumTypeDjjprg.Newscast: return "NOTIZIE";
                case EnumTypeDjjprg.Liner: return "SIGLE";
                case EnumTypeDjjprg.ExternalCommand: break;
                case EnumTypeDjjprg.Artist: break;
                case EnumTypeDjjprg.Note: break;
                case EnumTypeDjjprg.Base: return "BASE";
                case EnumTypeDjjprg.AudioFile: break;
                case EnumTypeDjjprg.AutomationForSchedule: break;
                // This returns "COMAND" with one M as the table name, while the section writer
                // emits "COMMAND"; both spellings are read back as the same type.
                case EnumTypeDjjprg.Comand: return "COMAND";
                case EnumTypeDjjprg.Cat20: return "CAT20";
                case EnumTypeDjjprg.Cat21: return "CAT21";
                case EnumTypeDjjprg.Cat22: return "CAT22";
                case EnumTypeDjjprg.Cat23: return "CAT23";
                case EnumTypeDjjprg.Cat24: return "CAT24";
                case EnumTypeDjjprg.Cat25: return "CAT25";
                case EnumTypeDjjprg.Cat26: return "CAT26";
                case EnumTypeDjjprg.Cat27: return "CAT27";
                case EnumTypeDjjprg.Cat28: return "CAT28";
                case EnumTypeDjjprg.Cat29: return "CAT29";
                case EnumTypeDjjprg.Cat30: return "CAT30";
                default: break;
            }
            // Reached for the types that break out of the switch and for any value outside the
            // listed cases.
            return "";
        }
        /// <summary>
        /// Convert a Djprg tipe to section for *.djprg file format
        /// </summary>
        /// <param name="value">
        /// Type of djprg object
        /// </param>
        /// <returns>
        /// String of corresponding section
        /// Empty if type not found
        /// </returns>
        public string GetSectionFromTypeDjjprg(EnumTypeDjjprg value)
        {
            // Only EmptyItem and unlisted values give an empty section, so every other type writes
            // a named section to the file.
            switch (value)
            {
                case EnumTypeDjjprg.EmptyItem: break;
                case EnumTypeDjjprg.Sequence: return "SEQUENCE";
                case EnumTypeDjjprg.Advertising: return "ADVERTISING";
                // The writer emits "VOICE-OVER"; the reader also accepts "VOICEOVER", so both
                // spellings must stay mapped to VoiceTrack.
                case EnumTypeDjjprg.VoiceTrack: return "VOICE-OVER";
                case EnumTypeDjjprg.TimeSignal: return "TIME SIGNAL";
                case EnumTypeDjjprg.Program: return "PROGRAM";
                case EnumTypeDjjprg.Song: return "SONG";
                case EnumTypeDjjprg.Jingle: return "JINGLE";
                case EnumTypeDjjprg.Newscast: return "NEWS";
                case EnumTypeDjjprg.Liner: return "SIGNATURE TUNE";
                case EnumTypeDjjprg.ExternalCommand: return "EXTERNAL COMMAND";
                case EnumTypeDjjprg.Artist: return "AUTHOR";
                case EnumTypeDjjprg.Note: return "NOTE";
                case EnumTypeDjjprg.Base: return "BASE";
                case EnumTypeDjjprg.AudioFile: return "AUDIOFILE";
                case EnumTypeDjjprg.AutomationForSchedule: return "AUTOMATION";
                case EnumTypeDjjprg.Comand: return "COMMAND";
                case EnumTypeDjjprg.Cat20: return "CAT20";
                case EnumTypeDjjprg.Cat21: return "CAT21";
                case EnumTypeDjjprg.Cat22: return "CAT22";
                case EnumTypeDjjprg.Cat23: return "CAT23";
                case EnumTypeDjjprg.Cat24: return "CAT24";
                case EnumTypeDjjprg.Cat25: return "CAT25";
                case EnumTypeDjjprg.Cat26: return "CAT26";
                case EnumTypeDjjprg.Cat27: return "CAT27";
                case EnumTypeDjjprg.Cat28: return "CAT28";
                case EnumTypeDjjprg.Cat29: return "CAT29";
                case EnumTypeDjjprg.Cat30: return "CAT30";
                default: break;
            }
            return "";
        }
        /// <summary>
        /// Convert a section name in the *.djprg file to type
        /// </summary>
        /// <param name="value">
        /// Name of section
        /// </param>
        /// <returns>
        /// Type of corresponding element
        /// </returns>
        public EnumTypeDjjprg GetTypeDjjprgFromSection(string value)
        {
            // The match is exact and case sensitive, so "song" gives Other; callers that need case
            // folding must upper-case the value first, as GetCGPageEventFromDjpSection does. A
            // null value matches nothing and also gives Other.
            if (value == "") return EnumTypeDjjprg.EmptyItem;
            else if (value == "SEQUENCE") return EnumTypeDjjprg.Sequence;
            else if (value == "ADVERTISING") return EnumTypeDjjprg.Advertising;
            else if (value == "VOICE-OVER" || value == "VOICEOVER") return EnumTypeDjjprg.VoiceTrack;
            else if (value == "TIME SIGNAL") return EnumTypeDjjprg.TimeSignal;
            else if (value == "PROGRAM") return EnumTypeDjjprg.Program;
            else if (value == "SONG") return EnumTypeDjjprg.Song;
            else if (value == "JINGLE") return EnumTypeDjjprg.Jingle;
            else if (value == "NEWS") return EnumTypeDjjprg.Newscast;
            else if (value == "SIGNATURE TUNE") return EnumTypeDjjprg.Liner;
            else if (value == "EXTERNAL COMMAND") return EnumTypeDjjprg.ExternalCommand;
            else if (value == "AUTHOR") return EnumTypeDjjprg.Artist;
            else if (value == "NOTE") return EnumTypeDjjprg.Note;
            else if (value == "BASE") return EnumTypeDjjprg.Base;
            else if (value == "AUDIOFILE") return EnumTypeDjjprg.AudioFile;
            else if (value == "AUTOMATION") return EnumTypeDjjprg.AutomationForSchedule;
            else if (value == "COMAND" || value == "COMMAND") return EnumTypeDjjprg.Comand;
            else if (value == "CAT20") return EnumTypeDjjprg.Cat20;
            else if (value == "CAT21") return EnumTypeDjjprg.Cat21;
            else if (value == "CAT22") return EnumTypeDjjprg.Cat22;
            else if (value == "CAT23") return EnumTypeDjjprg.Cat23;
            else if (value == "CAT24") return EnumTypeDjjprg.Cat24;
            else if (value == "CAT25") return EnumTypeDjjprg.Cat25;
            else if (value == "CAT26") return EnumTypeDjjprg.Cat26;
            else if (value == "CAT27") return EnumTypeDjjprg.Cat27;
            else if (value == "CAT28") return EnumTypeDjjprg.Cat28;
            else if (value == "CAT29") return EnumTypeDjjprg.Cat29;
            else if (value == "CAT30") return EnumTypeDjjprg.Cat30;
            else return EnumTypeDjjprg.Other;
        }
        /// <summary>
        /// Convert a section name in the *.djprg file to the CG page event name
        /// </summary>
        /// <param name="value">
        /// Name of section
        /// </param>
        /// <returns>
        /// Name of CG page event
        /// </returns>
        public string GetCGPageEventFromDjpSection(string value)
        {
            // A null or empty section yields no event name, and the null check must run before
            // ToUpper to avoid a null reference.
            if (String.IsNullOrEmpty(value)) return "";
            // Upper-casing here lets mixed-case section names match the case-sensitive lookup, so
            // "news" becomes "NEWS" and maps to "News".
            value = value.ToUpper();
            EnumTypeDjjprg type = GetTypeDjjprgFromSection(value);
            switch (type)
            {
                // These types have no page event and all yield the empty string.
                case EnumTypeDjjprg.EmptyItem:
                case EnumTypeDjjprg.Sequence:
                case EnumTypeDjjprg.ExternalCommand:
                case EnumTypeDjjprg.Artist:
                case EnumTypeDjjprg.Note:
                case EnumTypeDjjprg.AudioFile:
                case EnumTypeDjjprg.AutomationForSchedule:
                case EnumTypeDjjprg.Comand: return "";
                case EnumTypeDjjprg.Advertising: return "Advertising";
                case EnumTypeDjjprg.VoiceTrack: return "VoiceOver";
                case EnumTypeDjjprg.TimeSignal: return "TimeSignal";
                case EnumTypeDjjprg.Song: return "Song";
                case EnumTypeDjjprg.Newscast: return "News";
                case EnumTypeDjjprg.Jingle: return "Jingle";
                case EnumTypeDjjprg.Program: return "Program";
                case EnumTypeDjjprg.Liner: return "Liner";
                case EnumTypeDjjprg.Base: return "Base";
                case EnumTypeDjjprg.Cat20: return "Cat20";
                case EnumTypeDjjprg.Cat21: return "Cat21";
                case EnumTypeDjjprg.Cat22: return "Cat22";
                case EnumTypeDjjprg.Cat23: return "Cat23";
                case EnumTypeDjjprg.Cat24: return "Cat24";
                case EnumTypeDjjprg.Cat25: return "Cat25";
                case EnumTypeDjjprg.Cat26: return "Cat26";
                case EnumTypeDjjprg.Cat27: return "Cat27";
                case EnumTypeDjjprg.Cat28: return "Cat28";
                case EnumTypeDjjprg.Cat29: return "Cat29";
                case EnumTypeDjjprg.Cat30: return "Cat30";
                // Sections that are not recognised are passed through as the upper-cased name, so
                // "MYSHOW" returns "MYSHOW" rather than an empty string.
                case EnumTypeDjjprg.Other:
                case EnumTypeDjjprg.Unknown: return value;
                default: break;
            }
            return "";
        }
        /// <summary>
        /// Convert a section name in the *.djprg file to table name
        /// </summary>
        /// <param name="value">
        /// Name of section
        /// </param>
        /// <returns>
        /// Name corresponding table name
        /// Empty if section name not valid
        /// </returns>
        public string GetTableFromSection(string value)
        {
            // An unknown section becomes Other, which has no table case and so yields "".
            var type = GetTypeDjjprgFromSection(value);
            return GetTableFromTypeDjjprg(type);
        }
        /// <summary>
        /// Determine if a section name in .djprg file relative a advertising type or not
        /// </summary>
        /// <param name="audioType"></param>
        /// <returns>
        /// TRUE if section is advertising type 
        /// FALSE if section isn't of advertising type
        /// </returns>
        public bool IsAdvertising(string audioType)
        {
            // The comparison is exact and case sensitive against "ADVERTISING"; a lower-case or
            // differently spelled section returns false.
            if (audioType == GetSectionFromTypeDjjprg(EnumTypeDjjprg.Advertising))
                return true;
            return false;
        }
        /// <summary>
        /// Determine if a section name in .djprg file relative a newscast type or not
        /// </summary>
        /// <param name="audioType"></param>
        /// <returns>
        /// TRUE if section is newscast type 
        /// FALSE if section isn't of newscast type
        /// </returns>
        public bool IsNewscast(string audioType)
        {
            if (audioType == GetSectionFromTypeDjjprg(EnumTypeDjjprg.Newscast))
                return true;
            return false;
        }
        /// <summary>
        /// Determine if a section name in .djprg file relative a voicetrack/voice-over type or not
        /// </summary>
        /// <param name="audioType"></param>
        /// <returns>
        /// TRUE if section is voicetrack/voice-over type 
        /// FALSE if section isn't of voicetrack/voice-over type
        /// </returns>
        public bool IsVoiceTrack(string audioType)
        {
            // Only "VOICE-OVER" matches, so the alternate "VOICEOVER" spelling that the reader
            // accepts returns false here.
            if (audioType == GetSectionFromTypeDjjprg(EnumTypeDjjprg.VoiceTrack))
                return true;
            return false;
        }
    }
} 
