/*
 * Holds one named block's marker byte, length, optional tag and an offset that only the assembly
 * can set.
 */
namespace TelneRel.Exif {
    public struct Bin {
        public long Offset { get; internal set; }
        public string Name { get; set; }
        public byte Marker { get; set; }
        public long Length { get; set; }
        public object Tag { get; set; }

        public Bin(string name, byte marker, long length, object tag) {
            // A struct constructor must assign every field before calling property setters, and
            // this also leaves Offset at zero.
            this = new Bin();
            Name = name;
            Marker = marker;
            Length = length;
            Tag = tag;
        }

        public Bin(string name, byte marker, long length) : this(name, marker, length, null) { }

        /// <summary>
        /// Hashes by Offset alone.
        /// </summary>
        public override int GetHashCode() => Offset.GetHashCode();
    }
}
