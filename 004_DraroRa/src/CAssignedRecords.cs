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

        public List<int> GetAssignedRecordIndexesAsList()
        {
            lock (mdicRecordBot) return mdicRecordBot.Keys.ToList();
        }
    }
}
