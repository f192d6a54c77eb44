using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Dao = Microsoft.Office.Interop.Access.Dao;

namespace DraroRa
{
    /// <summary>
    /// The records of one queue item that are handed to a bot and not yet returned: record number
    /// to BotID, kept in tblAssignedRecords of FTManager.mdb under ConfigPath when one is given.
    /// </summary>
    public class CAssignedRecords
    {
        internal readonly Dictionary<int, int> mdicRecordBot = new Dictionary<int, int>();
        private static readonly object mobjStoreLock = new object();

        public FOXDiag.CDiag Diag { get; set; }

        /// <summary>The hub's configuration folder.</summary>
        public string ConfigPath { get; set; } = "";

        public int Count
        {
            get { lock (mdicRecordBot) return mdicRecordBot.Count; }
        }

        public void AssignRecordToBot(int intQueueItemID, int intRecordNumber, int intBotID)
        {
            lock (mdicRecordBot) mdicRecordBot[intRecordNumber] = intBotID;
            WithStore(ConfigPath, db =>
            {
                DeleteRows(db, intQueueItemID, intRecordNumber);
                Dao.Recordset rs = db.OpenRecordset("tblAssignedRecords", Dao.RecordsetTypeEnum.dbOpenDynaset);
                rs.AddNew();
                rs.Fields["QueueItemID"].Value = intQueueItemID;
                rs.Fields["RecordNumber"].Value = intRecordNumber;
                rs.Fields["BotID"].Value = intBotID;
                rs.Update();
                rs.Close();
            });
        }

        public void RemoveAssignedRecord(int intQueueItemID, int intRecordNumber)
        {
            lock (mdicRecordBot) mdicRecordBot.Remove(intRecordNumber);
            WithStore(ConfigPath, db => DeleteRows(db, intQueueItemID, intRecordNumber));
        }

        /// <summary>Deletes the item's stored row for the record (every row of the item when intRecordNumber is null).</summary>
        internal static void DeleteRows(Dao.Database db, int intQueueItemID, int? intRecordNumber)
        {
            Dao.Recordset rs = db.OpenRecordset("tblAssignedRecords", Dao.RecordsetTypeEnum.dbOpenDynaset);
            while (!rs.EOF)
            {
                if (Convert.ToInt32(rs.Fields["QueueItemID"].Value) == intQueueItemID &&
                    (intRecordNumber == null || Convert.ToInt32(rs.Fields["RecordNumber"].Value) == intRecordNumber)) rs.Delete();
                rs.MoveNext();
            }
            rs.Close();
        }

        /// <summary>
        /// Runs objWork on FTManager.mdb in strConfigPath; False when no path is given, the file
        /// won't open or objWork fails (the failure is logged).
        /// </summary>
        internal static bool WithStore(string strConfigPath, Action<Dao.Database> objWork)
        {
            if (string.IsNullOrEmpty(strConfigPath)) return false;
            lock (mobjStoreLock)
            {
                Dao.Database db = new FOXCore.CGeneric_AccessDatabase().OpenAccessDatabase(
                    Path.Combine(strConfigPath.Replace('\\', Path.DirectorySeparatorChar), "FTManager.mdb"), false, false, "", true);
                if (db == null) return false;
                try
                {
                    objWork(db);
                    return true;
                }
                catch (Exception ex)
                {
                    FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), 0, ex.Message);
                    return false;
                }
                finally
                {
                    db.Close();
                }
            }
        }

        /// <summary>The record the bot holds now, or null.</summary>
        public CAssignedRecord AssignedRecordByBotID(int intBotID)
        {
            lock (mdicRecordBot)
                foreach (KeyValuePair<int, int> kvp in mdicRecordBot)
                    if (kvp.Value == intBotID) return new CAssignedRecord { AssignedRecordNumber = kvp.Key, BotID = intBotID };
            return null;
        }

        public List<int> GetAssignedRecordIndexesAsList()
        {
            lock (mdicRecordBot) return mdicRecordBot.Keys.ToList();
        }
    }

    /// <summary>One record handed to a bot.</summary>
    public class CAssignedRecord
    {
        public int AssignedRecordNumber { get; set; }
        public int BotID { get; set; }
    }

    /// <summary>
    /// The assigned records of each Data queue item, by QueueItemID; ReadAssignedRecordsFromTable
    /// reads those FTManager.mdb under ConfigPath holds.
    /// </summary>
    public class CAssignedRecordsDictionary
    {
        private readonly Dictionary<int, CAssignedRecords> mdicItems = new Dictionary<int, CAssignedRecords>();

        public string ConfigPath { get; set; } = "";

        public bool ReadAssignedRecordsFromTable()
        {
            lock (mdicItems) mdicItems.Clear();
            return CAssignedRecords.WithStore(ConfigPath, db =>
            {
                Dao.Recordset rs = db.OpenRecordset("tblAssignedRecords", Dao.RecordsetTypeEnum.dbOpenDynaset);
                while (!rs.EOF)
                {
                    int intQueueItemID = Convert.ToInt32(rs.Fields["QueueItemID"].Value);
                    CAssignedRecords objItem = AssignedRecords(intQueueItemID);
                    if (objItem == null) Add(intQueueItemID, objItem = new CAssignedRecords { ConfigPath = ConfigPath });
                    objItem.mdicRecordBot[Convert.ToInt32(rs.Fields["RecordNumber"].Value)] = Convert.ToInt32(rs.Fields["BotID"].Value);
                    rs.MoveNext();
                }
                rs.Close();
            });
        }

        /// <summary>The item's assigned records, or null.</summary>
        public CAssignedRecords AssignedRecords(int intQueueItemID)
        {
            lock (mdicItems) return mdicItems.TryGetValue(intQueueItemID, out CAssignedRecords objItem) ? objItem : null;
        }

        public void Add(int intQueueItemID, CAssignedRecords objAssignedRecords)
        {
            lock (mdicItems) mdicItems[intQueueItemID] = objAssignedRecords;
        }

        public void Remove(int intQueueItemID)
        {
            lock (mdicItems) mdicItems.Remove(intQueueItemID);
        }
    }
}
