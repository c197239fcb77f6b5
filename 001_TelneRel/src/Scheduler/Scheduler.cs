/*
 * Holds one one-time or repeating schedule as a value: a start and an optional end, a kind with an
 * interval for each kind, a weekday bit mask, and the next start and end it has worked out.
 * GetRealStartTime sets the next start and end from a given moment, and it runs after XML loading
 * and after cloning. A caller then polls MustDoIt with the current UTC time. MustDoIt first runs
 * IsToStop's end check, then the start check for the kind, and returns START, ALT or NOP. It
 * stores that result in LastAction, which later end checks read so they move the next end only
 * once. GetScheduleXmlElement and SetScheduleXmlElement use the same child element names.
 */
using System;
using System.Xml;

using TelneRel.VBLikeFunction;
using TelneRel.Functions.XML;
using TelneRel.Functions.Date;
using TelneRel.Functions;

namespace TelneRel.Scheduler
{
	[Serializable()]
	public struct Scheduler : IComparable 
	{
		/// <summary>
		/// Written to XML as "ScreenName". An empty value makes IsNull true and makes
		/// GetScheduleXmlElement return null.
		/// </summary>
		private System.String _ElementName;
		private System.DateTime _StartTime;
		/// <summary>
		/// Next due start in UTC. MinValue means there is none: CheckStartTime then never gives
		/// START, and the CalcNextStart methods reload it from _StartTime.
		/// </summary>
		private System.DateTime _NextStart;
		private System.DateTime _EndTime;
		/// <summary>
		/// Next end in UTC. MinValue makes the next end check reload it from _EndTime.
		/// </summary>
		private System.DateTime _NextEnd;
		private System.Boolean _HasEndTime;
		private ENUM_SCHEDULE _Schedule;
		/// <summary>
		/// Only the interval that matches _Schedule is read (see GetMultipleValue). A value of zero
		/// or less turns off the matching MustDoIt step.
		/// </summary>
		private Int32 _MultipleDay;
		private Int32 _MultipleMinute;
		private Int32 _MultipleWeek;
		private Int32 _MultipleHours;
		/// <summary>
		/// Weekday mask with bit n for DayOfWeek n: Sunday is 1, Monday 2, up to Saturday 64. Only
		/// these seven bits are tested.
		/// </summary>
		private Int32 _WeeklyDays;
		private Int32 _MultipleMonth;
		private NWGuid _guid;
		private Int32 _Tag;
		private bool _Active;
		/// <summary>
		/// Result of the last MustDoIt. ALT here stops the end checks from moving _NextEnd again.
		/// START here makes an inactive schedule report ALT once.
		/// </summary>
		private ENUM_SCHEDULER_ACTION _lastAction;
		private string _lastMessage;

		public NWGuid Guid
		{
			get { return _guid;}
		}
		public Int32 Tag
		{
			get {return _Tag;}
			set {_Tag = value;}
		}
		public Int32 MultipleHours
		{
			get {return _MultipleHours;}
			set {_MultipleHours = value;}
		}
		public Int32 MultipleMinute
		{
			get {return _MultipleMinute;}
			set {_MultipleMinute = value;}
		}
		public Int32 MultipleDay
		{
			get {return _MultipleDay;}
			set {_MultipleDay = value;}
		}
		public Int32 MultipleWeek
		{
			get {return _MultipleWeek;}
			set {_MultipleWeek = value;}
		}
		public Int32 WeekDays
		{
			get {return _WeeklyDays;}
			set {_WeeklyDays = value;}
		}
		public Int32 MultipleMonth
		{
			get {return _MultipleMonth;}
			set {_MultipleMonth = value;}
		}
		public DateTime NextStart
		{
			get { return _NextStart; }
		}

		public Boolean Active
		{
			get { return _Active; }
			set { _Active = value; }
		}
		public DateTime EndTime
		{
			get { return _EndTime; }
			// Also resets the pending end, so the next end check starts from the new value.
			set { _EndTime = value; _NextEnd = _EndTime; }
		}
		public Boolean HasEndTime{
			get { return _HasEndTime; }
			set { _HasEndTime = value; }
		}
		public ENUM_SCHEDULE Schedule
		{
			get { return _Schedule; }
			set { _Schedule = value; }
		}
		public string ElementName
		{
			get { return _ElementName; }
			set { _ElementName = value; }
		}
		public DateTime StartTime
		{
			get { return _StartTime; }
			set
			{
				_StartTime = value;
				// Also resets the pending start, so the start checks restart from the new value.
				_NextStart = _StartTime;
			}
		}
		public ENUM_SCHEDULER_ACTION LastAction
		{
			get { return _lastAction; }
			set { _lastAction = value; }
		}
		public String LastMessage
		{
			get { return _lastMessage; }
			set { _lastMessage = value; }
		}

		/// <summary>
		/// Shared default with a fresh NWGuid, an empty name and the ONE_TIME kind, so IsNull is
		/// true for it.
		/// </summary>
		public static Scheduler Empty = new Scheduler(new NWGuid());

