using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using FOXDiag;
using FOXCollection;
using FOXConstants;
using FOXEnum;
using FOXProject;
using FOXTimer;
using System;
using System.Windows.Forms;

namespace DraroRa
{
    public class CQueueItemsThread : CGeneric_Collection
    {

        private string mstrMgrExeVersion = "";

        public string MgrExeVersion
        {
            get
            {
                return mstrMgrExeVersion;
            }
            set
            {
                mstrMgrExeVersion = value;
            }
        }

        private CDiag mobjDiag;                    // CDiag propety

        public CDiag Diag
        {
            get { return (mobjDiag); }
            set { mobjDiag = value; }
        }

        private CBots mobjBots;                     // CBots object

        public CBots Bots
        {
            get { return (mobjBots); }
            set { mobjBots = value; }
        }

        private CQueueItems mobjQueueItems;        // CQueueItems object

        public CQueueItems QueueItems
        {
            get { return (mobjQueueItems); }
        }

        /// <summary>
        /// Worker wait and pulse only go through this object, so nothing else can hold its monitor.
        /// </summary>
        private object mobjLockObject;              // declare an object that will be used for locking
                                                    // (since the object pointers objThread & objQueue are already locked by the Monitor.Enter command)

        private Thread mobjThread;                  // CQueueItem.Threads object to hold all of the running threads

        public event EventHandler BotFinishedWork;

        public event EventHandler<string> BotMissingLicense;

        public Thread Thread
        {
            get
            {
                return (mobjThread);
            }
        }

        /// <summary>
        /// Used for calling the Manager Web Service
        /// </summary>
        private CServiceClient mobjServiceClient;

        /// <summary>
        /// Used for calling the Manager Web Service
        /// </summary>
        public CServiceClient ServiceClient
        {
            get { return (mobjServiceClient); }
            set { mobjServiceClient = value; }
        }

        /// <summary>
        /// True only while the worker holds mobjLockObject and waits on it. WakeThreadWorker and
        /// StopThread read it to decide whether a pulse is needed.
        /// </summary>
        private bool mblnWorkerEnteredWaitState;

        /// <summary>
        /// Read by the worker only after a pulse, so setting it alone does not stop a worker that
        /// is waiting.
        /// </summary>
        private bool mblnStopThread;                        // trigger to tell the ThreadWorker to Stop

        private bool mblnDisposedValue = false; // To detect redundant calls


