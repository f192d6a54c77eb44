/*
 * Holds a queue's bot threads as a typed collection over FOXCollection.CGeneric_Collection.
 * Lookups by position or string key return null instead of throwing. One scan reports whether a
 * given bot already has a thread, and an update hands a new queue item object to every thread
 * whose current queue item has the same QueueItemID. Disposal, whether explicit or from the
 * finalizer, empties the collection and disposes each thread as it leaves. Apart from the
 * constructor and Diag, every method catches its own exceptions and traces them only when Diag is
 * set and tracing is on; callers get null, false or the result gathered so far.
 */
using System;
using System.Reflection;

namespace DraroRa
{
    /// <summary>
    /// Methods here cast every member to CQueueItemBotThread, so anything else stored in the
    /// collection sends them into their catch blocks and default results.
    /// </summary>
    public class CQueueItemBotThreads : FOXCollection.CGeneric_Collection
    {
        #region Declarations
        /// <summary>
        /// Set only once the body of Dispose(bool) finishes without throwing; if a trace call
        /// throws first, the flag stays false and a later call runs the cleanup again.
        /// </summary>
        private bool mblnDisposedValue = false;
        // Detect redundant calls
        private FOXDiag.CDiag mobjDiag = null;
        /// <summary>
        /// While this is null every trace call in the class is skipped. Dispose(bool) sets it back
        /// to null, so tracing stops after disposal until a new Diag is assigned.
        /// </summary>
        public FOXDiag.CDiag Diag
        {
            get
            {
                return mobjDiag;
            }

            set
            {
                mobjDiag = value;
            }
        }
        #endregion

        #region Constructors
        public CQueueItemBotThreads() : base()
        {
            // Do nothing special here
        }

