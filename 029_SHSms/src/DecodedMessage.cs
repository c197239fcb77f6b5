/*
 * Wraps a GsmComm decoded short message and exposes its text, address, timestamp and status. When
 * the message or its PDU is missing it answers with empty text, DateTime.MinValue or
 * PhoneMessageStatus.All. The constructor decodes the text once into CompleteSms, while the
 * address and time getters branch on the PDU type on every read. For a concatenated part, which
 * IsConcatenated detects from the leading user-data bytes, the constructor also records the part's
 * id, total and part number from the user data, and takes the text without the header.
 */
using System;

namespace SHSms
{
    public class DecodedMessage
    {
        /// <summary>
        /// The wrapped message. Every getter checks it and its Data for null before reading.
        /// </summary>
        private GsmComm.GsmCommunication.DecodedShortMessage sms;

        /// <summary>
        /// Holds the text decoded by the constructor. The public setter lets callers replace it,
        /// and nothing here rebuilds it afterwards.
        /// </summary>
        private string _completeSms = string.Empty;

        public string CompleteSms
        {
            get { return _completeSms; }
            set { _completeSms = value; }
        }

        public string Sender
        {
            get { return this.GetSender(); }
        }

        public DateTime Datetime
        {
            get { return this.GetDatetime(); }
        }

        /// <summary>
        /// With no wrapped message this reports All instead of throwing.
        /// </summary>
        public GsmComm.GsmCommunication.PhoneMessageStatus Status
        {
            get
            {
                if (sms == null)
                    return GsmComm.GsmCommunication.PhoneMessageStatus.All;
                else
                    return sms.Status;
            }
        }

        /// <summary>
        /// Stays -1 unless the constructor finds a concatenated part, in which case it holds the
        /// reference byte read from the user data.
        /// </summary>
        private int _smsId = -1;
        public int SmsId
        {
            get { return _smsId; }
            set { _smsId = value; }
        }

        /// <summary>
        /// Both fields stay -1 for a message that is not concatenated. Otherwise they hold the part
        /// count and this part's number as read from the user data.
        /// </summary>
        private int _smsTotal = -1;
        private int _smsPart = -1;
        /// <summary>
        /// True when the part number equals the part count, for example part 3 of 3. Because both
        /// fields start at -1, a message that is not concatenated also reports true.
        /// </summary>
        public bool IsLastPartial
        {
            get
            {
                return this._smsPart == this._smsTotal;
            }
        }

        public DecodedMessage(GsmComm.GsmCommunication.DecodedShortMessage message)
        {
            this.sms = message;
            // This must run after sms is set, because GetMessage reads it. For a concatenated part
            // it also fills _smsId, _smsTotal and _smsPart as a side effect.
            this._completeSms = this.GetMessage();
        }

        ~DecodedMessage()
        {
            if (this.sms != null)
                this.sms = null;
        }

        private string GetMessage()
        {
            string message = string.Empty;
            if (this.sms == null)
                return message;
            if (this.sms.Data == null)
                return message;
            // Plain messages take the library's decoded text. Concatenated parts need their header
            // stripped, so the three bytes after the fixed pattern are read first.
            if (!this.IsConcatenated())
            {
                message = this.GetShortMessage();
            }
            else
            {
                GsmComm.PduConverter.SmsPdu pdu = this.sms.Data;
                // Indexes 3, 4 and 5 are in range because IsConcatenated only returns true when
                // the user data has at least six bytes.
                this._smsId = pdu.UserData[3];
                this._smsTotal = pdu.UserData[4];
                this._smsPart = pdu.UserData[5];
                message = this.GetConcatenatedMessage(pdu);
                pdu = null;
            }
            return message;
        }

        /// <summary>
        /// Chooses the text by PDU type. A status report carries no body, so its message reference
        /// number is returned as text. Any other type gives an empty string.
        /// </summary>
        private string GetShortMessage()
        {
            if (this.sms == null)
                return string.Empty;
            if (this.sms.Data == null)
                return string.Empty;
            GsmComm.PduConverter.SmsPdu pdu = this.sms.Data;
            if (pdu is GsmComm.PduConverter.SmsSubmitPdu)
            {
                GsmComm.PduConverter.SmsSubmitPdu temp = (GsmComm.PduConverter.SmsSubmitPdu)pdu;
                return temp.UserDataText;
            }
            else if (pdu is GsmComm.PduConverter.SmsDeliverPdu)
            {
                GsmComm.PduConverter.SmsDeliverPdu temp = (GsmComm.PduConverter.SmsDeliverPdu)pdu;
                return temp.UserDataText;
            }
            else if (pdu is GsmComm.PduConverter.SmsStatusReportPdu)
            {
                GsmComm.PduConverter.SmsStatusReportPdu temp = (GsmComm.PduConverter.SmsStatusReportPdu)pdu;
                return temp.MessageReference.ToString();
            }
            return string.Empty;
        }

