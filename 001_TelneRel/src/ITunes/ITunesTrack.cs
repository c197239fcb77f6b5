/*
 * Builds a track record from one dictionary element of a property-list-style document, in which
 * each field is a key element followed by its value element. The constructor asks GetElement for
 * each known key name in turn and converts the value element it finds to the property's type. Keys
 * that are absent leave the property at its default. Text fields take the element content, numbers
 * and dates are parsed from that content, and flags are read from the value element's own tag
 * name.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;

namespace TelneRel.ITunes
{
    public class ITunesTrack
    {
        public int TrackID { get; set; }
        public string Name { get; set; }
        public string Artist { get; set; }
        public string AlbumArtist { get; set; }
        public string Composer { get; set; }
        public string Album { get; set; }
        public string Genre { get; set; }
        public string Kind { get; set; }
        /// <summary>
        /// Holds the file size clamped into int range, so sizes of 2 GiB and above are stored as
        /// int.MaxValue.
        /// </summary>
        public int Size { get; set; }
        public int TotalTime { get; set; }
        public int DiscNumber { get; set; }
        public int DiscCount { get; set; }
        public int TrackNumber { get; set; }
        public int TrackCount { get; set; }
        public int Year { get; set; }
        public DateTime DateModified { get; set; }
        public DateTime DateAdded { get; set; }
        public int BitRate { get; set; }
        public int SampleRate { get; set; }
        public DateTime ReleaseDate { get; set; }
        public string Comments { get; set; }
        public int PlayCount { get; set; }
        /// <summary>
        /// Raw integer taken from the dictionary, kept apart from the parsed PlayDateUTC.
        /// </summary>
        public long PlayDate { get; set; }
        public DateTime PlayDateUTC { get; set; }
        public int SkipCount { get; set; }
        public DateTime SkipDate { get; set; }
        public bool Compilation { get; set; }
        public int ArtworkCount { get; set; }
        public string PersistentID { get; set; }
        public string TrackType { get; set; }
        public int FileType { get; set; }
        public bool Purchased { get; set; }
        public bool HasVideo { get; set; }
        public bool HD { get; set; }
        public int VideoHeight { get; set; }
        public int VideoWidth { get; set; }
        public bool MusicVideo { get; set; }
        public bool Movie { get; set; }
        public string Location { get; set; }
        public int FileFolderCount { get; set; }
        public int LibraryFolderCount { get; set; }


        /// <summary>
        /// A null dictionary returns at once, leaving every property at its default: null strings,
        /// zero numbers, false flags and DateTime.MinValue dates. Otherwise each lookup stands
        /// alone, so any mix of fields may be filled. A value that does not parse as its target
        /// type throws from the cast and stops construction.
        /// </summary>
        public ITunesTrack(XElement xDict)
        {
            if (xDict == null) return;
            XElement E = null;
            E = this.GetElement(xDict, "Track ID");
            if (E != null) this.TrackID = (int)E;
            E = this.GetElement(xDict, "Name");
            if (E != null) this.Name = (string)E;
            E = this.GetElement(xDict, "Artist");
            if (E != null) this.Artist = (string)E;
            E = this.GetElement(xDict, "Album Artist");
            if (E != null) this.AlbumArtist = (string)E;
            E = this.GetElement(xDict, "Composer");
            if (E != null) this.Composer = (string)E;
            E = this.GetElement(xDict, "Album");
            if (E != null) this.Album = (string)E;
            E = this.GetElement(xDict, "Genre");
            if (E != null) this.Genre = (string)E;
            E = this.GetElement(xDict, "Kind");
            if (E != null) this.Kind = (string)E;
            E = this.GetElement(xDict, "Size");
            // The value is read as a long and then clamped, so a 3,000,000,000-byte file stores
            // 2,147,483,647 instead of overflowing the int cast; smaller sizes pass through
            // unchanged.
            if (E != null) this.Size = (int)Math.Min((long)E, int.MaxValue);
            E = this.GetElement(xDict, "Total Time");
            if (E != null) this.TotalTime = (int)E;
            E = this.GetElement(xDict, "Disc Number");
            if (E != null) this.DiscNumber = (int)E;
            E = this.GetElement(xDict, "Disc Count");
            if (E != null) this.DiscCount = (int)E;
            E = this.GetElement(xDict, "Track Number");
            if (E != null) this.TrackNumber = (int)E;
            E = this.GetElement(xDict, "Track Count");
            if (E != null) this.TrackCount = (int)E;
            E = this.GetElement(xDict, "Year");
            if (E != null) this.Year = (int)E;
            E = this.GetElement(xDict, "Date Modified");
            // XElement's DateTime conversion parses the element text as an XML date; text that is
            // not such a date throws.
            if (E != null) this.DateModified = (DateTime)E;
            E = this.GetElement(xDict, "Date Added");
            if (E != null) this.DateAdded = (DateTime)E;
            E = this.GetElement(xDict, "Bit Rate");
            if (E != null) this.BitRate = (int)E;
            E = this.GetElement(xDict, "Sample Rate");
            if (E != null) this.SampleRate = (int)E;
            E = this.GetElement(xDict, "Release Date");
            if (E != null) this.ReleaseDate = (DateTime)E;
            E = this.GetElement(xDict, "Comments");
            if (E != null) this.Comments = (string)E;
            E = this.GetElement(xDict, "Play Count");
            if (E != null) this.PlayCount = (int)E;
            E = this.GetElement(xDict, "Play Date");
            // Stored as the integer found, with no conversion to a date.
            if (E != null) this.PlayDate = (long)E;
            E = this.GetElement(xDict, "Play Date UTC");
            if (E != null) this.PlayDateUTC = (DateTime)E;
            E = this.GetElement(xDict, "Skip Count");
            if (E != null) this.SkipCount = (int)E;
            E = this.GetElement(xDict, "Skip Date");
            if (E != null) this.SkipDate = (DateTime)E;
            E = this.GetElement(xDict, "Compilation");
            // Flag values carry no text: the value element's tag name is the value, so an element
            // named true gives true and one named false gives false. Convert.ToBoolean throws
            // FormatException for any other tag name, such as an integer element placed after this
            // key.
            if (E != null && E.Name != null) this.Compilation = Convert.ToBoolean(E.Name.LocalName);
            E = this.GetElement(xDict, "Artwork Count");
            if (E != null) this.ArtworkCount = (int)E;
            E = this.GetElement(xDict, "Persistent ID");
            if (E != null) this.PersistentID = (string)E;
            E = this.GetElement(xDict, "Track Type");
            if (E != null) this.TrackType = (string)E;
            E = this.GetElement(xDict, "File Type");
            if (E != null) this.FileType = (int)E;
            E = this.GetElement(xDict, "Has Video");
            if (E != null && E.Name != null) this.HasVideo = Convert.ToBoolean(E.Name.LocalName);
            E = this.GetElement(xDict, "Purchased");
            if (E != null && E.Name != null) this.Purchased = Convert.ToBoolean(E.Name.LocalName);
            E = this.GetElement(xDict, "HD");
            if (E != null && E.Name != null) this.HD = Convert.ToBoolean(E.Name.LocalName);
            E = this.GetElement(xDict, "Video Width");
            if (E != null) this.VideoWidth = (int)E;
            E = this.GetElement(xDict, "Video Height");
            if (E != null) this.VideoHeight = (int)E;
            E = this.GetElement(xDict, "Music Video");
            if (E != null && E.Name != null) this.MusicVideo = Convert.ToBoolean(E.Name.LocalName);
            E = this.GetElement(xDict, "Movie");
            if (E != null && E.Name != null) this.Movie = Convert.ToBoolean(E.Name.LocalName);
            E = this.GetElement(xDict, "Location");
            if (E != null) this.Location = (string)E;
            E = this.GetElement(xDict, "File Folder Count");
            if (E != null) this.FileFolderCount = (int)E;
            E = this.GetElement(xDict, "Library Folder Count");
            if (E != null) this.LibraryFolderCount = (int)E;
            E = null;



        }
        /// <summary>
        /// Returns the element that follows the first key element, at any depth under EL, whose
        /// text equals Name exactly and case-sensitively. It returns null when EL is null, when no
        /// key matches, or when the matching key is the last child of its parent.
        /// </summary>
        private XElement GetElement(XElement EL, string Name)
        {
            XElement E = null;
            if (EL == null) return E;
            // Descendants walks the whole subtree in document order, and FirstOrDefault keeps only
            // the first matching key's following siblings, so a repeated key name resolves to its
            // first occurrence.
            IEnumerable<XElement> L = EL.Descendants("key").Where(a => a.Value == Name).Select(a => a.ElementsAfterSelf()).FirstOrDefault();
            if (L == null || L.Count() == 0) return E;
            // The first sibling after the key is its value; later siblings belong to other keys
            // and are ignored.
            E = L.ToList()[0];
            L = null;
            return E;
        }
    }

}
