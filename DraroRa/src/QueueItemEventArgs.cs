using System;

namespace DraroRa
{
    /// <summary>Names the queue item and bot an event is about.</summary>
    public class QueueItemEventArgs : EventArgs
    {
        public int QueueItemID { get; set; }
        public int BotID { get; set; }
    }
}
