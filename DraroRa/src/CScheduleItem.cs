/*
 * Holds one schedule's settings and works out when it runs. GetNextRecurringRunDate turns a moment
 * into the first run at or after it. For minutes and hours it steps fixed spans from
 * StartDateTime; for days, weekdays and weeks it steps whole days and filters them through
 * DayMatches and OnDay. GetListOfRecurringDatesForDay and EndsAfter are built on it.
 * CScheduleItems keeps the schedules by ID, locks on its dictionary for every access and hands out
 * copies of its list of values.
 */
using System;
using System.Collections.Generic;
using FOXEnum;

namespace DraroRa
{
    /// <summary>
    /// A schedule: the jobs it starts (JobIDs: index to job ID, as the hub's dialog fills it), its first run (StartDateTime) and,
    /// for a recurring one, the rule: every NumberOfMinutes/Hours/Days/Weeks, or on the ticked
    /// weekdays at the start time; it ends by hand, at EndDateTime or after NumberOfRuns runs.
    /// </summary>
    public class CScheduleItem
    {
        public int ScheduleID { get; set; }
        public string ScheduleItemName { get; set; } = "";
        public genmScheduleType ScheduleType { get; set; }
        public genmScheduleItemType ScheduleItemType { get; set; }
        public genmMgrTriggerType ScheduledTriggerType { get; set; } = genmMgrTriggerType.ScheduleItem;
        public genmScheduleRecurrenceRule RecurrenceRule { get; set; }
        public genmScheduleEndType EndType { get; set; }
        public DateTime StartDateTime { get; set; }
        public DateTime EndDateTime { get; set; }
        public bool Sunday { get; set; }
        public bool Monday { get; set; }
        public bool Tuesday { get; set; }
        public bool Wednesday { get; set; }
        public bool Thursday { get; set; }
        public bool Friday { get; set; }
        public bool Saturday { get; set; }
        /// <summary>
        /// These counts are read through Number, so an empty, non-numeric, zero or negative value
        /// counts as 1.
        /// </summary>
        public string NumberOfMinutes { get; set; } = "";
        public string NumberOfHours { get; set; } = "";
        public string NumberOfDays { get; set; } = "";
        public string NumberOfWeeks { get; set; } = "";
        public string NumberOfRuns { get; set; } = "";
        public string Notes { get; set; } = "";
        /// <summary>
        /// This has no setter, so the reflection loop in Copy skips it and Copy refills it by hand.
        /// </summary>
        public Dictionary<int, string> JobIDs { get; } = new Dictionary<int, string>();
        public bool Active { get; set; } = true;
        public DateTime LastRunDateTime { get; set; }
        public int RunsPerformed { get; set; }
        public genmMgrSourceType Source { get; set; } = genmMgrSourceType.Schedule;

        public string StartDate => StartDateTime.ToShortDateString();
        public string StartTime => StartDateTime.ToShortTimeString();
        /// <summary>
        /// The end date and time show only for a schedule that ends on a date, and the last run
        /// shows empty while LastRunDateTime is still DateTime.MinValue (never run).
        /// </summary>
        public string EndDate => EndType == genmScheduleEndType.EndDate ? EndDateTime.ToShortDateString() : "";
        public string EndTime => EndType == genmScheduleEndType.EndDate ? EndDateTime.ToShortTimeString() : "";
        public string LastRunDate => LastRunDateTime == DateTime.MinValue ? "" : LastRunDateTime.ToShortDateString();
        public string LastRunTime => LastRunDateTime == DateTime.MinValue ? "" : LastRunDateTime.ToShortTimeString();

        /// <summary>Takes every setting, job and run count of objSource.</summary>
        public void Copy(CScheduleItem objSource)
        {
            // Copies every public property that has a setter, so a settable property added later
            // is copied too; computed and get-only properties are skipped.
            foreach (var objProp in typeof(CScheduleItem).GetProperties())
                if (objProp.CanWrite) objProp.SetValue(this, objProp.GetValue(objSource));
            // The entries are refilled one by one, so this item keeps its own dictionary instead
            // of sharing the source's.
            JobIDs.Clear();
            foreach (KeyValuePair<int, string> kvp in objSource.JobIDs) JobIDs.Add(kvp.Key, kvp.Value);
        }

