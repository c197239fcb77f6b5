// Stands in for the SNMP library's data types, which no registry serves: the values of an SNMP
// variable binding, written from what 034's SNMP.cs calls. GetBytes gives a value's raw content
// (no tag, no length); the (length, stream) constructors read that content back. The BER tag and
// length around it are written and read through System.Formats.Asn1.
using System;
using System.Formats.Asn1;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace TelneRel.SNMP
{
    public enum VersionCode
    {
        V1 = 0,
        V2 = 1,
        V3 = 3,
    }

    /// <summary>The error-status of a reply (RFC 3416).</summary>
    public enum ErrorCode
    {
        NoError = 0,
        NoSuchName = 2,
        InconsistentValue = 12,
    }

    /// <summary>A value of a variable binding.</summary>
    public interface ISnmpData
    {
        SNMP_TYPE TypeCode { get; }

        /// <summary>The value's content octets, without tag and length.</summary>
        byte[] GetBytes();
    }

    /// <summary>BER reading and writing of the values, shared by the data types and the messages.</summary>
    public static class DataFactory
    {
        /// <summary>The value one whole BER element (tag, length and content) holds.</summary>
        public static ISnmpData CreateSnmpData(byte[] buffer)
        {
            return Read(new AsnReader(buffer, AsnEncodingRules.BER));
        }

        internal static Asn1Tag Tag(SNMP_TYPE type)
        {
            return new Asn1Tag((TagClass)((int)type & 0xC0), (int)type & 0x1F, ((int)type & 0x20) != 0);
        }

        internal static SNMP_TYPE Type(Asn1Tag tag)
        {
            return (SNMP_TYPE)((int)tag.TagClass | (tag.IsConstructed ? 0x20 : 0) | tag.TagValue);
        }

        internal static ISnmpData Read(AsnReader reader)
        {
            Asn1Tag tag = reader.PeekTag();
            switch (Type(tag))
            {
                case SNMP_TYPE.Integer32: return new Integer32(reader.ReadIntegerBytes().ToArray());
                case SNMP_TYPE.OctetString: return new OctetString(reader.ReadOctetString());
                case SNMP_TYPE.ObjectIdentifier: return new ObjectIdentifier(reader.ReadObjectIdentifier());
                case SNMP_TYPE.Opaque: return new Opaque(reader.ReadOctetString(tag));
                case SNMP_TYPE.Null: reader.ReadNull(); return new Null();
            }
            byte[] content = reader.ReadOctetString(tag);
            using (MemoryStream ms = new MemoryStream(content))
                switch (Type(tag))
                {
                    case SNMP_TYPE.IPAddress: return new IP(content.Length, ms);
                    case SNMP_TYPE.Counter32: return new Counter32(content.Length, ms);
                    case SNMP_TYPE.Gauge32: return new Gauge32(content.Length, ms);
                    case SNMP_TYPE.TimeTicks: return new TimeTicks(content.Length, ms);
                    case SNMP_TYPE.Counter64: return new Counter64(content.Length, ms);
                }
            // The noSuchObject, noSuchInstance and endOfMibView markers of a v2 reply.
            return new Null();
        }

        internal static void Write(AsnWriter writer, ISnmpData data)
        {
            switch (data.TypeCode)
            {
                case SNMP_TYPE.Integer32: writer.WriteInteger(data.GetBytes()); break;
                case SNMP_TYPE.Null: writer.WriteNull(); break;
                case SNMP_TYPE.ObjectIdentifier: writer.WriteObjectIdentifier(data.ToString()); break;
                default: writer.WriteOctetString(data.GetBytes(), Tag(data.TypeCode)); break;
            }
        }

        /// <summary>The content octets of an integer, in the fewest two's-complement bytes.</summary>
        internal static byte[] Content(Action<AsnWriter> write)
        {
            AsnWriter writer = new AsnWriter(AsnEncodingRules.BER);
            write(writer);
            byte[] element = writer.Encode();
            AsnDecoder.ReadEncodedValue(element, AsnEncodingRules.BER, out int offset, out int length, out _);
            return element.Skip(offset).Take(length).ToArray();
        }

        internal static byte[] ReadContent(int length, Stream stream)
        {
            byte[] content = new byte[length];
            int read = 0;
            while (read < length)
            {
                int n = stream.Read(content, read, length - read);
                if (n == 0) throw new EndOfStreamException();
                read += n;
            }
            return content;
        }

        internal static ulong Unsigned(byte[] content)
        {
            ulong value = 0;
            foreach (byte b in content) value = (value << 8) | b;
            return value;
        }
    }

    public sealed class Integer32 : ISnmpData
    {
        public static readonly Integer32 Zero = new Integer32(0);

        private readonly int value;

        public Integer32(int value) { this.value = value; }

        public Integer32(int length, Stream stream) : this(DataFactory.ReadContent(length, stream)) { }

        internal Integer32(byte[] content)
        {
            value = content.Length > 0 && content[0] >= 0x80 ? -1 : 0;
            foreach (byte b in content) value = (value << 8) | b;
        }

        public SNMP_TYPE TypeCode { get { return SNMP_TYPE.Integer32; } }

        public int ToInt32() { return value; }

        public byte[] GetBytes() { return DataFactory.Content(w => w.WriteInteger(value)); }

        public override string ToString() { return value.ToString(); }

        public override bool Equals(object obj) { return obj is Integer32 other && other.value == value; }

        public override int GetHashCode() { return value; }

        public static bool operator ==(Integer32 left, Integer32 right) { return Equals(left, right); }

        public static bool operator !=(Integer32 left, Integer32 right) { return !Equals(left, right); }
    }

    /// <summary>Counter32, Gauge32 (Unsigned32) and TimeTicks: a 32-bit unsigned number under its own tag.</summary>
    public abstract class Unsigned32Data : ISnmpData
    {
        protected readonly uint value;

        protected Unsigned32Data(uint value) { this.value = value; }

        protected Unsigned32Data(int length, Stream stream) { value = (uint)DataFactory.Unsigned(DataFactory.ReadContent(length, stream)); }

        public abstract SNMP_TYPE TypeCode { get; }

        public uint ToUInt32() { return value; }

        public byte[] GetBytes() { return DataFactory.Content(w => w.WriteInteger((long)value)); }

        public override string ToString() { return value.ToString(); }
    }

    public sealed class Counter32 : Unsigned32Data
    {
        public Counter32(uint value) : base(value) { }

        public Counter32(int length, Stream stream) : base(length, stream) { }

        public override SNMP_TYPE TypeCode { get { return SNMP_TYPE.Counter32; } }
    }

    public sealed class Gauge32 : Unsigned32Data
    {
        public Gauge32(uint value) : base(value) { }

        public Gauge32(int length, Stream stream) : base(length, stream) { }

        public override SNMP_TYPE TypeCode { get { return SNMP_TYPE.Gauge32; } }
    }

    /// <summary>Hundredths of a second.</summary>
    public sealed class TimeTicks : Unsigned32Data
    {
        public TimeTicks(uint value) : base(value) { }

        public TimeTicks(TimeSpan span) : base((uint)(span.Ticks / 100000)) { }

        public TimeTicks(int length, Stream stream) : base(length, stream) { }

        public override SNMP_TYPE TypeCode { get { return SNMP_TYPE.TimeTicks; } }

        public TimeSpan ToTimeSpan() { return new TimeSpan(value * 100000L); }

        public override string ToString() { return ToTimeSpan().ToString(); }
    }

    public sealed class Counter64 : ISnmpData
    {
        private readonly ulong value;

        public Counter64(ulong value) { this.value = value; }

        public Counter64(int length, Stream stream) { value = DataFactory.Unsigned(DataFactory.ReadContent(length, stream)); }

        public SNMP_TYPE TypeCode { get { return SNMP_TYPE.Counter64; } }

        public ulong ToUInt64() { return value; }

        public byte[] GetBytes() { return DataFactory.Content(w => w.WriteInteger(value)); }

        public override string ToString() { return value.ToString(); }
    }

    public sealed class OctetString : ISnmpData
    {
        private readonly byte[] raw;
        private readonly Encoding encoding;

        public OctetString(string content) : this(content, null) { }

        /// <summary>The text in the given encoding; with none, the system's default, as the callers use.</summary>
        public OctetString(string content, Encoding encoding)
        {
            this.encoding = encoding ?? Encoding.Default;
            raw = this.encoding.GetBytes(content ?? string.Empty);
        }

        public OctetString(byte[] raw)
        {
            this.raw = raw ?? new byte[0];
            encoding = Encoding.Default;
        }

        public SNMP_TYPE TypeCode { get { return SNMP_TYPE.OctetString; } }

        public byte[] GetBytes() { return raw; }

        public override string ToString() { return encoding.GetString(raw); }
    }

    public sealed class Opaque : ISnmpData
    {
        private readonly byte[] raw;

        public Opaque(byte[] raw) { this.raw = raw ?? new byte[0]; }

        public SNMP_TYPE TypeCode { get { return SNMP_TYPE.Opaque; } }

        public byte[] GetBytes() { return raw; }

        public override string ToString() { return BitConverter.ToString(raw).Replace('-', ' '); }
    }

    public sealed class IP : ISnmpData
    {
        private readonly byte[] raw;

        public IP(IPAddress address) { raw = address.GetAddressBytes(); }

        public IP(int length, Stream stream) { raw = DataFactory.ReadContent(length, stream); }

        public SNMP_TYPE TypeCode { get { return SNMP_TYPE.IPAddress; } }

        public IPAddress ToIPAddress() { return new IPAddress(raw); }

        public byte[] GetBytes() { return raw; }

        public override string ToString() { return ToIPAddress().ToString(); }
    }

    public sealed class Null : ISnmpData
    {
        public SNMP_TYPE TypeCode { get { return SNMP_TYPE.Null; } }

        public byte[] GetBytes() { return new byte[0]; }

        public override string ToString() { return "Null"; }
    }

    public sealed class ObjectIdentifier : ISnmpData
    {
        private readonly uint[] numbers;

        public ObjectIdentifier(string dotted) : this(Convert(dotted)) { }

        public ObjectIdentifier(uint[] numbers) { this.numbers = numbers; }

        /// <summary>The numbers of a dotted identifier such as "1.3.6.1.2.1.1.3.0"; a leading dot is allowed.</summary>
        public static uint[] Convert(string dotted)
        {
            return dotted.Trim().TrimStart('.').Split('.').Select(uint.Parse).ToArray();
        }

        public SNMP_TYPE TypeCode { get { return SNMP_TYPE.ObjectIdentifier; } }

        public byte[] GetBytes() { return DataFactory.Content(w => w.WriteObjectIdentifier(ToString())); }

        public override string ToString() { return string.Join(".", numbers); }
    }

    /// <summary>A variable binding: an object identifier and its value (NULL in a request for it).</summary>
    public sealed class Variable
    {
        public Variable(ObjectIdentifier id) : this(id, new Null()) { }

        public Variable(ObjectIdentifier id, ISnmpData data)
        {
            Id = id;
            Data = data;
        }

        public ObjectIdentifier Id { get; private set; }

        public ISnmpData Data { get; private set; }
    }
}
