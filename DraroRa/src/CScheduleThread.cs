using System;
using FOXDiag;

namespace DraroRa
{
    /// <summary>Names a job a schedule starts, and the schedule.</summary>
    public class AddJobEventArgs : EventArgs
    {
        public int intJobID;
        public int intScheduleID;
    }

    /// <summary>
    /// The hub's scheduler: once a second it looks for active schedules whose next run has come
    /// (since the scheduler started or the schedule last ran), asks for each of their jobs through
    /// AddJob, counts the run and hands the changed schedule to UpdateScheduleItem; a schedule with
    /// no run left becomes inactive.
    /// </summary>
    public class CScheduleThread : IDisposable
    {
        private System.Timers.Timer mtmrMain;
        private DateTime mdtStarted;

        public CDiag Diag { get; set; }
        public CScheduleItems ScheduleItems { get; set; }

        public event EventHandler<AddJobEventArgs> AddJob;
        public event EventHandler<CScheduleItem> UpdateScheduleItem;
        public event Action TimerElapsed;

        public void StartThread()
        {
            mdtStarted = DateTime.Now;
            mtmrMain = new System.Timers.Timer(1000) { AutoReset = false };
            mtmrMain.Elapsed += (s, e) => Tick();
            mtmrMain.Start();
        }

        private void Tick()
        {
            try
            {
                DateTime dtNow = DateTime.Now;
                foreach (CScheduleItem objItem in ScheduleItems?.Values ?? new System.Collections.Generic.List<CScheduleItem>())
                {
                    if (!objItem.Active) continue;
                    DateTime dtFrom = objItem.LastRunDateTime >= mdtStarted ? objItem.LastRunDateTime.AddSeconds(1) : mdtStarted;
                    DateTime dtRun = objItem.GetNextRecurringRunDate(dtFrom);
                    if (dtRun < dtFrom || dtRun > dtNow) continue;

                    objItem.LastRunDateTime = dtRun;
                    objItem.RunsPerformed++;
                    foreach (string strJobID in objItem.JobIDs.Values)
                        AddJob?.Invoke(this, new AddJobEventArgs { intJobID = int.Parse(strJobID), intScheduleID = objItem.ScheduleID });
                    if (objItem.EndsAfter(dtRun))
                        objItem.Active = false;
                    UpdateScheduleItem?.Invoke(this, objItem);
                }
                TimerElapsed?.Invoke();
            }
            finally
            {
                mtmrMain?.Start();
            }
        }

        public void Dispose()
        {
            System.Timers.Timer tmrMain = mtmrMain;
            mtmrMain = null;
            tmrMain?.Dispose();
        }
    }
}