        /// <summary>
        /// blnDisposing changes only the wording of the trace line; the collection is cleared and
        /// its threads disposed the same way on both paths.
        /// </summary>
        protected virtual void Dispose(bool blnDisposing)
        {
            // Read once so that the enter, item and exit trace lines of one call carry the same
            // thread id.
            int intCurrentManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId;
            try
            {
                // A second call skips tracing and clearing because the flag was set by the first
                // one.
                if (!this.mblnDisposedValue)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.clrDefault, intCurrentManagedThreadId);
                            if (blnDisposing)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically", 0, 0, false, FOXEnum.genmTraceLineColor.clrDefault, true, false, intCurrentManagedThreadId);
                            }
                            else
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method", 0, 0, false, FOXEnum.genmTraceLineColor.clrDefault, true, false, intCurrentManagedThreadId);
                            }
                        }
                    }

                    // Passing true disposes each child thread as it is removed, rather than only
                    // dropping the references with Clear.
                    ClearCollection(true);

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.clrDefault, intCurrentManagedThreadId);
                        }

                        // Dispose of other managed and unmanaged resources
                        mobjDiag = null;
                    }
                }

                this.mblnDisposedValue = true;
            }
            catch (Exception e)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 0, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, intCurrentManagedThreadId);
                    }
                }
            }
        }
        #endregion

        #region Destructors / Finalizers
        #region " IDisposable Support "
        public void Dispose()
        {
            try
            {
                // Do not change this code.  Put cleanup code in Dispose(bool blnDisposing) above.
                Dispose(true);
                // Dispose(bool) catches its own exceptions, so this is reached even when clearing
                // fails, and the finalizer will not repeat the cleanup.
                GC.SuppressFinalize(this);
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
                }
            }
        }

        /// <summary>
        /// Runs when Dispose() never reached SuppressFinalize; it calls the same cleanup with
        /// false, which only changes the trace text.
        /// </summary>
        ~CQueueItemBotThreads()
        {
            try
            {
                Dispose(false);
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
                }
            }
        }
        #endregion
        #endregion

        /// <summary>
        /// Walks the collection and compares each thread's Bot.BotID with intBotID, stopping at the
        /// first match; an empty collection gives false.
        /// </summary>
        public bool BotHasRunningBotThread(int intBotID)
        {
            int intCurrentManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId;
            bool blnBotHasRunningBotThread = false;

            try
            {
                foreach (object objQueueItemBotThread in this)
                {
                    if (((CQueueItemBotThread)objQueueItemBotThread).Bot.BotID == intBotID)
                    {
                        blnBotHasRunningBotThread = true;
                        break;
                    }
                }

                return blnBotHasRunningBotThread;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, intCurrentManagedThreadId);
                    }
                }
                // The flag becomes true only just before the break, so an exception during the
                // scan, such as a null Bot or a member of another type, always returns false.
                return blnBotHasRunningBotThread;
            }
        }

        /// <summary>
        /// With false, only Clear runs, and the threads leave the collection without being
        /// disposed. With true, each one is disposed through RemoveByIndex first.
        /// </summary>
        public void ClearCollection(bool blnDisposeChildObjects)
        {
            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.clrDefault, -1);
                    }
                }

                if (blnDisposeChildObjects == true)
                {
                    while (this.Count > 0)
                    {
                        // Each pass removes the position equal to Count, so earlier positions
                        // never shift while the loop empties the collection, and each thread it
                        // removes is disposed before it leaves; a pass that cannot remove its
                        // entry ends the loop and leaves the rest to Clear below.
                        if (!RemoveByIndex(this.Count))
                        {
                            break;
                        }
                    }
                }

                // Runs in both modes and after an early break, so any entries whose disposal
                // failed are dropped here without another Dispose attempt.
                this.Clear();
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
            }
            finally
            {
                // The exit trace is written even when the body threw, which keeps enter and exit
                // lines paired in the trace.
                if (mobjDiag != null)
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.clrDefault, -1);
                    }
            }
        }

        /// <summary>
        /// Behaves the same as QueueItemBotThread(int): null when ItemExists rejects the position,
        /// and null from the catch when the stored object is not a CQueueItemBotThread.
        /// </summary>
        public CQueueItemBotThread Item(int intPositionIndex)
        {
            try
            {
                if (ItemExists(intPositionIndex))
                {
                    return (CQueueItemBotThread)get_ItemByIndex(intPositionIndex);
                }
                else
                {
                    return null;
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
                return null;
            }
        }

        /// <summary>
        /// Behaves the same as QueueItemBotThread(string): null for an unknown key, or when the
        /// stored object fails the cast.
        /// </summary>
        public CQueueItemBotThread ItemByStrKey(string strKey)
        {
            try
            {
                if (ItemExists(strKey))
                {
                    return (CQueueItemBotThread)get_ItemByKey(strKey);
                }
                else
                {
                    return null;
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
                return null;
            }
        }

        /// <summary>
        /// Returns true only when an entry existed at the position and was both disposed and
        /// removed.
        /// </summary>
        public bool RemoveByIndex(int intPositionIndex)
        {
            CQueueItemBotThread objQueueItemBotThread = null;
            bool blnRemoved = false;

            try
            {
                // A missing position yields null here, so the method returns false without
                // touching the collection.
                objQueueItemBotThread = QueueItemBotThread(intPositionIndex);
                if (objQueueItemBotThread != null)
                {
                    // The thread is disposed before its entry is removed. If Dispose throws,
                    // RemoveAt is skipped, the entry stays and false is returned, which is what
                    // ends the loop in ClearCollection.
                    objQueueItemBotThread.Dispose();
                    objQueueItemBotThread = null;
                    RemoveAt(intPositionIndex);
                    blnRemoved = true;
                }

                return blnRemoved;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
                return blnRemoved;
            }
            finally
            {
                objQueueItemBotThread = null;
            }
        }

        public CQueueItemBotThread QueueItemBotThread(int intPositionIndex)
        {
            try
            {
                if (ItemExists(intPositionIndex))
                {
                    return (CQueueItemBotThread)get_ItemByIndex(intPositionIndex);
                }
                else
                {
                    return null;
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
                return null;
            }
        }

        public CQueueItemBotThread QueueItemBotThread(string strKey)
        {
            try
            {
                if (ItemExists(strKey))
                {
                    return (CQueueItemBotThread)get_ItemByKey(strKey);
                }
                else
                {
                    return null;
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
                return null;
            }
        }

        /// <summary>
        /// Replaces the QueueItem of every thread whose current item has the same QueueItemID as
        /// objQueueItem. It returns the number replaced, and through intIndex the ordinal of the
        /// last match; objQueueItem itself is not reassigned here.
        /// </summary>
        public int SetBotThreadNewQueueItem(ref CQueueItem objQueueItem, out int intIndex)
        {
            int intCurrentManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId;
            int intCount = 0;
            int intThisIndex = 0;
            int intExistingIndex = 0;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.clrDefault, intCurrentManagedThreadId);
                    }
                }

                // The foreach casts each member to CQueueItemBotThread; a member of another type
                // throws into the catch.
                foreach (CQueueItemBotThread objQueueItemBotThread in this)
                {
                    if (objQueueItemBotThread.QueueItem != null)
                    {
                        // Counts from 1 and only among threads that have a QueueItem. For stored
                        // IDs 5, none, 7, 5 and a lookup of 5, the counter reads 1, 2, 3, giving a
                        // count of 2 and intIndex 3, while the last match sits at the fourth
                        // position.
                        intThisIndex++;

                        if (objQueueItemBotThread.QueueItem.QueueItemID == objQueueItem.QueueItemID)
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + objQueueItem.QueueItemID + ", " + objQueueItem.Nickname + ") will be set to QueueItemBotThread Id " + objQueueItemBotThread.Thread.ManagedThreadId, 0, 0, false, FOXEnum.genmTraceLineColor.clrDefault, true, false, intCurrentManagedThreadId);
                                }
                            }

                            // Matching threads keep running with the new object in place of the
                            // old one; threads with another QueueItemID are left as they are.
                            objQueueItemBotThread.QueueItem = objQueueItem;
                            intCount += 1;
                            // Overwritten on each match, so with duplicates the last match wins.
                            intExistingIndex = intThisIndex;
                        }
                    }
                    else
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objQueueItemBotThread.QueueItem != null for  QueueItemBotThread Id " + objQueueItemBotThread.Thread.ManagedThreadId, 0, 0, false, FOXEnum.genmTraceLineColor.clrDefault, true, false, intCurrentManagedThreadId);
                            }
                        }
                    }
                }

                // With no match nothing changes, the method returns 0 and intIndex stays 0.
                if (intCount == 0)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "NO QueueItemBotThreads found for QueueItem(" + objQueueItem.QueueItemID + ", " + objQueueItem.Nickname + ")", 0, 0, false, FOXEnum.genmTraceLineColor.clrRed, true, false, intCurrentManagedThreadId);
                        }
                    }
                }
                else
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FOUND " + intCount + " QueueItemBotThreads for QueueItem(" + objQueueItem.QueueItemID + ", " + objQueueItem.Nickname + ")", 0, 0, false, FOXEnum.genmTraceLineColor.clrRed, true, false, intCurrentManagedThreadId);
                        }
                    }
                }

                intIndex = intExistingIndex;
                return intCount;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, FOXEnum.genmTraceLineColor.clrError, true, false, -1);
                    }
                }

                // On an exception, the replacements already made stay in place, and the count and
                // index reflect only the matches reached before the failure.
                intIndex = intExistingIndex;
                return intCount;
            }
            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.clrDefault, -1);
                    }
                }
            }
        }
    }
}