        /// <summary>
        /// For a submit PDU the address returned is the destination, and for a status report it is
        /// the recipient. Sender is the originator only for deliver PDUs.
        /// </summary>
        private string GetSender()
        {
            if (this.sms == null)
                return string.Empty;
            if (this.sms.Data == null)
                return string.Empty;
            GsmComm.PduConverter.SmsPdu pdu = this.sms.Data;
            if (pdu is GsmComm.PduConverter.SmsSubmitPdu)
            {
                GsmComm.PduConverter.SmsSubmitPdu temp = (GsmComm.PduConverter.SmsSubmitPdu)pdu;
                return temp.DestinationAddress;
            }
            else if (pdu is GsmComm.PduConverter.SmsDeliverPdu)
            {
                GsmComm.PduConverter.SmsDeliverPdu temp = (GsmComm.PduConverter.SmsDeliverPdu)pdu;
                return temp.OriginatingAddress;
            }
            else if (pdu is GsmComm.PduConverter.SmsStatusReportPdu)
            {
                GsmComm.PduConverter.SmsStatusReportPdu temp = (GsmComm.PduConverter.SmsStatusReportPdu)pdu;
                return temp.RecipientAddress;
            }
            return string.Empty;
        }

        /// <summary>
        /// Each PDU type has its own timestamp field: GetTimestamp for a submit PDU, the service
        /// centre timestamp for a deliver PDU, and the discharge time for a status report. Unknown
        /// types and missing data give DateTime.MinValue.
        /// </summary>
        private DateTime GetDatetime()
        {
            DateTime dt = DateTime.MinValue;
            if (this.sms == null)
                return dt;
            if (this.sms.Data == null)
                return dt;
            GsmComm.PduConverter.SmsPdu pdu = this.sms.Data;
            if (pdu is GsmComm.PduConverter.SmsSubmitPdu)
            {
                GsmComm.PduConverter.SmsSubmitPdu temp = (GsmComm.PduConverter.SmsSubmitPdu)pdu;
                dt = temp != null ? temp.GetTimestamp().ToDateTime() : DateTime.MinValue;
                temp = null;
                return dt;
            }
            else if (pdu is GsmComm.PduConverter.SmsDeliverPdu)
            {
                GsmComm.PduConverter.SmsDeliverPdu temp = (GsmComm.PduConverter.SmsDeliverPdu)pdu;
                dt = temp != null ? temp.SCTimestamp.ToDateTime() : DateTime.MinValue;
                temp = null;
                return dt;
            }
            else if (pdu is GsmComm.PduConverter.SmsStatusReportPdu)
            {
                GsmComm.PduConverter.SmsStatusReportPdu temp = (GsmComm.PduConverter.SmsStatusReportPdu)pdu;
                dt = temp != null ? temp.DischargeTime.ToDateTime() : DateTime.MinValue;
                temp = null;
                return dt;
            }
            return dt;
        }

        /// <summary>
        /// Uses the same branching as GetShortMessage, but submit and deliver text comes from
        /// GetUserDataTextWithoutHeader, so the leading header bytes do not appear in the returned
        /// text.
        /// </summary>
        private string GetConcatenatedMessage(GsmComm.PduConverter.SmsPdu pdu)
        {
            if (pdu is GsmComm.PduConverter.SmsSubmitPdu)
            {
                GsmComm.PduConverter.SmsSubmitPdu temp = (GsmComm.PduConverter.SmsSubmitPdu)pdu;
                return temp.GetUserDataTextWithoutHeader();
            }
            else if (pdu is GsmComm.PduConverter.SmsDeliverPdu)
            {
                GsmComm.PduConverter.SmsDeliverPdu temp = (GsmComm.PduConverter.SmsDeliverPdu)pdu;
                return temp.GetUserDataTextWithoutHeader();
            }
            else if (pdu is GsmComm.PduConverter.SmsStatusReportPdu)
            {
                GsmComm.PduConverter.SmsStatusReportPdu temp = (GsmComm.PduConverter.SmsStatusReportPdu)pdu;
                return temp.MessageReference.ToString();
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns false on any missing data or when there are fewer than six user-data bytes. That
        /// covers three bytes for the fixed pattern checked here and three more that GetMessage
        /// reads.
        /// </summary>
        public bool IsConcatenated()
        {
            if (this.sms == null)
                return false;
            if (this.sms.Data == null)
                return false;
            if (this.sms.Data.UserData == null || this.sms.Data.UserData.Length < 6)
                return false;
            return this.sms.Data.UserData[0] == 0x05 &&
                    this.sms.Data.UserData[1] == 0x00 &&
                    this.sms.Data.UserData[2] == 0x03;
        }
    }
}
