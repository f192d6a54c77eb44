using System;
using System.Collections.Generic;
using FOXEnum;

namespace DraroRa
{
    /// <summary>
    /// A file or idle trigger: where to look and which files to match, or how long the machine
    /// must be idle; the jobs it starts (JobIDs, job ID to name) and its run state. RunJobs asks the
    /// hub, through RunTriggerItemJobs, to queue those jobs.
    /// </summary>
    public class CTriggerItem : IDisposable
    {
        public event EventHandler RunTriggerItemJobs;

        public void Dispose() => RunTriggerItemJobs = null;

        public int TriggerItemID { get; set; }
        public string TriggerItemName { get; set; } = "";
        public string Notes { get; set; } = "";
        public genmMgrTriggerType TriggerType { get; set; }
        public genmTriggerItemRunState TriggerItemRunState { get; set; }
        public genmTriggerJobRunState TriggerJobRunState { get; set; }
        public bool Disabled { get; set; }
        public DateTime CreateTimeDate { get; set; } = DateTime.Now;
        public string CreateDate => CreateTimeDate.ToShortDateString();
        public string CreateTime => CreateTimeDate.ToShortTimeString();
        public string MappedVariable { get; set; } = "";
        public Dictionary<int, string> JobIDs { get; set; } = new Dictionary<int, string>();

        // File trigger
        public string FolderToLookIn { get; set; } = "";
        public string FolderToMoveTo { get; set; } = "";
        /// <summary>File masks such as *.TXT or ab*.*</summary>
        public List<string> FilesToLookFor { get; set; } = new List<string>();
        public string LastFiredFileName { get; set; } = "";

        // Idle trigger
        public int IdleTriggerTime { get; set; }
        public genmIdleTriggerTimeType IdleTriggerTimeType { get; set; }
        /// <summary>Milliseconds idle at the previous and at the latest reading; -1 before the first.</summary>
        public int LastIdleTimeLogged { get; set; } = -1;
        public int CurrentIdleTimeLogged { get; set; } = -1;

        public DateTime LastTimeFired { get; set; }
        public int TimesFired { get; set; }

        public void IncrementTimesRun(int intBy)
        {
            TimesFired += intBy;
        }

        public void RunJobs()
        {
            RunTriggerItemJobs?.Invoke(this, EventArgs.Empty);
        }
    }
}
