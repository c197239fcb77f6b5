/*
 * Makes 24-character, time-ordered identifiers from the current UTC time plus a counter within
 * each millisecond, or wraps a given string. Generating and parsing 24-character values both use
 * the static last-time and counter fields under _Sync, so values made after a parsed one continue
 * its sequence. The == operator compares values ignoring case, while Equals and GetHashCode stay
 * reference-based.
 */
using System;

namespace TelneRel
{
    [Serializable]
    public class NWGuid
    {
        // Declared before Empty, whose construction already generates a value under this lock.
        private static readonly object _Sync = new object();
        [NonSerialized]
        public static readonly NWGuid Empty = new NWGuid("00010101-0000000000-0000");
        /// <summary>
        /// Shared by all instances. Generating a value overwrites these fields; parsing a
        /// 24-character value overwrites them only when it is not older than the last one.
        /// </summary>
        private static DateTime _LastDateTime = new DateTime();
        private static Int32 _Counter = new Int32();
        private string _Value;

        public string Value
        {
            get
            {
                return _Value;
            }
        }

        public override string ToString()
        {   
            return _Value;
        }

        #region Metodos Estaticos

        /// <summary>
        /// True for a null reference or an empty Value; the constructors never leave Value empty,
        /// because an empty input generates a new value.
        /// </summary>
        public static bool IsNullOrEmpty(NWGuid guidToCheck)
        {
            try
            {
                if (object.Equals(guidToCheck, null) || string.IsNullOrEmpty(guidToCheck.Value))
                {
                    return true;
                }

                return false;
            }
            catch
            {
                return true;
            }
        }

        #endregion

        public NWGuid(string sValue)
        {
            GenerateGuid(sValue);
        }
        public NWGuid() : this(string.Empty)
        { }

        /// <summary>
        /// Empty input generates a new value. A 24-character input is parsed in the generated
        /// layout and replaced by a new value if parsing fails. Input of any other length is kept
        /// as given without checks.
        /// </summary>
        private void GenerateGuid(string sValue)
        {
            if (string.IsNullOrEmpty(sValue))
            {
                this.GenerateGuid();
                return;
            }

            if (sValue.Length == 24)
            {
                try
                {
                    _Value = sValue;
                    // Offsets follow the layout GenerateGuid writes: year 0–3, month 4–5, day 6–7,
                    // hour 9–10, minute 11–12, second 13–14, millisecond 15–18 and counter 20–23.
                    // An out-of-range field, such as a millisecond above 999, throws and reaches
                    // the catch.
                    DateTime dtmP = new DateTime(Convert.ToInt32(sValue.Substring(0, 4), 16),
                        Convert.ToInt32(sValue.Substring(4, 2), 16),
                        Convert.ToInt32(sValue.Substring(6, 2), 16),
                        Convert.ToInt32(sValue.Substring(9, 2), 16),
                        Convert.ToInt32(sValue.Substring(11, 2), 16),
                        Convert.ToInt32(sValue.Substring(13, 2), 16),
                        Convert.ToInt32(sValue.Substring(15, 4), 16)
                    );
                    lock (_Sync)
                    {
                        // The last time is cut to whole milliseconds because parsed values carry
                        // only millisecond precision. For example, parsing a value for the current
                        // millisecond with counter 0005 makes the next value generated in that
                        // millisecond use counter 0006.
                        DateTime dtmLast = new DateTime(_LastDateTime.Ticks - _LastDateTime.Ticks % TimeSpan.TicksPerMillisecond);
                        Int32 iCounter = Convert.ToInt32(sValue.Substring(20, 4), 16);
                        if (dtmP > dtmLast || (dtmP == dtmLast && iCounter > _Counter))
                        {
                            _Counter = iCounter;
                            _LastDateTime = dtmP;
                        }
                    }
                }
                catch
                {
                    GenerateGuid();
                }
            }
            else
            {
                _Value = sValue;
            }

        }

        /// <summary>
        /// Under the lock the counter goes up by one for each value made in the same millisecond as
        /// the previous one and restarts at 0 otherwise. The string is then built outside the lock
        /// from the captured time and counter.
        /// </summary>
        private void GenerateGuid()
        {
            DateTime dtmP;
            Int32 iCounter;
            lock (_Sync)
            {
                dtmP = DateTime.UtcNow.ToUniversalTime();
                if (_LastDateTime.Year == dtmP.Year & _LastDateTime.Month == dtmP.Month & _LastDateTime.Day == dtmP.Day & _LastDateTime.Hour == dtmP.Hour & _LastDateTime.Minute == dtmP.Minute & _LastDateTime.Second == dtmP.Second & _LastDateTime.Millisecond == dtmP.Millisecond)
                {
                    _Counter += 1;
                }
                else
                {
                    _Counter = 0;
                }
                _LastDateTime = dtmP;
                iCounter = _Counter;
            }
            System.Text.StringBuilder sValue = new System.Text.StringBuilder();
            // Fields are upper-case hexadecimal of fixed width: hour 13 gives 0D and millisecond
            // 250 gives 00FA. A counter above FFFF would print five digits and make the value 25
            // characters long.
            sValue.Append(string.Format("{0:X4}", dtmP.Year));
            sValue.Append(string.Format("{0:X2}", dtmP.Month));
            sValue.Append(string.Format("{0:X2}", dtmP.Day));
            sValue.Append("-");
            sValue.Append(string.Format("{0:X2}", dtmP.Hour));
            sValue.Append(string.Format("{0:X2}", dtmP.Minute));
            sValue.Append(string.Format("{0:X2}", dtmP.Second));
            sValue.Append(string.Format("{0:X4}", dtmP.Millisecond));
            sValue.Append("-");
            sValue.Append(string.Format("{0:X4}", iCounter));
            _Value = sValue.ToString();
            sValue = null;
        }

        #region Sobre-Escribir Métodos

        /// <summary>
        /// Reference-based, so two instances with the same Value are == but not Equals, and they
        /// can hash differently, for example as dictionary keys.
        /// </summary>
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            return base.Equals(obj);
        }

        /// <summary>
        /// Two null references are equal; otherwise a null or empty side gives false, and non-empty
        /// values are compared ignoring case.
        /// </summary>
        public static bool operator ==(NWGuid guid1, NWGuid guid2)
        {
            try
            {
                if (object.Equals(guid1, null) & object.Equals(guid2, null))
                {
                    return true;
                }
                else if (object.Equals(guid1, null))
                {
                    return false;
                }
                else if (object.Equals(guid2, null))
                {
                    return false;
                }
                else if (NWGuid.IsNullOrEmpty(guid1))
                {
                    return false;
                }
                else if (NWGuid.IsNullOrEmpty(guid2))
                {
                    return false;
                }
                else if (string.IsNullOrEmpty(guid1.Value))
                {
                    return false;
                }
                else if (string.IsNullOrEmpty(guid2.Value))
                {
                    return false;
                }
                else
                {
                    return (string.Compare(guid1.Value, guid2.Value, true) == 0);
                }
            }
            catch
            {
                return false;
            }
        }

        public static bool operator !=(NWGuid guid1, NWGuid guid2)
        {
            return !(guid1 == guid2);
        }

        #endregion

    }
}
