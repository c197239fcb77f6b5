// Stand-in for the GsmComm library's PDU converter, which no registry serves: written from the SMS
// source's calls and the GSM 03.40/03.38 formats. It decodes the SMS-DELIVER, SMS-SUBMIT and
// SMS-STATUS-REPORT PDUs a modem lists in PDU mode.
using System;
using System.Globalization;
using System.Text;

namespace GsmComm.PduConverter
{
    /// <summary>A short message PDU: its raw user data, and the decoded fields of its kind.</summary>
    public abstract class SmsPdu
    {
        /// <summary>The user data as sent, a user data header included (packed septets in the 7-bit alphabet).</summary>
        public byte[] UserData { get; protected set; }

        /// <summary>The user data decoded in the alphabet the coding scheme names, a user data header included.</summary>
        public string UserDataText { get; protected set; }

        /// <summary>Set where the first octet's user data header indicator is.</summary>
        protected bool HasHeader;
        private int alphabet;

        /// <summary>
        /// Decodes a PDU written in hexadecimal as a modem lists it, the service centre's address
        /// first; the kind is the message type indicator of its first octet.
        /// </summary>
        public static SmsPdu Decode(string hex)
        {
            byte[] data = new byte[hex.Length / 2];
            for (int i = 0; i < data.Length; i++)
                data[i] = byte.Parse(hex.Substring(2 * i, 2), NumberStyles.HexNumber);
            int pos = 1 + data[0];
            switch (data[pos] & 0x03)
            {
                case 0: return new SmsDeliverPdu(data, pos);
                case 1: return new SmsSubmitPdu(data, pos);
                case 2: return new SmsStatusReportPdu(data, pos);
                default: throw new FormatException("Unknown message type " + (data[pos] & 0x03) + ".");
            }
        }

        /// <summary>Reads the protocol identifier, coding scheme and user data at pos, and decodes the text.</summary>
        protected void ReadUserData(byte[] data, ref int pos, bool withValidity, int validityFormat)
        {
            pos++; // protocol identifier
            byte dcs = data[pos++];
            if (withValidity) pos += validityFormat == 2 ? 1 : validityFormat == 0 ? 0 : 7;
            else pos += 7; // the service centre's time stamp, read by the caller
            int length = data[pos++];
            alphabet = Alphabet(dcs);
            int octets = alphabet == 0 ? (length * 7 + 7) / 8 : length;
            octets = Math.Min(octets, data.Length - pos);
            UserData = new byte[octets];
            Array.Copy(data, pos, UserData, 0, octets);
            pos += octets;
            if (alphabet == 0) UserDataText = Gsm7.Decode(Gsm7.Unpack(UserData, length));
            else if (alphabet == 2) UserDataText = Encoding.BigEndianUnicode.GetString(UserData);
            else UserDataText = Encoding.GetEncoding(28591).GetString(UserData);
        }

        /// <summary>
        /// The user data text after its header: the header's octets, its length octet first, are
        /// septets rounded up in the 7-bit alphabet and two octets a character in UCS-2.
        /// </summary>
        public string GetUserDataTextWithoutHeader()
        {
            if (!HasHeader || UserData.Length == 0) return UserDataText;
            int octets = UserData[0] + 1;
            int skip = alphabet == 0 ? (octets * 8 + 6) / 7 : alphabet == 2 ? octets / 2 : octets;
            return UserDataText.Substring(Math.Min(skip, UserDataText.Length));
        }

        /// <summary>0 for the GSM 7-bit alphabet, 1 for 8-bit data, 2 for UCS-2.</summary>
        private static int Alphabet(byte dcs)
        {
            if ((dcs & 0xC0) == 0) return (dcs >> 2) & 0x03;
            if ((dcs & 0xF0) == 0xF0) return (dcs & 0x04) != 0 ? 1 : 0;
            if ((dcs & 0xF0) == 0xE0) return 2;
            return 0;
        }

        /// <summary>Reads an address (length in digits, type, semi-octets) at pos.</summary>
        protected static string ReadAddress(byte[] data, ref int pos)
        {
            int digits = data[pos++];
            byte type = data[pos++];
            int octets = (digits + 1) / 2;
            string address;
            if ((type & 0x70) == 0x50)
            {
                byte[] packed = new byte[octets];
                Array.Copy(data, pos, packed, 0, octets);
                address = Gsm7.Decode(Gsm7.Unpack(packed, digits * 4 / 7));
            }
            else
            {
                StringBuilder sb = new StringBuilder();
                for (int i = 0; i < digits; i++)
                {
                    int digit = i % 2 == 0 ? data[pos + i / 2] & 0x0F : data[pos + i / 2] >> 4;
                    sb.Append("0123456789*#abc"[digit]);
                }
                address = ((type & 0x70) == 0x10 ? "+" : string.Empty) + sb;
            }
            pos += octets;
            return address;
        }
    }

