/*
 * Checks schedule items and the scheduler thread. A one-time item is picked up by a running
 * CScheduleThread, which raises AddJob for the item's job and then UpdateScheduleItem. Recurring
 * items work out their next run and a day's runs from their rule, start time and end date. A
 * CScheduleItems collection finds the items whose JobIDs values hold a job's ID. The first test
 * runs on the real clock and waits up to eight seconds for an item due two seconds ahead.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using DraroRa;
using FOXEnum;
using Xunit;

namespace DraroRa.Tests
{
    public class ScheduleTests
    {
        [Fact]
        public void SchedulerStartsTheScheduledJobsAtTheirTime()
        {
            // The start is two seconds ahead, so the thread has to wait for it. The later check
            // that the firing time is not earlier than dtAt confirms that it did.
            DateTime dtAt = DateTime.Now.AddSeconds(2);
            var objItem = new CScheduleItem { ScheduleID = 4, ScheduleType = genmScheduleType.Once, StartDateTime = dtAt };
            // JobIDs maps a position to a job ID held as text. Key 1 with value "7" reaches the
            // event args as the integer job ID 7.
            objItem.JobIDs.Add(1, "7");
            var objItems = new CScheduleItems();
            objItems.Add(4, objItem);
            var objFired = new ManualResetEvent(false);
            DateTime dtFired = DateTime.MinValue;
            AddJobEventArgs objArgs = null;
            using (var objScheduler = new CScheduleThread { ScheduleItems = objItems })
            {
                objScheduler.AddJob += (s, e) => { objArgs = e; dtFired = DateTime.Now; };
                // The wait is released by UpdateScheduleItem, not by AddJob. objArgs is read after
                // that wait, so the test relies on AddJob having been raised first.
                objScheduler.UpdateScheduleItem += (s, e) => objFired.Set();
                objScheduler.StartThread();

                // Eight seconds covers the two-second delay plus the thread's start. WaitOne
                // returns false on timeout, which fails the test.
                Assert.True(objFired.WaitOne(8000));
            }
            Assert.True(dtFired >= dtAt);
            Assert.Equal(7, objArgs.intJobID);
            Assert.Equal(4, objArgs.intScheduleID);
            // After its single run, a Once item is no longer active.
            Assert.False(objItem.Active);
        }

        [Fact]
        public void RecurringSchedulesRunOnTheirRule()
        {
            // 5 Jan 2026 is a Monday and only Wednesday is ticked. Asked at 11:00 that Monday, the
            // next run is Wednesday 7 Jan at the start's 10:00.
            var objWeekdays = new CScheduleItem { ScheduleType = genmScheduleType.Recurring, RecurrenceRule = genmScheduleRecurrenceRule.Weekdays, StartDateTime = new DateTime(2026, 1, 5, 10, 0, 0), Wednesday = true };
            Assert.Equal(new DateTime(2026, 1, 7, 10, 0, 0), objWeekdays.GetNextRecurringRunDate(new DateTime(2026, 1, 5, 11, 0, 0)));
            // Every 15 minutes from 10:00 gives 10:00, 10:15, 10:30. Asked at 10:20, the answer is
            // 10:30, so runs keep to the start's grid and not to the time asked.
            var objMinutes = new CScheduleItem { ScheduleType = genmScheduleType.Recurring, RecurrenceRule = genmScheduleRecurrenceRule.Minutes, NumberOfMinutes = "15", StartDateTime = new DateTime(2026, 1, 5, 10, 0, 0) };
            Assert.Equal(new DateTime(2026, 1, 5, 10, 30, 0), objMinutes.GetNextRecurringRunDate(new DateTime(2026, 1, 5, 10, 20, 0)));
        }

        [Fact]
        public void TheCalendarListsADaysRunsUpToTheEndDate()
        {
            // Every four hours from 9:00 on 5 Jan gives 9, 13, 17 and 21, then 1, 5, 9 and 13 on 6
            // Jan. The 17:00 run on 6 Jan is past the 14:00 end date and is left out. 4 Jan is
            // before the start, so its list is empty.
            var objHourly = new CScheduleItem { ScheduleType = genmScheduleType.Recurring, RecurrenceRule = genmScheduleRecurrenceRule.Hours, NumberOfHours = "4", StartDateTime = new DateTime(2026, 1, 5, 9, 0, 0),
                EndType = genmScheduleEndType.EndDate, EndDateTime = new DateTime(2026, 1, 6, 14, 0, 0) };
            Assert.Equal(new[] { new DateTime(2026, 1, 5, 9, 0, 0), new DateTime(2026, 1, 5, 13, 0, 0), new DateTime(2026, 1, 5, 17, 0, 0), new DateTime(2026, 1, 5, 21, 0, 0) },
                objHourly.GetListOfRecurringDatesForDay(new DateTime(2026, 1, 5)));
            Assert.Equal(new[] { new DateTime(2026, 1, 6, 1, 0, 0), new DateTime(2026, 1, 6, 5, 0, 0), new DateTime(2026, 1, 6, 9, 0, 0), new DateTime(2026, 1, 6, 13, 0, 0) },
                objHourly.GetListOfRecurringDatesForDay(new DateTime(2026, 1, 6)));
            Assert.Empty(objHourly.GetListOfRecurringDatesForDay(new DateTime(2026, 1, 4)));
        }

        /// <summary>A schedule's JobIDs run from position to job ID: it belongs to job 7, not job 1.</summary>
        [Fact]
        public void SchedulesOfAJobAreFoundByItsID()
        {
            var objItem = new CScheduleItem { ScheduleID = 3 };
            objItem.JobIDs.Add(1, "7");
            var objItems = new CScheduleItems();
            objItems.Add(3, objItem);
            // Job 1 finds nothing, even though 1 is the key of the JobIDs entry.
            Assert.Empty(objItems.GetConnectedScheduleItems(new CJob("Other", 1, null, null, new List<int>())));
            Assert.Same(objItem, Assert.Single(objItems.GetConnectedScheduleItems(new CJob("Seven", 7, null, null, new List<int>()))));
        }
    }
}
