using System.Collections.Generic;
using System.Linq;

namespace DraroRa
{
    /// <summary>
    /// The records of one queue item that are handed to a bot and not yet returned: record number
    /// to BotID.
    /// </summary>
    public class CAssignedRecords
    {
        private readonly Dictionary<int, int> mdicRecordBot = new Dictionary<int, int>();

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
        }

        public void RemoveAssignedRecord(int intQueueItemID, int intRecordNumber)
        {
            lock (mdicRecordBot) mdicRecordBot.Remove(intRecordNumber);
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
    /// The assigned records of each Data queue item, by QueueItemID. They are kept while the hub
    /// runs; none are stored, so ReadAssignedRecordsFromTable starts from none.
    /// </summary>
    public class CAssignedRecordsDictionary
    {
        private readonly Dictionary<int, CAssignedRecords> mdicItems = new Dictionary<int, CAssignedRecords>();

        public string ConfigPath { get; set; } = "";

        public bool ReadAssignedRecordsFromTable()
        {
            lock (mdicItems) mdicItems.Clear();
            return true;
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