        // NOTE: the Class Inherits CCollection
        #region | ***** Constructors *****
        public CQueueItemsThread()
        {
            try
            {
                // Instantiate the object that will be used for locking
                // (since the object pointers objThread & objQueue are already locked by the Monitor.Enter command)
                mobjLockObject = new object();
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, -1);
                }
            }
        }
        #endregion

        #region  ***** Disposing *****
        // This code added by Visual Basic to correctly implement the disposable pattern.
        protected virtual void Dispose(bool blnDisposing) {
            // Frees the child threads, detaches from the queue and stops the worker. mobjDiag is
            // dropped last because the steps above log through it.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            try { 
                
                if (!mblnDisposedValue)
                {
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                        if (blnDisposing) {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),"blnDisposing = True -> Explicitly called programmatically", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                        }
                        else {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),"blnDisposing = False -> Called by Garbage Collection via Finalize() method", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                        }
                    }

                    // dispose and remove all of the CQueueItemThread objects
                    ClearCollection(true);

                    // Unregister __EventHandlers object Events
                    mobjQueueItems.AddedQueueItem -= HandleAddedQueueItem;

                    // STOP the Thread !!
                    if (mobjThread != null)
                    {
                        StopThread();
                    }

                    // Release objects
                    mobjBots = null;
                    mobjQueueItems = null;
                    mobjLockObject = null;
                    mobjServiceClient = null;
                    mobjThread = null;

                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                    }

                    // ******** Must be last because some of the lines above call mobjDiag *********
                    mobjDiag = null;
                    // ****************************************************************************
                }
                // Set outside the if, so later calls do nothing even if an earlier pass threw part
                // way.
                mblnDisposedValue = true;
            }
            catch (Exception e) {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// This code added by Visual Basic to correctly implement the disposable pattern.
        /// </summary>
        public void Dispose() {
            // Do not change this code.  Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
            try
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, -1);
                }
            }
        }

        // override a Finalize() method to release unmanaged resources (NOTE: destructors are VERY slow!!)
        ~CQueueItemsThread()
        {
            // Do not change this code.  Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
            try
            {
                Dispose(false);
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, -1);
                }
            }
        }
        #endregion


        #region ***** Methods *****

        /// <summary>
        /// Called after all QueueItemThreads have terminated
        /// </summary>
        public void ResetBotAvailable()
        {
            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod());
                }
                // Lets each queue item forget the bots that are Ready again, recount its errored
                // bots and wait for a bot again when it has none running, then runs the bot-finished path
                // with a null sender. This skips the StartFailed handling, but it still removes
                // completed threads and wakes waiting ones.
                foreach (CQueueItem objQueueItem in QueueItems.Values)
                {
                    objQueueItem.FailedBotIDs?.RemoveAll(i => mobjBots.Bot(i)?.BotRunState == genmBotRunState.Ready);
                    objQueueItem.UpdateErroredBotCount();
                    if ((objQueueItem.QueueItemRunState == genmMgrQueueItemRunState.Error || objQueueItem.QueueItemRunState == genmMgrQueueItemRunState.Running)
                        && objQueueItem.ErroredBots < objQueueItem.BotIDs.Count && !objQueueItem.HasRunningBots())
                        objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.WaitingToRun;
                }
                HandleBotFinished(null, null);
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// Assigns a new QueueItem to a QueueItemThread.
        /// If a Bot is already processing the QueueItem, then it will assign a new Bot to the QueueItem
        /// </summary>
        /// <param name="objQueueItem"></param>
        /// <returns></returns>
        public bool SetNewQueueItem(ref CQueueItem objQueueItem, out int intIndex)
        {
            // Finds the CQueueItemThread for this QueueItemID and gives it the new objQueueItem.
            // For bot-exec jobs it also claims a bot and binds it to a bot thread. It returns true
            // on success. It returns false when no thread matches, when the bot binding returns a
            // different ID, or on error. intIndex is the bot thread index, and 0 when none is set.
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;
            bool blnResult = false;
            int intQueueItemBotThreadIndex = 0;

            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intManagedThreadId);
                }
                
                foreach (CQueueItemThread objQueueItemThread in this)
                {
                    if (objQueueItemThread.QueueItem.QueueItemID == objQueueItem.QueueItemID)
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + objQueueItem.QueueItemID + ", " + objQueueItem.Nickname + ") will be set to Thread Id " + objQueueItemThread.Thread.ManagedThreadId, 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                        }
                        objQueueItemThread.QueueItem = objQueueItem;
                        
                        if (objQueueItem.JobType == genmMgrJobType.MgrJobTypeBotExec)
                        {
                            int intBotID;

                            intBotID = mobjBots.SetBotsNewOwnerQueueItem(ref objQueueItem);
                            // A bot ID of 0 or less means no bot was assigned. The item is still
                            // set on the thread and the call counts as a success.
                            if (intBotID > 0)
                            {
                                // Succeeds only when the bot thread given the item belongs to the
                                // bot that SetBotsNewOwnerQueueItem just claimed.
                                if (objQueueItemThread.QueueItemBotThreads.SetBotThreadNewQueueItem(ref objQueueItem, out intQueueItemBotThreadIndex) == intBotID)
                                {
                                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Call to SetBotThreadNewQueueItem(" + objQueueItem.QueueItemID + ", " + objQueueItem.Nickname + ") for Thread Id " + objQueueItemThread.Thread.ManagedThreadId + " was SUCCESSFUL!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                                    }
                                }
                                else
                                {
                                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Call to SetBotThreadNewQueueItem(" + objQueueItem.QueueItemID + ", " + objQueueItem.Nickname + ") for Thread Id" + objQueueItemThread.Thread.ManagedThreadId + " FAILED!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                                    }
                                    intIndex = intQueueItemBotThreadIndex;
                                    return blnResult;
                                }
                            }
                        }
                        intIndex = intQueueItemBotThreadIndex;
                        blnResult = true;
                        break;
                    }
                }

                if (!blnResult)
                {
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "NO QueueItemThread found for QueueItem(" + objQueueItem.QueueItemID + ", " + objQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.DarkBlue, true, false, intManagedThreadId);
                    }
                }

                intIndex = intQueueItemBotThreadIndex;
                return blnResult;
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
                intIndex = intQueueItemBotThreadIndex;
                return blnResult;
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// With blnDisposeChildObjects true, each CQueueItemThread is detached and disposed.
        /// Removal starts from the last index (Count is the last 1-based position) until none are
        /// left. Clear then empties the base collection in either case.
        /// </summary>
        public void ClearCollection(bool blnDisposeChildObjects)
        {
            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod());
                }

                if (blnDisposeChildObjects)
                {
                    while (Count > 0)
                    {
                        RemoveByIndex(Count);
                    }
                }

                Clear();

            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// //NOTE: the Class Inherits CCollection but overloads the default
        /// </summary>
        /// <param name="intPositionIndex"></param>
        /// <returns></returns>
        public CQueueItemThread Item(int intPositionIndex)
        {
            try
            {
                if (ItemExists(intPositionIndex))
                {
                    // NOTE: the Class Inherits CCollection -> use its Object.Item(int intPositionIndex) method
                    return ((CQueueItemThread)ItemByIndex(intPositionIndex));
                }
                else
                {
                    return null;
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
                return null;
            }
        }

        /// <summary>
        /// Method for Inherited CCollection, which objects are stored With a String Key
        /// </summary>
        /// <param name="strKey"></param>
        /// <returns></returns>
        public CQueueItemThread ItemByStrKey(string strKey)
        {
            try
            {
                if (ItemExists(strKey))
                {
                    // NOTE: the Class Inherits CCollection -> use its Object.Item(int intPositionIndex) method
                    return ((CQueueItemThread)ItemByKey(strKey));
                }
                else
                {
                    return null;
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
                return null;
            }
        }


        /// <summary>
        /// Pause a running  CQueueItemThread.ThreadWorker
        /// </summary>
        /// <param name="intQueueItemID"></param>
        public void PauseQueueItem(int intQueueItemID)
        {
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;
            CQueueItem objQueueItem = null;
            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intManagedThreadId);
                }

                // The queue is keyed by the ID as a string. A null result means the item has
                // already left the queue, and nothing is paused.
                objQueueItem = mobjQueueItems.QueueItem(intQueueItemID.ToString());
                if (objQueueItem == null)
                {
                    // QueueItem has been removed from the Queue
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "intQueueItemID(" + intQueueItemID + ") is INVALID -> Abort!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                    }
                    return;
                }

                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Current objQueueItem.QueueItemRunState(" + objQueueItem.QueueItemRunState.ToString() + ") -> Change to Stopped!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                }

                // A StartFailed state is kept so that RemoveCompletedQueueItemThreads still sees
                // the item as failed and removes its thread.
                if (objQueueItem.QueueItemRunState != genmMgrQueueItemRunState.MgrQueueItemRunStateStartFailed)
                {
                    // NOTE: the Run State wil already have been saved to the db by the BotBase constructor
                    objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.MgrQueueItemRunStatePaused;
                }

                // Stop that QueueItem (so that no new Bots will be launched to process it)
                // NOTE: that has already been done by the BotBase constructor !!

                foreach (CQueueItemThread objQueueItemThreadToStop in this)
                {
                    if (objQueueItemThreadToStop.QueueItem.QueueItemID == intQueueItemID)
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found running CQueueItemThread(" + intQueueItemID + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                        }
                        objQueueItemThreadToStop.PauseQueueItem();
                        break;
                    }
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                objQueueItem = null;
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// Special method to handle the fact that CQueueItemThreads are usually created on the fly when needed to process a QueueItem
        /// </summary>
        /// <param name="intPositionIndex"></param>
        /// <returns></returns>
        public CQueueItemThread QueueItemThread(int intPositionIndex)
        {
            try
            {
                if (ItemExists(intPositionIndex))
                {
                    // NOTE: the Class Inherits CCollection -> use its Object.Item(int intPositionIndex) method
                    return ((CQueueItemThread)ItemByIndex(intPositionIndex));
                }
                else
                {
                    return null;
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
                return null;
            }
        }

        /// <summary>
        /// Special method to handle the fact that CQueueItemThreads are usually created on the fly when needed to process a QueueItem
        /// </summary>
        /// <param name="strKey"></param>
        /// <returns></returns>
        public CQueueItemThread QueueItemThread(string strKey)
        {
            try
            {
                if (ItemExists(strKey))
                {
                    // NOTE: the Class Inherits CCollection -> use its Object.Item(int intPositionIndex) method
                    return ((CQueueItemThread)ItemByKey(strKey));
                }
                else
                {
                    return null;
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
                return null;
            }
        }

        public CQueueItemThread QueueItemThreadByQueueItemID(int intQueueItemID)
        {
            try
            {
                foreach (CQueueItemThread objQueueItemThread in this)
                {
                    if (objQueueItemThread.QueueItem.QueueItemID == intQueueItemID)
                    {
                        return objQueueItemThread;
                    }
                }

                return null;
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
                return null;
            }

        }

        /// <summary>
        /// NOTE: the Class Inherits CCollection but overloads the default -> do NOT use this method
        /// </summary>
        /// <param name="intPositionIndex"></param>
        /// <returns></returns>
        public new bool RemoveByIndex(int intPositionIndex)
        {
            CQueueItemThread objQueueItemThread = null;
            bool blnResult = false;

            try
            {
                objQueueItemThread = QueueItemThread(intPositionIndex);
                if (objQueueItemThread != null)
                {
                    // unregister the event if QueueItemThread Has finished working
                    objQueueItemThread.BotFinishedEvent -= HandleBotFinished;

                    // unregisters the event if a QueueItemBotThread is Stopping (so that no new Bots will be launched)
                    objQueueItemThread.StopBot -= HandleStopBot;

                    // unregisters the event if a Higher Priority Queue Item is RUNNING (so that the Lower Priority Queue Item will be Stopped and Resume working when there is no current Higher Priority Queue Item RUNNING)
                    objQueueItemThread.WakeLowerPriorityQueueItemsEvent -= HandleWakeLowerPriorityQueueItems;

                    // unregisters the event if a Bot has no license
                    objQueueItemThread.BotMissingLicense -= HandleBotMissingLicense;

                    // Release the memory used by the QueueItemThread
                    objQueueItemThread.Dispose();
                    objQueueItemThread = null;

                    // The entry is removed only after Dispose has run, so a failing Dispose leaves
                    // it in the collection.
                    RemoveAt(intPositionIndex);
                    blnResult = true;
                }
                return blnResult;
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
                return blnResult;
            }
            finally
            {
                objQueueItemThread = null;
            }
        }

        /// <summary>
        /// Resume a paused CQueueItemThread.ThreadWorker
        /// </summary>
        /// <param name="intQueueItemID"></param>
        public void ResumeQueueItemThread(int intQueueItemID)
        {
            // If no CQueueItemThread exists for the ID, the manager worker is woken instead. Its
            // next scan creates a thread if the item is now WaitingToRun or Running.
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;
            bool blnFoundQueueItemThread = false;
            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "Resume running QueueItem(" + intQueueItemID + ")", 0, genmTraceLineColor.Black, intManagedThreadId);
                }

                // A paused item is marked for resuming, so its thread wakes its paused bot threads;
                // an item the views started (Loaded) waits to run, so the scan gives it a thread.
                CQueueItem objQueueItem = mobjQueueItems.QueueItem(intQueueItemID.ToString());
                if (objQueueItem != null && objQueueItem.QueueItemRunState == genmMgrQueueItemRunState.Paused)
                    objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.QueueItemRunState_Resume;
                else if (objQueueItem != null && objQueueItem.QueueItemRunState == genmMgrQueueItemRunState.Loaded)
                    objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.WaitingToRun;

                // Start that QueueItem (so that new Bots will be launched to process it)
                foreach (CQueueItemThread objQueueItemThreadToStop in this)
                {
                    if (objQueueItemThreadToStop.QueueItem.QueueItemID == intQueueItemID)
                    {
                        blnFoundQueueItemThread = true;

                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found paused CQueueItemThread(" + intQueueItemID + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                        }
                        objQueueItemThreadToStop.WakeThreadWorker();

                        break;
                    }
                }

                if (!blnFoundQueueItemThread)
                {
                    // Tell the container thread to come out of the Wait state if it is in the Wait state
                    WakeThreadWorker();
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// (re)Start the ThreadWorker if it was not already Started.
        /// </summary>
        /// <param name="objDiag"></param>
        /// <param name="objQueueItems"></param>
        /// <param name="objBots"></param>
        /// <param name="objServiceClient"></param>
        public void StartThread(CDiag objDiag, CQueueItems objQueueItems, CBots objBots, CServiceClient objServiceClient)
        {
            // Fields are stored before the null check, so a failed call leaves them set without
            // starting a thread. Calling it again while a worker runs adds a second AddedQueueItem
            // subscription and replaces mobjThread.
            try
            {
                // register incoming objects
                mobjDiag = objDiag;
                mobjQueueItems = objQueueItems;
                mobjBots = objBots;
                mobjServiceClient = objServiceClient;
                if (objQueueItems != null) objQueueItems.Bots = objBots;
                if (objServiceClient != null) objServiceClient.Bots = objBots;

                // check for invalid incoming Params
                if (objQueueItems == null || objBots == null || objServiceClient == null)
                {
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> Invalid incoming Param -> Abort!", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                    }
                    return;
                }

                // start to listen for new objQueueItem objects (the Queue) that are added while thread is already started
                mobjQueueItems.AddedQueueItem += HandleAddedQueueItem;

                mblnStopThread = false;

                mobjThread = new Thread(ThreadWorker_ProcessQueueItems);
                mobjThread.IsBackground = true;
                // STA has to be set before Start. The worker and the threads it creates use COM
                // components for browser automation.
                mobjThread.SetApartmentState(ApartmentState.STA);

                // tells the Thread Worker that it is not in a Waiting state -> so the Lock and Pause logic is skipped the first time the loop is entered
                mblnWorkerEnteredWaitState = false;

                // start the worker thread
                mobjThread.Start();
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false);
                }
            }
        }

        public void StopQueueItem(int intQueueItemID)
        {
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;
            CQueueItem objQueueItem = null;

            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intManagedThreadId);
                }

                objQueueItem = mobjQueueItems.QueueItem(intQueueItemID.ToString());
                if (objQueueItem == null)
                {
                    // QueueItem has been removed from the Queue
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "intQueueItemID(" + intQueueItemID + ") is INVALID -> Abort!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                    }
                    return;
                }

                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Current objQueueItem.QueueItemRunState(" + objQueueItem.QueueItemRunState.ToString() + ") -> Change to Stopped!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                }

                // As in PauseQueueItem, StartFailed is not overwritten, so that removal of the
                // failed thread still happens.
                if (objQueueItem.QueueItemRunState != genmMgrQueueItemRunState.MgrQueueItemRunStateStartFailed)
                {
                    // NOTE: the Run State will already have been saved to the db by the BotBase constructor
                    objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.MgrQueueItemRunStateStopped;
                }

                // Stop that QueueItem (so that no new Bots will be launched to process it)
                // NOTE: that has already been done by the BotBase constructor !!

                foreach (CQueueItemThread objQueueItemThreadToStop in this)
                {
                    if (objQueueItemThreadToStop.QueueItem.QueueItemID == intQueueItemID)
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found running CQueueItemThread(" + intQueueItemID + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                        }
                        objQueueItemThreadToStop.StopQueueItem();
                        break;
                    }
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                objQueueItem = null;
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// Tells the ThreadWorker to Stop Processing the Queue, so that the Thread can (probably) return and Stop
        /// </summary>
        /// <remarks></remarks>
        public void StopThread()
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            CHighPerformanceTimer objTimer = null;
            double dblTimeoutMS = 0;
            string strTimerStatus = "";

            try {
                // tell all of the QueueItemThreads to Stop
                foreach (CQueueItemThread objQueueItemThread in this)
                {
                    objQueueItemThread.StopThread();
                }

                // see if thread is already stopped
                if (mobjThread == null || (mobjThread != null && (mobjThread.ThreadState == ThreadState.Unstarted || mobjThread.ThreadState == ThreadState.Aborted || mobjThread.ThreadState == ThreadState.Stopped)))
                {
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        if (mobjThread != null)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjThread.ThreadState = " + mobjThread.ThreadState.ToString() + " -> Thread is ALREADY STOPPED! -> Exit Function", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                        }
                        else
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "NO Thread to STOP! -> mobjThread Is NOTHING -> Exit Function", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                        }
                    }
                    return;
                }

                // Tell the worker thread to stop
                mblnStopThread = true;

                // Check/analyze the state of the thread nothing to stop/abort if alreadystate 
                if (!mblnWorkerEnteredWaitState)
                {
                    // mblnWorkerEnteredWaitState = False -> Thread is NOT Locked
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Black, -1);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnWorkerEnteredWaitState = False -> Thread is NOT Locked", 0, 0, false, enmTraceLineColor, true, false, -1);
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Black, -1);
                    }
                }
                else
                {
                    // mblnWorkerEnteredWaitState = True -> PULSE the Lock Object to RELEASE the Lock and TERMINATE the STA ThreadWorker function!
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Black, -1);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnWorkerEnteredWaitState = True -> PULSE the Lock Object to RELEASE the Lock and TERMINATE the STA ThreadWorker funct!", 0, 0, false, enmTraceLineColor, true, false, -1);
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Black, -1);
                    }
                    try
                    {
                        Monitor.Enter(mobjLockObject);
                        try
                        {
                            Monitor.Pulse(mobjLockObject);
                        }
                        finally
                        {
                            Monitor.Exit(mobjLockObject);
                        }
                    }
                    catch (Exception e)
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Cyan, -1);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "] -> After trying to PULSE the Lock Object to UNPause it!", 0, 0, true, genmTraceLineColor.Cyan, true, false, -1);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Cyan, -1);
                        }
                    }
                }


                #region Optional: wait enough time to allow the thread to COOPERATE in it's STOP --- otherwise call Abort
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Black, -1);
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Start WAITING for mobjThread to STOP!", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                    mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Black, -1);
                }

                // Termination Timeout
                dblTimeoutMS = 3000;


                objTimer = new CHighPerformanceTimer();

                // Start to WAIT for Thread to STOP - TIMEOUT if takes too long

                objTimer.StartTimer();

                // A background worker can also be in WaitSleepJoin or AbortRequested states, and
                // these are waited on the same as running.
                while (mobjThread.IsAlive)
                {
                    if (objTimer.GetElapsedMillisecs(false, ref strTimerStatus) > dblTimeoutMS)
                    {
                        // TIMEOUT - exit the While
                        break;
                    }
                    // Pauses until current operation finishes -> allows normal event raise / method return
                    Application.DoEvents();
                }

                if (mobjThread.IsAlive)
                {
                   
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Black, -1);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Timer EXPIRED (after Waiting for " + dblTimeoutMS.ToString() + " ms) -> Thread is STILL RUNNING -> FORCE the Thread to STOP -> Call mobjThread.Abort()", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                        mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Black, -1);
                    }

                    // Thread hasn't aborted within the timeout, so force it to stop.
                    // This will raise a ThreadAbortException in the processing code, which should be handled.
                    mobjThread.Abort();

                    // Shorter timeout to wait for the Abort
                    dblTimeoutMS = 50;


                    // Start to WAIT for Thread to STOP - TIMEOUT if takes too long

                    objTimer.StartTimer();

                    while (mobjThread.IsAlive)
                    {
                        if (objTimer.GetElapsedMillisecs(false, ref strTimerStatus) > dblTimeoutMS)
                        {
                            // TIMEOUT - exit the While
                            break;
                        }
                        // Pauses until current operation finishes -> allows normal event raise / method return
                        Application.DoEvents();
                    }

                    if (!mobjThread.IsAlive)
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Black, -1);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "THREAD STOPPED", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                        }
                    }
                    else
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Black, -1);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "TIMEOUT has been reached (" + dblTimeoutMS.ToString() + "ms) but it is EXPECTED to be ABORTED", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                        }
                    }
                }
                else
                {
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceDivider("<>", 0, 100, genmTraceLineColor.Black, -1);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Thread has been SUCCESSFULLY STOPPED!", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                        mobjDiag.AddTraceDivider("<>", 0, 100, genmTraceLineColor.Black, -1);
                    }
                }

                #endregion

            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 5, 0, true, genmTraceLineColor.Cyan, true, false);
                }
            }
            finally
            {
                objTimer = null;
            }
        }

        #endregion

        #region ***** Private Methods ***** 

        /// <summary>
        /// Checks if all QueueItems in the mobjQueueItems CStructureCollection have a running/active thread
        /// </summary>
        /// <returns></returns>
        private bool AllQueueItemsHaveRunningThreads()
        {
            // if a single objQueueItem in mobjQueueItems collection does NOT have a running thread, return False
            bool blnAllQueueItemsHaveThreads = true;
            // Returns true when every queue item in the WaitingToRun or Running state has a
            // matching CQueueItemThread. Items in any other state are ignored. An empty queue also
            // gives true.
            bool blnFoundQueueItemThread = false;

            try
            {
                // NOTE: mobjQueueItems inherits from CStructure
                // NOTE: Databaes of Queue may have 2 rows, however many rows may get deleted when a QueueItem completes if it was scheduled to run again later,
                //       so some of the "spare" Queue objects are not valid and need to be ignored
                foreach (CQueueItem objQueueItem in mobjQueueItems.Values)
                {
                    blnFoundQueueItemThread = false;
                    if (objQueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateWaitingToRun || objQueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateRunning)
                    {
                        // objQueueItem is in the queue to be processed -> check if objQueueItem exists in mobjStructure

                        foreach (CQueueItemThread objQueueItemThread in this)
                        {
                            if (objQueueItemThread.QueueItem.QueueItemID == objQueueItem.QueueItemID)
                            {
                                blnFoundQueueItemThread = true;
                                break;
                            }
                        }

                        if (!blnFoundQueueItemThread)
                        {
                            // found one
                            blnAllQueueItemsHaveThreads = false;
                            // One item without a thread is enough to make the worker loop create
                            // threads, so the scan stops here.
                            break;
                        }
                    }
                }

                return blnAllQueueItemsHaveThreads;
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                        + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false);
                }

                // safest returned value
                return false;
            }
        }

        private void HandleAddedQueueItem(object sender, EventArgs e)
        {
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;
            try
            {
                // tell the ThreadWorker to start processing the newly added item in the queue
                WakeThreadWorker();

            }
            catch (Exception ex)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, -1);
                }
            }
        }

        /// <summary>
        /// Raised by a CQueueItemThread when its bots finish, and called with a null sender by
        /// ResetBotAvailable. A sender whose item failed to start has its project finalized and is
        /// marked Stopped first. The remaining work is pushed to a pool thread through BeginInvoke
        /// so that this handler returns at once.
        /// </summary>
        private void HandleBotFinished(object sender, EventArgs e)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            CQueueItemThread objQueueItemThread = null;
            objQueueItemThread = null;

            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }

                if (sender != null)
                {
                    objQueueItemThread = (CQueueItemThread)sender;
                    if (objQueueItemThread.QueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateStartFailed)
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The finished QueueItem(" + objQueueItemThread.QueueItem.Nickname + ") has encounted a NON - RECOVERABLE error.", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Stopping QueueItem(" + objQueueItemThread.QueueItem.Nickname + ").", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                        }
                        objQueueItemThread.QueueItem.FinalizeProject();
                        StopQueueItem(objQueueItemThread.QueueItem.QueueItemID);
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Stopping QueueItem(" + objQueueItemThread.QueueItem.Nickname + ").", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                        }
                    }
                }

                //Asynchronous call to encapsulate recursive ops to avoid 100% utilization
                new Action<object, EventArgs>(HandleBotFinished_Asynch).BeginInvoke(sender, e, null, null);
            }
            catch (Exception ex)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            } 
            finally
            {
                objQueueItemThread = null;
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// Passes the bot name on to the BotMissingLicense subscribers on a pool thread, so that
        /// the raising CQueueItemThread is not blocked by them.
        /// </summary>
        private void HandleBotMissingLicense(object sender, string strBotName)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }

                if (sender != null)
                {
                    CQueueItemThread objQueueItemThread = (CQueueItemThread)sender;
                }

                //Asynchronous call to encapsulate recursive ops to avoid 100% utilization
                new Action<object, string>(HandleBotMissingLicense_Asynch).BeginInvoke(sender, strBotName, null, null);
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// Runs on a pool thread. The 100 ms pause gives the finishing thread time to reach a final
        /// run state before RemoveCompletedQueueItemThreads tests it.
        /// </summary>
        private void HandleBotFinished_Asynch(object sender, EventArgs e)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }

                new CHighPerformanceTimer().Pause(100);

                // Remove any CQueueItemThread objects from the ThreadsColllection that have been temporarily Suspended do to lack of Bots resource available (failover)
                RemoveCompletedQueueItemThreads();

                BotFinishedWork?.Invoke(this, EventArgs.Empty);

                // Tell all the Queues that have a state of MsgQueueItemRunStateWaitingToRun to wake up and start to apply bots to it in case there was a bot free now because another Bot just terminated
                foreach (CQueueItemThread objQueueItemThread in this)
                {
                    if (objQueueItemThread.QueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateWaitingToRun)
                    {
                        // objQueueItem has a thread -> WAKE IT UP !!
                        objQueueItemThread.WakeThreadWorker();
                    }
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }
            }
        }

        private void HandleBotMissingLicense_Asynch(object sender, string strBotName)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }

                // Raised with no null check. With no subscribers it throws, and the catch below
                // only logs.
                BotMissingLicense(this, strBotName);
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// Called if a Bot/BOT API wants to Abort
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void HandleStopBot(object sender, QueueItemEventArgs e)
        {
            // Removes from the raising queue item's bot threads the one whose Bot.BotID equals
            // e.BotID. Only the first match in each CQueueItemThread with that QueueItemID is
            // removed.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }

                foreach (CQueueItemThread objQueueItemThread in this)
                {
                    if (objQueueItemThread.QueueItem.QueueItemID == e.QueueItemID)
                    {
                        // found the CQueueItemThread that raised this Event
                        CQueueItemBotThread objCQueueItemBotThread = null;
                        // Locks the collection being changed while scanning it, so that other code
                        // locking the same object does not see it mid-change.
                        lock (objQueueItemThread.QueueItemBotThreads)
                        {
                            // The bot thread collection is 1-based: indices run from 1 to Count.
                            for (int iQueueItemBotThread = 1; iQueueItemBotThread <= objQueueItemThread.QueueItemBotThreads.Count; iQueueItemBotThread++)
                            {
                                objCQueueItemBotThread = objQueueItemThread.QueueItemBotThreads.QueueItemBotThread(iQueueItemBotThread);
                                if (objCQueueItemBotThread != null)
                                {
                                    if (objCQueueItemBotThread.Bot.BotID == e.BotID)
                                    {
                                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> RemoveByIndex(" + iQueueItemBotThread + ") -> Stopping Bot(" + objCQueueItemBotThread.Bot.BotComputerName + ")", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                                        }
                                        // Stop that Bot and remove it from the object threadworker
                                        objQueueItemThread.QueueItemBotThreads.RemoveByIndex(iQueueItemBotThread);

                                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> RemoveByIndex(" + iQueueItemBotThread + ") -> Stopping Bot(" + objCQueueItemBotThread.Bot.BotComputerName + ")", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                                        }
                                        // Stops after the removal, because the indices shift once
                                        // an item is removed.
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// Wakes every WaitingToRun CQueueItemThread that comes at or after the raising item in
        /// collection order, including the raiser itself. Items placed earlier are never woken,
        /// even if they are waiting, because blnFound stays false until the raiser is reached.
        /// </summary>
        private void HandleWakeLowerPriorityQueueItems(object sender, QueueItemEventArgs e)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;
            bool blnFound = false;
            string strNickname = "";

            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "Event Raised By QueueItem(" + e.QueueItemID + ")", 0, enmTraceLineColor, intManagedThreadId);
                }

                // Does this for every CQueueItemThread that is Running and is a lower priority than the current QueueItemThread
                blnFound = false;
                foreach (CQueueItemThread objQueueItemThread in this)
                {
                    if (objQueueItemThread.QueueItem.QueueItemID == e.QueueItemID)
                    {
                        strNickname = objQueueItemThread.QueueItem.Nickname;
                        blnFound = true;
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found QueueItem that Raised this Event -> QueueItem(" + e.QueueItemID + ", '" + strNickname + ")", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                        }
                    }

                    if (blnFound && objQueueItemThread.QueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateWaitingToRun)
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> objQueueItemThread.WakeThreadWorker() -> Found Running Lower Priority QueueItem(" + objQueueItemThread.QueueItem.QueueItemID + "," + objQueueItemThread.QueueItem.Nickname + ") -> Event Raised By QueueItem(" + e.QueueItemID + ", '" + strNickname + ")", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                        }

                        // Tell the QueueItem to Wake up and resume work, if it is paused
                        objQueueItemThread.WakeThreadWorker();

                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> objQueueItemThread.WakeThreadWorker() -> Found Running Lower Priority QueueItem(" + objQueueItemThread.QueueItem.QueueItemID + "," + objQueueItemThread.QueueItem.Nickname + ") -> Event Raised By QueueItem(" + e.QueueItemID + ", '" + strNickname + ")", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "] -> Event Raised By QueueItem(" + e.QueueItemID + ")", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), "Event Raised By QueueItem(" + e.QueueItemID + ")", 0, enmTraceLineColor, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// Remove any CQueueItemThread objects from the ThreadsColllection that have been completed or those that have been temporarily Suspended do to lack of Bots resource available (failover queue item)
        /// </summary>
        public void RemoveCompletedQueueItemThreads()
        {
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;
            bool blnRemovedOne = false;
            int intIndex = 0;
            try
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intManagedThreadId);
                }

                do
                {
                    blnRemovedOne = false;
                    intIndex = 0;
                    // remove any CQueueItemThread objects from the ThreadsColllection that have been completed or those that have been temporarily Suspended do to lack of Bots resource available (failover queue item)
                    foreach (CQueueItemThread objQueueItemThread in this)
                    {
                        // The index is 1-based to match RemoveByIndex and ItemByIndex. For
                        // example, the third thread enumerated gets intIndex 3.
                        intIndex += 1;
                        if (objQueueItemThread.QueueItem == null ||                                                                         // Not if the QUeueItem Stopped
                            objQueueItemThread.QueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateStartFailed ||   // Not if the QUeueItem Stopped
                            (objQueueItemThread.QueueItem.JobType == genmMgrJobType.MgrJobTypeBotExec && objQueueItemThread.QueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateSuspended) ||
                                                                                                                                            // Not if the QUeueItem is temporarily suspended because it is a bot process which is waiting for a BOt resource to become free so it can run again
                            (objQueueItemThread.QueueItem.JobType == genmMgrJobType.MgrJobTypeRecordProcessNoBot && objQueueItemThread.QueueItem.GetUnmarkedRecords() == 0 && objQueueItemThread.QueueItem.TotalBotsUsedByQueueItem() == 0)) {
                                                                                                                                            // Not if the QUeueItem is NonBot record processing with no more unmarked records && 0 bots - it is done
                            if (mobjDiag != null && mobjDiag.IsTraceOn)
                            {
                                if (objQueueItemThread.QueueItem != null)
                                {
                                    if (objQueueItemThread.QueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateStartFailed)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found CQueueItemThread that has encountered a NON-RECOVERABLE Error -> QueueItem(" + objQueueItemThread.QueueItem.QueueItemID + "," + objQueueItemThread.QueueItem.Nickname + ") -> Remove from Collection!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                                    }
                                    else
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found CQueueItemThread that has been COMPLETED -> QueueItem(" + objQueueItemThread.QueueItem.QueueItemID + "," + objQueueItemThread.QueueItem.Nickname + ") -> Remove from Collection!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                                    }
                                }
                                else
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found CQueueItemThread that has a QueueItem that is Nothing -> Remove from Collection!", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                                }
                            }

                            // removes for Collection and Releases memory that is no longer needed (QueueItemThread object)
                            // Also, cleanly terminates the CQueueItemThread.ThreadWorker using the CQueueItemThread.Dispose() method
                            RemoveByIndex(intIndex);
                            blnRemovedOne = true;
                            break;
                        }
                    }
                } while (blnRemovedOne); // keep rescanning until no more removed
            }
            catch (Exception ex)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                }
            }
            finally
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intManagedThreadId);
                }
            }
        }

        /// <summary>
        /// waked up the ThreadWorker if it had entered the "Wait" (not working) state. This can also be used to wake the ThreadWorker after a new CQueueItem is added to the collection
        /// </summary>
        private void WakeThreadWorker()
        {
            // Pulses only when the worker has announced a wait. Otherwise the worker is busy and
            // will rescan the queue before it waits again.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Black;
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            try
            {

                // ThreadWorker_ProcessQueueItems has entered the "Wait" state, so it can't get Pulsed unless we wake it (Pulse) again
                // Will skip this code if the ThreadWorker is processing a CQueueItem that was assigned when the ThreadWorker last entered the "Wait" state
                if (mblnWorkerEnteredWaitState)
                {
                    // mobjThread has already entered a wait state -> need to PULSE it
                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Black, -1);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnWorkerEnteredWaitState = True -> PULSE the Lock Object to UNPause it!", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Black, -1);
                    }

                    try
                    {
                        Monitor.Enter(mobjLockObject);
                        try
                        {
                            // Pulse wakes a single waiter. Only the worker loop waits on
                            // mobjLockObject.
                            Monitor.Pulse(mobjLockObject);
                        }
                        finally
                        {
                            Monitor.Exit(mobjLockObject);
                        }
                    }

                    catch (Exception unhandledExp)
                    {
                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Cyan, -1);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> '" + unhandledExp.ToString() + "' -> After trying to PULSE the Lock Object to UNPause it!", 0, 0, true, genmTraceLineColor.Cyan, true, false, intManagedThreadId);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Cyan, -1);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false);
                }
            }
        }

        /// <summary>
        /// called from an STA thread so that we can interact with the COM+ components used for the Browser automation
        /// </summary>
        private void ThreadWorker_ProcessQueueItems()
        {

            // Runs on the STA thread created in StartThread. Each pass either spawns one
            // CQueueItemThread per waiting or running queue item that has none yet, or parks on
            // mobjLockObject until WakeThreadWorker or StopThread pulses it. The loop ends only
            // when a pulse arrives while mblnStopThread is set, or when an exception escapes to
            // the outer catch.
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            CHighPerformanceTimer objTimer = null;

            bool blnFound = false;

            try
            {
                objTimer = new CHighPerformanceTimer();

                while (true)
                {
                    // check if there is nothing (new) to process
                    if (mobjQueueItems.Count == 0 || AllQueueItemsHaveRunningThreads())
                    {

                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.Black, -1);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItems.Count(" + mobjQueueItems.Count + ") -> AllQueueItemsHaveRunningThreads(" + AllQueueItemsHaveRunningThreads() + ") -> BEFORE going into WAIT STATE, Wait 100ms to ensure NO New CQueueItem objects are Added to the Queue", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                            mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.Black, -1);
                        }

                        // Sleeps 100 ms before waiting so that a queue item added just now is seen
                        // by the re-check below. Without the re-check, an item added before the
                        // flag is set would raise no pulse, because WakeThreadWorker only pulses
                        // once mblnWorkerEnteredWaitState is true.
                        objTimer.Pause(100);

                        // Same test as above, negated. If new work turned up during the 100 ms
                        // sleep, go round again instead of waiting.
                        if (mobjQueueItems.Count != 0 && !AllQueueItemsHaveRunningThreads())
                        {
                            // Check again for a NEW QueueItem object that was added to the CQueueItems Collection since the last check
                            continue;
                        }

                        if (mobjDiag != null && mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.Black, -1);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItems.Count(" + mobjQueueItems.Count + ") -> AllQueueItemsHaveRunningThreads(" + AllQueueItemsHaveRunningThreads() + ") -> Enter Wait state", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                            mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.Black, -1);
                        }

                        // when this class is created with the object it's not operating on, they will both be locked and it will wait until the thread comes out of a wait state to get the lock on the object
                        // NOTE: the MsgQueue.GetMsgQueueItem is synchronized so it shouldn't wait in most cases
                        Monitor.Enter(mobjLockObject);

                        try
                        {
                            // The flag is set while the lock is held, and Monitor.Wait releases
                            // that lock. A pulser can therefore take the lock only after the
                            // worker is actually waiting, so no pulse sent after this point is
                            // lost.
                            mblnWorkerEnteredWaitState = true; // will be switched Back to False if Monitor.Wait() -> returns True
                                                             // -->>

                            // Check again under the lock for an item added before the flag was set
                            if (mobjQueueItems.Count != 0 && !AllQueueItemsHaveRunningThreads())
                            {
                                continue;
                            }

                            // signal that we're 'free' and prepared waiting for some additional work (and Thread.Abort() almost never works .. Abort() won't kill the topmost instance)
                            if (Monitor.Wait(mobjLockObject))
                            {

                                // Monitor.Wait with no timeout only returns true, so every pulse
                                // lands here.
                                mblnWorkerEnteredWaitState = false;

                                // -->>
                                // if done, return outta here
                                if (mblnStopThread)
                                {
                                    // StopThread sets mblnStopThread before it pulses, so a stop
                                    // request is seen here. A wake-up caused by a new item carries
                                    // on instead.
                                    return;
                                }

                                if (mobjDiag != null && mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.Black, -1);
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItems.Count = " + mobjQueueItems.Count + " -> WAITING Thread has been PULSED .. continue processing", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                                    mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.Black, -1);
                                }

                                // found .. start processing it all .. returns to start while loop again
                                continue;
                            }
                        }
                        catch (Exception e)
                        {
                            if (mobjDiag != null && mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false);
                            }
                        }
                        finally
                        {
                            // just to make sure it doesn't throw an exception below this in the future
                            mblnWorkerEnteredWaitState = false;

                            // signal that we've left the critical section of data
                            Monitor.Exit(mobjLockObject);
                        }

                        // returns to start while loop again
                        continue;
                    }


                    // PROCESS the First queue item object in the Collection
                    // NOTE: go into this part of the code if the CQueueItems.Count > 0

                    if (mobjDiag != null && mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.Black, -1);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The Queue is NOT empty -> Queue Count = " + mobjQueueItems.Count + " -> Process FIRST CQueueItem in the queue.", 0, 0, false, genmTraceLineColor.Black, true, false, intManagedThreadId);
                        mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.Black, -1);
                    }

                    // find the queue item to process
                    // NOTE: mobjQueueItems inherits from CStructure
                    foreach (CQueueItem objQueueItem in mobjQueueItems.Values)
                    {
                        // The flag is reset for each queue item. Only items in the WaitingToRun or
                        // Running state get a thread; paused, stopped, suspended or failed items
                        // are skipped.
                        blnFound = false;
                        if (objQueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateWaitingToRun || objQueueItem.QueueItemRunState == genmMgrQueueItemRunState.MgrQueueItemRunStateRunning)
                        {
                            // objQueueItem is in the queue to be processed -> check if objQueueItem exists in mobjStructure

                            foreach (CQueueItemThread objQueueItemThread in this)
                            {
                                if (objQueueItemThread.QueueItem.QueueItemID == objQueueItem.QueueItemID)
                                {
                                    blnFound = true;
                                    break;
                                }
                            }

                            // The match is by QueueItemID, so each queue item has at most one
                            // CQueueItemThread in this collection.
                            if (!blnFound)
                            {
                                // create a new object to process this queueitem

                                CQueueItemThread objNewQueueItemThread = new CQueueItemThread();

                                // register the event if QueueItemThread Has finished working
                                objNewQueueItemThread.BotFinishedEvent += HandleBotFinished;

                                // registers the event if a QueueItemBotThread is Stopping (so that no new Bots will be launched)
                                objNewQueueItemThread.StopBot += HandleStopBot;

                                // registers the event if a Higher Priority Queue Item is RUNNING (so that the Lower Priority Queue Item will be Stopped and Resume working when there is no current Higher Priority Queue Item RUNNING)
                                objNewQueueItemThread.WakeLowerPriorityQueueItemsEvent += HandleWakeLowerPriorityQueueItems;

                                // registers the event if a Bot has no license
                                objNewQueueItemThread.BotMissingLicense += HandleBotMissingLicense;

                                // add synchronized CQueueItem object to Mgr CQueueItemThread Collection
                                Add(objNewQueueItemThread);

                                // start the new CQueueItemThread
                                objNewQueueItemThread.StartThread(mobjDiag, objQueueItem, mobjQueueItems, mobjBots, mobjServiceClient, mstrMgrExeVersion);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                if (mobjDiag != null && mobjDiag.IsTraceOn)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: ["
                    + e.ToString() + "]", 0, 0, true, genmTraceLineColor.Cyan, true, false);
                }
            }
            finally
            {
                objTimer = null;
            }
        }

        #endregion
    }
}
