using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using FOXCore;
using FOXEnum;
using FOXProject;
using Dao = Microsoft.Office.Interop.Access.Dao;

namespace DraroRa
{
    /// <summary>
    /// The hub's queue: queue items keyed by their QueueItemID as text. Enumerating gives
    /// DictionaryEntry pairs and Values gives the items, both in priority order (a lower Priority
    /// value first, then the order they were added).
    /// </summary>
    public class CQueueItems : IEnumerable
    {
        private readonly List<KeyValuePair<string, CQueueItem>> mlstItems = new List<KeyValuePair<string, CQueueItem>>();

        public event EventHandler AddedQueueItem;
        public event EventHandler<CQueueItem> QueueItemRunStateChanged;
        public event EventHandler<CQueueItem> QueueItemCompletedRecord;
        public event EventHandler<CQueueItem> QueueItemRemoved;

        /// <summary>The assigned records of each Data item, by QueueItemID.</summary>
        public CAssignedRecordsDictionary AssignedRecordsDictionary { get; } = new CAssignedRecordsDictionary();

        /// <summary>The hub's bots, for items made here (set when the queue thread starts).</summary>
        public CBots Bots { get; set; }

        /// <summary>Adds the item; the caller hooks its run-state event and raises AddedQueueItem.</summary>
        public void Add(string strKey, CQueueItem objQueueItem)
        {
            lock (mlstItems) mlstItems.Add(new KeyValuePair<string, CQueueItem>(strKey, objQueueItem));
        }

        public void RaiseEvent_AddedQueueItem() => AddedQueueItem?.Invoke(this, EventArgs.Empty);

        public void RaiseEvent_QueueItemCompletedRecord(CQueueItem objQueueItem) => QueueItemCompletedRecord?.Invoke(this, objQueueItem);

        public void HandleQueueItemRunStateChanged(object sender, EventArgs e) => QueueItemRunStateChanged?.Invoke(this, sender as CQueueItem);

        public CQueueItem QueueItem(string strKey)
        {
            lock (mlstItems) return mlstItems.FirstOrDefault(p => p.Key == strKey).Value;
        }

        public CQueueItem Item(string strKey) => QueueItem(strKey);

        [System.Runtime.CompilerServices.IndexerName("QueueItemByKey")]
        public CQueueItem this[string strKey] => QueueItem(strKey);

        /// <summary>
        /// Puts the item at a 0-based place in the queue's order, taking the priority of the item
        /// it follows (or precedes, at the top) so it stays there.
        /// </summary>
        public void Insert(int intIndex, string strKey, CQueueItem objQueueItem)
        {
            lock (mlstItems)
            {
                List<KeyValuePair<string, CQueueItem>> lstOrdered = Ordered();
                intIndex = Math.Max(0, Math.Min(intIndex, lstOrdered.Count));
                if (lstOrdered.Count > 0)
                    objQueueItem.Priority = lstOrdered[intIndex > 0 ? intIndex - 1 : 0].Value.Priority;
                lstOrdered.Insert(intIndex, new KeyValuePair<string, CQueueItem>(strKey, objQueueItem));
                mlstItems.Clear();
                mlstItems.AddRange(lstOrdered);
            }
        }

        public bool Contains(string strKey) => QueueItem(strKey) != null;

        public void RemoveByKey(string strKey)
        {
            CQueueItem objQueueItem = QueueItem(strKey);
            if (objQueueItem == null) return;
            lock (mlstItems) mlstItems.RemoveAll(p => p.Key == strKey);
        }

        public int Count
        {
            get { lock (mlstItems) return mlstItems.Count; }
        }

        public void Clear()
        {
            lock (mlstItems) mlstItems.Clear();
        }

        /// <summary>
        /// Removes the stopped or completed items whose deletion time has come, raising
        /// QueueItemRemoved for each; True when one was removed.
        /// </summary>
        public bool RefreshQueueItems()
        {
            bool blnRemoved = false;
            foreach (CQueueItem objQueueItem in Values)
            {
                genmMgrQueueItemRunState venmState = objQueueItem.QueueItemRunState;
                if ((venmState != genmMgrQueueItemRunState.Completed && venmState != genmMgrQueueItemRunState.Stopped) ||
                    !objQueueItem.DeletQueueItemAfterTimeSpan || !objQueueItem.DeleteQueueItem())
                    continue;
                RemoveByKey(objQueueItem.QueueItemID.ToString());
                AssignedRecordsDictionary.Remove(objQueueItem.QueueItemID);
                blnRemoved = true;
                QueueItemRemoved?.Invoke(this, objQueueItem);
            }
            return blnRemoved;
        }

