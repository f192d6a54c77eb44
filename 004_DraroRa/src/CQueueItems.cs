using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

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

        private List<KeyValuePair<string, CQueueItem>> Ordered()
        {
            lock (mlstItems) return mlstItems.OrderBy(p => p.Value.Priority).ToList();
        }

        public List<CQueueItem> Values => Ordered().Select(p => p.Value).ToList();

        public IEnumerator GetEnumerator() => Ordered().Select(p => new DictionaryEntry(p.Key, p.Value)).GetEnumerator();
    }
}
