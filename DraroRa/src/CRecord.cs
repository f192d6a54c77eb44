using System;
using System.Collections.Generic;

namespace DraroRa
{
    /// <summary>
    /// One database record of a Data job as it travels to a bot and back: its number, the queue
    /// item and project it belongs to and its field values by name.
    /// </summary>
    [Serializable]
    public class CRecord
    {
        [NonSerialized] private FOXDiag.CDiag mobjDiag;

        public FOXDiag.CDiag Diag
        {
            get { return mobjDiag; }
            set { mobjDiag = value; }
        }

        public int RecordNumber { get; set; }
        public int QueueItemID { get; set; }
        public string ProjectID { get; set; } = "";
        public string JobID { get; set; } = "";
        public Dictionary<string, object> FieldValueDictionary { get; set; } = new Dictionary<string, object>();
    }
}
