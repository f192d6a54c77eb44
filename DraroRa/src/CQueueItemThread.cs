/*
 * Runs one queue item on its own background worker thread. The worker keeps deciding which of the
 * item's assigned bots it may take, claims each one by writing itself into the bot's
 * OwnerQueueItem, and starts a CQueueItemBotThread for it. StartThread stores the shared bot
 * table, the table of all queue items and the service client before the worker starts; because
 * those objects can change under the worker, availability and ownership are read again on every
 * pass. Between passes the worker sleeps in Monitor.Wait on mobjLockObject, and WakeThreadWorker
 * and StopThread set flags and pulse that object. On waking, the worker removes finished bot
 * threads, wakes paused ones when the item is in Resume state, and re-evaluates. Events pass
 * bot-thread notices to subscribers, ask a subscriber to stop a bot held by a lower-priority item,
 * and signal when this item has all the bots it needs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;

using FOXEnum;
using FOXCollection;
using FOXDiag;
using FOXTimer;
using FOXWin32;
using System.Reflection;

namespace DraroRa
{
    /// <summary>
    /// Expected order of use: construct it, call StartThread with the shared objects, then use
    /// WakeThreadWorker, PauseQueueItem, StopQueueItem or StopThread while the worker runs, and
    /// Dispose at the end. The public methods other than the property accessors catch the
    /// exceptions of their bodies and report them only to the trace window when tracing is on, so a
    /// caller gets no error signal back. StartThread may be called again after StopThread, because
    /// it clears the stop flag and creates a fresh worker.
    /// </summary>
    public class CQueueItemThread : IDisposable
    {
        #region Objects

        /// <summary>
        /// Trace sink. Each use is guarded by a null check and IsTraceOn, so with no CDiag or with
        /// tracing off the class runs without writing anything. StartThread assigns it and also
        /// hands it to the bot-thread collection and to each new bot thread; the Diag setter only
        /// replaces this field.
        /// </summary>
        CDiag mobjDiag;

        /// <summary>
        /// Shared table of bots, read both through an indexer (PauseQueueItem) and through Bot(id).
        /// The worker reads each bot's run state and OwnerQueueItem, and writes OwnerQueueItem when
        /// it claims a bot, so any other code holding the same table sees the claim.
        /// </summary>
        private CBots mobjBots;
        /// <summary>
        /// Table of all queue items, enumerated as DictionaryEntry pairs whose keys, as strings,
        /// are compared with QueueItemID to find this item's own entry. The worker treats the
        /// entries it meets before its own entry as the items the traces call higher priority, so
        /// the enumeration order of this collection decides which item wins a shared bot.
        /// </summary>
        private CQueueItems mobjQueueItems;
        /// <summary>
        /// The item this thread runs: its BotIDs list the bots to try, its FailedBotIDs the bots to
        /// skip, and its run state is both read and written here.
        /// </summary>
        private CQueueItem mobjQueueItem;
        /// <summary>
        /// Monitor object shared by the worker's Wait and the Pulse calls in WakeThreadWorker,
        /// StopThread and HandleBotIsReady. Pulse works only for a caller that holds the lock,
        /// which is why each of those methods enters it first.
        /// </summary>
        private Object mobjLockObject;
        /// <summary>
        /// The worker running ThreadWorker_RunQueueItem; replaced by each StartThread call and
        /// polled with IsAlive by StopThread.
        /// </summary>
        private Thread mobjThread;
        /// <summary>
        /// Used here only by PauseQueueItem; otherwise it is passed unchanged to each bot thread at
        /// launch.
        /// </summary>
        private CServiceClient mobjServiceClient;
        /// <summary>
        /// Bot threads started by this item, keyed by the bot ID as a string. The same key format
        /// is used by Add in the worker and by Remove in RemoveStoppedBotThreads, so the two must
        /// stay in step.
        /// </summary>
        private CQueueItemBotThreads mobjQueueItemBotThreads;

        #endregion

        #region Fields

        /// <summary>
        /// Stored by StartThread and handed to each bot thread the worker launches.
        /// </summary>
        private string mstrMgrExeVersion = "";

        /// <summary>
        /// Copy of the item's nickname made in StartThread and used only in trace text; together
        /// with mintQueueItemID it lets the helpers label their traces without re-reading
        /// mobjQueueItem.
        /// </summary>
        private string mstrQueueItemName = "";

        /// <summary>
        /// True only while the worker is inside its locked wait section. Callers read it without
        /// the lock to decide whether a Pulse is worth sending; a false reading means the worker is
        /// busy and will read mblnStopThread and mblnWakePending itself before it next waits.
        /// </summary>
        private bool mblnWorkerEnteredWaitState = false;
        /// <summary>
        /// Set by StopThread and cleared by StartThread. The worker reads it under the lock before
        /// waiting and again after each wake, and returns as soon as it is true.
        /// </summary>
        private bool mblnStopThread = false;
        /// <summary>
        /// Set by WakeThreadWorker and read by the worker under the lock before it waits, so a wake
        /// that came while the worker was busy (and pulsed nothing) is not lost.
        /// </summary>
        private bool mblnWakePending = false;
        /// <summary>
        /// Copy of the item's ID made in StartThread for trace text, alongside mstrQueueItemName.
        /// </summary>
        private int mintQueueItemID;
        #endregion

        #region Constructor / Destructor

        /// <summary>
        /// Creates only the lock object and the empty bot-thread collection; every other field
        /// stays unset until StartThread or the property setters fill it.
        /// </summary>
        public CQueueItemThread()
        {

            try
            {
                mobjLockObject = new Object();
                mobjQueueItemBotThreads = new CQueueItemBotThreads();
            }
            catch(Exception e) 
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }
            }
        }

        /// <summary>
        /// Guards Dispose(bool) so the cleanup runs once. It is set only after the cleanup block
        /// finishes without an exception, so a cleanup that threw is attempted again by a later
        /// call.
        /// </summary>
        private bool mblnDisposedValue = false;
        /// <summary>
        /// Shared cleanup for Dispose and the finalizer; blnDisposing only changes the trace text.
        /// Order: stop the worker and bot threads, detach this object's handlers from every bot
        /// thread and dispose the collection, drop the references, and clear the trace sink last so
        /// the exit trace can still be written.
        /// </summary>
        protected virtual void Dispose(bool blnDisposing)
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mblnDisposedValue == false)
                {
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.TraceLine_NA, intThreadID);

                        if (blnDisposing == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }
                        else
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }

                    }

                    // StopThread runs first, while mobjQueueItemBotThreads and mobjLockObject are
                    // still set, because it walks the bot threads and may need to pulse the lock.
                    if (mobjThread is object)
                    {
                        StopThread();
                    }

                    if (mobjQueueItemBotThreads is object)
                    {
                        //'V15.0.3 Use the NameObjectCollectionBase enumerator pattern
                        foreach (CQueueItemBotThread thread in mobjQueueItemBotThreads)
                        {
                            // With these handlers removed, a bot thread that is still running no
                            // longer calls back into this object through them.
                            thread.BotFinishedEvent -= RaiseBotFinishedEvent;
                            thread.BotMissingLicense -= RaiseBotMissingLicenseEvent;
                        }

                        mobjQueueItemBotThreads.Dispose();

                        // Null after disposal; a later call that enumerates the collection throws
                        // into its own catch block and only logs.
                        mobjQueueItemBotThreads = null;
                    }

                    mobjBots = null;
                    mobjQueueItems = null;
                    mobjQueueItem = null;
                    mobjLockObject = null;
                    mobjServiceClient = null;
                    // Only the reference is dropped; the thread was already asked to stop above.
                    mobjThread = null;

                    //'Update Diagnostics TraceWindow if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        //'Indicate this event is a SUBROUTINE EXIT
                        mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod(), 0, genmTraceLineColor.TraceLine_NA, intThreadID);

                    }

                    mobjDiag = null;
                }

                mblnDisposedValue = true;
            }
            catch(Exception e)
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                   0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);

                }

            }

        }
        
        /// <summary>
        /// Public entry point; GC.SuppressFinalize keeps the finalizer from running the cleanup a
        /// second time for this object.
        /// </summary>
        public void Dispose()
        {
            try
            {
                Dispose(true);
                GC.SuppressFinalize(this);

            }
            catch(Exception e)
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                  0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

            }
        }


        /// <summary>
        /// Runs Dispose(false) when the object is collected without an explicit Dispose; the
        /// cleanup steps are the same as for Dispose(true).
        /// </summary>
        ~CQueueItemThread()
        {
            try
            {
                Dispose(false);
            }
            catch (Exception e)
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                  0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

            }

        }

        #endregion

        #region Properties

        public CBots Bots
        {
            get
            {
                return mobjBots;
            }

            set
            {
                mobjBots = value;
            }

        }

        /// <summary>
        /// Setting this does not update the bot-thread collection's Diag; only StartThread does
        /// that.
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

        public String MgrExeVersion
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

        public CQueueItem QueueItem
        {
            get
            {
                return mobjQueueItem;
            }

            set
            {
                mobjQueueItem = value;
            }

        }

        /// <summary>
        /// Read-only: the collection is created in the constructor and only its contents change
        /// afterwards.
        /// </summary>
        public CQueueItemBotThreads QueueItemBotThreads
        {
            get
            {
                return mobjQueueItemBotThreads;
            }
        }

        public CQueueItems QueueItems
        {
            get
            {
                return mobjQueueItems;
            }

            set
            {
                mobjQueueItems = value;
            }

        }

        public CServiceClient ServiceClient
        {
            get
            {
                return mobjServiceClient;
            }

            set
            {
                mobjServiceClient = value;
            }

        }

        /// <summary>
        /// The current worker thread, or null before the first StartThread and after Dispose.
        /// </summary>
        public Thread Thread
        {
            get
            {
                return mobjThread;
            }

        }

        #endregion

        #region Methods

        /// <summary>
        /// Asks the service client to pause the bot behind each bot thread of this item. The result
        /// only decides the trace text; the bot threads themselves are not touched here. The loop
        /// is inside the try, so an exception on one bot ends the loop for the remaining bots.
        /// </summary>
        public void PauseQueueItem()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.TraceLine_NA, intThreadID);
                }

                //'ITERATE through all the FoxBot Client Connections associated with this QueueItem
                //'V15.0.3 Use the NameObjectCollectionBase enumerator pattern
                foreach (CQueueItemBotThread objQueueItemBotThread in mobjQueueItemBotThreads)
                {
                    int intBotID = 0;
                    CBot objBot;

                    intBotID = objQueueItemBotThread.Bot.BotID;
                    // The bot is looked up in the shared table by the ID of the bot held by the
                    // thread, so the pause call gets the table's object.
                    objBot = mobjBots[intBotID];

                    // PauseRunningBot takes the bot by ref; the traces that follow read
                    // BotRunState and BotRunState_Detail from objBot, so they show whatever state
                    // the call left in it.
                    if (mobjServiceClient.PauseRunningBot(ref objBot) == true)
                    {
                        //'V15.0.2 Update Diagnostics TraceWindow if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The Call to mobjServiceClient.PauseRunningBot(" + objBot.BotID + ", " + objBot.BotComputerName + ") -> Was SUCCESSFUL in Pausing the Bot Runstate -> " + objBot.BotRunState.ToString() + ", Bot.Runstate_Detail -> " + objBot.BotRunState_Detail.ToString() + ".",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }
                    }
                    else
                    {
                        //'V15.0.2 Update Diagnostics TraceWindow if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The Call to mobjServiceClient.PauseRunningBot(" + objBot.BotID + ", " + objBot.BotComputerName + ") -> FAILED TO Pause the BotRunstate -> " + objBot.BotRunState.ToString() + ", Bot.Runstate_Detail -> " + objBot.BotRunState_Detail.ToString() + ".",
                                                  0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                        }

                    }

                }

            }
            catch (Exception e)
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                }
            }
            finally
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    //'Exit Routine
                    mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod(), 0, genmTraceLineColor.TraceLine_NA, intThreadID);

                }
            }
        }

        /// <summary>
        /// Removes and disposes each bot thread whose Thread has reached Stopped, which frees that
        /// bot's key in the collection. The worker calls it after every wake, before it
        /// re-evaluates the bots.
        /// </summary>
        public void RemoveStoppedBotThreads()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            string strKey = "";
            bool blnRestartCollectionEnumeration = false;

            try
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    //'Indicate this event is a SUBROUTINE ENTRY
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(),
                                          "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                          0, genmTraceLineColor.TraceLine_NA, intThreadID
                                          );
                }

                // The collection is walked again from the start after every removal, and the loop
                // ends only after a full pass finds no stopped thread. Example: threads for bots
                // 4, 5 and 6, with 5 and 6 stopped. Pass one removes 5, pass two removes 6, and
                // pass three finds nothing, so n stopped threads cost n+1 passes.
                do
                {
                    blnRestartCollectionEnumeration = false;
                    //' V15.0.3 Use the NameObjectCollectionBase enumerator pattern
                    foreach (CQueueItemBotThread objQueueItemBotThread in mobjQueueItemBotThreads)
                    {
                        // ThreadState is a flag set, so the Stopped bit is tested with a mask; a
                        // thread reporting Background together with Stopped still counts.
                        if ((objQueueItemBotThread.Thread.ThreadState & System.Threading.ThreadState.Stopped) == System.Threading.ThreadState.Stopped)
                        {
                            //'Update Diagnostics TraceWindow if enabled
                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")" + " -> Found a Bot Thread that has been STOPPED -> Bot(" + objQueueItemBotThread.Bot.BotID + "," + objQueueItemBotThread.Bot.BotComputerName + ") -> ThreadState(" + objQueueItemBotThread.Thread.ThreadState.ToString() + ") -> Remove Bot Thread from Collection!",
                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                            }

                            // The key is read before Dispose and uses the same bot-ID string
                            // format as the Add in the worker.
                            strKey = objQueueItemBotThread.Bot.BotID.ToString();

                            //'Before Removing the Bot Thread, Call the Standard Dispose method to destroy any references to external objects
                            objQueueItemBotThread.Dispose();
                            //'V15.0.3 Remove the item from the Current Collection
                            mobjQueueItemBotThreads.Remove(strKey);
                            //' Force the collection to reload with the updated Collection
                            blnRestartCollectionEnumeration = true;
                            // Leaves the foreach at once so the enumerator never advances over the
                            // changed collection; blnRestartCollectionEnumeration sends control
                            // back to the top of the do loop.
                            break;
                        }
                    }
                }
                while (blnRestartCollectionEnumeration == true);

            }
            catch (Exception e)
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                          "Error: [" + e.ToString() + "] -> " + "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                }

            }
            finally
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    //'Indicate this event is a SUBROUTINE EXIT
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(),
                                          "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                          0, genmTraceLineColor.TraceLine_NA, intThreadID
                                          );
                }

            }
        }

        /// <summary>
        /// Wakes every bot thread that looks paused, then sets the item's run state to Initialized
        /// whether or not any thread was woken. The worker calls this after a wake when the item's
        /// state is Resume, so changing the state means a following wake does not resume again.
        /// Initialized is also the state other items' workers test when deciding whether this item
        /// reserves a shared bot.
        /// </summary>
        public void ResumePausedBotThreads()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    //'Indicate this event is a SUBROUTINE ENTRY
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(),
                                          "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ") QueueItemRunstate -> " + mobjQueueItem.QueueItemRunState.ToString(),
                                          0, genmTraceLineColor.TraceLine_NA, intThreadID
                                          );
                }

                //'V15.0.3 Use the NameObjectCollectionBase enumerator pattern
                foreach (CQueueItemBotThread objQueueItemBotThread in mobjQueueItemBotThreads)
                {
                    // Exact comparison, not a mask: a bot thread counts as paused only when its
                    // state is precisely Background plus WaitSleepJoin. A thread that is not a
                    // background thread, or that carries any other flag, is left alone.
                    if (objQueueItemBotThread.Thread.ThreadState == (System.Threading.ThreadState.Background | System.Threading.ThreadState.WaitSleepJoin))
                    {
                        //'Update Diagnostics TraceWindow if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                                  "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")" + " -> Found a Bot Thread that has been Paused -> Bot(" + objQueueItemBotThread.Bot.BotID + "," + objQueueItemBotThread.Bot.BotComputerName + ") -> ThreadState(" + objQueueItemBotThread.Thread.ThreadState.ToString() + ") -> call objQueueItemBotThread.WakeBotThread()!",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }

                        // WakeBotThread belongs to the bot thread; this loop only selects which
                        // threads get it.
                        objQueueItemBotThread.WakeBotThread();
                    }
                }

                //'V15.0.0 Moved to here to ensure UI and Service share the same Queue Item Runstate
                mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.QueueItemRunState_Initialized;

                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(),
                                          "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ") QueueItemRunstate -> " + mobjQueueItem.QueueItemRunState.ToString(),
                                          0, genmTraceLineColor.TraceLine_NA, intThreadID
                                          );
                }

            }
            catch (Exception e)
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                          "Error: [" + e.ToString() + "] -> " + "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                }
            }
            finally
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    //'Indicate this event is a SUBROUTINE EXIT
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(),
                                          "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                          0, genmTraceLineColor.TraceLine_NA, intThreadID
                                         );
                }

            }
        }
        /// <summary>
        /// Stores the shared objects, checks the required ones for null and, if all are set,
        /// creates and starts a new worker. The fields are assigned before the check, so after a
        /// rejected call they hold the null inputs. Calling this while an earlier worker is still
        /// alive replaces mobjThread, after which StopThread polls only the new worker.
        /// </summary>
        public void StartThread(CDiag objDiag, CQueueItem objQueueItem, CQueueItems objQueueItems,
                                CBots objBots, CServiceClient objServiceClient, String strMgrExeVersion)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.TraceLine_NA;

            try
            {
                mobjDiag = objDiag;
                mobjQueueItem = objQueueItem;

                // Passes the trace sink to the bot-thread collection, which the Diag property
                // setter does not do.
                mobjQueueItemBotThreads.Diag = objDiag;

                mobjBots = objBots;
                mobjQueueItems = objQueueItems;
                mobjServiceClient = objServiceClient;

                mstrMgrExeVersion = strMgrExeVersion;

                // objDiag and strMgrExeVersion are not checked. A null among the others returns
                // before any thread is created and leaves mobjThread as it was.
                if (objQueueItem is null || objQueueItems is null || objBots is null || objServiceClient is null)
                {
                    //'Update Diagnostics Debugging window if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> Invalid incoming Param -> Abort!",
                                              0, 0, false, enmTraceLineColor, true);
                    }

                    return;
                }

                // Copies used by trace text in the worker and in the helpers.
                mintQueueItemID = mobjQueueItem.QueueItemID;
                mstrQueueItemName = mobjQueueItem.Nickname;

                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "Processing CQueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ") -> Start NEW Thread",
                                          0, enmTraceLineColor, -1);

                }

                //'Reset Stop Flag ..  in case this is a Thread restart from a previously Stopped thread
                mblnStopThread = false;

                // The worker entry point is ThreadWorker_RunQueueItem; nothing runs on the new
                // thread until Start below.
                mobjThread = new Thread(ThreadWorker_RunQueueItem);

                // A background thread does not keep the process alive on its own, so the host can
                // exit even while the worker sits in Monitor.Wait.
                mobjThread.IsBackground = true;

                // Apartment state can only be set before Start; setting it on a started thread
                // throws.
                mobjThread.SetApartmentState(ApartmentState.STA);

                // Cleared before Start so that a Wake or Stop arriving during start-up does not
                // pulse a worker that is not yet waiting. The worker reads the stop and wake flags
                // itself before its first wait.
                mblnWorkerEnteredWaitState = false;

                mobjThread.Start();

            }
            catch (Exception e)
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Processing CQueueItem(" + objQueueItem.QueueItemID + ") -> Error: [" + e.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);

                }
            }

            finally
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), "Processing CQueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                          0, enmTraceLineColor, -1);
                }
            }
        }

        /// <summary>
        /// Hands the stop to the bot-thread collection through ClearCollection(true); the
        /// queue-item worker itself is not stopped here, StopThread does that.
        /// </summary>
        public void StopQueueItem()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    //'Indicate this event is a SUBROUTINE ENTRY
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.TraceLine_NA, intThreadID);
                }

                mobjQueueItemBotThreads.ClearCollection(true);

            }
            catch (Exception e) 
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                }

            }

            finally
            {
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.TraceLine_NA, intThreadID);

                }

            }
        }

        /// <summary>
        /// Stops every bot thread, then ends the worker. It returns at once if there is no worker,
        /// or if the worker has not started or has already ended. Otherwise it sets mblnStopThread,
        /// pulses the lock when the worker is waiting, and polls IsAlive for up to 60 seconds while
        /// pumping Windows messages. If the worker is still alive after that, it calls Abort. The
        /// caller is blocked for that whole time.
        /// </summary>
        public void StopThread()
        {
            try
            {
                // Each bot thread is stopped before the queue-item worker, whatever state the
                // worker is in, including when the early return below is taken.
                foreach (CQueueItemBotThread objBotThread in mobjQueueItemBotThreads)
                {
                    objBotThread.StopThread();
                }

                // These are exact ThreadState comparisons. A worker whose state combines one of
                // these values with another flag does not match and goes on to the stop sequence
                // below. If that worker has already ended, IsAlive is false, the polling loop
                // exits at once, and the success trace is written.
                if (mobjThread is null || mobjThread is object && (mobjThread.ThreadState == ThreadState.Unstarted || mobjThread.ThreadState == ThreadState.Aborted || mobjThread.ThreadState == ThreadState.Stopped))
                {
                    //'Update Diagnostics Debugging window if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        if (mobjThread is object)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> mobjThread.ThreadState = " + mobjThread.ThreadState.ToString() + " -> Thread is ALREADY STOPPED! -> Exit Function",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                        }
                        else
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> NO Thread to STOP! -> mobjThread Is NOTHING -> Exit Function",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                        }
                    }

                    return;
                }

                //'If the main Queue Item thread is busy because it is WAITING on all Bots to be available for use
                //'  by other Queue Items then it is in a Lock waiting to be PULSED to become unlocked
                //'  We must handle this scenario where the Queue Item Thread is Locked, first PULSE the Lock, 
                //'  then the Thread Procedure will check for this Terminated state in the loop where it was waiting

                //'Inform the Main/Wait Thread that it should Stop in lieu of normal processing via global Flag
                mblnStopThread = true;

                // Only pulse when the worker is actually blocked in Monitor.Wait. If it is busy
                // evaluating bots, it sees mblnStopThread before its next wait.
                if (mblnWorkerEnteredWaitState == true)
                {
                    //'Update Diagnostics Debugging window if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_NA);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> mblnWorkerEnteredWaitState = True -> PULSE the Lock Object to RELEASE the Lock and TERMINATE the STA ThreadWorker funct!",
                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_NA);
                    }

                    try
                    {

                        // Entering the lock is required before Pulse. It also makes this call wait
                        // until the worker has released the lock by entering Monitor.Wait, so the
                        // pulse reaches a thread that is already waiting.
                        Monitor.Enter(mobjLockObject);
                        try
                        {
                            // This is the only Wait on this object in the class, so the pulse
                            // wakes the worker. A pulse with nobody waiting is dropped, which is
                            // why mblnStopThread is set before this point.
                            Monitor.Pulse(mobjLockObject);
                        }
                        finally
                        {
                            Monitor.Exit(mobjLockObject);
                        }
                    }
                    catch(Exception e)
                    {
                        //'Update Diagnostics Debugging window if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_Error);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> Error: [" + e.ToString() + "] -> After trying to PULSE the Lock Object to UNPause it!",
                                                  0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_Error);
                        }
                    }
                }
                else
                {
                    //'Update Diagnostics Debugging window if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_NA);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> mblnWorkerEnteredWaitState = False -> Thread is NOT Locked",
                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_NA);
                    }
                }

                //'V15.0.3 After we first attempt to get the Lock to PULSE and close, we then must allow the Thread time to attempt to self terminate/close
                //'The worker has the Flag Set mblnStopThread to notify closure after Wait LockObject release, but we must give it time to respond to this event
                //'If the wait fails then we delve into killing the thread

                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.TraceLine_NA);
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> Start WAITING for mobjThread to STOP!",
                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                    mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.TraceLine_NA);
                }

                double dblCutoff;
                CHighPerformanceTimer Timer;
                CHighPerformanceTimer DebugTimer;
                String strReturn = "";

                // Grace period of 60000 ms, one minute, for the worker to notice mblnStopThread
                // and return on its own.
                dblCutoff = 60000;   //'msec
                Timer = new CHighPerformanceTimer();
                DebugTimer = new CHighPerformanceTimer();
                // Elapsed time for the cutoff is measured from this StartTimer call.
                Timer.StartTimer();

                // The loop polls IsAlive with no sleep, so it keeps a core busy for as long as
                // the worker takes to stop, up to the cutoff.
                while (mobjThread.IsAlive)
                {
                    //'Protected loop from hanging
                    if (Timer.GetElapsedMillisecs(false, ref strReturn) > dblCutoff)
                    {
                        break;
                    }

                    // Processes pending Windows messages for the calling thread on each turn, so a
                    // UI thread calling StopThread keeps responding while it waits.
                    Application.DoEvents();
                }

                // Still alive after the cutoff means the worker has not returned through either of
                // its stop checks within that minute.
                if (mobjThread.IsAlive)
                {
                    //'Update Diagnostics Debugging window if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.TraceLine_NA);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> Timer EXPIRED (after Waiting for " + dblCutoff + " ms) -> Thread is STILL RUNNING -> FORCE the Thread to STOP -> Call mobjThread.Abort()",
                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                        mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.TraceLine_NA);
                    }

                    // This is the last step: a second poll of 50 ms only decides which trace is
                    // written, and the method returns either way.
                    mobjThread.Abort();   //'FORCE THE WORKER THREAD TO STOP"

                    dblCutoff = 50;   //'msec
                    Timer.StartTimer();

                    while (mobjThread.IsAlive)
                    {
                        //'Protected loop from hanging
                        if (Timer.GetElapsedMillisecs(false, ref strReturn) > dblCutoff)
                        {
                            break;
                        }

                        Application.DoEvents();
                    }

                    // Only the trace differs between these two branches; nothing further is done
                    // if the thread is still alive.
                    if (!mobjThread.IsAlive)
                    {
                        //'Update Diagnostics Debugging window if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.TraceLine_NA);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> THREAD STOPPED",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                        }

                    }
                    else
                    {
                        //'Update Diagnostics Debugging window if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.TraceLine_NA);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> TIMEOUT has been reached (" + dblCutoff.ToString() + "ms) but it is EXPECTED to be ABORTED",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                        }
                    }
                }
                else
                {
                    //'Update Diagnostics Debugging window if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceDivider("<>", 0, 100, genmTraceLineColor.TraceLine_NA);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> Thread has been SUCCESSFULLY STOPPED!",
                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                        mobjDiag.AddTraceDivider("<>", 0, 100, genmTraceLineColor.TraceLine_NA);
                    }

                }

            }
            catch (Exception e)
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + ") -> Error: [" + e.ToString() + "]",
                                          5, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

            }
        }

        /// <summary>
        /// Pulses the worker so it re-evaluates the bots. When the worker is not waiting, the wake
        /// is remembered and the worker re-evaluates instead of its next wait.
        /// </summary>
        public void WakeThreadWorker()
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.TraceLine_NA;
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                // Set before the wait flag is read and without the lock. If the worker is busy, it
                // sees this flag under the lock before its next wait and re-evaluates instead of
                // sleeping; the worker clears it after each wake.
                mblnWakePending = true;

                //'If the QueueItem thread is busy because it is WAITING on all Bots to be available for use by other Queue Items then
                //'   it is in a Lock waiting to be PULSED to become unlocked
                if (mblnWorkerEnteredWaitState == true)
                {
                    //'Update Diagnostics Debugging window if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_NA);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnWorkerEnteredWaitState = True -> mobjQueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ") -> PULSE the Lock Object to UNPause it!",
                                              0, 0, false, enmTraceLineColor, true, false, intThreadID);
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_NA);
                    }

                    try
                    {
                        // Same pulse sequence as in StopThread. Taking the lock first makes this
                        // call wait until the worker is inside Monitor.Wait, so the pulse is not
                        // lost.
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
                    catch(Exception e)
                    {
                        //'Update Diagnostics Debugging window if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_Error);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> '" + e.ToString() + "' -> After trying to PULSE the Lock Object to UNPause it! -> " + "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                              0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_Error);
                        }
                    }
                }
            }
            catch (Exception e) 
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                          "Error: [" + e.ToString() + "] -> " + "QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Raised with this object as sender and EventArgs.Empty each time one of this item's bot
        /// threads raises its own BotFinishedEvent.
        /// </summary>
        public event EventHandler BotFinishedEvent;

        /// <summary>
        /// Raised by the worker before it claims a bot that another queue item owns. The arguments
        /// carry that owner's QueueItemID and the bot ID, so a subscriber can stop the bot for that
        /// owner.
        /// </summary>
        public event EventHandler<QueueItemEventArgs> StopBot;

        //'V15.0.0 using CUSTOM EventArgs signature - QueueItemEventArgs - to pass Owner QueueItemID
        //'Raise this event from this subprocess and handle it on the SERVICE side to wake lower priority queue items
        public event EventHandler<QueueItemEventArgs> WakeLowerPriorityQueueItemsEvent;

        /// <summary>
        /// Forwards the bot-name string from a bot thread's BotMissingLicense, with this object as
        /// sender.
        /// </summary>
        public event EventHandler<string> BotMissingLicense;

        #endregion

        #region Threads

        /// <summary>
        /// Returns true when each bot in the item's BotIDs already has an OwnerQueueItem, and false
        /// at the first bot that has none. It looks only at ownership, not at bot threads, and any
        /// owner counts, not only this item. An empty BotIDs list and a null queue item both give
        /// true. An exception, such as Bot(id) returning null, gives false.
        /// </summary>
        private bool AllBotsHaveRunningThreads()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            bool blnReturn = true;

            try
            {
                //'V15.0.3 94Bugs  NRE during mobjQueueItem property access 
                if ((mobjQueueItem is null))
                {
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return = " + blnReturn.ToString() + " -> mobjQueueItem == null",
                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                    }

                    return blnReturn;
                }

                foreach (int intBotID in mobjQueueItem.BotIDs)
                {
                    // Bot(id) is called again for each access, so each read sees the table's
                    // current object.
                    if (mobjBots.Bot(intBotID).OwnerQueueItem is null)
                    {
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found unused Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") -> QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }

                        blnReturn = false;
                        break;
                    }
                }

                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return = " + blnReturn.ToString() + " -> QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")",
                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                }

                return blnReturn;
            }
            catch (Exception e) 
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

                return false;
            }
        }

        /// <summary>
        /// Linear scan of the item's FailedBotIDs; returns true if intBotID appears there. A null
        /// or empty list gives false, and so does any exception, so a bot whose check throws is
        /// treated as not failed.
        /// </summary>
        private bool BotFailedOnPreviousAttempt(int intBotID)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.TraceLine_NA;
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                //'Check to see if the Bot was flagged as failed in a previous attempt
                if (mobjQueueItem.FailedBotIDs is object && mobjQueueItem.FailedBotIDs.Count > 0)
                {
                    foreach (int intFailedBotID in mobjQueueItem.FailedBotIDs)
                    {
                        if (intFailedBotID == intBotID)
                        {
                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is NOT AVAILABLE it has FAILED in a PREVIOUS attempt, the Bot Runstate is -> " + mobjBots.Bot(intBotID).BotRunState.ToString() + " The Bot Detail is -> " + mobjBots.Bot(intBotID).BotRunState_Detail.ToString() + ".",
                                                      0, 0, false, enmTraceLineColor, true, false, intThreadID);
                            }

                            return true;
                        }
                    }
                }

                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is AVAILABLE it has NOT FAILED in a PREVIOUS attempt, the Bot Runstate is -> " + mobjBots.Bot(intBotID).BotRunState.ToString() + " The Bot Detail is -> " + mobjBots.Bot(intBotID).BotRunState_Detail.ToString() + ".",
                                          0, 0, false, enmTraceLineColor, true, false, intThreadID);

                }

                return false;
            }
            catch(Exception e)
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

                return false;
            }
        }

        /// <summary>
        /// Returns true only when every bot in BotIDs is either missing from mobjBots (Bot returns
        /// null) or in the Error run state; the first bot in any other state makes it false.
        /// Example: bots 1 and 2 both in Error gives true, while bot 1 in Error and bot 2 Idle
        /// gives false at bot 2. An empty BotIDs list gives true and a null queue item gives false.
        /// </summary>
        private bool CheckAllBotsAreErrored()
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.TraceLine_NA;
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            CBot objBot = null;
            bool blnReturn = false;
            bool blnDetectedCollectionMoveNextError = false;
            int intAttempt = 0;

            try
            {
                //' V15.0.3 94Bugs  NRE during mobjQueueItem property access 
                if (mobjQueueItem is null)
                {
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return = " + blnReturn.ToString() + " -> mobjQueueItem == null",
                                              0, 0, false, enmTraceLineColor, true, false, intThreadID);
                    }

                    return blnReturn;
                }

                // The pass is run again only when it was ended by a "collection was modified"
                // error thrown from MoveNext, which the code takes to mean the collection was
                // changed during the foreach. There is no retry limit, and intAttempt only numbers
                // the retries in the trace.
                while (true)
                {
                    try
                    {
                        {
                            blnDetectedCollectionMoveNextError = false;
                            // Reset to true on each pass so a retry starts with a fresh answer; it
                            // becomes false only at the first bot that is present and not in
                            // Error.
                            blnReturn = true;

                            foreach (int intBotID in mobjQueueItem.BotIDs)
                            {
                                //'Refresh the object to get the latest
                                objBot = mobjBots.Bot(intBotID);
                                // A bot ID with no entry in the table does not stop the result
                                // from being true.
                                if (objBot is null)
                                {
                                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot (" + intBotID.ToString() + ") does not exist!",
                                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                                    }
                                }
                                else if (objBot.BotRunState == genmBotRunState.BotRunState_Error)
                                {
                                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is NOT AVAILABLE, the Bot Runstate is -> " + mobjBots.Bot(intBotID).BotRunState.ToString() + " The Bot Detail is -> " + mobjBots.Bot(intBotID).BotRunState_Detail.ToString() + ".",
                                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                                    }
                                }
                                else
                                {
                                    // The first bot that exists and is not in Error settles the
                                    // answer; the break skips the rest.
                                    blnReturn = false;
                                    break;
                                }
                            }
                        }
                    }
                    catch (Exception e) 
                    {
                        //'Update Diagnostics Debugging window if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "] -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                  0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                        }

                        // The error is recognised by its text: both the message and "MoveNext"
                        // from the stack trace must appear in ToString(). Any other exception ends
                        // the loop, and the method returns whatever blnReturn held when the
                        // exception was thrown.
                        if (e.ToString().Contains("System.InvalidOperationException: Collection was modified; enumeration operation may not execute") && e.ToString().Contains("MoveNext"))
                        {
                            //' This is a timing problem where the Collection is being refreshed while we are still 
                            //' Moving Next, we must restart the enumeration
                            blnDetectedCollectionMoveNextError = true;

                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Detected Special Error when using MoveNext while looping through mobjQueueItems -> Set blnDetectedCollectionMoveNextError = True",
                                                      0, 0, false, enmTraceLineColor, true, false, intThreadID);
                            }
                        }
                    }

                    if (!blnDetectedCollectionMoveNextError)
                    {
                        break;
                    }
                    else
                    {
                        //' Loop back to Try block to RE-Evaluate the Bots
                        intAttempt = intAttempt + 1;
                        if (mobjDiag is object)
                        {
                            if (mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> blnDetectedCollectionMoveNextError = True -> RETRY Bot Check -> ReTry #" + intAttempt,
                                                      0, 0, false, enmTraceLineColor, true, false, intThreadID);
                            }
                        }
                    }
                }

                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return = " + blnReturn.ToString() + " -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                          0, 0, false, enmTraceLineColor, true, false, intThreadID);
                }

                return blnReturn;
            }
            catch (Exception e) 
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "] -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

                return blnReturn;
            }
        }

        /// <summary>
        /// Returns true as soon as one assigned bot could be launched for this item. It returns
        /// false when none can, when the item is null, or when the item already uses its maximum
        /// number of bots. A bot is skipped when its run state is not an available one, when it
        /// failed before, or when the walk over mobjQueueItems stops before reaching this item's
        /// own entry. The worker repeats the same walk to actually claim bots, so both walks must
        /// keep the same rules.
        /// </summary>
        private bool CheckForAvailableBots()
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.TraceLine_NA;
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            CQueueItem objCurrQueueItem = null;
            CQueueItem objOwnerQueueItem = null;
            bool blnReturn = false;
            bool blnDetectedCollectionMoveNextError = false;
            int intAttempt = 0;

            try
            {
                //' V15.0.3 94Bugs  NRE during mobjQueueItem property access 
                if (mobjQueueItem is null)
                {
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return = " + blnReturn.ToString() + " -> mobjQueueItem == null",
                                              0, 0, false, enmTraceLineColor, true, false, intThreadID);
                    }

                    return blnReturn;
                }

                //' V15.0.3 Updated mobjQueueItem.UsingMaxNumberOfBotsNeeded() to use the local count of Bots to Determine Completion
                if (mobjQueueItem.UsingMaxNumberOfBotsNeeded() == true)
                {
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "UsingMaxNumberOfBotsNeeded = True -> Return False -> QueueItem(" + mobjQueueItem.QueueItemID + ", " + mstrQueueItemName + ")",
                                              0, 0, false, enmTraceLineColor, true, false, intThreadID);
                    }

                    // Already at the maximum: report no available bots, so the worker waits
                    // instead of looking for more.
                    return blnReturn;
                }

                while (true)
                {
                    try
                    {
                        {
                            blnDetectedCollectionMoveNextError = false;

                            foreach (int intBotID in mobjQueueItem.BotIDs)
                            {
                                //' V15.0.3 Check to see if Bot is Available by RunState only
                                if (IsBotAvailableByRunState(mobjBots.Bot(intBotID)) == false)
                                {
                                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is NOT AVAILABLE, the Bot Runstate is -> " + mobjBots.Bot(intBotID).BotRunState.ToString() + " The Bot Detail is -> " + mobjBots.Bot(intBotID).BotRunState_Detail.ToString() + ".",
                                                              0, 0, false, enmTraceLineColor, true);
                                    }
                                }
                                else if (BotFailedOnPreviousAttempt(intBotID) == false)
                                {
                                    // The owner is read once here and compared by QueueItemID in
                                    // the walk below; code elsewhere can change it before the walk
                                    // ends.
                                    objOwnerQueueItem = mobjBots.Bot(intBotID).OwnerQueueItem;
                                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                    {
                                        if (!(objOwnerQueueItem is null))
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ") -> OwnerQueueItem is SOMETHING -> OwnerQueueItem(" + objOwnerQueueItem.QueueItemID + "," + objOwnerQueueItem.Nickname + ")",
                                                                  0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                        else
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ") -> OwnerQueueItem is NULL",
                                                                  0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                    }

                                    // Walks the queue items in the table's order, and entries
                                    // before this item's own entry can take the bot away. The bot
                                    // is skipped if one of them already owns it, or, when the bot
                                    // has no owner, if one of them lists it, is Initialized and is
                                    // still below its maximum. Example: with order 10, 20, 30 and
                                    // this item 20, a bot owned by 30 passes entry 10 and reaches
                                    // 20, giving true. A bot owned by 10 stops at entry 10 and is
                                    // skipped.
                                    foreach (DictionaryEntry dictItem in mobjQueueItems)
                                    {
                                        //' Only key on the Queue Item we are Currently Running
                                        if (dictItem.Key.ToString() == mobjQueueItem.QueueItemID.ToString())
                                        {
                                            //' Check to see if Bot is in use with Bot Running Thread
                                            if (mobjQueueItemBotThreads.BotHasRunningBotThread(intBotID) == true)
                                            {
                                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is ALREADY in use by THIS Queue Item",
                                                                          0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                                }

                                                // This item already runs a bot thread on this bot,
                                                // so the bot is not counted; the break moves on to
                                                // the next bot.
                                                break;
                                            }

                                            //' Bot is being used by a LOWER PRIORITY Queue Item
                                            if (mobjBots.Bot(intBotID).OwnerQueueItem is object)
                                            {
                                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") being used by LOWER Priority QueueItem(" + mobjBots.Bot(intBotID).OwnerQueueItem.QueueItemID + ", " + mobjBots.Bot(intBotID).OwnerQueueItem.Nickname + ") -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                                          0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                                }

                                                // The bot is owned by an item met after this one in
                                                // the walk. It still counts as available, because
                                                // the worker raises StopBot for that owner before
                                                // claiming it.
                                                return true;
                                            }

                                            //' Bot is available for launch
                                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is AVAILABLE -> Return True",
                                                                      0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                            }

                                            // No owner, and no earlier item reserves it.
                                            return true;
                                        }

                                        // Entries other than this item's own are cast to
                                        // CQueueItem; a value of another type would throw into the
                                        // catch below.
                                        objCurrQueueItem = (CQueueItem)dictItem.Value;
                                        if (objOwnerQueueItem is object)
                                        {
                                            // The bot is owned by an item met earlier in the walk,
                                            // so this item leaves it to that owner.
                                            if (objOwnerQueueItem.QueueItemID == objCurrQueueItem.QueueItemID)
                                            {
                                                //'Skip this Bot and examine the next Bot in the list
                                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ").OwnerQueueItem == objQueueItem (" + objCurrQueueItem.QueueItemID + "," + objCurrQueueItem.Nickname + ") with Higher Priority -> Skip this Bot -> Examine Next Bot",
                                                                          0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                                }

                                                break;
                                            }

                                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ").OwnerQueueItem (" + objOwnerQueueItem.QueueItemID + "," + objOwnerQueueItem.Nickname + ") != objQueueItem (" + objCurrQueueItem.QueueItemID + "," + objCurrQueueItem.Nickname + ") with Higher Priority -> Keep examining Queue Items for this Bot",
                                                                      0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                            }
                                        }
                                        else
                                        {
                                            //'V15.0.3 Reserve the BOTS if another active Queue Item has a HIGHER priority
                                            if (objCurrQueueItem.BotIDs.Contains(intBotID) && objCurrQueueItem.QueueItemRunState == genmMgrQueueItemRunState.QueueItemRunState_Initialized
                                                && objCurrQueueItem.UsingMaxNumberOfBotsNeeded() == false)
                                            {
                                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is RESERVED for Higher Priority QueueItem(" + objCurrQueueItem.QueueItemID + ", " + objCurrQueueItem.Nickname + ")",
                                                                          0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                                }

                                                // The bot is free, but an earlier item that lists it
                                                // is Initialized and still short of its maximum, so
                                                // the bot is left for that item.
                                                break;
                                            }

                                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ") -> Skip Current objQueueItem(" + objCurrQueueItem.QueueItemID + "," + objCurrQueueItem.Nickname + ") -> objQueueItem.QueueItemRunState(" + objCurrQueueItem.QueueItemRunState.ToString() + ") -> objQueueItem.UsingMaxNumberOfBotsNeeded(" + objCurrQueueItem.UsingMaxNumberOfBotsNeeded().ToString() + ") -> Keep examining Queue Items for this Bot",
                                                                      0, 0, false, enmTraceLineColor, true, false, intThreadID);
                                            }
                                        }

                                    }     //'For Each dictItem In mobjQueueItems
                                }

                            }     //'For Each intBotID In mobjQueueItem.BotIDs

                        }

                    }
                    catch (Exception e) 
                    {
                        //'Update Diagnostics Debugging window if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "] -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                  0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                        }

                        // Same text match as in CheckAllBotsAreErrored: only this error leads to a
                        // retry, and any other exception returns the current blnReturn.
                        if (e.ToString().Contains("System.InvalidOperationException: Collection was modified; enumeration operation may not execute") && e.ToString().Contains("MoveNext"))
                        {
                            //' This is a timing problem where the Collection is being refreshed while we are still 
                            //' Moving Next, we must restart the enumeration
                            blnDetectedCollectionMoveNextError = true;

                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Detected Special Error when using MoveNext while looping through mobjQueueItems -> Set blnDetectedCollectionMoveNextError = True",
                                                      0, 0, false, enmTraceLineColor, true, false, intThreadID);
                            }
                        }
                    }

                    if (blnDetectedCollectionMoveNextError == false)
                    {
                        break;
                    }
                    else
                    {
                        //' Loop back to Try block to RE-Evaluate the Bots
                        intAttempt = intAttempt + 1;
                        if (mobjDiag is object)
                        {
                            if (mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> blnDetectedCollectionMoveNextError = True -> RETRY Bot Check -> ReTry #" + intAttempt,
                                                      0, 0, false, enmTraceLineColor, true, false, intThreadID);
                            }
                        }
                    }

                }

                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return = " + blnReturn.ToString() + " -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                          0, 0, false, enmTraceLineColor, true, false, intThreadID);
                }

                return blnReturn;
            }
            catch (Exception e) 
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "] -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

                return blnReturn;
            }
        }

        /// <summary>
        /// Pulses the worker when it is waiting, like WakeThreadWorker, but without setting
        /// mblnWakePending. A call that arrives while the worker is busy therefore has no effect on
        /// it. Its signature fits an EventHandler subscription.
        /// </summary>
        private void HandleBotIsReady(object sender, EventArgs e)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.TraceLine_NA;
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                //'If the QueueItem thread is busy because it is WAITING on all Bots to be available for use by other Queue Items then
                //'   it is in a Lock waiting to be PULSED to become unlocked
                if (mblnWorkerEnteredWaitState == true)
                {
                    //'Update Diagnostics Debugging window if enabled
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_NA);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnWorkerEnteredWaitState = True -> PULSE the Lock Object to UNPause it!",
                                              0, 0, false, enmTraceLineColor, true, false, intThreadID);
                        mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_NA);
                    }

                    try
                    {
                        // The lock is taken to satisfy Pulse's ownership rule, and so that the
                        // pulse comes only after the worker has entered Wait.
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
                    catch(Exception err)
                    {
                        //'Update Diagnostics Debugging window if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_Error);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> '" + err.ToString() + "' -> After trying to PULSE the Lock Object to UNPause it!",
                                                  0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.TraceLine_Error);
                        }
                    }
                }
            }

            catch (Exception ex) 
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }
            }
        }

        /// <summary>
        /// Maps a bot's run state, and for the Error state its detail, to whether the bot may be
        /// taken. It returns true for Idle, RegisterQItem, Launch, Configure, Software, Check_In,
        /// Fetch, Archive, Finished, Rest and NA. It returns false for Terminated and for any state
        /// not listed. A null bot, or an exception, also gives false.
        /// </summary>
        private bool IsBotAvailableByRunState(CBot objBot)
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            bool blnReturn = false;

            try
            {
                //' this is a support routine for CheckForAvailableBots to determine if a specific Bot is Available for use

                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.TraceLine_NA, intThreadID);
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef checking Bot Runstate -> [" + objBot.BotRunState.ToString() + "]  BotRunState_Detail -> " + objBot.BotRunState_Detail.ToString() + "] IsBotAvailableByRunState = " + blnReturn.ToString(),
                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                }

                if ((objBot is null))
                {
                    return blnReturn;
                }


                switch (objBot.BotRunState)
                {
                    case genmBotRunState.BotRunState_Idle:
                        {
                            blnReturn = true;
                            break;
                        }

                    //'V15.0.0 New BotRunstate for RegisterQueueItemThread
                    case genmBotRunState.BotRunState_RegisterQItem:
                        {
                            blnReturn = true;
                            break;
                        }

                    case genmBotRunState.BotRunState_Launch:
                        {
                            blnReturn = true;
                            break;
                        }

                    case genmBotRunState.BotRunState_Configure:
                        {
                            blnReturn = true;
                            break;
                        }

                    case genmBotRunState.BotRunState_Software:
                        {
                            blnReturn = true;
                            break;
                        }

                    case genmBotRunState.BotRunState_Check_In:
                        {
                            blnReturn = true;
                            break;
                        }

                    case genmBotRunState.BotRunState_Fetch:
                        {
                            blnReturn = true;
                            break;
                        }

                    case genmBotRunState.BotRunState_Archive:
                        {
                            blnReturn = true;
                            break;
                        }

                    //'V15.0.0 Fixed error where BotRunState_Finished was missing case
                    case genmBotRunState.BotRunState_Finished:
                        {
                            blnReturn = true;
                            break;
                        }

                    case genmBotRunState.BotRunState_Rest:
                        {
                            blnReturn = true;
                            break;
                        }

                    case genmBotRunState.BotRunState_Error:
                        {
                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Entering Switch(" + objBot.BotRunState_Detail.ToString() + ") for the Bot Runstate -> [" + objBot.BotRunState.ToString() + "]   blnReturn = " + blnReturn.ToString(),
                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                            }

                            // In the Error state only the details Next, Previous, Recovery and
                            // BotAttached make the bot available; ShutDown, Reboot, Pause,
                            // ActivateRecording and unlisted details leave it unavailable.
                            // Example: BotRunState_Error with detail Recovery returns true, while
                            // the same state with detail Pause returns false.
                            switch (objBot.BotRunState_Detail)
                            {
                                case genmBotRunState_Detail.BotRunState_Detail_ShutDown:
                                    {
                                        break;
                                    }

                                case genmBotRunState_Detail.BotRunState_Detail_Reboot:
                                    {
                                        break;
                                    }

                                case genmBotRunState_Detail.BotRunState_Detail_Pause:
                                    {
                                        break;
                                    }

                                case genmBotRunState_Detail.BotRunState_Detail_ActivateRecording:
                                    {
                                        break;
                                    }

                                case genmBotRunState_Detail.BotRunState_Detail_Next:
                                    {
                                        blnReturn = true;
                                        break;
                                    }

                                case genmBotRunState_Detail.BotRunState_Detail_Previous:
                                    {
                                        blnReturn = true;
                                        break;
                                    }

                                case genmBotRunState_Detail.BotRunState_Detail_Recovery:
                                    {
                                        blnReturn = true;
                                        break;
                                    }

                                case genmBotRunState_Detail.BotRunState_Detail_BotAttached:
                                    {
                                        blnReturn = true;
                                        break;
                                    }

                                // An unknown detail is logged as an error line and treated as
                                // unavailable.
                                default:
                                    {
                                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Entered the Default of the Switch (" + objBot.BotRunState_Detail.ToString() + ") of BotRunState -> [" + objBot.BotRunState.ToString() + "]   blnReturn = " + blnReturn.ToString(),
                                                                  0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                                        }

                                        break;
                                    }

                            }

                            break;
                        }

                    case genmBotRunState.BotRunState_NA:
                        {
                            blnReturn = true;
                            break;
                        }

                    //'V15.2.6 Added to service termination of processes on close, maintenance mode etc
                    case genmBotRunState.BotRunState_Terminated:
                        {
                            // Terminated bots are never available.
                            break;
                        }

                    // An unknown run state is logged and treated as unavailable.
                    default:
                        {
                            //'Unknown case
                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Entered the Default for Switch(" + objBot.BotRunState.ToString() + "),  blnReturn = " + blnReturn.ToString(),
                                                      0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);

                            }

                            break;
                        }
                }

                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft checking Bot Runstate -> [" + objBot.BotRunState.ToString() + "] and the BotRunState_Detail -> [" + objBot.BotRunState_Detail.ToString() + "] IsBotAvailableByRunState = " + blnReturn.ToString(),
                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                }

                return blnReturn;
            }
            catch(Exception err)
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + err.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                }

                return blnReturn;
            }

            finally
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.TraceLine_NA, intThreadID);

                }

            }
        }

        /// <summary>
        /// Handler the worker attaches to each bot thread's BotFinishedEvent, and which Dispose
        /// removes. It re-raises the event from this object, so subscribers see the queue-item
        /// thread as the sender rather than the bot thread.
        /// </summary>
        private void RaiseBotFinishedEvent(object sender, EventArgs e)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.TraceLine_NA;
            int intThreadID = Thread.CurrentThread.ManagedThreadId;


            try
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadID);
                }

                // Event invocation is synchronous, so subscribers run on whichever thread the bot
                // thread used to raise its own event.
                BotFinishedEvent?.Invoke(this, EventArgs.Empty);   //'V15.0.3 use Singleton EventArgs instead

            }
            catch(Exception ex)
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                }

            }
            finally
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadID);
                }
            }
        }

        /// <summary>
        /// Same forwarding as RaiseBotFinishedEvent, for the missing-license notice; the bot name
        /// is passed on unchanged.
        /// </summary>
        private void RaiseBotMissingLicenseEvent(object sender, string strBotName)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.TraceLine_NA;
            int intThreadID = Thread.CurrentThread.ManagedThreadId;


            try
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadID);
                }

                BotMissingLicense?.Invoke(this, strBotName);

            }
            catch(Exception e)
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true, false, intThreadID);
                }

            }
            finally
            {
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadID);
                }
            }
        }

        /// <summary>
        /// Worker body. Each turn asks CheckForAvailableBots. With nothing available, it updates
        /// the item's run state, waits for a pulse, cleans up and loops. With bots available, it
        /// walks the bots, claims each one it may take, starts a bot thread for it, raises
        /// WakeLowerPriorityQueueItemsEvent if the item reached its maximum, and loops. The thread
        /// ends when mobjQueueItem is null, when a stop check sees mblnStopThread, or when an
        /// exception escapes the inner try blocks.
        /// </summary>
        private void ThreadWorker_RunQueueItem()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            CQueueItem objCurrQueueItem = null;
            CQueueItem objOwnerQueueItem = null;
            bool blnDetectedCollectionNextError = false;
            int intAttempt = 0;

            try
            {
                CHighPerformanceTimer DebugTimer = new CHighPerformanceTimer();
                //'Update Diagnostics TraceWindow if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "QueueItem(" + mintQueueItemID + "," + mstrQueueItemName + ")",
                                          0, genmTraceLineColor.TraceLine_NA, intThreadID);
                }

                // There is no delay between turns. After a launch pass the loop goes straight back
                // to CheckForAvailableBots, which returns false once the item is at its maximum or
                // no bot qualifies, and that leads into the wait.
                while (true)
                {
                    //'V15.0.3 94Bugs  NRE during mobjQueueItem property access 
                    if (mobjQueueItem is null)
                    {
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem = null -> Abort! -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }

                        // Leaves the loop and ends the worker; the finally below only traces.
                        break;
                    }

                    //'Poll until all AssignedBots == BotsInUse
                    if (CheckForAvailableBots() == false)
                    {
                        // Run-state bookkeeping before sleeping, tried in order with at most one
                        // applying per turn. If all bots are errored, the state is set to Error.
                        // Otherwise, a Data job with no unmarked records and no running bots
                        // raises the completed-record event. Otherwise, an item marked Running
                        // with no running bots goes back to WaitingToRun.
                        if (CheckAllBotsAreErrored() == true)
                        {
                            // Error is set, but the worker still goes on to wait; a later wake
                            // runs the same checks again.
                            mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.QueueItemRunState_Error;
                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "All assigned bots are in an error condition, Stopping Queue Item -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                            }
                        }
                        else if (mobjQueueItem.JobType == genmMgrJobType.Data && mobjQueueItem.QueueItemRunState != genmMgrQueueItemRunState.Completed && mobjQueueItem.GetUnmarkedRecords() == 0 && !mobjQueueItem.HasRunningBots())
                            // No record is left to run (those run before were kept marked): the item is done.
                            mobjQueueItems.RaiseEvent_QueueItemCompletedRecord(mobjQueueItem);
                        else if (mobjQueueItem.QueueItemRunState == genmMgrQueueItemRunState.Running && !mobjQueueItem.HasRunningBots())
                            mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.WaitingToRun;


                        //'Update Diagnostics TraceWindow if enabled
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.TraceLine_NA);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Enter Wait state -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                            mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.TraceLine_NA);
                        }

                        //'Wait on a completion event or Wake PULSE
                        Monitor.Enter(mobjLockObject);
                        try
                        {
                            mblnWorkerEnteredWaitState = true;
                            // A stop asked while this thread was busy pulsed nothing: it is seen
                            // here, before the wait.
                            if (mblnStopThread) return;
                            // Wait has no timeout, so this thread sleeps until another thread
                            // calls Pulse on mobjLockObject. The wait-state flag is set while the
                            // lock is held, and Wait releases the lock in the same step it starts
                            // waiting. So a caller that sees the flag as true and then takes the
                            // lock will find this thread already waiting, and its Pulse is not
                            // lost. A wake asked while this thread was busy pulsed nothing
                            // either: it counts as a pulse here.
                            if (mblnWakePending || Monitor.Wait(mobjLockObject))
                            {
                                // The pending wake is consumed here, whether the flag or a real
                                // pulse let the thread through. Several wakes requested while the
                                // worker was busy therefore collapse into this one re-evaluation.
                                mblnWakePending = false;
                                mblnWorkerEnteredWaitState = false;

                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Locking object was PULSED -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Current Runstate -> " + mobjQueueItem.QueueItemRunState.ToString(),
                                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                }

                                //'Remove the Stopped Bot Threads ..  frees the Bot Thread for other Queue Items
                                RemoveStoppedBotThreads();

                                // Resume is handled only here, after a wake;
                                // ResumePausedBotThreads then moves the item to Initialized.
                                if (mobjQueueItem.QueueItemRunState == genmMgrQueueItemRunState.QueueItemRunState_Resume)
                                {
                                    ResumePausedBotThreads();
                                }

                                //'V15.0.3 If the Main Thread is asked to stop from Mgr, check at key Loop iterations
                                if (mblnStopThread)
                                {
                                    // A stop request is seen here after a pulse (or a pending
                                    // wake) has woken this thread. StopThread sets mblnStopThread
                                    // before pulsing, so the woken worker finds the flag already
                                    // true.
                                    return;   //'Closes the Thread
                                }

                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                {
                                    mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.TraceLine_NA);
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "WAITING Thread has been PULSED .. continue processing -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                    mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.TraceLine_NA);
                                }
                            }
                        }
                        catch(Exception e)
                        {
                            //' Forced a .Stop, so just handle it gracefully here
                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "] -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                      0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                            }
                        }
                        finally
                        {
                            // Runs on each exit from the locked section, including the early
                            // returns for a stop, so the lock is released and callers stop sending
                            // pulses.
                            mblnWorkerEnteredWaitState = false;
                            Monitor.Exit(mobjLockObject);
                        }

                        //' Re-evaluate the Bots after the Wait
                        continue;
                    }

                    //'Update Runstate
                    if (mobjQueueItem.QueueItemRunState == genmMgrQueueItemRunState.QueueItemRunState_New)
                    {
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "This Bot was Stopped and restarted from frmManager.DoCmd_StartSelectedProject.mobjSession.QueueItemsThread.ResumeQueueItemThread(" + mobjQueueItem.QueueItemID + ")",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }

                        // Reached only when bots are available and the item is still New. Both the
                        // update field and the run state are moved to Initialized, the state other
                        // workers check before reserving shared bots for this item.
                        mobjQueueItem.UpdateCurrentRunState = genmMgrQueueItemRunState.QueueItemRunState_Initialized;

                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Setting Runstate -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")  Current Update QueueItem Runstate -> " + mobjQueueItem.UpdateCurrentRunState.ToString(),
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }

                        mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.QueueItemRunState_Initialized;

                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft setting Runstate -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")  Current Update QueueItem Runstate -> " + mobjQueueItem.UpdateCurrentRunState.ToString(),
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }
                    }

                    //'We have got available Bots
                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                    {
                        mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.TraceLine_NA);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "There are AVAILABLE FoxBot Clients for THIS CQueueItem object -> Assign work to available Bots -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.TraceLine_NA);
                    }

                    //'Use QueueItemBotThreads
                    while (true)
                    {
                        try
                        {
                            {
                                // Reset on each pass; a pass is retried only for the
                                // collection-modified error handled below.
                                blnDetectedCollectionNextError = false;

                                // Launch pass: each assigned bot that is available by run state
                                // and has not failed before goes through the same walk over
                                // mobjQueueItems as in CheckForAvailableBots. If the walk allows
                                // it, the bot is claimed and a bot thread is started. Several bots
                                // can be launched in one pass.
                                foreach (int intBotID in mobjQueueItem.BotIDs)
                                {
                                    if (IsBotAvailableByRunState(mobjBots.Bot(intBotID)) == false)
                                    {
                                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is NOT AVAILABLE, the Bot Runstate is -> " + mobjBots.Bot(intBotID).BotRunState.ToString() + " The Bot Detail is -> " + mobjBots.Bot(intBotID).BotRunState_Detail.ToString() + ".",
                                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true);
                                        }
                                    }
                                    else if (BotFailedOnPreviousAttempt(intBotID) == false)
                                    {
                                        //'Check to see if there is a higher priority Queue Item that is using this Bot already
                                        objOwnerQueueItem = mobjBots.Bot(intBotID).OwnerQueueItem;
                                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                        {
                                            if (!(objOwnerQueueItem is null))
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ") -> OwnerQueueItem is SOMETHING -> OwnerQueueItem(" + objOwnerQueueItem.QueueItemID + "," + objOwnerQueueItem.Nickname + ")",
                                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                            else
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ") -> OwnerQueueItem is NULL",
                                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                        }


                                        //' V15.2.0  Check to see if this Queue Item has Exceeded the Max Number of Bots ..  if so ..  exit this iteration
                                        if (mobjQueueItem.UsingMaxNumberOfBotsNeeded() == false)
                                        {
                                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "UsingMaxNumberOfBotsNeeded() returned False -> Examine Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") -> Queue Item(" + mintQueueItemID + ", '" + mstrQueueItemName + "')",
                                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                            }
                                        }
                                        else
                                        {
                                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "UsingMaxNumberOfBotsNeeded() returned True -> Stop examining Bots -> Queue Item(" + mintQueueItemID + ", '" + mstrQueueItemName + "')",
                                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                            }

                                            // The limit is checked before each candidate bot, so
                                            // the pass stops as soon as the bot threads already
                                            // started bring the item to its maximum.
                                            break;
                                        }

                                        // The walk order and skip rules match
                                        // CheckForAvailableBots, whose comment has a worked
                                        // example. Only the branch for this item's own entry can
                                        // launch a thread.
                                        foreach (DictionaryEntry dictItem in mobjQueueItems)
                                        {
                                            //' Only key on the Queue Item we are Currently Running
                                            if (dictItem.Key.ToString() == mobjQueueItem.QueueItemID.ToString())
                                            {
                                                //' Check to see if Bot is in use with Bot Running Thread
                                                if (mobjQueueItemBotThreads.BotHasRunningBotThread(intBotID) == true)
                                                {
                                                    //' This Bot is already in-use for this Queue Item, for example if we Pause the Queue Item then we are left
                                                    //' with remaining Bots that have open threads
                                                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                    {
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") ALREADY has RUNNING Thread (CQueueItemBotThread)",
                                                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                    }

                                                    // A bot thread for this bot already exists in this
                                                    // item, so no second thread is started for it.
                                                    break;

                                                }


                                                //' Bot is available for launch
                                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is AVAILABLE",
                                                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                }

                                                //' Check to see if the Bot is being used by a LOWER PRIORITY Queue Item then send a request to Halt that Queue Item assignment
                                                //'   Higher Priority means a LOWER Value for QueueItem.Priority
                                                if (objOwnerQueueItem is object)
                                                {
                                                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                    {
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is being used by LOWER Priority QueueItem(" + objOwnerQueueItem.QueueItemID + "," + objOwnerQueueItem.Nickname + ") -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Stop the Bot!",
                                                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                    }

                                                    //'Raise the StopBot Event
                                                    //'V15.0.0 using CUSTOM EventArgs signature - QueueItemEventArgs - to pass Owner QueueItemID
                                                    var objResume = new QueueItemEventArgs();
                                                    // The event carries the owner's ID, not this item's,
                                                    // together with the bot. It is raised before the
                                                    // port check and the claim below, so it fires even
                                                    // when this pass then skips the bot.
                                                    objResume.QueueItemID = objOwnerQueueItem.QueueItemID;
                                                    objResume.BotID = intBotID;
                                                    //'Raise this event from this subprocess and handle it in the SERVICE process to stop other Queue Item threads 
                                                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                    {
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> Raising Event -> StopBot -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") -> Owner QueueItem(" + objOwnerQueueItem.QueueItemID + "," + objOwnerQueueItem.Nickname + ") -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Stop the Bot!",
                                                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                    }

                                                    // Invoked synchronously on the worker thread; the
                                                    // worker continues only after every subscriber
                                                    // returns.
                                                    StopBot?.Invoke(this, objResume);

                                                    if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                    {
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> Raising Event -> StopBot -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") -> Owner QueueItem(" + objOwnerQueueItem.QueueItemID + "," + objOwnerQueueItem.Nickname + ") -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Stop the Bot!",
                                                                              0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                    }

                                                    objResume = null;

                                                }

                                                //' NPIV ports support
                                                var intPort = 0;
                                                bool blnNPIVBot = false;
                                                // For a bot that needs a port, a port of 0 is taken
                                                // as no free seat and the bot is skipped this pass.
                                                // Otherwise the port number is stored on the new bot
                                                // thread.
                                                if (mobjBots.BotRequiresPort(intBotID, out intPort) == true)
                                                {
                                                    blnNPIVBot = true;

                                                    //' No seat available right now for Launching this NPIV Bot
                                                    if (intPort == 0)
                                                    {
                                                        // continue moves on to the next entry of
                                                        // mobjQueueItems without claiming the bot or
                                                        // starting a thread for it.
                                                        continue;
                                                    }
                                                }


                                                //'Launch a QueueItemBotThread for the Bot, assigning the objBot object and incl the Queueitem object
                                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Launch Bot -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                }

                                                // Claims the bot unless another item took it since the check above.
                                                lock (mobjBots.Bot(intBotID))
                                                {
                                                    // Re-reads the owner inside a lock on the bot object
                                                    // and compares it by reference with the owner read
                                                    // before the walk. If it is unchanged (null, or the
                                                    // item asked through StopBot to give it up), this
                                                    // item takes the bot. If some other item took it in
                                                    // the meantime, break skips the bot. Example: the
                                                    // owner was null at the first read and item 10 has
                                                    // claimed it since, so objNowOwner is item 10 and
                                                    // the bot is skipped.
                                                    CQueueItem objNowOwner = mobjBots.Bot(intBotID).OwnerQueueItem;
                                                    if (objNowOwner != null && objNowOwner != objOwnerQueueItem) break;
                                                    // Claiming means writing this item as the bot's
                                                    // owner, which is what the walks of other items
                                                    // compare against.
                                                    mobjBots.Bot(intBotID).OwnerQueueItem = mobjQueueItem;
                                                }
                                                //' V15.0.1 New Collections Class Type
                                                var objNewQueueItemBotThread = new CQueueItemBotThread();
                                                // Handlers are attached before the thread is added
                                                // and started, so events the new thread raises from
                                                // its first moment reach this object; Dispose
                                                // removes them again.
                                                objNewQueueItemBotThread.BotFinishedEvent += RaiseBotFinishedEvent;
                                                objNewQueueItemBotThread.BotMissingLicense += RaiseBotMissingLicenseEvent;
                                                objNewQueueItemBotThread.BotRequiresPort = blnNPIVBot;
                                                objNewQueueItemBotThread.PortNumber = intPort;

                                                // Keyed by the bot ID string, the same key
                                                // RemoveStoppedBotThreads later passes to Remove;
                                                // the thread is added before its StartThread is
                                                // called.
                                                mobjQueueItemBotThreads.Add(objNewQueueItemBotThread, intBotID.ToString());

                                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Call -> objNewQueueItemBotThread.StartThread() -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                }

                                                // The bot thread gets the bot from the shared table,
                                                // this item, and the same shared objects this thread
                                                // received in StartThread.
                                                objNewQueueItemBotThread.StartThread(mobjDiag,
                                                                                     mobjBots.Bot(intBotID),
                                                                                     mobjQueueItem,
                                                                                     mobjQueueItems,
                                                                                     mobjServiceClient,
                                                                                     mstrMgrExeVersion);

                                                // One launch per bot: leaves the walk and moves on
                                                // to the next bot ID.
                                                break;
                                            }
                                            else
                                            {
                                                objCurrQueueItem = (CQueueItem)dictItem.Value;
                                                if (objOwnerQueueItem is object)
                                                {
                                                    // The owner is this earlier entry, so the bot stays
                                                    // with it and the walk ends for this bot.
                                                    if (objCurrQueueItem.QueueItemID == objOwnerQueueItem.QueueItemID)
                                                    {
                                                        //'Skip this Bot and examine the next Bot in the list
                                                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                        {
                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ").OwnerQueueItem == objQueueItem (" + objCurrQueueItem.QueueItemID + "," + objCurrQueueItem.Nickname + ") with Higher Priority -> Skip this Bot -> Examine Next Bot",
                                                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                        }

                                                        break;
                                                    }
                                                    else
                                                    {
                                                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                        {
                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ").OwnerQueueItem (" + objOwnerQueueItem.QueueItemID + "," + objOwnerQueueItem.Nickname + ") != objQueueItem (" + objCurrQueueItem.QueueItemID + "," + objCurrQueueItem.Nickname + ") with Higher Priority -> Keep examining Queue Items for this Bot",
                                                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                        }
                                                    }

                                                }
                                                else
                                                {
                                                    //'V15.0.3 Reserve the BOTS if another active Queue Item has a HIGHER priority
                                                    if (objCurrQueueItem.BotIDs.Contains(intBotID) && objCurrQueueItem.QueueItemRunState == genmMgrQueueItemRunState.QueueItemRunState_Initialized
                                                    && objCurrQueueItem.UsingMaxNumberOfBotsNeeded() == false)
                                                    {
                                                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                        {
                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + mobjBots.Bot(intBotID).BotComputerName + ") is RESERVED for Higher Priority QueueItem(" + objCurrQueueItem.QueueItemID + ", " + objCurrQueueItem.Nickname + ")",
                                                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                        }

                                                        // The bot is free, but an earlier Initialized item
                                                        // that lists it and is still below its maximum keeps
                                                        // it reserved.
                                                        break;
                                                    }
                                                    else
                                                    {
                                                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                                        {
                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Bot(" + intBotID + ", " + mobjBots.Bot(intBotID).BotComputerName + ") -> Skip Current objQueueItem(" + objCurrQueueItem.QueueItemID + "," + objCurrQueueItem.Nickname + ") -> objQueueItem.QueueItemRunState(" + objCurrQueueItem.QueueItemRunState.ToString() + ") -> objQueueItem.UsingMaxNumberOfBotsNeeded(" + objCurrQueueItem.UsingMaxNumberOfBotsNeeded().ToString() + ") -> Keep examining Queue Items for this Bot",
                                                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                                        }
                                                    }
                                                }
                                            }

                                        }     //'For Each dictItem In mobjQueueItems
                                    }


                                }     //'For Each intBotID In mobjQueueItem.BotIDs

                            }

                        }
                        catch(Exception e)
                        {
                            //'Update Diagnostics Debugging window if enabled
                            if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "] -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                                      0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                            }

                            // Same text match as in CheckAllBotsAreErrored. Other exceptions are
                            // logged and end this launch pass without a retry, while the worker
                            // keeps running.
                            if (e.ToString().Contains("System.InvalidOperationException: Collection was modified; enumeration operation may not execute") && e.ToString().Contains("MoveNext"))
                            {
                                //' This is a timing problem where the Collection is being refreshed while we are still 
                                //' Moving Next, we must restart the enumeration
                                blnDetectedCollectionNextError = true;

                                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> Detected Special Error when using MoveNext while looping through mobjQueueItems -> Set blnDetectedCollectionMoveNextError = True",
                                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                }
                            }
                        }

                        if (blnDetectedCollectionNextError == false)
                        {
                            break;
                        }
                        else
                        {
                            //' Loop back to Try block to RE-Evaluate the Bots
                            intAttempt = intAttempt + 1;
                            if (mobjDiag is object)
                            {
                                if (mobjDiag.IsTraceOn == true)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ") -> blnDetectedCollectionMoveNextError = True -> RETRY Bot Check -> ReTry #" + intAttempt,
                                                          0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                                }
                            }
                        }


                    }

                    // Checked once per launch pass. Below the maximum nothing is raised and the
                    // outer loop checks again; at the maximum, lower-priority items are told they
                    // may run.
                    if (mobjQueueItem.UsingMaxNumberOfBotsNeeded() == false)
                    {
                        if (mobjDiag is object)
                        {
                            if (mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Try-Catch Block -> UsingMaxNumberOfBotsNeeded() returned False -> Queue Item(" + mintQueueItemID + ", '" + mstrQueueItemName + "')",
                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                            }
                        }
                    }
                    else
                    {
                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Try-Catch Block -> UsingMaxNumberOfBotsNeeded() returned True -> Queue Item(" + mintQueueItemID + ", '" + mstrQueueItemName + "')",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }

                        //' The Queue Item has used its max number of Bots needed per configuration requirements, 
                        //' so let the lower priority Queue Items run
                        var objResume = new QueueItemEventArgs();
                        // The event carries this item's own ID, with BotID 0 instead of a bot ID.
                        objResume.QueueItemID = mobjQueueItem.QueueItemID;
                        objResume.BotID = 0;

                        if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Raise Event -> WakeLowerPriorityQueueItemsEvent() -> QueueItem(" + mintQueueItemID + ", '" + mstrQueueItemName + ")",
                                                  0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                        }

                        // Each launch pass that ends at the maximum raises it, so it is raised
                        // again if the item drops below its maximum and later fills up.
                        WakeLowerPriorityQueueItemsEvent?.Invoke(this, objResume);

                        if (mobjDiag is object)
                        {
                            if (mobjDiag.IsTraceOn == true)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Raise Event -> WakeLowerPriorityQueueItemsEvent() -> QueueItem(" + mintQueueItemID + ", '" + mstrQueueItemName + ")",
                                                      0, 0, false, genmTraceLineColor.TraceLine_NA, true, false, intThreadID);
                            }
                        }

                    }

                }

            }
            catch(Exception e)
            {
                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "] -> QueueItem(" + mintQueueItemID + ", " + mstrQueueItemName + ")",
                                          0, 0, true, genmTraceLineColor.TraceLine_Error, true);
                }

            }

            finally
            {
                objCurrQueueItem = null;

                //'Update Diagnostics Debugging window if enabled
                if (mobjDiag is object && mobjDiag.IsTraceOn == true)
                {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), "QueueItem(" + mintQueueItemID + "," + mstrQueueItemName + ")",
                                          0, genmTraceLineColor.TraceLine_NA, intThreadID);

                }
            }

        }

        #endregion

    }

}
