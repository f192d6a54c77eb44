using System;
using System.Collections.Generic;
using System.IO;
using FOXCore;
using FOXEnum;
using FOXProject;

namespace DraroRa
{
    /// <summary>
    /// A job the hub keeps: a project, for a Data job its database (path!table), and the bots it
    /// may run on. Queue items are made from it.
    /// </summary>
    public class CJob : IDisposable
    {
        public CJob() { }

        public CJob(string strJobName, int intJobID, CProject objProject, CEngine_Database objDataEng, List<int> lstBotIDs)
        {
            JobName = strJobName;
            JobID = intJobID;
            Project = objProject;
            DataEng = objDataEng;
            BotIDs = lstBotIDs ?? new List<int>();
        }

        public int JobID { get; set; }
        public string JobName { get; set; } = "";
        public genmMgrJobType JobType { get; set; }
        public string FullProjectPath { get; set; } = "";
        public string FullDatabasePath { get; set; } = "";
        public genmDataSourceType SourceDatabaseType { get; set; }
        public string Notes { get; set; } = "";
        public int StartupTaskID { get; set; }
        public List<int> BotIDs { get; set; } = new List<int>();
        public CProject Project { get; set; }
        public CEngine_Database DataEng { get; set; }

        /// <summary>The records of a Data job's database; 0 for other jobs.</summary>
        public int TotalRecordsToProcess => DataEng == null ? 0 : DataEng.RecordCount;

        private bool? mblnValidJobProject;
        private bool? mblnValidDatabase;

        /// <summary>The project file is there (unless the hub set what it found).</summary>
        public bool IsValidJobProject
        {
            get => mblnValidJobProject ?? (!string.IsNullOrEmpty(FullProjectPath) && File.Exists(FullProjectPath));
            set => mblnValidJobProject = value;
        }

        /// <summary>A Data job's database file (before any "!table") is there; other jobs need none (unless the hub set what it found).</summary>
        public bool IsValidDatabase
        {
            get => mblnValidDatabase ?? (JobType != genmMgrJobType.Data ||
                (!string.IsNullOrEmpty(FullDatabasePath) && (File.Exists(FullDatabasePath.Split('!')[0]) || Directory.Exists(FullDatabasePath.Split('!')[0]))));
            set => mblnValidDatabase = value;
        }

        public void Dispose()
        {
            Project = null;
            DataEng = null;
        }
    }

    /// <summary>The hub's jobs keyed by JobID as text.</summary>
    public class CJobs : System.Collections.IEnumerable
    {
        private readonly Dictionary<string, CJob> mdicJobs = new Dictionary<string, CJob>();

        public void Add(string strKey, CJob objJob)
        {
            lock (mdicJobs) mdicJobs[strKey] = objJob;
        }

        /// <summary>The job under that key, or null.</summary>
        public CJob Job(string strKey)
        {
            lock (mdicJobs) return strKey != null && mdicJobs.TryGetValue(strKey, out CJob objJob) ? objJob : null;
        }

        public CJob this[int intJobID] => Job(intJobID.ToString());

        /// <summary>DictionaryEntry pairs of key and job.</summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            lock (mdicJobs) return new List<System.Collections.DictionaryEntry>(System.Linq.Enumerable.Select(mdicJobs, p => new System.Collections.DictionaryEntry(p.Key, p.Value))).GetEnumerator();
        }

        public void RemoveByKey(string strKey)
        {
            lock (mdicJobs) mdicJobs.Remove(strKey);
        }

        public void Remove(string strKey) => RemoveByKey(strKey);

        public void Clear()
        {
            lock (mdicJobs) mdicJobs.Clear();
        }

        public int Count
        {
            get { lock (mdicJobs) return mdicJobs.Count; }
        }

        public List<CJob> Values
        {
            get { lock (mdicJobs) return new List<CJob>(mdicJobs.Values); }
        }
    }
}