        /// <summary>The runs that fall on dtDay's date, up to an end date.</summary>
        public List<DateTime> GetListOfRecurringDatesForDay(DateTime dtDay)
        {
            var lstDates = new List<DateTime>();
            DateTime dtFrom = dtDay.Date;
            while (true)
            {
                // Stops when the run comes before dtFrom (a one-time schedule whose start is
                // past), leaves the day, or passes an end date.
                DateTime dtRun = GetNextRecurringRunDate(dtFrom);
                if (dtRun < dtFrom || dtRun.Date != dtDay.Date || (EndType == genmScheduleEndType.EndDate && dtRun > EndDateTime)) break;
                lstDates.Add(dtRun);
                // A one-time or rule-less schedule always gets back StartDateTime, so without this
                // break the loop would never end.
                if (ScheduleType == genmScheduleType.Once || RecurrenceRule == genmScheduleRecurrenceRule.NONE) break;
                // Asking from one tick later forces a strictly later run. For a start of 01:00
                // every 6 hours, a later day yields 01:00, 07:00, 13:00 and 19:00, and then 01:00
                // of the next day ends the loop.
                dtFrom = dtRun.AddTicks(1);
            }
            return lstDates;
        }

        /// <summary>
        /// The fallback to 1 keeps an interval from being zero, which would divide by zero below or
        /// never move the day loop forward.
        /// </summary>
        private static int Number(string strValue) => int.TryParse(strValue, out int intValue) && intValue > 0 ? intValue : 1;

        private bool OnDay(DayOfWeek venmDay)
        {
            bool[] aryDays = { Sunday, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday };
            // The array follows DayOfWeek order (Sunday is 0). When no day is ticked, only the
            // start's weekday counts, so at least one day always matches.
            return Array.IndexOf(aryDays, true) < 0 ? venmDay == StartDateTime.DayOfWeek : aryDays[(int)venmDay];
        }

        /// <summary>The first run at or after dtFrom (the start time itself for a one-time schedule).</summary>
        public DateTime GetNextRecurringRunDate(DateTime dtFrom)
        {
            // Before the start, or for a one-time schedule, the answer is the start itself, even
            // when it lies before dtFrom.
            if (ScheduleType == genmScheduleType.Once || RecurrenceRule == genmScheduleRecurrenceRule.NONE || dtFrom <= StartDateTime)
                return StartDateTime;
            switch (RecurrenceRule)
            {
                case genmScheduleRecurrenceRule.Minutes:
                case genmScheduleRecurrenceRule.Hours:
                    TimeSpan tsEvery = RecurrenceRule == genmScheduleRecurrenceRule.Minutes ? TimeSpan.FromMinutes(Number(NumberOfMinutes)) : TimeSpan.FromHours(Number(NumberOfHours));
                    // Rounds the elapsed spans up. For a start at 08:00 every 15 minutes, from
                    // 08:20 gives 1.33, then 2, then 08:30; from exactly 08:30 gives 08:30.
                    long lngSteps = (long)Math.Ceiling((dtFrom - StartDateTime).Ticks / (double)tsEvery.Ticks);
                    return StartDateTime.AddTicks(lngSteps * tsEvery.Ticks);
                default:
                    // Days, weekdays and weeks run at the start's time of day.
                    int intEvery = RecurrenceRule == genmScheduleRecurrenceRule.Days ? Number(NumberOfDays) : 1;
                    // Whole days keep the start's time of day. For a start of Monday 09:00 every 2
                    // days, from Wednesday 10:00 gives 2.04 days, which rounds up to 4 days:
                    // Friday 09:00.
                    DateTime dtRun = StartDateTime.AddDays(Math.Ceiling((dtFrom - StartDateTime).TotalDays / intEvery) * intEvery);
                    // Weekdays and weeks step one day at a time until DayMatches agrees. Because
                    // OnDay always has a day, this ends within a week, or within NumberOfWeeks
                    // weeks.
                    while (dtRun < dtFrom || !DayMatches(dtRun))
                        dtRun = dtRun.AddDays(intEvery);
                    return dtRun;
            }
        }