		/// <summary>
		/// Sets every field to a neutral value: MinValue times, zero intervals, NOP, and Active
		/// true.
		/// </summary>
		public Scheduler(NWGuid lGuid)
		{
			_guid = lGuid;
			_ElementName = string.Empty;;
			_StartTime = DateTime.MinValue;
			_EndTime = DateTime.MinValue;
			_NextStart = DateTime.MinValue;
			_NextEnd = DateTime.MinValue;
			_Schedule = ENUM_SCHEDULE.ONE_TIME;
			_HasEndTime = false;
			_MultipleDay = 0;
			_MultipleMinute = 0;
			_MultipleHours = 0;
			_MultipleWeek = 0;
			_WeeklyDays = 0;
			_MultipleMonth = 0;
			_Tag = 0;
			_lastMessage = string.Empty;
			_lastAction = ENUM_SCHEDULER_ACTION.NOP;
			_Active = true;
		}

		/// <summary>
		/// Returns null when there is no name, so callers must handle null. Booleans and the kind
		/// are written as integers (1 or 0 for flags). Dates use the same DateToString flag that
		/// SetScheduleXmlElement passes back to StringToDate.
		/// </summary>
		public XmlElement GetScheduleXmlElement(XmlDocument xmlDoc, string sName)
		{
			if (string.IsNullOrEmpty(_ElementName))
				return null;

			XmlElement xmlRt = null;

			xmlRt = xmlDoc.CreateElement(sName);

			if(_guid != null)
				xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Guid", _guid.Value));

			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "ScreenName", _ElementName));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "StartTime", LibDate.DateToString(_StartTime, true)));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "EndTime", LibDate.DateToString(_EndTime, true)));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HasEndTime", Convert.ToInt16(_HasEndTime).ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MultipleMinute", _MultipleMinute.ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MultipleHours", _MultipleHours.ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MultipleDay", _MultipleDay.ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MultipleWeek", _MultipleWeek.ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "WeeklyDays", _WeeklyDays.ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MultipleMonth", _MultipleMonth.ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "EnumSchedule", Convert.ToInt16(_Schedule).ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Tag", _Tag.ToString()));
			xmlRt.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Active", Convert.ToInt16(_Active).ToString()));

			return xmlRt;
		}
		/// <summary>
		/// A missing or empty child keeps the current field value, except ScreenName, which is
		/// always assigned. Interval and kind values must pass IsNumeric. HasEndTime, Tag and
		/// Active go straight to Convert, so a non-numeric text there throws.
		/// </summary>
		public void SetScheduleXmlElement(XmlElement bufElement)
		{
			string s = string.Empty;

			s = LibXML.ReadValue(bufElement, "Guid");

			if (!String.IsNullOrEmpty(s))
				_guid = new NWGuid(s);
			
			_ElementName = LibXML.ReadValue(bufElement, "ScreenName");

			s = LibXML.ReadValue(bufElement, "StartTime");
			if (!String.IsNullOrEmpty(s))
				_StartTime = LibDate.StringToDate(s, true);

			s = LibXML.ReadValue(bufElement, "EndTime");
			if (!String.IsNullOrEmpty(s))
				_EndTime = LibDate.StringToDate(s, true);

			s = LibXML.ReadValue(bufElement, "HasEndTime");
			if (!String.IsNullOrEmpty(s))
				_HasEndTime = Convert.ToBoolean(Convert.ToInt32(s));

			s = LibXML.ReadValue(bufElement, "MultipleMinute");
			if (!String.IsNullOrEmpty(s))
				if (VBLikeFunction.VBLikeFunction.IsNumeric(s))
					_MultipleMinute = Convert.ToInt32(s);

			s = LibXML.ReadValue(bufElement, "MultipleHours");
			if (!String.IsNullOrEmpty(s))
				if (VBLikeFunction.VBLikeFunction.IsNumeric(s))
			 		_MultipleHours = Convert.ToInt32(s);

			s = LibXML.ReadValue(bufElement, "MultipleDay");
			if (!String.IsNullOrEmpty(s))
				if (VBLikeFunction.VBLikeFunction.IsNumeric(s))
					_MultipleDay = Convert.ToInt32(s);

			s = LibXML.ReadValue(bufElement, "MultipleWeek");
			if (!String.IsNullOrEmpty(s))
				if (VBLikeFunction.VBLikeFunction.IsNumeric(s))
					_MultipleWeek = Convert.ToInt32(s);

			s = LibXML.ReadValue(bufElement, "WeeklyDays");
			if (!String.IsNullOrEmpty(s))
				if (VBLikeFunction.VBLikeFunction.IsNumeric(s))
 					_WeeklyDays = Convert.ToInt32(s);

			s = LibXML.ReadValue(bufElement, "MultipleMonth");
			if (!String.IsNullOrEmpty(s))
				if (VBLikeFunction.VBLikeFunction.IsNumeric(s))
					_MultipleMonth = Convert.ToInt32(s);

			s = LibXML.ReadValue(bufElement, "EnumSchedule");
			if (!String.IsNullOrEmpty(s))
				if (VBLikeFunction.VBLikeFunction.IsNumeric(s))
					_Schedule = (ENUM_SCHEDULE)Convert.ToInt32(s);

			s = LibXML.ReadValue(bufElement, "Tag");
			if (!String.IsNullOrEmpty(s))
				_Tag = Convert.ToInt32(s);

			s = LibXML.ReadValue(bufElement, "Active");
			if (!String.IsNullOrEmpty(s))
				_Active = Convert.ToBoolean(Convert.ToInt32(s));

			// The XML holds only the base times, so the next start and end are rebuilt from now.
			// This also resets LastAction to NOP.
			GetRealStartTime(DateTime.UtcNow); 
		}	
	
		/// <summary>
		/// For ONE_TIME, a start already in the past clears _NextStart to MinValue so no START
		/// follows, and a future start is kept in UTC. This branch compares with DateTime.UtcNow,
		/// not dt. The repeating kinds pass dt to their GetReal method. Every path ends by
		/// resetting the last action to NOP.
		/// </summary>
		public void GetRealStartTime(DateTime dt)
		{
			if (_Schedule == ENUM_SCHEDULE.ONE_TIME)
			{
				if (_StartTime.ToUniversalTime().ToOADate() < DateTime.UtcNow.ToOADate())
					_NextStart = DateTime.MinValue;
				else
					_NextStart = _StartTime.ToUniversalTime();
			}
			// This chain starts a new if, but ONE_TIME matches none of its branches, so only the
			// block above runs for it.
			if (_Schedule == ENUM_SCHEDULE.EVERY_MINUTE)
			{
				GetRealMinutes(dt);
			}
			else if (_Schedule == ENUM_SCHEDULE.EVERY_HOUR)
			{
				GetRealHours(dt);
			}
			else if (_Schedule == ENUM_SCHEDULE.EVERY_DAY)
			{
				GetRealDays(dt);
			}
			else if (_Schedule == ENUM_SCHEDULE.EVERY_WEEK)
			{
				GetRealWeeks(dt);
			}
			else if (_Schedule == ENUM_SCHEDULE.EVERY_MONTH)
			{
				GetRealMonths(dt);
			}
			_lastAction = ENUM_SCHEDULER_ACTION.NOP;
		}
		/// <summary>
		/// Returns the interval that belongs to the current kind, and 0 for ONE_TIME or any other
		/// kind.
		/// </summary>
		public Int32 GetMultipleValue()
		{
			if (_Schedule == ENUM_SCHEDULE.EVERY_MINUTE)
				return _MultipleMinute;
			else if (_Schedule == ENUM_SCHEDULE.EVERY_DAY)
				return _MultipleDay;
			else if (_Schedule == ENUM_SCHEDULE.EVERY_HOUR)
				return _MultipleHours;
			else if (_Schedule == ENUM_SCHEDULE.EVERY_WEEK)
				return _MultipleWeek;
			else if (_Schedule == ENUM_SCHEDULE.EVERY_MONTH)
				return _MultipleMonth;
			else if (_Schedule == ENUM_SCHEDULE.ONE_TIME)
				return  0;
			return 0;
		}
		/// <summary>
		/// When inactive, it returns ALT once if the last action was START, then NOP, because it
		/// stores ALT. When active, it returns NOP unless an end time is set. The weekly kind
		/// checks only the time of day, through CheckWeeksEndTime. Any exception becomes NOP with
		/// the text in LastMessage.
		/// </summary>
		public ENUM_SCHEDULER_ACTION IsToStop(DateTime dNow)
		{
			ENUM_SCHEDULER_ACTION iRet = ENUM_SCHEDULER_ACTION.NOP;

			if (!_Active)
			{
				if (_lastAction == ENUM_SCHEDULER_ACTION.START)
				{
					iRet = ENUM_SCHEDULER_ACTION.ALT;
					_lastAction = iRet;
				}
				return iRet;
			}

            try
            {
                _lastMessage = string.Empty;
                if (!_HasEndTime)
                    return iRet;

                if (_Schedule != ENUM_SCHEDULE.EVERY_WEEK)
                    iRet = CheckEndTime(iRet, dNow);
                else
                    iRet = CheckWeeksEndTime(iRet, dNow);
            }
            catch (Exception ex)
            {
                _lastMessage = "Scheduler action error: " + ex.Message;
                iRet = ENUM_SCHEDULER_ACTION.NOP;
            }

			return iRet;
		}

		/// <summary>
		/// An inactive schedule gives NOP here and leaves LastAction as it is. Only IsToStop gives
		/// the one ALT that follows a START.
		/// </summary>
		public ENUM_SCHEDULER_ACTION MustDoIt(DateTime dNow)
		{
			ENUM_SCHEDULER_ACTION iRet = ENUM_SCHEDULER_ACTION.NOP;

			if (!_Active)
				return iRet;

            try
            {
                _lastMessage = string.Empty;
                // The end check runs first, so the result may already be ALT. The steps after it
                // only raise NOP to START, and they do not move _NextStart while the result is
                // ALT.
                iRet = IsToStop(dNow);
                // ONE_TIME has no step of its own; its START comes only from CheckStartTime below.
                if (_Schedule == ENUM_SCHEDULE.ONE_TIME)
                {
                }
                else if (_Schedule == ENUM_SCHEDULE.EVERY_MINUTE)
                {
                    iRet = MustDoItMinutes(iRet, dNow);
                }
                else if (_Schedule == ENUM_SCHEDULE.EVERY_HOUR)
                {
                    iRet = MustDoItHours(iRet, dNow);
                }
                else if (_Schedule == ENUM_SCHEDULE.EVERY_DAY)
                {
                    iRet = MustDoItDays(iRet, dNow);
                }
                else if (_Schedule == ENUM_SCHEDULE.EVERY_WEEK)
                {
                    iRet = MustDoItWeeks(iRet, dNow);
                }
                else if (_Schedule == ENUM_SCHEDULE.EVERY_MONTH)
                {
                    iRet = MustDoItMonths(iRet, dNow);
                }

                // The weekly kind skips these, because CalcNextStartWeeks already checks the time
                // of day and IsToStop used CheckWeeksEndTime. Neither check lowers an ALT that is
                // already set.
                if (_Schedule != ENUM_SCHEDULE.EVERY_WEEK)
                {
                    iRet = CheckStartTime(iRet, dNow);
                    iRet = CheckEndTime(iRet, dNow);
                }
            }
            catch (Exception ex)
            {
                _lastMessage = "Scheduler action error: " + ex.Message;
                iRet = ENUM_SCHEDULER_ACTION.NOP;
            }

			// Stored so that the next poll's end checks and IsToStop can see it.
			_lastAction = iRet;
			return iRet;
		}

		public bool IsNull()
		{
			return string.IsNullOrEmpty(_ElementName);
		}

		public bool IsNullOrEmpty()
		{
			// Unlike IsNull, this also counts a null guid as empty.
			return (string.IsNullOrEmpty(_ElementName) || _guid == null);
		}

		/// <summary>
		/// Compares only name, start, end, HasEndTime and the weekday mask; the kind, the intervals
		/// and the guid are ignored. The single &amp; evaluates every comparison. Equals and
		/// GetHashCode keep the ValueType defaults, which cover all fields.
		/// </summary>
		public static bool operator ==(Scheduler a1, Scheduler a2)
		{
			return  (
					String.Compare(a1.ElementName, a2.ElementName) == 0 &
					a1.EndTime == a2.EndTime &
					a1.StartTime == a2.StartTime &
					a1.HasEndTime == a2.HasEndTime &
					a1.WeekDays == a2.WeekDays);
		}
		public static bool operator !=(Scheduler a1, Scheduler a2)
		{
			return !(a1 == a2);
		}
		/// <summary>
		/// Orders by StartTime. obj must be a boxed Scheduler, or the cast throws.
		/// </summary>
		public int CompareTo(object obj)
		{
			return _StartTime.CompareTo(((Scheduler)obj).StartTime);
		}
		public override bool Equals(object obj)
		{
			return base.Equals(obj);
		}
		public override int GetHashCode()
		{
			return base.GetHashCode();
		}
		public Scheduler Clone()
		{
			return Clone(_guid);
		}
		/// <summary>
		/// Copies the settings through the setters, which also reset the pending start and end. It
		/// then rebuilds them from now. LastMessage is not copied.
		/// </summary>
		public Scheduler Clone(NWGuid g)
		{
			Scheduler lRet = new Scheduler(g);
			lRet.Active = _Active;
			lRet.ElementName = _ElementName;
			lRet.StartTime = _StartTime;
			lRet.EndTime = _EndTime;
			lRet.HasEndTime = _HasEndTime;
			lRet.MultipleDay = _MultipleDay;
			lRet.MultipleMinute = _MultipleMinute;
			lRet.MultipleHours = _MultipleHours;
			lRet.MultipleMonth = _MultipleMonth;
			lRet.MultipleWeek = _MultipleWeek;
			lRet.WeekDays = _WeeklyDays;
			lRet.Schedule = _Schedule;
			lRet.Tag = _Tag;

			lRet.GetRealStartTime(DateTime.UtcNow);
			lRet.LastAction = ENUM_SCHEDULER_ACTION.NOP;

			return lRet;
		}

		#region private

		/// <summary>
		/// For repeating kinds the end is rebuilt in the current year, so only its month, day and
		/// time count: an end of 10 March 18:00 checked at 10 March 18:05 gives ALT. The next end
		/// moves only on the first ALT, because a stored ALT blocks it. A stored 29 February makes
		/// the DateTime constructor throw in other years, and the callers turn that into NOP.
		/// </summary>
		private ENUM_SCHEDULER_ACTION CheckEndTime(ENUM_SCHEDULER_ACTION iRet, DateTime dNow)
		{
			if (!_HasEndTime)
				return iRet;

			if (_NextEnd == System.DateTime.MinValue)
				_NextEnd = _EndTime.ToUniversalTime();

			int iYear = dNow.Year;
			if (_Schedule ==  ENUM_SCHEDULE.ONE_TIME)
				iYear = _NextEnd.ToUniversalTime().Year;

			System.DateTime NextEnd = new DateTime(
				iYear,
				_NextEnd.ToUniversalTime().Month,
				_NextEnd.ToUniversalTime().Day,
                _NextEnd.ToUniversalTime().Hour,
				_NextEnd.ToUniversalTime().Minute,
				_NextEnd.ToUniversalTime().Second);

			if (dNow.ToOADate() > NextEnd.ToOADate())
			{
				iRet = ENUM_SCHEDULER_ACTION.ALT;
				if (_lastAction != ENUM_SCHEDULER_ACTION.ALT)
					_NextEnd = CalcNextEndTime(dNow);
			}
			return iRet;
		}

		/// <summary>
		/// Puts the end's time of day on today's date and gives NOP before that time. The
		/// difference is less than one day, so the week count rounds to 0 and passes the interval
		/// test. In practice, once the time is reached, ALT depends only on today's weekday bit.
		/// </summary>
		private ENUM_SCHEDULER_ACTION CheckWeeksEndTime(ENUM_SCHEDULER_ACTION iRet, DateTime dNow)
		{
			if (!_HasEndTime)
				return iRet;

			if (_NextEnd == System.DateTime.MinValue)
				_NextEnd = _EndTime.ToUniversalTime();

			System.DateTime NextEnd = new DateTime(
				dNow.Year,
				dNow.Month,
				dNow.Day,
				_NextEnd.ToUniversalTime().Hour,
				_NextEnd.ToUniversalTime().Minute,
				_NextEnd.ToUniversalTime().Second);
			
			if (dNow.ToOADate() < NextEnd.ToOADate())
				return iRet;

			if (_MultipleWeek > 0)
			{
				if (Convert.ToInt32((dNow.Subtract(NextEnd)).TotalDays / 7) % _MultipleWeek == 0)
				{
					if ((_WeeklyDays & (Int32)(Math.Pow(2, (Int32)dNow.DayOfWeek))) > 0)
					{
						iRet = ENUM_SCHEDULER_ACTION.ALT;
						if (_lastAction != ENUM_SCHEDULER_ACTION.ALT)
							_NextEnd = CalcNextEndTime(dNow);
					}
				}
			}
			return iRet;
		}

		/// <summary>
		/// No pending start means no START. The current year is used unless the kind is ONE_TIME or
		/// the pending start lies in a later year. START needs now to be strictly later, and it
		/// replaces only NOP.
		/// </summary>
		private ENUM_SCHEDULER_ACTION CheckStartTime(ENUM_SCHEDULER_ACTION iRet, DateTime dNow)
		{
			if (_NextStart == System.DateTime.MinValue)
				return iRet;

			int iYear = dNow.Year;
			if (_Schedule == ENUM_SCHEDULE.ONE_TIME || _NextStart.ToUniversalTime().Year > iYear)
				iYear = _NextStart.ToUniversalTime().Year;

			System.DateTime NextStart = new DateTime(
				iYear, 
				_NextStart.ToUniversalTime().Month,
                _NextStart.ToUniversalTime().Day,
                _NextStart.ToUniversalTime().Hour,
				_NextStart.ToUniversalTime().Minute,
				_NextStart.ToUniversalTime().Second);

			if (dNow.ToOADate() > NextStart.ToOADate())
				if (iRet == ENUM_SCHEDULER_ACTION.NOP)
					iRet = ENUM_SCHEDULER_ACTION.START;

			return iRet;
		}


		/// <summary>
		/// Monthly: the end moves by the interval only when the month gap divides evenly and the
		/// end is past. An end in month 3 checked in month 5 with interval 2 moves to month 5.
		/// Weekly: it moves by whole intervals of weeks on flagged days. Day, hour and minute kinds
		/// count from now, not from the old end. Other cases keep it unchanged.
		/// </summary>
		private DateTime CalcNextEndTime(DateTime dUtcNow)
		{
			if (_Schedule == ENUM_SCHEDULE.ONE_TIME)
				return _NextEnd;

			if (_Schedule == ENUM_SCHEDULE.EVERY_MONTH)
			{
				int iDiff = ((dUtcNow.Year * 12) + dUtcNow.Month) - ((_NextEnd.Year * 12) + _NextEnd.Month);
				if (_MultipleMonth > 0)
				{
					if (iDiff % _MultipleMonth == 0)
					{
						if (_NextEnd.ToOADate() < dUtcNow.ToOADate())
							return _NextEnd.AddMonths(_MultipleMonth);
					}
				}
			}
			else if (_Schedule == ENUM_SCHEDULE.EVERY_WEEK)
			{
				if ((_WeeklyDays & (Int32)(Math.Pow(2, (Int32)dUtcNow.DayOfWeek))) > 0)
				{
					if (_NextEnd.ToOADate() < dUtcNow.ToOADate())
						return _NextEnd.AddDays(7 * _MultipleWeek);			
				}			
			}
			else 
			{
				if (_Schedule == ENUM_SCHEDULE.EVERY_DAY)
					return dUtcNow.AddDays(_MultipleDay);

				if (_Schedule == ENUM_SCHEDULE.EVERY_HOUR)
					return dUtcNow.AddHours(_MultipleHours);

				if (_Schedule == ENUM_SCHEDULE.EVERY_MINUTE)
					return dUtcNow.AddMinutes(_MultipleMinute);
			}
			return _NextEnd;
		}

		/// <summary>
		/// Compares only minutes and seconds within the hour, with the gap rounded to whole
		/// minutes. With a pending start at :10, interval 15 and now :40, the gap is 30, 30 % 15 =
		/// 0, so START is given and the pending start moves 15 minutes. At :05 the gap would be
		/// negative, so nothing happens.
		/// </summary>
		private ENUM_SCHEDULER_ACTION CalcNextStartMinutes(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_NextStart == System.DateTime.MinValue)
				_NextStart = _StartTime.ToUniversalTime();

			DateTime d1 = new DateTime(1, 1, 1, 0, _NextStart.Minute, _NextStart.Second);
			DateTime d2 = new DateTime(1, 1, 1, 0, dUtcNow.Minute, dUtcNow.Second);
			if (d2.ToOADate() < d1.ToOADate())
				return iRet;

			if (Convert.ToInt32((d2.Subtract(d1)).TotalMinutes) % _MultipleMinute == 0)
			{
				if (iRet != ENUM_SCHEDULER_ACTION.ALT)
				{
					_NextStart = _NextStart.AddMinutes(_MultipleMinute);
				}
				if (iRet == ENUM_SCHEDULER_ACTION.NOP)
					iRet = ENUM_SCHEDULER_ACTION.START;
			}
			return iRet;
		}
		/// <summary>
		/// The guard also keeps CalcNextStartMinutes from taking a remainder by zero, which would
		/// throw.
		/// </summary>
		private ENUM_SCHEDULER_ACTION MustDoItMinutes(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_MultipleMinute <= 0)
				return iRet;

			iRet = CalcNextStartMinutes(iRet, dUtcNow);

			return iRet;
		}
		/// <summary>
		/// Rounds up to the next slot, and never before the start. Start 10:00, interval 15, now
		/// 10:31 gives 31/15 = 2.07, ceiling 3, so the next start is 10:45 and the end moves by the
		/// same 45 minutes. An interval of 0 leaves both at their stored values.
		/// </summary>
		private void GetRealMinutes(DateTime dUtcNow)
		{
			if (_Schedule ==  ENUM_SCHEDULE.ONE_TIME)
			{
				_NextStart = _StartTime.ToUniversalTime();
				_NextEnd = _EndTime.ToUniversalTime();
			}
			else
			{
				Int32 iMult = 0;
				Double d = dUtcNow.Subtract(_StartTime.ToUniversalTime()).TotalMinutes;
				if (_MultipleMinute != 0)
					iMult = (int)Math.Ceiling(Math.Max(0, d) / _MultipleMinute);

				_NextStart = _StartTime.ToUniversalTime().AddMinutes(iMult * _MultipleMinute);
				_NextEnd = _EndTime.ToUniversalTime().AddMinutes(iMult * _MultipleMinute);
			}
		}

		/// <summary>
		/// The same as the minute check, using the time of day and whole hours. With a pending
		/// start at 08:00, interval 3 and now 14:00, the gap is 6, so START is given.
		/// </summary>
		private ENUM_SCHEDULER_ACTION CalcNextStartHours(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_NextStart == System.DateTime.MinValue)
				_NextStart = _StartTime.ToUniversalTime();

			DateTime d1 = new DateTime(1, 1, 1, _NextStart.Hour, _NextStart.Minute, _NextStart.Second);
			DateTime d2 = new DateTime(1, 1, 1, dUtcNow.Hour, dUtcNow.Minute, dUtcNow.Second);
			if (d2.ToOADate() < d1.ToOADate())
				return iRet;

			if (Convert.ToInt32((d2.Subtract(d1)).TotalHours) % _MultipleHours == 0)
			{
				if (iRet != ENUM_SCHEDULER_ACTION.ALT)
				{
					_NextStart = _NextStart.AddHours(_MultipleHours);
				}
				if (iRet == ENUM_SCHEDULER_ACTION.NOP)
					iRet = ENUM_SCHEDULER_ACTION.START;
			}
			return iRet;
		}
		private ENUM_SCHEDULER_ACTION MustDoItHours(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_MultipleHours <= 0)
				return iRet;

			iRet = CalcNextStartHours(iRet, dUtcNow);

			return iRet;
		}
		/// <summary>
		/// Rounds up to the next slot, and never before the start. With start 08:00, interval 6 and
		/// now 15:00, the gap is 7 hours, 7/6 rounds up to 2, so the next start is 20:00 and the
		/// end moves by the same 12 hours.
		/// </summary>
		private void GetRealHours(DateTime dUtcNow)
		{
			if (_Schedule ==  ENUM_SCHEDULE.ONE_TIME)
			{
				_NextStart = _StartTime.ToUniversalTime();
				_NextEnd = _EndTime.ToUniversalTime();
			}
			else
			{
				Int32 iMult = 0;

				Double d = dUtcNow.Subtract(_StartTime.ToUniversalTime()).TotalHours;
				if (_MultipleHours != 0)
					iMult = (int)Math.Ceiling(Math.Max(0, d) / _MultipleHours);

				_NextStart = _StartTime.ToUniversalTime().AddHours(iMult * _MultipleHours);
				_NextEnd = _EndTime.ToUniversalTime().AddHours(iMult * _MultipleHours);
			}
		}

		/// <summary>
		/// Uses the full date and time, with the gap rounded to whole days. With a pending start on
		/// day 1 at 09:00, interval 2 and now day 3 at 09:00, the gap is 2, so START is given and
		/// the pending start moves to day 3.
		/// </summary>
		private ENUM_SCHEDULER_ACTION CalcNextStartDays(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_NextStart == System.DateTime.MinValue)
				_NextStart = _StartTime.ToUniversalTime();

			DateTime d1 = _NextStart;
			DateTime d2 = dUtcNow;

			if (d2.ToOADate() < d1.ToOADate())
				return iRet;

			if (Convert.ToInt32((d2.Subtract(d1)).TotalDays) % _MultipleDay == 0)
			{
				if (iRet != ENUM_SCHEDULER_ACTION.ALT)
				{
					_NextStart = _NextStart.AddDays(_MultipleDay);
				}
				if (iRet == ENUM_SCHEDULER_ACTION.NOP)
					iRet = ENUM_SCHEDULER_ACTION.START;
			}
			return iRet;
		}
		private ENUM_SCHEDULER_ACTION MustDoItDays(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_MultipleDay <= 0)
				return iRet;

			iRet = CalcNextStartDays(iRet, dUtcNow);

			return iRet;
		}
		/// <summary>
		/// Works like GetRealMinutes in days. If now is before the start, Max(0, …) keeps the start
		/// itself.
		/// </summary>
		private void GetRealDays(DateTime dUtcNow)
		{
			if (_Schedule == ENUM_SCHEDULE.ONE_TIME)
			{
				_NextStart = _StartTime.ToUniversalTime();
				_NextEnd = _EndTime.ToUniversalTime();
			}
			else
			{
				Int32 iMult = 0;
				Double d = dUtcNow.Subtract(_StartTime.ToUniversalTime()).TotalDays;
				if (_MultipleDay != 0)
					iMult = (int)Math.Ceiling(Math.Max(0, d) / _MultipleDay);

				_NextStart = _StartTime.ToUniversalTime().AddDays(iMult * _MultipleDay);
				_NextEnd = _EndTime.ToUniversalTime().AddDays(iMult * _MultipleDay);
			}
		}

		/// <summary>
		/// Needs the time of day to be reached, whole weeks since the start date (rounded down) to
		/// divide by the interval, and today's bit to be set in the mask. A start on a Monday,
		/// interval 2, checked 14 days later gives 2 % 2 = 0. START is given even when the pending
		/// start is not yet past.
		/// </summary>
		private ENUM_SCHEDULER_ACTION CalcNextStartWeeks(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_NextStart == System.DateTime.MinValue)
				_NextStart = _StartTime.ToUniversalTime();

			DateTime d1 = new DateTime(1, 1, 1, _NextStart.Hour, _NextStart.Minute, _NextStart.Second);
			DateTime d2 = new DateTime(1, 1, 1, dUtcNow.Hour, dUtcNow.Minute, dUtcNow.Second);
			if (d2.ToOADate() < d1.ToOADate())
				return iRet;

			if (_MultipleWeek > 0)
			{
                if (Convert.ToInt32(Math.Floor(dUtcNow.Date.Subtract(_StartTime.ToUniversalTime().Date).TotalDays / 7)) % _MultipleWeek == 0)
				{
					if ((_WeeklyDays & (Int32)(Math.Pow(2, (Int32)dUtcNow.DayOfWeek))) > 0)
					{
						if (_NextStart.ToOADate() < dUtcNow.ToOADate())
							_NextStart = _NextStart.AddDays(7 * _MultipleWeek);			
						if (iRet == ENUM_SCHEDULER_ACTION.NOP)
							iRet = ENUM_SCHEDULER_ACTION.START;
					}
				}
			}
			return iRet;
		}
		private ENUM_SCHEDULER_ACTION MustDoItWeeks(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_MultipleWeek <= 0)
				return iRet;

			iRet = CalcNextStartWeeks(iRet, dUtcNow);
		
			return iRet;
		}
		/// <summary>
		/// With no valid interval or no weekday bit set, the base times are used. Otherwise it
		/// scans seven days from each block, starting at _StartTime and moving 7 × interval days at
		/// a time, for the first flagged day at or after now. It keeps the start's time of day. For
		/// example, a Monday 09:00 start with mask 2|8 and interval 1, checked on Tuesday, gives
		/// Wednesday 09:00. The loop ends because at least one bit is set.
		/// </summary>
		private void GetRealWeeks(DateTime dUtcNow)
		{
			if (_Schedule ==  ENUM_SCHEDULE.ONE_TIME)
			{
				_NextStart = _StartTime.ToUniversalTime();
				_NextEnd = _EndTime.ToUniversalTime();
			}
			else
			{
				if (_MultipleWeek <= 0 || (_WeeklyDays & 127) == 0)
				{
					_NextStart = _StartTime.ToUniversalTime();
					_NextEnd = _EndTime.ToUniversalTime();
					return;
				}

				DateTime d1 = _StartTime;

				while(true)
				{
					DateTime d = d1;
					bool b = false;
					for(int i = 0; i < 7; i++)
					{
						d = d1.AddDays(i);
						if ((_WeeklyDays & (int)(Math.Pow(2, (Int32)d.DayOfWeek))) > 0)
						{
							if (d.ToUniversalTime() >= dUtcNow)
							{
								b = true;
								break;
							}
						}
					}
					if (b)
					{
						d1 = d;
						break;
					}
					d1 = d1.AddDays(7 * _MultipleWeek);
				}
				_NextStart = d1.ToUniversalTime();
				DateTime d2 = d1.ToUniversalTime();
				TimeSpan t = _EndTime.Subtract(_StartTime);
				// The next end keeps the original start-to-end span, fractional days included.
				_NextEnd = d2.AddDays(t.TotalDays);
			}
		}

		/// <summary>
		/// Needs the time of day to be reached, a month gap that divides by the interval, the same
		/// day of the month, and a pending start that is strictly past. START is given only when
		/// the pending start moves. AddMonths cuts a day 31 back to a shorter month's last day, and
		/// later day matches then use that day.
		/// </summary>
		private ENUM_SCHEDULER_ACTION CalcNextStartMonths(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_NextStart == System.DateTime.MinValue)
				_NextStart = _StartTime.ToUniversalTime();

			DateTime d1 = new DateTime(1, 1, 1, _NextStart.Hour, _NextStart.Minute, _NextStart.Second);
			DateTime d2 = new DateTime(1, 1, 1, dUtcNow.Hour, dUtcNow.Minute, dUtcNow.Second);

			if (d2.ToOADate() < d1.ToOADate())
				return iRet;

			int iDiff = ((dUtcNow.Year * 12) + dUtcNow.Month) - ((_NextStart.Year * 12) + _NextStart.Month);
			if (_MultipleMonth > 0)
			{
				if (iDiff % _MultipleMonth == 0 && dUtcNow.Day == _NextStart.Day)
				{
					if (_NextStart.ToOADate() < dUtcNow.ToOADate())
					{
						_NextStart = _NextStart.AddMonths(_MultipleMonth);
						if (iRet == ENUM_SCHEDULER_ACTION.NOP)
							iRet = ENUM_SCHEDULER_ACTION.START;
					}
				}
			}
			return iRet;
		}
		private ENUM_SCHEDULER_ACTION MustDoItMonths(ENUM_SCHEDULER_ACTION iRet, DateTime dUtcNow)
		{
			if (_MultipleMonth <= 0)
				return iRet;

			iRet = CalcNextStartMonths(iRet, dUtcNow);

			return iRet;
		}
		/// <summary>
		/// Integer division rounds toward zero, not up, so the result can be a start already passed
		/// this cycle. A start in month 1, interval 3 and now month 8 give a gap of 7, 7 / 3 = 2,
		/// so months move by 6 to month 7.
		/// </summary>
		private void GetRealMonths(DateTime dUtcNow)
		{
			if (_Schedule ==  ENUM_SCHEDULE.ONE_TIME)
			{
				_NextStart = _StartTime.ToUniversalTime();
				_NextEnd = _EndTime.ToUniversalTime();
			}
			else
			{
				Int32 iMult = 0;
				int iDiff = ((dUtcNow.Year * 12) + dUtcNow.Month) - ((_StartTime.ToUniversalTime().Year * 12) + _StartTime.ToUniversalTime().Month);  
				if (_MultipleMonth != 0)
					iMult = iDiff / _MultipleMonth;

				_NextStart = _StartTime.ToUniversalTime().AddMonths(iMult * _MultipleMonth);
				_NextEnd = _EndTime.ToUniversalTime().AddMonths(iMult * _MultipleMonth);
			}
		}
		#endregion
	
	}
}
