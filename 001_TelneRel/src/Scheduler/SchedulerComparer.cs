/*
 * Orders boxed Scheduler values by start time for non-generic sorts, using Scheduler.CompareTo.
 */
using System;
using System.Collections;

namespace TelneRel.Scheduler
{
	public class SchedulerComparer : IComparer
	{
		public int Compare(Object x, Object y) 
		{ 
			Scheduler a = (Scheduler)x;
			Scheduler b = (Scheduler)y;

			return a.CompareTo(b);
		} 
	}
}