    /// <summary>A message received from the service centre.</summary>
    public class SmsDeliverPdu : SmsPdu
    {
        public string OriginatingAddress { get; private set; }
        public SmsTimestamp SCTimestamp { get; private set; }

        internal SmsDeliverPdu(byte[] data, int pos)
        {
            HasHeader = (data[pos] & 0x40) != 0;
            pos++;
            OriginatingAddress = ReadAddress(data, ref pos);
            SCTimestamp = new SmsTimestamp(data, pos + 2);
            ReadUserData(data, ref pos, false, 0);
        }
    }

    /// <summary>A message written to be sent. It carries no time stamp of its own.</summary>
    public class SmsSubmitPdu : SmsPdu
    {
        public string DestinationAddress { get; private set; }

        internal SmsSubmitPdu(byte[] data, int pos)
        {
            int validityFormat = (data[pos] >> 3) & 0x03;
            HasHeader = (data[pos] & 0x40) != 0;
            pos += 2; // first octet, message reference
            DestinationAddress = ReadAddress(data, ref pos);
            ReadUserData(data, ref pos, true, validityFormat);
        }

        public SmsTimestamp GetTimestamp()
        {
            return SmsTimestamp.None;
        }
    }

    /// <summary>The service centre's report on a message sent.</summary>
    public class SmsStatusReportPdu : SmsPdu
    {
        public byte MessageReference { get; private set; }
        public string RecipientAddress { get; private set; }
        public SmsTimestamp DischargeTime { get; private set; }

        internal SmsStatusReportPdu(byte[] data, int pos)
        {
            MessageReference = data[pos + 1];
            pos += 2;
            RecipientAddress = ReadAddress(data, ref pos);
            DischargeTime = new SmsTimestamp(data, pos + 7);
            UserData = new byte[0];
            UserDataText = string.Empty;
        }
    }

    /// <summary>A service centre time stamp: seven swapped semi-octets, the last the zone in quarters of an hour.</summary>
    public class SmsTimestamp
    {
        internal static readonly SmsTimestamp None = new SmsTimestamp();
        private readonly DateTime time = DateTime.MinValue;

        private SmsTimestamp() { }

        internal SmsTimestamp(byte[] data, int pos)
        {
            int[] v = new int[6];
            for (int i = 0; i < 6; i++) v[i] = (data[pos + i] & 0x0F) * 10 + (data[pos + i] >> 4);
            time = new DateTime(2000 + v[0], v[1], v[2], v[3], v[4], v[5]);
        }

        /// <summary>The time as the service centre wrote it, in its own zone.</summary>
        public DateTime ToDateTime()
        {
            return time;
        }
    }

    /// <summary>The GSM 03.38 default alphabet and its extension table.</summary>
    internal static class Gsm7
    {
        private const string Basic = "@£$¥èéùìòÇ\nØø\rÅåΔ_ΦΓΛΩΠΨΣΘΞ\u001bÆæßÉ !\"#¤%&'()*+,-./0123456789:;<=>?"
            + "¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà";
        private const string ExtensionCodes = "\n\u0014()/<=>@e";
        private const string Extension = "\f^{}\\[~]|€";

        /// <summary>The first count septets packed in the octets, least significant bits first.</summary>
        internal static byte[] Unpack(byte[] octets, int count)
        {
            count = Math.Min(count, octets.Length * 8 / 7);
            byte[] septets = new byte[count];
            for (int i = 0; i < count; i++)
            {
                int bit = i * 7, value = octets[bit / 8] >> (bit % 8);
                if (bit % 8 > 1 && bit / 8 + 1 < octets.Length) value |= octets[bit / 8 + 1] << (8 - bit % 8);
                septets[i] = (byte)(value & 0x7F);
            }
            return septets;
        }

        internal static string Decode(byte[] septets)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < septets.Length; i++)
            {
                if (septets[i] == 0x1B && i + 1 < septets.Length)
                {
                    int at = ExtensionCodes.IndexOf((char)septets[++i]);
                    sb.Append(at < 0 ? ' ' : Extension[at]);
                }
                else sb.Append(Basic[septets[i]]);
            }
            return sb.ToString();
        }
    }
}
