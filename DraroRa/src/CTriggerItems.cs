/*
 * Keeps the hub's triggers in a dictionary keyed by ID, locking on it for every read and write and
 * handing out Values as a copy. Adding never raises AddedTriggerItem; only
 * RaiseEvent_AddedTriggerItem does.
 */
using System;
using System.Collections.Generic;

namespace DraroRa
{
    /// <summary>The hub's triggers keyed by TriggerItemID.</summary>
    public class CTriggerItems
    {
        private readonly Dictionary<int, CTriggerItem> mdicItems = new Dictionary<int, CTriggerItem>();

        public event EventHandler AddedTriggerItem;

        public void AddTrigger(CTriggerItem objTriggerItem)
        {
            // The key is the item's own TriggerItemID, whereas Add takes its key separately, so
            // the two can differ. An existing ID is replaced.
            lock (mdicItems) mdicItems[objTriggerItem.TriggerItemID] = objTriggerItem;
        }

        public void RaiseEvent_AddedTriggerItem() => AddedTriggerItem?.Invoke(this, EventArgs.Empty);

        public CTriggerItem TriggerItem(int intTriggerItemID)
        {
            // Gives null for an unknown ID; Item and the indexer both come here.
            lock (mdicItems) return mdicItems.TryGetValue(intTriggerItemID, out CTriggerItem objItem) ? objItem : null;
        }

        public CTriggerItem Item(int intTriggerItemID) => TriggerItem(intTriggerItemID);

        /// <summary>
        /// The indexer's default name would be Item, which would clash with the Item method above,
        /// so it is named TriggerItemByID.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("TriggerItemByID")]
        public CTriggerItem this[int intTriggerItemID] => TriggerItem(intTriggerItemID);

        public void Add(int intTriggerItemID, CTriggerItem objTriggerItem)
        {
            lock (mdicItems) mdicItems[intTriggerItemID] = objTriggerItem;
        }

        public bool ContainsKey(int intTriggerItemID)
        {
            lock (mdicItems) return mdicItems.ContainsKey(intTriggerItemID);
        }

        public void RemoveByKey(int intTriggerItemID)
        {
            // Removing an ID that isn't there does nothing.
            lock (mdicItems) mdicItems.Remove(intTriggerItemID);
        }

        public int Count
        {
            get { lock (mdicItems) return mdicItems.Count; }
        }

        public List<CTriggerItem> Values
        {
            get { lock (mdicItems) return new List<CTriggerItem>(mdicItems.Values); }
        }
    }
}