        /// <summary>
        /// Queues a job sent through the hub's API: a new item for the job's project, database and
        /// bots, started at once. As the hub's own Run does, the item and its bots are written to
        /// FTManager.mdb (under AssignedRecordsDictionary.ConfigPath, the hub's configuration
        /// folder), which gives its QueueItemID; False when that write fails. Without a
        /// configuration folder the item takes the next free ID.
        /// </summary>
        public bool AddItemToQueueFromAPI(CJob objJob)
        {
            if (objJob == null || objJob.Project == null || (objJob.JobType == genmMgrJobType.Data && objJob.DataEng == null)) return false;
            CProject objProject = objJob.Project;
            CEngine_Database objDataEng = objJob.DataEng;
            var objQueueItem = new CQueueItem(objJob.JobName, ref objProject, ref objDataEng, objJob.BotIDs, Bots)
            {
                FullDataPath = objJob.FullDatabasePath,
                ProjectPath = objJob.FullProjectPath,
                JobType = objJob.JobType,
                JobID = objJob.JobID.ToString(),
                SourceType = genmMgrSourceType.API
            };
            DateTime dtmCreate = DateTime.Now;
            if (string.IsNullOrEmpty(AssignedRecordsDictionary.ConfigPath))
                lock (mlstItems) objQueueItem.QueueItemID = mlstItems.Select(p => p.Value.QueueItemID).DefaultIfEmpty(0).Max() + 1;
            else if (!StoreQueueItem(objQueueItem, dtmCreate))
                return false;
            objQueueItem.QueueItemRunStateChanged += HandleQueueItemRunStateChanged;
            if (objJob.JobType == genmMgrJobType.Data)
            {
                CAssignedRecords objAssigned = AssignedRecordsDictionary.AssignedRecords(objQueueItem.QueueItemID) ?? new CAssignedRecords { ConfigPath = AssignedRecordsDictionary.ConfigPath };
                AssignedRecordsDictionary.Add(objQueueItem.QueueItemID, objAssigned);
                objQueueItem.AssignedRecords = objAssigned;
            }
            objQueueItem.InitializeExistingQueueItem("", dtmCreate.ToString(), genmMgrQueueItemRunState.Starting, "", "");
            Add(objQueueItem.QueueItemID.ToString(), objQueueItem);
            objQueueItem.InitializeRunningQueueItem(false, genmMgrSourceType.API);
            RaiseEvent_AddedQueueItem();
            return true;
        }

        /// <summary>Writes the new item's row to tblQueueItems and its bots to tblQueueItemBots; the row's ID becomes its QueueItemID.</summary>
        private bool StoreQueueItem(CQueueItem objQueueItem, DateTime dtmCreate)
        {
            return CAssignedRecords.WithStore(AssignedRecordsDictionary.ConfigPath, db =>
            {
                Dao.Recordset rs = db.OpenRecordset("tblQueueItems", Dao.RecordsetTypeEnum.dbOpenDynaset);
                rs.AddNew();
                rs.Fields["Nickname"].Value = objQueueItem.Nickname ?? "";
                rs.Fields["JobID"].Value = objQueueItem.JobID ?? "";
                rs.Fields["JobType"].Value = (int)objQueueItem.JobType;
                rs.Fields["ProjectPath"].Value = objQueueItem.ProjectPath ?? "";
                rs.Fields["DataPath"].Value = objQueueItem.FullDataPath ?? "";
                rs.Fields["RunAfterTask"].Value = objQueueItem.RunAfterTask;
                rs.Fields["SourceType"].Value = (int)objQueueItem.SourceType;
                rs.Fields["TriggerItemID"].Value = objQueueItem.TriggerItemID;
                rs.Fields["ScheduleItemID"].Value = objQueueItem.ScheduleItemID;
                rs.Fields["TriggerFilepath"].Value = objQueueItem.TriggerFilepath ?? "";
                rs.Fields["CreateDate"].Value = dtmCreate.ToString();
                rs.Fields["RunState"].Value = (int)objQueueItem.QueueItemRunState;
                rs.Update();
                rs.MoveLast();
                objQueueItem.QueueItemID = Convert.ToInt32(rs.Fields["QueueItemID"].Value);
                rs.Close();
                rs = db.OpenRecordset("tblQueueItemBots", Dao.RecordsetTypeEnum.dbOpenDynaset);
                foreach (int intBotID in objQueueItem.BotIDs ?? new List<int>())
                {
                    rs.AddNew();
                    rs.Fields["QueueItemID"].Value = objQueueItem.QueueItemID;
                    rs.Fields["BotID"].Value = intBotID;
                    rs.Update();
                }
                rs.Close();
            });
        }

        private List<KeyValuePair<string, CQueueItem>> Ordered()
        {
            lock (mlstItems) return mlstItems.OrderBy(p => p.Value.Priority).ToList();
        }

        public List<CQueueItem> Values => Ordered().Select(p => p.Value).ToList();

        public IEnumerator GetEnumerator() => Ordered().Select(p => new DictionaryEntry(p.Key, p.Value)).GetEnumerator();
    }
}
