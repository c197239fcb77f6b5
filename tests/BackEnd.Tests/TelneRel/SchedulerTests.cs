using System;
using System.Xml;
using TelneRel;
using TelneRel.Scheduler;
using Xunit;
using Sched = TelneRel.Scheduler.Scheduler;

namespace BackEnd.Tests.TelneRel
{
    public class SchedulerTests
    {
        private static DateTime Utc(int day, int hour, int minute)
        {
            return new DateTime(2030, 1, day, hour, minute, 0, DateTimeKind.Utc);
        }

        private static Sched Make(ENUM_SCHEDULE schedule, DateTime start)
        {
            Sched s = new Sched(new NWGuid("20300101-0000000000-0001")) { ElementName = "job", Schedule = schedule, StartTime = start };
            return s;
        }

        [Fact]
        public void OneTimeStartsOnceItsStartHasPassedAndStopsAtItsEnd()
        {
            Sched s = Make(ENUM_SCHEDULE.ONE_TIME, Utc(7, 10, 0));
            s.EndTime = Utc(7, 11, 0);
            s.HasEndTime = true;

            Assert.Equal(ENUM_SCHEDULER_ACTION.NOP, s.MustDoIt(Utc(7, 9, 59)));
            Assert.Equal(ENUM_SCHEDULER_ACTION.START, s.MustDoIt(Utc(7, 10, 30)));
            Assert.Equal(ENUM_SCHEDULER_ACTION.ALT, s.MustDoIt(Utc(7, 11, 30)));
        }

        [Fact]
        public void EveryNMinutesStartsOnlyOnMultiplesOfTheInterval()
        {
            Sched s = Make(ENUM_SCHEDULE.EVERY_MINUTE, Utc(7, 10, 0));
            s.MultipleMinute = 15;
            s.GetRealStartTime(Utc(7, 10, 20));

            Assert.Equal(Utc(7, 10, 30), s.NextStart);
            Assert.Equal(ENUM_SCHEDULER_ACTION.NOP, s.MustDoIt(Utc(7, 10, 20)));
            Assert.Equal(ENUM_SCHEDULER_ACTION.START, s.MustDoIt(Utc(7, 10, 30)));
            Assert.Equal(Utc(7, 10, 45), s.NextStart);
            Assert.Equal(ENUM_SCHEDULER_ACTION.NOP, s.MustDoIt(Utc(7, 10, 35)));
        }

        [Fact]
        public void WeekdayScheduleStartsOnSelectedDaysAndStopsAfterItsEndTimeOfDay()
        {
            // 7 January 2030 is a Monday: bit 2^1. Wednesday is bit 2^3.
            Sched s = Make(ENUM_SCHEDULE.EVERY_WEEK, Utc(7, 10, 0));
            s.MultipleWeek = 1;
            s.WeekDays = 2 | 8;
            s.EndTime = Utc(7, 12, 0);
            s.HasEndTime = true;

            Assert.Equal(ENUM_SCHEDULER_ACTION.NOP, s.MustDoIt(Utc(8, 10, 30)));   // Tuesday
            Assert.Equal(ENUM_SCHEDULER_ACTION.START, s.MustDoIt(Utc(9, 10, 30))); // Wednesday
            Assert.Equal(ENUM_SCHEDULER_ACTION.ALT, s.IsToStop(Utc(9, 12, 30)));
            Assert.Equal(ENUM_SCHEDULER_ACTION.NOP, s.IsToStop(Utc(10, 12, 30)));  // Thursday

            // Every second week: the next Monday is skipped, the one after starts.
            Sched fortnight = Make(ENUM_SCHEDULE.EVERY_WEEK, Utc(7, 10, 0));
            fortnight.MultipleWeek = 2;
            fortnight.WeekDays = 2;
            Assert.Equal(ENUM_SCHEDULER_ACTION.NOP, fortnight.MustDoIt(Utc(14, 10, 30)));
            Assert.Equal(ENUM_SCHEDULER_ACTION.START, fortnight.MustDoIt(Utc(21, 10, 30)));
        }

        [Fact]
        public void AnInactiveScheduleStopsOnceAfterAStartAndNeverStarts()
        {
            Sched s = Make(ENUM_SCHEDULE.ONE_TIME, Utc(7, 10, 0));
            Assert.Equal(ENUM_SCHEDULER_ACTION.START, s.MustDoIt(Utc(7, 10, 30)));
            s.Active = false;

            Assert.Equal(ENUM_SCHEDULER_ACTION.NOP, s.MustDoIt(Utc(7, 10, 31)));
            Assert.Equal(ENUM_SCHEDULER_ACTION.ALT, s.IsToStop(Utc(7, 10, 31)));
            Assert.Equal(ENUM_SCHEDULER_ACTION.NOP, s.IsToStop(Utc(7, 10, 32)));
        }

        [Fact]
        public void XmlElementRoundTripKeepsTheSchedule()
        {
            Sched s = Make(ENUM_SCHEDULE.EVERY_WEEK, new DateTime(2030, 1, 7, 10, 0, 0));
            s.EndTime = new DateTime(2030, 1, 7, 12, 30, 0);
            s.HasEndTime = true;
            s.MultipleWeek = 2;
            s.WeekDays = 42;
            s.Tag = 7;

            XmlDocument doc = new XmlDocument();
            XmlElement element = s.GetScheduleXmlElement(doc, "Schedule");
            Sched back = new Sched(new NWGuid());
            back.SetScheduleXmlElement(element);

            Assert.True(back == s);
            Assert.Equal(s.Guid.Value, back.Guid.Value);
            Assert.Equal(ENUM_SCHEDULE.EVERY_WEEK, back.Schedule);
            Assert.Equal(2, back.MultipleWeek);
            Assert.Equal(7, back.Tag);
            Assert.Null(new Sched(new NWGuid()).GetScheduleXmlElement(doc, "Schedule"));
        }
    }
}