        public DateTime GetNextRecurringRunDate() => GetNextRecurringRunDate(DateTime.Now);

        private bool DayMatches(DateTime dtRun)
        {
            switch (RecurrenceRule)
            {
                case genmScheduleRecurrenceRule.Weekdays:
                    return OnDay(dtRun.DayOfWeek);
                case genmScheduleRecurrenceRule.Weeks:
                    // Weeks are counted from the Sunday on or before the start's date, so the
                    // start's week is week 0. With NumberOfWeeks "2", only weeks 0, 2, 4 and so on
                    // match.
                    int intWeek = (int)((dtRun.Date - StartDateTime.Date.AddDays(-(int)StartDateTime.DayOfWeek)).TotalDays / 7);
                    return intWeek % Number(NumberOfWeeks) == 0 && OnDay(dtRun.DayOfWeek);
                default:
                    return true;
            }
        }

        /// <summary>True when the schedule has no run left after the one at dtRun.</summary>
        internal bool EndsAfter(DateTime dtRun)
        {
            if (ScheduleType == genmScheduleType.Once || RecurrenceRule == genmScheduleRecurrenceRule.NONE) return true;
            // RunsPerformed already counts the run at dtRun, so with NumberOfRuns "3" this is true
            // after the third run.
            if (EndType == genmScheduleEndType.NumberOfRuns) return RunsPerformed >= Number(NumberOfRuns);
            // Looks for the next run a second past this one; when that run falls after
            // EndDateTime, none is left.
            if (EndType == genmScheduleEndType.EndDate) return GetNextRecurringRunDate(dtRun.AddSeconds(1)) > EndDateTime;
            return false;
        }
    }

    /// <summary>The hub's schedules keyed by ScheduleID.</summary>
    public class CScheduleItems
    {
        private readonly Dictionary<int, CScheduleItem> mdicItems = new Dictionary<int, CScheduleItem>();

        public void Add(int intScheduleID, CScheduleItem objItem)
        {
            // Adding an ID that already exists replaces that schedule.
            lock (mdicItems) mdicItems[intScheduleID] = objItem;
        }

        /// <summary>The schedule with that ID, or null.</summary>
        public CScheduleItem Schedule(int intScheduleID)
        {
            lock (mdicItems) return mdicItems.TryGetValue(intScheduleID, out CScheduleItem objItem) ? objItem : null;
        }

        public void Remove(int intScheduleID) => RemoveByKey(intScheduleID);

        public bool RemoveByKey(int intScheduleID)
        {
            lock (mdicItems) return mdicItems.Remove(intScheduleID);
        }

        public CScheduleItem Item(int intScheduleID) => Schedule(intScheduleID);

        public int Count
        {
            get { lock (mdicItems) return mdicItems.Count; }
        }

        /// <summary>The schedules that start the job.</summary>
        public List<CScheduleItem> GetConnectedScheduleItems(CJob objJob) => Values.FindAll(o => objJob != null && o.JobIDs.ContainsValue(objJob.JobID.ToString()));

        /// <summary>Gives the schedules that start the job its edited name (their JobIDs keep its ID).</summary>
        public void UpdateJob(CJob objJob)
        {
            // Matches the job's ID as a string among each schedule's JobIDs values. For a null job
            // the list is empty, so JobName is never read.
            foreach (CScheduleItem objItem in GetConnectedScheduleItems(objJob))
                objItem.ScheduleItemName = objJob.JobName;
        }

        public List<CScheduleItem> Values
        {
            // The copy is taken under the lock, so callers can loop over it while other threads
            // add or remove schedules.
            get { lock (mdicItems) return new List<CScheduleItem>(mdicItems.Values); }
        }
    }
}
