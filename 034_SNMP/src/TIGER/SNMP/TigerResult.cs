using System;
using System.Runtime.InteropServices;


namespace TIGER.SNMP
{

    /// <summary>
    /// Stores the result of a SNMP variant.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class TigerResult : ITigerResult
    {

        #region Constants: Guids

        /// <summary>
        /// The TigerResult class id (<see cref="TigerResult"/>).
        /// </summary>
        public const string ClassId = "e20bcea9-930e-4abc-b17c-ea18ece5ef7b";

        /// <summary>
        /// The TigerResult interface id (<see cref="ITigerResult"/>).
        /// </summary>
        public const string InterfaceId = "eee9146f-c7bb-4507-a7b6-ac16246198b2";

        /// <summary>
        /// The TigerResult event id.
        /// </summary>
        public const string EventsId = "11e1c9e0-8261-4801-8795-20a29f3b4e69";

        #endregion

        #region Properties

        /// <summary>
        /// Provides a return status information
        /// </summary>
        private Int32 _errorStatus = 0;
        /// <summary>
        /// Starts at zero. The setter stores any status unchanged.
        /// </summary>
        public Int32 ErrorStatus
        {
            get { return _errorStatus; }
            set { _errorStatus = value; }
        }

        /// <summary>
        /// Provides error-value pair index that caused the failure. A value of zero means that you not get an index.
        /// </summary>
        private Int32 _errorIndex = 0;
        /// <summary>
        /// Starts at zero, meaning no index was reported. The setter stores any value unchecked,
        /// negatives included.
        /// </summary>
        public Int32 ErrorIndex
        {
            get { return _errorIndex; }
            set { _errorIndex = value; }
        }

        /// <summary>
        /// Returns a value of a variant encoded as a byte array.
        /// </summary>
        private byte[] _value;
        /// <summary>
        /// Null until a caller assigns it. The getter and setter pass the same array reference
        /// without copying, so editing the bytes on either side changes what every holder of this
        /// result sees.
        /// </summary>
        public byte[] Value
        {
            get { return _value; }
            set { _value = value; }
        }

        #endregion

    }
}
