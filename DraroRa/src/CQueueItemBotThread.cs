/*
 * Drives one bot through one queue item on its own STA background thread. StartThread copies the
 * bot, queue item, project, database engine and clients into fields, then starts
 * ThreadWorker_AssignWorkToBot. That worker loads the bot through the service, sends it the
 * project (falling back to a network share), and then runs either the Data record loop or a single
 * Solo job. Record reservation and write-back lock the database engine that the item's bot threads
 * share. A paused bot waits on mobjLockObject until WakeBotThread pulses it. StopThread sets the
 * stop flags, wakes the thread, waits for mblnProcessing to clear and, as a last step, aborts the
 * thread.
 */
using System;
using FOXCore;
using FOXDiag;
using FOXEncryption;
using FOXEnum;
using FOXProject;
using FOXTimer;
using FOXWin32;
using FOXWin32API;
using System.Collections.Generic;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace DraroRa
{
    /// <summary>
    /// One instance serves one bot per StartThread call. The public properties are plain field
    /// accessors. StartThread overwrites most of them from its arguments and the queue item, so
    /// only BotRequiresPort and PortNumber need to be set beforehand. Dispose stops a live thread
    /// before it drops its references.
    /// </summary>
    public class CQueueItemBotThread : IDisposable
    {
        /// <summary>
        /// Trace sink. Every trace call in the class first checks that this is not null and that
        /// IsTraceOn is set. Leaving it null therefore turns off all tracing without changing any
        /// other behaviour.
        /// </summary>
        private CDiag mobjDiag;
        /// <summary>
        /// The bot this worker drives. StartThread points its OwnerQueueItem at the queue item and
        /// the worker's finally block clears that link. RestartErroredBot passes this field by ref,
        /// so after a reset it may refer to a different object than the one the caller supplied.
        /// </summary>
        private CBot mobjBot;
        /// <summary>
        /// Created by StartThread. StopThread reads its ThreadState to decide whether there is
        /// anything to stop, polls IsAlive while waiting, and calls Abort as a last resort. Dispose
        /// sets it to null after stopping it.
        /// </summary>
        private Thread mobjThread;
        /// <summary>
        /// The queue item being worked. StartThread reads the project, ProjectID, DataEng,
        /// RunAfterTask and JobType from it. The record loop uses its AssignedRecords list to
        /// reserve and release rows, and the worker updates its run state, StartDate and failed-bot
        /// list.
        /// </summary>
        private CQueueItem mobjQueueItem;
        /// <summary>
        /// Used here only to call RaiseEvent_QueueItemCompletedRecord. That call reports progress
        /// after a record is stored, around a pause, after an After Task and at the end of a Solo
        /// job.
        /// </summary>
        private CQueueItems mobjQueueItems;
        /// <summary>
        /// Taken from the queue item in StartThread. SendProjectToBot wraps it in a
        /// CRemotableProjectCore and sends the wrapper in the ProjectToBot message.
        /// </summary>
        private CProject mobjProject;
        /// <summary>
        /// Database engine taken from the queue item. The object itself is also the lock that
        /// AssignNewRecord, RecordAfterTaskRecord and MarkRecordAsRun take. Bot threads of the same
        /// item therefore cannot interleave cursor moves with field reads or writes. It is null for
        /// Solo jobs.
        /// </summary>
        private CEngine_Database mobjDataEng;
        /// <summary>
        /// Used only by StartBot, which sends StartBot to the service on the bot's computer. All
        /// other messages go through mobjBotClient.
        /// </summary>
        private CServiceClient mobjServiceClient;
        /// <summary>
        /// Created fresh in each StartThread call with the port settings, manager version and diag.
        /// Every SendMsgToBot call in the class goes through it. Dispose disposes it because this
        /// instance created it.
        /// </summary>
        private CBotClient mobjBotClient;
        /// <summary>
        /// Win32 helper created in StartThread and disposed in Dispose. It supplies this computer's
        /// name for CloseBot, the program data folder and folder creation for the share, and,
        /// through its Win32APIHelper, share creation and share permissions.
        /// </summary>
        private CWin32Helper mobjFTWin32;
        /// <summary>
        /// Second Win32 helper, also created in StartThread and disposed in Dispose. Here it is
        /// used only to list this machine's IPv4 addresses in IPAddressMatchesLocalIPAddress.
        /// </summary>
        private CWin32APIHelper mobjFTWin32API;
        /// <summary>
        /// Monitor object for pausing. Do_PauseWait waits on it while the bot reports Paused, and
        /// WakeBotThread pulses it to release that wait. Dispose sets it to null, so both methods
        /// need it to be set when they run.
        /// </summary>
        private object mobjLockObject;

        /// <summary>
        /// StartThread sets this to true before the thread starts. The worker's finally block
        /// clears it, and so does WaitToFinishWork when it times out. StopThread's WaitToFinishWork
        /// call polls it to learn that the worker has ended.
        /// </summary>
        private bool mblnProcessing;        // Stop processing USE with Caution.. 
        /// <summary>
        /// Set to true only by StopThread, after WaitToFinishWork returns, and reset by
        /// StartThread. The worker checks it twice, after StartBot and after SendProjectToBot.
        /// </summary>
        private bool mblnStopThread;
        /// <summary>
        /// Ends the record loop in RunRecord and makes the worker return early after StartBot or
        /// SendProjectToBot. StopThread sets it, the StopBot property can set it, and RunRecord
        /// sets it when a returned state does not allow another record. StartThread resets it to
        /// false.
        /// </summary>
        private bool mblnStopBot;
        /// <summary>
        /// Copied from the queue item by StartThread. When records run out, RunRecord sends
        /// RunAfterTask only if this is true and the last reply carried a bot version of at least
        /// 13.5.0.0.
        /// </summary>
        private bool mblnRunAfterTask;
        /// <summary>
        /// True only while Do_PauseWait holds mobjLockObject around its Wait call. It is cleared as
        /// soon as the wait ends, in both the normal and the finally path. WakeBotThread reads it
        /// to decide whether a pulse is needed.
        /// </summary>
        private bool mblnBotEnteredWaitState;
        /// <summary>
        /// Copied to mobjBotClient.UseCustomPort in StartThread, so changing it after the thread
        /// starts has no effect on the current client.
        /// </summary>
        private bool mblnBotRequiresPort;
        /// <summary>
        /// Copied as text to mobjBotClient.CustomPort in StartThread. StartBot also sends it to the
        /// service as parameter 5.
        /// </summary>
        private int mintCustomPort;
        /// <summary>
        /// Sent as parameter 2 of ProjectToBot and stamped on every record that AssignNewRecord
        /// builds.
        /// </summary>
        private string mstrProjectID = "";
        /// <summary>
        /// Sent as parameter 0 of every bot message built in this class and also set on the bot
        /// client.
        /// </summary>
        private string mstrMgrExeVersion = "";

        /// <summary>
        /// Raised from the worker thread in its finally block, not on the UI thread. It is invoked
        /// directly, so a handler must be attached before StartThread runs. It fires after every
        /// successful run, and after a failed run only when no bot of the item is running and
        /// another bot is available.
        /// </summary>
        public event EventHandler BotFinishedEvent;

        /// <summary>
        /// Raised from the worker thread by StartBot with the bot's computer name. This happens
        /// when the service reports state None or Error with detail License_Invalid, and StartBot
        /// then returns false. It is invoked directly, so a handler must be attached.
        /// </summary>
        public event EventHandler<string> BotMissingLicense;

        /// <summary>
        /// The setter replaces the reference without touching OwnerQueueItem. StartThread
        /// overwrites the field from its own argument in any case.
        /// </summary>
        public CBot Bot
        {
            get { return mobjBot; }
            set { mobjBot = value; }
        }
        /// <summary>
        /// Lets the manager see whether the worker is parked in Do_PauseWait, in which case a
        /// WakeBotThread call will release it.
        /// </summary>
        public bool BotEnteredWaitState
        {
            get { return mblnBotEnteredWaitState; }
        }
        /// <summary>
        /// Must be set before StartThread, which copies the value into the new bot client.
        /// </summary>
        public bool BotRequiresPort
        {
            get { return mblnBotRequiresPort; }
            set { mblnBotRequiresPort = value; }
        }
        /// <summary>
        /// StartThread replaces this with the queue item's engine, so a value set before the start
        /// is lost.
        /// </summary>
        public CEngine_Database DataEng
        {
            get { return mobjDataEng; }
            set { mobjDataEng = value; }
        }
        /// <summary>
        /// StartThread replaces this with its objDiag argument.
        /// </summary>
        public CDiag Diag
        {
            get { return mobjDiag; }
            set { mobjDiag = value; }
        }
        /// <summary>
        /// StartThread replaces this with its strMgrExeVersion argument.
        /// </summary>
        public string MgrExeVersion
        {
            get { return mstrMgrExeVersion; }
            set { mstrMgrExeVersion = value; }
        }
        /// <summary>
        /// StartThread replaces this with the queue item's Project.
        /// </summary>
        public CProject Project
        {
            get { return mobjProject; }
            set { mobjProject = value; }
        }
        /// <summary>
        /// StartThread replaces this with the queue item's ProjectID.
        /// </summary>
        public string ProjectID
        {
            get { return mstrProjectID; }
            set { mstrProjectID = value; }
        }
        /// <summary>
        /// Must be set before StartThread, since both the bot client and StartBot take the port
        /// from this field.
        /// </summary>
        public int PortNumber
        {
            get { return mintCustomPort; }
            set { mintCustomPort = value; }
        }
        /// <summary>
        /// StartThread replaces this with its objQueueItem argument.
        /// </summary>
        public CQueueItem QueueItem
        {
            get { return mobjQueueItem; }
            set { mobjQueueItem = value; }
        }
        /// <summary>
        /// StartThread replaces this with its objQueueItems argument.
        /// </summary>
        public CQueueItems QueueItems
        {
            get { return mobjQueueItems; }
            set { mobjQueueItems = value; }
        }
        /// <summary>
        /// StartThread copies the queue item's value over this field. Setting it afterwards, while
        /// RunRecord is still reserving records, changes whether the After Task is sent when the
        /// data runs out.
        /// </summary>
        public bool RunAfterTask
        {
            get { return mblnRunAfterTask; }
            set { mblnRunAfterTask = value; }
        }
        /// <summary>
        /// Only StartBot uses this client. StartThread replaces it with its objServiceClient
        /// argument.
        /// </summary>
        public CServiceClient ServiceClient
        {
            get { return mobjServiceClient; }
            set { mobjServiceClient = value; }
        }
        /// <summary>
        /// Setting this to true while RunRecord runs ends the loop after the current record is
        /// stored. It does not release a thread waiting in a pause; StopThread calls WakeBotThread
        /// for that.
        /// </summary>
        public bool StopBot
        {
            get { return mblnStopBot; }
            set { mblnStopBot = value; }
        }
        /// <summary>
        /// Null until StartThread creates the thread and again after Dispose.
        /// </summary>
        public Thread Thread
        {
            get { return mobjThread; }
        }

        /// <summary>
        /// mobjDiag is still null during construction, so the catch below has nowhere to write a
        /// trace.
        /// </summary>
        public CQueueItemBotThread()
        {
            try
            {
                // private object used for locking Multithread access within class 
                mobjLockObject = new object();
            }
            catch (Exception ex)
            {
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }
            }
        }

        #region Dispose Pattern

        // need to code to avoid multiple calls
        private bool mblnDisposedValue;

        // This Dispose method is technically required by the Dispose Pattern...
        protected virtual void Dispose(bool blnDisposing)
        {
            // Captured once so that every trace line from this call carries the ID of the thread
            // doing the disposing.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                // Makes a second Dispose or a later finalizer pass a no-op. The flag is set after
                // this block, inside the try, so an exception thrown during cleanup leaves it
                // false and a later call will try again.
                if (!mblnDisposedValue)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                            // blnDisposing only chooses which trace line is written. The same
                            // cleanup runs on both the explicit and the finalizer path.
                            if (blnDisposing)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                            else
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                    }

                    // Extra Support to force the Thread to be stopped ... 
                    if (mobjThread != null)
                    {
                        // StopThread returns at once for an unstarted, aborted or stopped thread.
                        // Otherwise it sets the stop flags, waits up to 10 minutes for
                        // mblnProcessing, then waits 3000 ms more and aborts. It must finish
                        // before mobjLockObject is set to null below.
                        StopThread();
                    }

                    // The bot client was created by this instance in StartThread, so it is
                    // disposed here. The references that follow are only released.
                    if (mobjBotClient != null)
                    {
                        mobjBotClient.Dispose();
                        mobjBotClient = null;
                    }

                    // mobjQueueItem is a local refferences .. and is disposed by Manager (outside of this class)
                    mobjQueueItem = null;

                    // mobjQueueItems is a local refferences .. and is disposed by Manager (outside of this class)
                    mobjQueueItems = null;

                    // mobjBot is a local refferences .. and is disposed by Manager (outside of this class)
                    mobjBot = null;

                    // mobjProject is a local refferences .. and is disposed by Manager (outside of this class)
                    mobjProject = null;

                    // mobjDataEng is a local refferences .. and is disposed by Manager (outside of this class)
                    mobjDataEng = null;

                    // Released but not disposed. StartThread receives this client from outside.
                    mobjServiceClient = null;

                    // Dropped after StopThread has run, so the Thread property reads null from
                    // here on.
                    mobjThread = null;

                    // Created in StartThread, so this instance disposes it.
                    if (mobjFTWin32API != null)
                    {
                        mobjFTWin32API.Dispose();
                        mobjFTWin32API = null;
                    }

                    // Created in StartThread, so this instance disposes it.
                    if (mobjFTWin32 != null)
                    {
                        mobjFTWin32.Dispose();
                        mobjFTWin32 = null;
                    }

                    // After this, WakeBotThread and Do_PauseWait would fail on a null lock, so the
                    // thread must already be stopped at this point.
                    mobjLockObject = null;

                    // The exit trace is written before the diag reference is dropped, because
                    // nothing can be traced once it is null.
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                        }
                    }

                    // From here on every guarded trace call in the class is skipped.
                    mobjDiag = null;
                }

                // Set whether or not the block above ran, so repeated calls stay cheap.
                mblnDisposedValue = true;
            }
            catch (Exception ex)
            {
                // there is not much we can do here without the diag..
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }
            }
        }

        /// <summary>
        /// Public entry point that runs the cleanup with blnDisposing true.
        /// </summary>
        public void Dispose()
        {
            try
            {
                // Do not change this code. Put cleanup code in Dispose(bool blnDisposing) above.

                Dispose(true);
                // Called after the cleanup so the finalizer does not run it a second time. If
                // Dispose(true) throws, this line is skipped and the finalizer can still run
                // later.
                GC.SuppressFinalize(this);
            }
            catch (Exception ex)
            {
                // there is not much we can do here without the diag..
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }
            }
        }

        // Finalizer - kicked in by Garbage Collection
        ~CQueueItemBotThread()
        {
            // The finalizer runs the same cleanup, including StopThread on a live thread. The
            // difference is that the trace line notes garbage collection.
            try
            {
                Dispose(false);
            }
            catch (Exception ex)
            {
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }
            }
        }

        #endregion

        //********************************************************************************************* 
        public void WakeBotThread()
        {
            // Stays None; it is only passed to the trace call.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.None;
            // Thread ID of the caller, normally the manager thread, recorded in the trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                // When the worker is not waiting, the call does nothing. This is why StopThread
                // can call it unconditionally, even for a thread that never paused.
                if (mblnBotEnteredWaitState)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.None);
                            // This trace reads mobjQueueItem and Bot, so with tracing on, both
                            // must still be set when a wake is requested.
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnBotEnteredWaitState = True -> mobjQueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ") QueueItemBotThread ( " + Bot.BotComputerName + ")-> PULSE the Lock Object to UNPause it!", 0, 0, false, enmTraceLineColor, true, false, intThreadMgdID);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.None);
                        }
                    }

                    try
                    {
                        // Monitor.Pulse may only be called by the owner of the lock, so the lock
                        // is taken first. The inner try/finally makes sure it is released even if
                        // Pulse throws.
                        Monitor.Enter(mobjLockObject);
                        try
                        {
                            // Pulse moves at most one waiting thread to the ready queue. The
                            // waiting worker takes the lock back and its Wait returns true only
                            // after this method's Exit below.
                            Monitor.Pulse(mobjLockObject);
                        }
                        finally
                        {
                            // Releases the monitor so the pulsed worker can leave Monitor.Wait in
                            // Do_PauseWait.
                            Monitor.Exit(mobjLockObject);
                        }
                    }
                    catch (Exception ex)
                    {
                        // Errors from the monitor calls, for example when the lock object has
                        // already been set to null, are traced here and do not reach the caller.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> '" + ex.ToString() + "' -> After trying to PULSE the Lock Object to UNPause it! -> QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Outer catch. It covers failures in the trace call above, so the caller never
                // sees an exception from this method.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "] -> QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }
            }
        }

        /// <summary>
        /// Asks the bot client to reset an errored bot. mobjBot is passed by ref, so the client may
        /// change the bot object. Returns false on any exception.
        /// </summary>
        public bool RestartErroredBot(genmBotRunState_Detail venmBotRunstate_Detail)
        {
            // Set to -1 until the try block captures the real ID, so that the catch can still use
            // it if the first line fails.
            int intThreadMgdID = -1;
            // Stays false unless ResetErroredBot reports success.
            bool blnRetVal = false;

            try
            {
                intThreadMgdID = Thread.CurrentThread.ManagedThreadId;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // Entry and exit traces are tagged with -1 instead of the thread ID,
                        // unlike the item lines in between.
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1);

                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> mobjBotClient.ResetErroredBot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // The bot field is passed by ref, so after the call mobjBot, and the name used in
                // the trace lines below, may belong to a bot object the client supplied.
                if (mobjBotClient.ResetErroredBot(ref mobjBot) == true)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> mobjBotClient.ResetErroredBot(" + mobjBot.BotComputerName + ") Returned SUCCESS the Bot has been Restared.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }

                    // EvaluateReturnedBotRunStates turns this true result into the Ready state,
                    // which lets RunRecord continue with the next record.
                    blnRetVal = true;
                }
                else
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            // A false result from the client is traced in red and leaves the
                            // return value false.
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> mobjBotClient.ResetErroredBot(" + mobjBot.BotComputerName + ") Returned FIALED to restart the Bot.", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                        }
                    }
                }

                // Returned from inside the try; the finally block still writes the exit trace.
                return blnRetVal;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }

                // Any exception, including one from a null bot client or bot, becomes a plain
                // false result.
                return false;
            }
            finally
            {
                // Runs on every path, both after the return above and after the catch.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1);
                    }
                }
            }
        }

        /// <summary>
        /// Copy data from Individual Record's field Values returned by the 'After Task' to the assigned database in FoxMgr.
        /// The fields "ADDED" and "RPA_RESULT" are not copied.
        /// </summary>
        /// <param name="objProcessedRecord">[in] CRecord  containg field values collection</param>
        public void RecordAfterTaskRecord(CRecord objProcessedRecord)
        {
            // Captured before the try so the catch and finally can tag their traces with it.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }

                // Held for the whole write so no other bot thread can move the shared cursor
                // between MoveTo and SetFieldVal.
                lock (mobjDataEng)
                {
                    // The returned record carries its own RecordNumber. That number, not the
                    // engine's current cursor, selects the row the After Task results are written
                    // to.
                    int intRecordNumber = objProcessedRecord.RecordNumber;

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            // Logs the target row next to the current cursor, so a row mismatch
                            // shows up in the trace.
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objProcessedRecord.RecordNumber(" + objProcessedRecord.RecordNumber + "), mobjDataEng.CurRecPtr(" + mobjDataEng.CurRecPtr + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }

                    // Uses the one-argument MoveTo. Unlike MarkRecordAsRun, the previous cursor is
                    // not saved, so the engine stays on this row after the method returns.
                    mobjDataEng.MoveTo(intRecordNumber);

                    foreach (KeyValuePair<string, object> kvp in objProcessedRecord.FieldValueDictionary)
                    {
                        // A returned field missing from the database is traced in red and skipped;
                        // the remaining fields are still written.
                        if (!mobjDataEng.FieldExists(kvp.Key))
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    // Traced without a thread ID, unlike the surrounding lines.
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: Field " + kvp.Key + " does NOT EXIST in the source database.", 0, 0, true, genmTraceLineColor.Red, true, false);
                                }
                            }
                        }
                        else
                        {
                            // skip adding the attached fields();
                            if ((kvp.Key.ToUpper() != "ADDED") & (kvp.Key.ToUpper() != "RPA_RESULT"))
                            {
                                // Reached only for fields other than ADDED and RPA_RESULT,
                                // compared after upper-casing, so "added" or "Rpa_Result" are
                                // skipped as well. This call uses the four-argument SetFieldVal
                                // with both flags false, while MarkRecordAsRun uses the
                                // two-argument form.
                                mobjDataEng.SetFieldVal(kvp.Key, kvp.Value, false, false);
                            }
                        }
                    }

                    //  the bot has returned all records - set RunAfterTask To False to exit the while loop in in RunRecord...
                    mobjQueueItem.RunAfterTask = false;

                    // Raised while the engine lock is still held, so the event handlers run on
                    // this worker thread, and other bot threads waiting on the engine stay blocked
                    // until the handlers return.
                    mobjQueueItems.RaiseEvent_QueueItemCompletedRecord(mobjQueueItem);
                }
            }
            catch (Exception ex)
            {
                // The lock statement releases the engine monitor before control reaches this
                // catch. A failure partway through can therefore leave some fields written and
                // RunAfterTask unchanged.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }
            }
            finally
            {
                // Runs on every path, success or exception.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // Two exit traces are written, one tagged -1 and one tagged with the
                        // thread ID.
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1);
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }
            }
        }

        /// <summary>
        /// Record loop for Data jobs. Each pass reserves a record, sends it to the bot, waits out
        /// any pause, writes the result back and decides from the returned state whether to go on.
        /// When no record is left it optionally runs the After Task, always sends CloseProject and
        /// exits. A failed ProcessRecord send also ends the loop, but without CloseProject.
        /// </summary>
        public void RunRecord()
        {
            // Thread ID of the worker, used to tag the trace lines of this loop.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Replaced by each ProcessRecord reply, so its initial size plays no part.
            // Do_PauseWait may rewrite positions 2 and 3 in place.
            object[] aryTmp = new object[3];
            // Holds the version from the latest ProcessRecord reply and is disposed in the finally
            // block. If no record was processed in this call it stays null, and the After Task is
            // skipped when the data runs out.
            CVersion objBotVersion = null;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                    }
                }

                // The loop ends in three ways: through break when no record is left (after
                // CloseProject), through break when a ProcessRecord send fails, or when
                // mblnStopBot becomes true at the end of a pass.
                while (!mblnStopBot)
                {
                    // Reserves the next free row under the engine lock and copies its fields. A
                    // null result means the data is used up or the item was cancelled, and leads
                    // to the After Task branch below.
                    CRecord objRecord = AssignNewRecord();
                    // Filled from the bot's reply. In the After Task branch it holds the After
                    // Task record instead.
                    CRecord objRecordReturn = null;

                    // if AssignNewRecord = nothing then assume mobjQueueItem has been cancelled.
                    if (objRecord != null)
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                // With tracing on, every field value of the outgoing record is
                                // written out. This calls ToString on each value.
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found a Database Record to Process -> Record [" + objRecord.RecordNumber + "], QueueItemID(" + objRecord.QueueItemID + "), ProjectID(" + objRecord.ProjectID + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                
                                foreach (KeyValuePair<string, object> kvp in objRecord.FieldValueDictionary)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "[" + kvp.Key + "] = " + kvp.Value.ToString(), 2, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> SendMsgToBot(" + mobjBot.BotComputerName + ", ProcessRecord)", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }

                        // Lets set the state back so that the UI can capture the Running state ...
                        mobjBot.SetBotRunState(genmBotRunState.Run, genmBotRunState_Detail.None, true);

                        // ProcessRecord parameters: position 0 is the manager version, position 1
                        // the reserved record.
                        object[] aryParams = new object[2];
                        // Replaced through the ref argument by whatever the bot client returns.
                        object objReturn = new object();

                        aryParams[0] = mstrMgrExeVersion;
                        aryParams[1] = objRecord;

                        // The reply is read by position: 0 is the bot version string, 1 the
                        // returned CRecord, 2 the run state and 3 the detail.
                        if (mobjBotClient.SendMsgToBot(mobjBot.BotComputerName, genmBotTransactionEventType.ProcessRecord, ref objReturn, aryParams))
                        {
                            // Reached only when the client reports that the message was delivered;
                            // the reply itself is checked below.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", ProcessRecord) -> Bot SUCCESSFULLY received command -> ProcessRecord", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }

                            // A reply that is not an object array throws here. The outer catch
                            // then ends the loop without CloseProject.
                            aryTmp = (object[])objReturn;

                            if (aryTmp != null)
                            {
                                // Only an empty array is filtered out here. Positions 1 to 3 are
                                // then read directly.
                                if (aryTmp.Length > 0)
                                {
                                    // Replaced on every pass, so after the loop it holds the
                                    // version of the last ProcessRecord reply. That version
                                    // decides the After Task.
                                    objBotVersion = new CVersion((string)aryTmp[0]);
                                    // The bot's copy of the record, which carries the same
                                    // RecordNumber as the one sent. MarkRecordAsRun writes it
                                    // back.
                                    objRecordReturn = (CRecord)aryTmp[1];

                                    // set the bot rungstate and detail and whether to log a change or not ...
                                    mobjBot.SetBotRunState((genmBotRunState)aryTmp[2], (genmBotRunState_Detail)aryTmp[3], true);
                                    // Traces the state the bot reported before any pause handling.
                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState_Detail RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState_Detail.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            // monitor logging for now ...
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Database Record RETURNED by Bot(" + mobjBot.BotComputerName + ") -> Record [" + objRecordReturn.RecordNumber + "], QueueItemID(" + objRecordReturn.QueueItemID + "), ProjectID(" + objRecordReturn.ProjectID + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            // Writes out every returned field value as a second
                                            // trace level.
                                            foreach (KeyValuePair<string, object> kvp in objRecordReturn.FieldValueDictionary)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "[" + kvp.Key + "] = " + kvp.Value.ToString(), 2, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            }
                                        }
                                    }

                                    // handle Pause Records functionality..
                                    if ((genmBotRunState)aryTmp[2] == genmBotRunState.Paused)
                                    {
                                        // Do_PauseWait can overwrite objRecordReturn and entries 2
                                        // and 3 of aryTmp with the state the bot reports after
                                        // resuming. The lines below therefore see the state after
                                        // the pause.
                                        Do_PauseWait(ref objRecordReturn, ref objBotVersion, ref aryTmp);
                                    }

                                    // regardless if the bot ran this record successfully or not here we are simply marking the record as Run 
                                    MarkRecordAsRun(objRecordReturn, (genmBotRunState_Detail)aryTmp[3]);

                                    // BotRunState! Now we check the objBot.BotRunState after each record returns ... 
                                    // through our loop we'll key off of this value for flow control ...
                                    genmBotRunState enmBotRunState = EvaluateReturnedBotRunStates((genmBotRunState)aryTmp[2], (genmBotRunState_Detail)aryTmp[3]);
                                    // Only Ready keeps the loop going.
                                    // EvaluateReturnedBotRunStates maps Success with Status_Ready
                                    // or CloseProject_No_Error to Ready for Data jobs, and maps a
                                    // successful restart after Bot_Not_Responding to Ready.
                                    if (enmBotRunState == genmBotRunState.Ready)
                                    {
                                        // Reached when the evaluated state is Ready. For example,
                                        // Success with detail Status_Ready on a Data job maps to
                                        // Ready, and the loop goes on to reserve another record.
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), mobjBot.BotComputerName + " Has been SUCCESSFULLY reset!! Continue to process records", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            }
                                        }
                                        // CloseProject_No_Error means the bot closed the project
                                        // after this record. The loop stops after the record is
                                        // stored even though more records may remain.
                                        if ((genmBotRunState_Detail)aryTmp[3] == genmBotRunState_Detail.CloseProject_No_Error)
                                        {
                                            // The while condition then ends the loop. No further
                                            // record is reserved and CloseProject is not sent from
                                            // this path, because only the no-record branch sends
                                            // it.
                                            mblnStopBot = true;
                                        }
                                    }
                                    else
                                    {
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), mobjBot.BotComputerName + " FAILED to be reset to the READY state, set mbnStopBot to 'True'", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            }
                                        }

                                        // Any state other than Ready ends the loop after this
                                        // record has been stored. For example, Bot_Error with
                                        // Error_Occurred passes through the evaluation unchanged.
                                        mblnStopBot = true;
                                    }
                                }
                                else
                                {
                                    // After an empty reply, the loop goes on to reserve another
                                    // row. The row reserved for this pass is neither marked as run
                                    // nor removed from AssignedRecords here.
                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", ProcessRecord) -> Error: aryReturn.Length = " + aryTmp.Length, 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // A null reply is treated like an empty one: the loop continues
                                // with the next row and the reserved row stays reserved.
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", ProcessRecord) -> Error: aryReturn is NULL!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    }
                                }
                            }
                        }
                        else
                        {
                            // The client could not deliver ProcessRecord. The reserved row is left
                            // unmarked and the loop stops.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", ProcessRecord) -> Call FAILED", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                            // Leaves the loop at once. The stop-flag trace at the end of the pass
                            // and the CloseProject send are both skipped.
                            break;
                        }
                    }
                    else
                    {
                        //Now check for the running of the After Task..
                        if ((mblnRunAfterTask) && (objBotVersion != null) && (objBotVersion.CompareVersion(genmVersionOperator.GreaterThanOrEqualTo, 13, 5, 0, 0)))
                        {
                            // Reached when RunAfterTask is set and CompareVersion reports the last
                            // reply's version as at least 13.5.0.0. A bot that never returned a
                            // ProcessRecord reply in this call has no version and goes to the else
                            // branch.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + mobjBot.BotComputerName + ") v" + objBotVersion.GetVersionAsString() + ", has No more records to process AND mblnRunAfterTask = 'TRUE', Send 'Run After Task' command!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }

                            // The After Task message carries only the manager version; no record
                            // is sent.
                            object[] aryParams = new object[1];
                            // Replaced by the reply.
                            object[] aryAfterTaskReturn = new object[3];
                            object objReturn = new object();

                            // Position 0 holds the manager version, as in every other bot message.
                            aryParams[0] = mstrMgrExeVersion;


                            // If the send fails, the else branch below only traces the failure,
                            // and CloseProject is still sent afterwards.
                            if (mobjBotClient.SendMsgToBot(mobjBot.BotComputerName, genmBotTransactionEventType.RunAfterTask, ref objReturn, aryParams))
                            {
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        // The bot has accepted the command. The reply array is
                                        // read below.
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", Run 'After Task') -> Bot SUCCESSFULLY received command -> 'Run 'After Task'", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    }
                                }

                                // The reply uses the ProcessRecord layout: version at 0, record at
                                // 1, state at 2 and detail at 3.
                                aryAfterTaskReturn = (object[])objReturn;

                                // Only null is checked here; there is no length check before
                                // positions 0 to 3 are read.
                                if (aryAfterTaskReturn != null)
                                {

                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            // Records the reply's length, which helps when the
                                            // positions read below do not match.
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), mobjBot.BotComputerName + " returned aryAfterTaskReturn with [" + aryAfterTaskReturn.Length + "] values.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                        }
                                    }

                                    // Replaces the ProcessRecord version with the After Task
                                    // reply's version. The finally block disposes whichever object
                                    // is current.
                                    objBotVersion = new CVersion((string)aryAfterTaskReturn[0]);
                                    // The After Task's record is what RecordAfterTaskRecord writes
                                    // back below.
                                    objRecordReturn = (CRecord)aryAfterTaskReturn[1];

                                    // set the bot rungstate and detail and whether to log a change or not ...
                                    mobjBot.SetBotRunState((genmBotRunState)aryAfterTaskReturn[2], (genmBotRunState_Detail)aryAfterTaskReturn[3], true);

                                    // Traces the raw state the bot reported for the After Task,
                                    // before any pause handling.
                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {

                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState_Detail RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState_Detail.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            // monitor logging for now ...
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Database Record RETURNED by Bot(" + mobjBot.BotComputerName + ") -> Record [" + objRecordReturn.RecordNumber + "], QueueItemID(" + objRecordReturn.QueueItemID + "), ProjectID(" + objRecordReturn.ProjectID + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            // With tracing on, lists every field of the After Task
                                            // record.
                                            foreach (KeyValuePair<string, object> kvp in objRecordReturn.FieldValueDictionary)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "[" + kvp.Key + "] = " + kvp.Value.ToString(), 2, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            }
                                        }
                                    }

                                    // handle Pause Records functionality..
                                    if ((genmBotRunState)aryAfterTaskReturn[2] == genmBotRunState.Paused)
                                    {
                                        // Updates positions 2 and 3 of this reply and the record
                                        // reference, so the write-back and the evaluation below
                                        // use the state after the pause.
                                        Do_PauseWait(ref objRecordReturn, ref objBotVersion, ref aryAfterTaskReturn);
                                    }

                                    // The After Task result is written back to the current engine
                                    // record without moving the cursor back. RecordAfterTaskRecord
                                    // also clears RunAfterTask on the queue item.
                                    RecordAfterTaskRecord(objRecordReturn);

                                    // BotRunState! Now we check the objBot.BotRunState after each record returns ... 
                                    mobjBot.SetBotRunState(EvaluateReturnedBotRunStates((genmBotRunState)aryAfterTaskReturn[2], (genmBotRunState_Detail)aryAfterTaskReturn[3]), (genmBotRunState_Detail)aryAfterTaskReturn[3], true);
                                    // The evaluated state is stored on the bot instead of steering
                                    // control flow. This branch ends with CloseProject and a break
                                    // whatever the result.
                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft EvaluateReturnedBotRunStates () " + mobjBot.BotComputerName + " Bot.BotRunState -> [" + mobjBot.BotRunState.ToString() + "]", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft EvaluateReturnedBotRunStates () " + mobjBot.BotComputerName + " Bot.BotRunState_Detail -> [" + mobjBot.BotRunState_Detail.ToString() + "]", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                        }
                                    }
                                }
                                else
                                {
                                    // The After Task record is neither written back nor evaluated,
                                    // but CloseProject is still sent.
                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), mobjBot.BotComputerName + " Returned aryAfterTaskReturn = null.", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                        }
                                    }
                                }
                            }
                            else
                            {

                                // An undelivered After Task is traced in red. The code then falls
                                // through to CloseProject.
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", Run 'After Task') -> Bot FAILED TO received command -> 'Run 'After Task'", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Reached when RunAfterTask is false, when no version was received, or
                            // when the version is below 13.5.0.0.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + mobjBot.BotComputerName + ") v" + (objBotVersion != null ? objBotVersion.GetVersionAsString() : "") + ",  mblnRunAfterTask -> '" + mblnRunAfterTask.ToString() + "' has NO more records to process, will NOT run an 'After Task'!  -> Exit funct!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }

                        // CloseProject is sent once the data is exhausted, whether or not the
                        // After Task ran.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> SendMsgToBot(" + mobjBot.BotComputerName + "), Run 'Close Project'", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }

                        // CloseProject is sent whether or not the After Task ran or succeeded. Its
                        // result is only traced.
                        object[] aryParamsCloseProject = new object[1];

                        // Replaced by the client's reply, which is not read.
                        object objReturnCloseProject = new object();

                        // The only parameter is the manager version.
                        aryParamsCloseProject[0] = mstrMgrExeVersion;

                        // A failed CloseProject is traced in red and does not change the bot's
                        // state.
                        if (!mobjBotClient.SendMsgToBot(mobjBot.BotComputerName, genmBotTransactionEventType.CloseProject, ref objReturnCloseProject, aryParamsCloseProject))
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", Run 'Close Project' -> Bot FAILED TO received command -> 'Run 'Close Project'", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                }
                            }
                        }

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + "), Run 'Close Project'", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }

                        // Ends the loop after CloseProject, whatever the After Task did.
                        break;
                    }

                    // check to see if you need to stop - user (clicked stop) botcomputername has been run - load fail...
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            // Reached when this pass set the stop flag or another thread set it
                            // through StopThread or the StopBot property.
                            if (mblnStopBot)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnStopBot = True -> Do not process any more records -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception ends the record loop. RunRecord still returns normally, so the
                // worker counts the run as successful.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }
            }
            finally
            {
                // Disposes only the version held at the end; objects replaced during the loop are
                // not touched here.
                if ((objBotVersion != null))
                {
                    objBotVersion.Dispose();
                    objBotVersion = null;
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // The exit trace is written on every path.
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                    }
                }
            }
        }

        /// <summary>
        /// Worker thread. Called by CQueueItemBotThread.ThreadWorker_AssignWorkToBot... which is called by mobjThread.Start ...       
        /// Send out the ProcessSoloJob cmd to the Bot...
        /// </summary>
        public void RunSoloJob()
        {
            // Thread ID used to tag the Solo trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Replaced by the reply to ProcessSoloJob.
            object[] aryTmp = new object[3];
            // Created from the reply and disposed in the finally block.
            CVersion objBotVersion = null;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {

                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);

                    }
                }

                // Lets set the state back so that the UI can capture the Running state ...
                mobjBot.SetBotRunState(genmBotRunState.Run, genmBotRunState_Detail.None, true);

                // ProcessSoloJob parameters: position 0 is the manager version, position 1 a
                // placeholder object, and position 2 stays null.
                object[] aryParams = new object[3];
                object objReturn = new object();
                object objRecordReturn = new object();

                aryParams[0] = mstrMgrExeVersion;
                // Solo jobs have no record, so a plain object takes the slot a Data job's record
                // would use.
                aryParams[1] = objRecordReturn;

                // A single request runs the whole Solo job. There is no loop around it.
                if (mobjBotClient.SendMsgToBot(mobjBot.BotComputerName, genmBotTransactionEventType.ProcessSoloJob, ref objReturn, aryParams))
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {

                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", ProcessRecord) -> Bot SUCCESSFULLY received command -> ProcessRecord", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }

                    // A reply that is not an object array throws here and is caught below.
                    aryTmp = (object[])objReturn;

                    if (aryTmp != null)
                    {
                        // Only an empty array is filtered; positions 1 and 2 are then read
                        // directly.
                        if (aryTmp.Length > 0)
                        {

                            // Solo replies carry no record. Position 0 is the version, 1 the run
                            // state and 2 the detail, so they are one slot lower than in Data
                            // replies.
                            objBotVersion = new CVersion((string)aryTmp[0]);

                            // set the bot rungstate and detail and whether to log a change or not ...
                            mobjBot.SetBotRunState((genmBotRunState)aryTmp[1], (genmBotRunState_Detail)aryTmp[2], true);

                            // handle Pause Records functionality..
                            if ((genmBotRunState)aryTmp[1] == genmBotRunState.Paused)
                            {
                                // Do_PauseWait takes a record by ref, but in its Solo branch it
                                // never assigns or reads that record, so null is passed.
                                CRecord objNoRecord = null;
                                // Updates positions 1 and 2 of aryTmp and the bot's state while
                                // the bot is paused and after it resumes.
                                Do_PauseWait(ref objNoRecord, ref objBotVersion, ref aryTmp);
                            }

                            // BotRunState! Now we check the objBot.BotRunState after each record returns ... 
                            EvaluateReturnedBotRunStates(mobjBot.BotRunState, mobjBot.BotRunState_Detail);

                            // CLOSING TIME Do the event handshake now the Thread has ended...
                            mobjQueueItems.RaiseEvent_QueueItemCompletedRecord(mobjQueueItem);

                            // EvaluateReturnedBotRunStates is fed the bot's current state, which
                            // includes any update from the pause. It is called for its effect on
                            // the queue item; for example, Success with Status_Ready marks a Solo
                            // item Success.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {

                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState_Detail RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState_Detail.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                        else
                        {
                            // An empty reply skips the evaluation and the completion event.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", ProcessRecord) -> Error: aryReturn.Length = " + aryTmp.Length, 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                    }
                    else
                    {
                        // A null reply also skips the evaluation and the completion event.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", ProcessRecord) -> Error: aryReturn is NULL!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Exceptions are swallowed, so the worker still counts the Solo run as successful.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }
            }
            finally
            {

                // Releases the version object created from the reply, if there was one.
                if ((objBotVersion != null))
                {
                    objBotVersion.Dispose();
                    objBotVersion = null;
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                    }
                }
            }
        }

        /// <summary>
        /// Worker thread. Called by CQueueItemBotThread.ThreadWorker_AssignWorkToBot... which is called by mobjThread.Start ...       
        /// Sends the current project to the Bot...
        /// 
        /// THIS IS THE KEY WHERE THE BOT IS BEING SPUN UP FOR THE ENVIRONMENT..
        /// </summary>
        /// 
        /// <returns></returns>
        public bool SendProjectToBot()
        {
            // Thread ID used to tag this method's trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Serializable wrapper around mobjProject, sent as parameter 1.
            CRemotableProjectCore objProjectCore = null;
            // The method's result. It is set from the bot's reply, or from the share fallback when
            // the reply reports error 5 with an address that is not local.
            bool blnSvcRet = false;
            // Reply layout as described at the cast below.
            object[] aryReturn = null;
            // Error number from reply position 2. Only the value 5 leads to the address check and
            // the share fallback.
            int intErrorNumber = 0;
            // Error text from reply position 3. It is parsed for an address:port token when the
            // error number is 5.
            string strErrorDescription = "";
            CVersion objBotVersion = null;
            // Bot account domain from reply position 4. It is granted access to the share.
            string strBotDomainName = "";
            // Bot account user name from reply position 5. It is paired with the domain for the
            // share grant.
            string strBotUserName = "";
            // The UNC path of the share, filled in by CreateSharedFolderForQueueItem.
            string strSharedFolderFullPath = "";
            // The local folder behind the share, also filled in by CreateSharedFolderForQueueItem.
            string strSharedFolderFolder = "";
            // Address taken from the error text by IPAddressExistsInErrorDescription.
            string strIPAddress = "";
            // Port text taken from the error text. It is filled but not used further here.
            string strPortNumber = "";

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                    }
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // This trace reads mobjQueueItem.ProjectPath and the item's ID and
                        // nickname, so the queue item must be set.
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> mobjBotClient.SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot) -> Project(" + mobjQueueItem.ProjectPath + ") -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> new FOXProject.CRemotableProjectCore(mobjProjectCore) -> Bot(" + mobjBot.BotComputerName + ") -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // the Bot needs it's own serializeable copy of the CProject to do so this Remotable wrapper wraps it around - and you pass that over instead ...
                objProjectCore = new CRemotableProjectCore(mobjProject);

                // The wrapper now exists; it is sent as parameter 1 below.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> new FOXProject.CRemotableProjectCore(mobjProject) -> Bot(" + mobjBot.BotComputerName + ") -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // ProjectToBot parameters: 0 is the manager version, 1 the project wrapper, 2 the
                // project ID and 3 the project file name.
                object[] aryParams = new object[4];
                object objReturn = new object();

                aryParams[0] = mstrMgrExeVersion;
                aryParams[1] = objProjectCore;
                aryParams[2] = mstrProjectID;
                aryParams[3] = mobjQueueItem.ProjectFileName;



                // set the run state to 'sending project'
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> mobjBot.SetBotRunState -> Bot(" + mobjBot.BotComputerName + ") -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }
                // Marks the bot as Sending_Project while the send is in progress. Paths below that
                // set no other state leave this value in place.
                mobjBot.SetBotRunState(genmBotRunState.Sending_Project, genmBotRunState_Detail.None, true);

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> mobjBot.SetBotRunState -> Bot(" + mobjBot.BotComputerName + ") -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // Both the message and the reply go through the bot client.
                if (mobjBotClient.SendMsgToBot(mobjBot.BotComputerName, genmBotTransactionEventType.ProjectToBot, ref objReturn, aryParams))
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> mobjBotClient.SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot) -> Project(" + mobjQueueItem.ProjectPath + ") -> Bot SUCCESSFULLY received command -> SendProjectToBot -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                    // Reply positions: 0 is the version, 1 success, 2 the error number, 3 the
                    // error text, 4 and 5 the bot's domain and user name. The share permissions
                    // later use positions 4 and 5.
                    aryReturn = (object[])objReturn;

                    // A null reply leaves blnSvcRet false and the bot in Sending_Project.
                    if (aryReturn != null)
                    {
                        // Only emptiness is checked; positions 0 to 5 are then read directly.
                        if (aryReturn.Length > 0)
                        {

                            objBotVersion = new CVersion((string)aryReturn[0]);
                            blnSvcRet = (bool)aryReturn[1];
                            intErrorNumber = (int)aryReturn[2];
                            strErrorDescription = (string)aryReturn[3];
                            strBotDomainName = (string)aryReturn[4];
                            strBotUserName = (string)aryReturn[5];
                            // The bot reported that it opened the project. The bot becomes Ready
                            // and the method returns true.
                            if (blnSvcRet)
                            {
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot) -> Project(" + mobjQueueItem.ProjectPath + ") -> Bot SUCCESSFULLY received Project -> Returned: BotVersion(" + objBotVersion.GetVersionAsString() + "), blnRet(" + blnSvcRet.ToString() + "), intErr(" + intErrorNumber + "), strErrDesc(" + strErrorDescription + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "strBotDomainName(" + strBotDomainName + ") -> strBotUserName(" + strBotUserName + ")", 1, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    }
                                }

                                // Ready is the state the worker expects before it starts the
                                // record loop or the Solo job.
                                mobjBot.SetBotRunState(genmBotRunState.Ready, genmBotRunState_Detail.None, true);
                            }
                            else
                            {
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot) -> Project(" + mobjQueueItem.ProjectPath + ") -> Bot FAILED to receive Project -> Returned: BotVersion(" + objBotVersion.GetVersionAsString() + "), blnRet(" + blnSvcRet.ToString() + "), intErr(" + intErrorNumber + "), strErrDesc(" + strErrorDescription + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    }
                                }

                                // Any error number other than 5 leaves blnSvcRet false. Nothing on
                                // this path changes the state, so the bot stays in
                                // Sending_Project.
                                if (intErrorNumber == 5)
                                {
                                    // Looks for a trailing "address:port" token in the error text.
                                    // If none is found, the share fallback is not tried.
                                    if (IPAddressExistsInErrorDescription(strErrorDescription, ref strIPAddress, ref strPortNumber))
                                    {
                                        // If the bot named this machine's own Ethernet address,
                                        // the error is reported as a firewall problem here and no
                                        // share fallback is made.
                                        if (IPAddressMatchesLocalIPAddress(strIPAddress))
                                        {
                                            if (mobjDiag != null)
                                            {
                                                if (mobjDiag.IsTraceOn)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The IP Address(" + strIPAddress + ") in strReturnedErrorDesc MATCHES this Mgr's Local IP Address", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                                }
                                            }

                                            // The MessageBox.Show call below runs on this worker
                                            // thread and blocks it until the user closes the box.
                                            // The worker's finally block, and a StopThread waiting
                                            // on mblnProcessing, wait until then.
                                            mobjBot.SetBotRunState(genmBotRunState.Bot_Error, genmBotRunState_Detail.Firewall_Inbound_Rule_Wrong, true);

                                            // Inform Mgr user ..
                                            MessageBox.Show("The Bot (" + mobjBot.BotComputerName + ") failed to communicate with FoxHub. Please add the appropriate Firewall Inbound Rule for FoxHub.exe on this computer. Set 'Protocol Type' to 'TCP', 'Local Port' to 'Specific Port' (12650) and 'Remote Port' to 'All Ports'.", "FoxHub", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                        }
                                        else
                                        {
                                            // The address is not local, so the project is offered
                                            // through a network share on this machine instead.
                                            if (mobjDiag != null)
                                            {
                                                if (mobjDiag.IsTraceOn)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IP Address(" + strIPAddress + ") in strReturnedErrorDesc does NOT match this Mgr's Local IP Address -> Use alternate method for sending the .Fox Project to the Bot via a Shared Folder on the Mgr Computer.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                                }
                                            }

                                            // Shared Folder we are using strBotDomainName and strBotUserName from Return ...
                                            if (CreateSharedFolderForQueueItem(strBotDomainName, strBotUserName, ref strSharedFolderFullPath, ref strSharedFolderFolder))
                                            {
                                                // The folder and share exist and both permission
                                                // grants succeeded.
                                                if (mobjDiag != null)
                                                {
                                                    if (mobjDiag.IsTraceOn)
                                                    {
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CreateSharedFolderForQueueItem() -> Successfully created Folder(" + strSharedFolderFolder + ") and Share(" + strSharedFolderFullPath + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                                    }
                                                }

                                                // check to see if the file already exists - if so there is no need to copy the file over ... 
                                                bool blnFileExists = false;
                                                // The local folder path is used for the existence
                                                // check and the copy. The bot receives the UNC share
                                                // path built from the same file name.
                                                string strSharedFolderFile = System.IO.Path.Combine(strSharedFolderFolder, mobjQueueItem.ProjectFileName);
                                                // Several bots of one queue item share one folder,
                                                // so a file copied for an earlier bot is reused.
                                                if (System.IO.File.Exists(strSharedFolderFile))
                                                {
                                                    // The file is already in place, so no copy is
                                                    // needed.
                                                    blnFileExists = true;

                                                    if (mobjDiag != null)
                                                    {
                                                        if (mobjDiag.IsTraceOn)
                                                        {
                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "File already Exists -> (" + strSharedFolderFile + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    // Copying with overwrite false keeps a file placed
                                                    // by an earlier bot of the same queue item. The
                                                    // existence check above normally skips this path for
                                                    // that case.
                                                    System.IO.File.Copy(mobjQueueItem.ProjectPath, strSharedFolderFile, false);

                                                    // now if it doesn't exist ... (double check)
                                                    if (System.IO.File.Exists(strSharedFolderFile))
                                                    {
                                                        // Set only if the copy produced the file. If
                                                        // File.Copy throws, the outer catch returns false
                                                        // without sending anything.
                                                        blnFileExists = true;

                                                        if (mobjDiag != null)
                                                        {
                                                            if (mobjDiag.IsTraceOn)
                                                            {
                                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Succesfully copied File To -> (" + strSharedFolderFile + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                                            }
                                                        }
                                                    }
                                                }

                                                // When the file is neither found nor copied, nothing
                                                // is sent and blnSvcRet keeps the false value from
                                                // the failed reply.
                                                if (blnFileExists)
                                                {
                                                    // Example: queue item 42 on machine MGR01 with file
                                                    // P.prj gives \\MGR01\SharedMgrData_42\P.prj. The
                                                    // full share path ends with a backslash, so
                                                    // Path.Combine adds no separator of its own.
                                                    blnSvcRet = SendProjectToBot_UsingSharedFolder(System.IO.Path.Combine(strSharedFolderFullPath, mobjQueueItem.ProjectFileName));
                                                    if (blnSvcRet)
                                                    {
                                                        // The share route worked, so the bot is ready as it
                                                        // would be after a direct send.
                                                        mobjBot.SetBotRunState(genmBotRunState.Ready, genmBotRunState_Detail.None, true);
                                                    }
                                                    else
                                                    {
                                                        // The share route also failed, so the bot is flagged
                                                        // with Firewall_Inbound_Rule_Wrong.
                                                        mobjBot.SetBotRunState(genmBotRunState.Bot_Error, genmBotRunState_Detail.Firewall_Inbound_Rule_Wrong, true);
                                                    }
                                                }
                                            }
                                            else
                                            {
                                                // Folder, share or permission setup failed. The
                                                // project is not sent and the method returns false.
                                                if (mobjDiag != null)
                                                {
                                                    if (mobjDiag.IsTraceOn)
                                                    {
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CreateSharedFolderForQueueItem() -> Failed to create Folder(" + strSharedFolderFolder + ") and Share(" + strSharedFolderFullPath + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // The error text had no usable token, so no fallback is
                                        // tried.
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "No IP Address in Returned Error Description (" + strErrorDescription + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            // An empty reply leaves the result false.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot) -> Project(" + mobjQueueItem.ProjectPath + ") -> Error: aryReturn.Length = " + aryReturn.Length, 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                    }
                    else
                    {
                        // A null reply leaves the result false.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot) -> Project(" + mobjQueueItem.ProjectPath + ") -> Error: aryReturn is NULL!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                    }
                }
                else
                {
                    // The ProjectToBot send itself failed. The result stays false and the bot
                    // stays in Sending_Project.
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot) -> Project(" + mobjQueueItem.ProjectPath + ") -> Bot FAILED to receive command!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                }

                // True only when the bot accepted the project, either directly or through the
                // share.
                return blnSvcRet;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }

                // Any exception, including a failed cast or copy, returns false.
                return false;
            }
            finally
            {
                // Releases the version object from the reply, if one was created.
                if ((objBotVersion != null))
                {
                    objBotVersion.Dispose();
                    objBotVersion = null;
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                    }
                }
            }
        }



        /// <summary>
        /// Sends the UNC path of the copied project instead of the project itself. Returns the
        /// bot's success flag from reply position 1, or false on a failed send, a null or empty
        /// reply, or an exception. The caller sets the bot's state from the result.
        /// </summary>
        public bool SendProjectToBot_UsingSharedFolder(string strSharedFilePath)
        {
            // Thread ID used to tag this method's trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Stays false unless reply position 1 is true.
            bool blnSvcRet = false;
            object[] aryReturn = null;
            int intErrorNumber = 0;
            string strErrorDescription = "";
            CVersion objBotVersion = null;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                    }
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> mobjBotClient.SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot_UsingSharedFolder) -> Project(" + mobjQueueItem.ProjectPath + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // Parameters: 0 is the manager version, 1 the UNC path of the file, 2 the project
                // file name and 3 the queue item ID.
                object[] aryParams = new object[4];
                object objReturn = new object();

                aryParams[0] = mstrMgrExeVersion;
                aryParams[1] = strSharedFilePath;
                aryParams[2] = mobjQueueItem.ProjectFileName;
                aryParams[3] = mobjQueueItem.QueueItemID;



                // Goes through the same bot client and port as the direct project send.
                if (mobjBotClient.SendMsgToBot(mobjBot.BotComputerName, genmBotTransactionEventType.SendProjectToBot_UsingSharedFolder, ref objReturn, aryParams))
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> mobjBotClient.SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot_UsingSharedFolder) -> Project(" + mobjQueueItem.ProjectPath + ") -> Bot SUCCESSFULLY received command -> SendProjectToBot_UsingSharedFolder", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                    // A reply that is not an object array throws and returns false.
                    aryReturn = (object[])objReturn;

                    if (aryReturn != null)
                    {
                        // Only emptiness is checked; positions 0 to 3 are read directly.
                        if (aryReturn.Length > 0)
                        {

                            // Parsed only for the trace lines below and disposed in the finally
                            // block.
                            objBotVersion = new CVersion((string)aryReturn[0]);
                            blnSvcRet = (bool)aryReturn[1];
                            intErrorNumber = (int)aryReturn[2];
                            strErrorDescription = (string)aryReturn[3];

                            // The bot's own success flag decides the result; the error number and
                            // text are only traced.
                            if (blnSvcRet)
                            {
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot_UsingSharedFolder) -> Project(" + mobjQueueItem.ProjectPath + ") -> Bot SUCCESSFULLY Copied and Opened Project -> Returned: BotVersion(" + objBotVersion.GetVersionAsString() + "), blnRet(" + blnSvcRet.ToString() + "), intErr(" + intErrorNumber + "), strErrDesc(" + strErrorDescription + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    }
                                }
                            }
                            else
                            {
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot_UsingSharedFolder) -> Project(" + mobjQueueItem.ProjectPath + ") -> Bot FAILED to Copy and Open Project -> Returned: BotVersion(" + objBotVersion.GetVersionAsString() + "), blnRet(" + blnSvcRet.ToString() + "), intErr(" + intErrorNumber + "), strErrDesc(" + strErrorDescription + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    }
                                }
                            }
                        }
                        else
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot_UsingSharedFolder) -> Project(" + mobjQueueItem.ProjectPath + ") -> Error: aryReturn.Length = " + aryReturn.Length, 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                    }
                    else
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot_UsingSharedFolder) -> Project(" + mobjQueueItem.ProjectPath + ") -> Error: aryReturn is NULL!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                    }
                }
                else
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendProjectToBot_UsingSharedFolder) -> Project(" + mobjQueueItem.ProjectPath + ") -> Bot FAILED to receive command!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                }

                // Returned from inside the try; the finally block disposes the version object.
                return blnSvcRet;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }

                return false;
            }
            finally
            {
                if ((objBotVersion != null))
                {
                    objBotVersion.Dispose();
                    objBotVersion = null;
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                    }
                }
            }
        }


        /// <summary>
        /// Binds this worker to one bot and queue item and starts the STA background thread. Data
        /// jobs also need a database engine; Solo jobs do not. Fields are copied before validation,
        /// so a failed check returns without starting any thread and leaves mblnProcessing false.
        /// </summary>
        public void StartThread(CDiag objDiag, CBot objBot, CQueueItem objQueueItem, CQueueItems objQueueItems, CServiceClient objServiceClient, string strMgrExeVersion)
        {
            // Every assignment below runs before validation, so a call that fails a check still
            // leaves these fields replaced.
            try
            {
                // From here on the other steps of this call can trace.
                mobjDiag = objDiag;
                mobjBot = objBot;
                // Links the bot to this queue item. The worker's finally block clears the link
                // when the thread ends.
                mobjBot.OwnerQueueItem = objQueueItem;
                mobjQueueItem = objQueueItem;
                mobjQueueItems = objQueueItems;
                // Project, ID and engine come from the queue item, overwriting any values set
                // earlier through the properties.
                mobjProject = mobjQueueItem.Project;
                mstrProjectID = mobjQueueItem.ProjectID;
                mobjDataEng = mobjQueueItem.DataEng;
                mobjServiceClient = objServiceClient;
                mstrMgrExeVersion = strMgrExeVersion;
                // Any RunAfterTask value set through the property before this call is replaced
                // here.
                mblnRunAfterTask = objQueueItem.RunAfterTask;

                // validate Params... 
                if (mobjQueueItem == null)
                {
                    // With no queue item, nothing else is checked and no thread is created.
                    if ((mobjDiag != null))
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> Invalid incoming Param 'mobjQueueItem' -> Abort!", 0, 0, false, genmTraceLineColor.None, true, false);
                        }
                    }

                    // Returns before mblnProcessing is set, so a later StopThread finds no thread
                    // and returns at once.
                    return;
                }

                // Data jobs read and write rows, so they also need the database engine.
                if (mobjQueueItem.JobType == genmMgrJobType.Data)
                {
                    if (mobjBot == null || mobjProject == null || mobjDataEng == null || mobjServiceClient == null)
                    {
                        if ((mobjDiag != null))
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> Invalid incoming DATA job Param -> Abort!", 0, 0, false, genmTraceLineColor.None, true, false);
                            }
                        }

                        return;
                    }
                }
                else
                {
                    // Solo jobs need no engine; the engine may be null.
                    if (mobjBot == null || mobjProject == null || mobjServiceClient == null)
                    {
                        if ((mobjDiag != null))
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error -> Invalid incoming SOLO job Param -> Abort!", 0, 0, false, genmTraceLineColor.None, true, false);
                            }
                        }

                        return;
                    }
                }

                // Set before the thread starts so that a StopThread call made right after this one
                // waits in WaitToFinishWork instead of returning at once.
                mblnProcessing = true;

                // Cleared here so a stop from a previous run of this instance does not end the new
                // run at once.
                mblnStopBot = false;
                mblnStopThread = false;

                // A new client is made for each start. Dispose releases the one that is current at
                // that time.
                mobjBotClient = new CBotClient();

                // The port settings must be set on the bot client before the thread starts,
                // because every SendMsgToBot call on the worker uses this client.
                mobjBotClient.UseCustomPort = mblnBotRequiresPort;
                // The port is stored on the client as text.
                mobjBotClient.CustomPort = mintCustomPort.ToString();
                // The client traces to the same diag as this instance.
                mobjBotClient.Diag = mobjDiag;
                // The client also carries the manager version.
                mobjBotClient.MgrExeVersion = mstrMgrExeVersion;

                // The API helper is used for the local IPv4 lookup.
                mobjFTWin32API = new CWin32APIHelper();
                mobjFTWin32API.Diag = mobjDiag;

                // The Win32 helper is used for the computer name, the folder and the share.
                mobjFTWin32 = new CWin32Helper();
                mobjFTWin32.Diag = mobjDiag;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        if (mobjQueueItem.JobType == genmMgrJobType.Data)
                        {
                            // This trace reads the engine's path and name, so it runs only for
                            // Data jobs, where the engine was checked above.
                            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "Incoming DATA Job params: CBot(" + mobjBot.BotID + "," + mobjBot.BotComputerName + "), mobjDataEng(" + mobjDataEng.DatabasePath + @"\" + mobjDataEng.DatabaseName + "), QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ") -> Start NEW Thread", 0, genmTraceLineColor.None, -1);
                        }
                        else
                        {
                            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "Incoming SOLO Job params: CBot(" + mobjBot.BotID + "," + mobjBot.BotComputerName + "), QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ") -> Start NEW Thread", 0, genmTraceLineColor.None, -1);
                        }
                    }
                }

                // ready the thread for start...
                mobjThread = new Thread(ThreadWorker_AssignWorkToBot);
                mobjThread.IsBackground = true;        // setting IsBackground to true will ensure that this thread (and thus the application) will be closed when the MAIN Form closes if the thread is still running
                // Must be set before Start. The apartment state cannot be changed once the thread
                // runs.
                mobjThread.SetApartmentState(ApartmentState.STA);
                // From here the worker reads the fields set above without further locking.
                mobjThread.Start();
            }
            catch (Exception ex)
            {
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // This trace reads objBot and mobjQueueItem. Both must be set for it to
                        // succeed.
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Processing CBot(" + objBot.BotID + ") -> Error: [" + ex.ToString() + "] -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }
            }
            finally
            {
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // Runs on every path, including the early returns after a failed check.
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), "Processing CBot(" + objBot.BotID + "," + objBot.BotComputerName + ") -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, genmTraceLineColor.None, -1);
                    }
                }
            }
        }

        /// <summary>
        /// This is the essential Thread Kill function
        ///</summary>
        public void StopThread()
        {
            // Timer for the two grace waits below. It is released in the finally block.
            CHighPerformanceTimer objBotStopTimer = null;
            // Timeout in milliseconds: 3000 for the first wait after WaitToFinishWork, then 50
            // after Abort.
            double dblTimeout = 0.0F;
            // Receives any error text from the timer. It is not checked.
            string strError = "";

            try
            {
                // if the thread is already done or completed or failed ... no reason to try to re-stop it ... Else you will get a thread exception to a dead thread
                if (mobjThread == null || (mobjThread != null && ((mobjThread.ThreadState == ThreadState.Unstarted) || (mobjThread.ThreadState == ThreadState.Aborted) || (mobjThread.ThreadState == ThreadState.Stopped))))
                {
                    // Nothing to stop. The trace reads mobjBot, so with tracing on the bot must
                    // still be set.
                    if ((mobjDiag != null))
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            if (mobjThread != null)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + ") -> mobjThread.ThreadState = " + mobjThread.ThreadState.ToString() + " -> Thread is ALREADY STOPPED! -> Exit Function", 0, 0, false, genmTraceLineColor.None, true, false);
                            }
                            else
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + ") -> NO Thread to STOP! -> mobjThread Is NOTHING -> Exit Function", 0, 0, false, genmTraceLineColor.None, true, false);
                            }
                        }
                    }

                    // this is already completed ...
                    return;
                }

                //first stop the BotStop... a bot thread waiting in a pause is woken to see it
                mblnStopBot = true;
                // Releases a worker parked in Do_PauseWait. That loop does not read mblnStopBot,
                // so it sends ResumeRunningBot and ends only on Success or Bot_Error. After that,
                // RunRecord sees the stop flag.
                WakeBotThread();
                // Blocks for up to 600000 ms, while pumping messages, until the worker's finally
                // block clears mblnProcessing.
                WaitToFinishWork();

                // second allow our worker thread to end naturally to equipment our finally to handle ending the object ...
                mblnStopThread = true;

                // give the background worker time to stop...
                if (mobjDiag != null)
                {
                    // mblnStopThread is set by now. The worker checks it only after StartBot and
                    // after SendProjectToBot.
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceDivider("*", 0, 100);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + ") -> Start WAITING for mobjThread to STOP!", 0, 0, false, genmTraceLineColor.None, true, false);
                        mobjDiag.AddTraceDivider("*", 0, 100);
                    }
                }

                // Second grace period, in milliseconds, for the thread to finish its finally block
                // after mblnProcessing clears.
                dblTimeout = 3000;
                // Fresh timer for the wait below.
                objBotStopTimer = new CHighPerformanceTimer();
                // Starts the 3000 ms wait.
                objBotStopTimer.StartTimer();

                // Polls IsAlive and leaves the loop when the thread ends or the 3000 ms pass.
                while (mobjThread.IsAlive)
                {
                    // Measures the time since StartTimer. Once it is over the limit, the loop
                    // stops waiting.
                    if (objBotStopTimer.GetElapsedMillisecs(false, ref strError) > dblTimeout)
                    {
                        break;
                    } // time is up cancel ...

                    // DoEvents keeps the caller's message loop running during the wait. Worker
                    // code can still be running here, and BotFinishedEvent handlers may touch the
                    // UI.
                    Application.DoEvents();
                }

                // third force the issue with a thread abort call...
                if (mobjThread.IsAlive)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider("*", 0, 100);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + ") -> Timer EXPIRED (after Waiting for " + dblTimeout.ToString() + " ms) -> Thread is STILL RUNNING -> FORCE the Thread to STOP -> Call mobjThread.Abort()", 0, 0, false, genmTraceLineColor.None, true, false);
                            mobjDiag.AddTraceDivider("*", 0, 100);
                        }
                    }

                    // On the .NET Framework, Abort raises ThreadAbortException inside the worker.
                    // Its catch and finally blocks still run, so the worker raises
                    // BotFinishedEvent and clears its links as it ends.
                    mobjThread.Abort();

                    // re-wait here again - this is not as long since we (hopefully) fall into the event handler aboundant exception AS it is dead at this point
                    dblTimeout = 50;
                    // Restarts the same timer for the 50 ms wait after Abort.
                    objBotStopTimer.StartTimer();
                    // Short poll until the aborted thread reports that it is no longer alive.
                    while (mobjThread.IsAlive)
                    {
                        if (objBotStopTimer.GetElapsedMillisecs(false, ref strError) > dblTimeout)
                        {
                            break;
                        } // time is up cancel ...

                        Application.DoEvents();
                    }

                    // The aborted thread has ended within the 50 ms.
                    if (!mobjThread.IsAlive)
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider("*", 0, 100);
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + ") -> THREAD STOPPED", 0, 0, false, genmTraceLineColor.None, true, false);
                            }
                        }
                    }
                    else
                    {
                        // The thread is still alive after 50 ms. The method returns anyway and
                        // leaves the abort to complete on its own.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider("*", 0, 100);
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + ") -> TIMEOUT has been reached (" + dblTimeout.ToString() + "ms) but it is EXPECTED to be ABORTED", 0, 0, false, genmTraceLineColor.None, true, false);
                            }
                        }
                    }
                }
                else
                {
                    // The thread ended within the first 3000 ms, so Abort was not needed.
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider("<>", 0, 100);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + ") -> Thread has been SUCCESSFULLY STOPPED!", 0, 0, false, genmTraceLineColor.None, true, false);
                            mobjDiag.AddTraceDivider("<>", 0, 100);
                        }
                    }
                }
            }

            catch (Exception ex)
            {
                // This trace reads mobjBot. Exceptions do not reach the caller, which matters
                // because Dispose calls this method.
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + ") -> Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }
            }
            finally
            {
                // The timer is only released, not disposed.
                objBotStopTimer = null;
            }
        }

        /// <summary>
        /// Picks the next record that no bot holds and reserves it for this bot. Both steps run
        /// under the lock on the shared database engine, which the bot threads of the same queue
        /// item share, so two bots cannot take the same record. Returns null when nothing is left,
        /// which RunRecord treats as the end of the data.
        /// </summary>
        private CRecord AssignNewRecord()
        {
            // A fresh record for this request. It is filled inside the engine lock and returned as
            // the reserved row.
            CRecord objRecord = new CRecord();
            objRecord.Diag = mobjDiag;
            objRecord.ProjectID = mstrProjectID;
            // The project and queue item IDs tag the record so the bot can reply with the same
            // identifiers.
            objRecord.QueueItemID = mobjQueueItem.QueueItemID;

            // The search, the field copy and the reservation form one critical section on the
            // shared engine. Another bot thread of the same item cannot find this row before it is
            // in AssignedRecords.
            lock (mobjDataEng)
            {
                try
                {
                    // Next we need to find the next Unassigned - this uses the signature from the AssignedRecords and a built in cursor 
                    int? intRecordNumber = FindNextUnmarkedRecordIndex();
                    // Null means no unassigned row was found or the search threw. RunRecord treats
                    // both as the end of the data.
                    if (intRecordNumber != null)
                    {
                        // Get the current recordNumber
                        objRecord.RecordNumber = intRecordNumber.Value;

                        // collect the field values and assign to a class..
                        mobjDataEng.MoveTo(objRecord.RecordNumber, false, false);
                        // Copies every field of the row by name. For example, a row with fields
                        // NAME and RPA_RESULT becomes two dictionary entries. The row is then
                        // reserved for this bot before the lock is released.
                        for (int intIndex = 0; intIndex < mobjDataEng.FieldCount(); intIndex++)
                        {
                            string strFieldName = mobjDataEng.FieldName(intIndex);
                            objRecord.FieldValueDictionary.Add(strFieldName, mobjDataEng.FieldVal(strFieldName));
                        }

                        // This is where we "Pre-Assign the record number to the individual Queue Item.."
                        mobjQueueItem.AssignedRecords.AssignRecordToBot(mobjQueueItem.QueueItemID, intRecordNumber.Value, mobjBot.BotID);
                    }
                    else
                    {
                        // no unassigned record is left (or the Queue Item was cancelled) .. return null to complete the loop..
                        return null;
                    }
                }
                
                catch (Exception ex)
                {
                    // Traced only. The record built so far is still returned below.
                    if ((mobjDiag != null))
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false);
                        }
                    }
                }
            }

            // Returned after the lock has been released.
            return objRecord;
        }

        /// <summary>
        /// Tell the Bot Thread to Close this Bot
        /// </summary>
        private void CloseBot(string strComputerName)
        {
            // Stays None; it is only passed to the trace calls.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.None;
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            object objReturn = new object();
            // Two slots, of which only position 0 is filled, with this computer's name.
            object[] aryParams = new object[2];

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "Closing Bot(" + strComputerName + ")", 0, enmTraceLineColor, intThreadMgdID);
                    }
                }

                // Sends this computer's name as the only parameter.
                aryParams[0] = mobjFTWin32.GetComputerName();

                // The message goes to mobjBot.BotComputerName; strComputerName only appears in the
                // trace. The result of the send is not checked.
                mobjBotClient.SendMsgToBot(mobjBot.BotComputerName, genmBotTransactionEventType.CloseBot, ref objReturn, aryParams);
            }
            catch (Exception ex)
            {
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }
            }
            finally
            {
                // Local references released after the send.
                objReturn = null;
                aryParams = null;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadMgdID);
                    }
                }
            }
        }

        /// <summary>
        /// Creates ProgramData\SharedMgrData\&lt;QueueItemID&gt; and shares it as
        /// SharedMgrData_&lt;QueueItemID&gt;, so all bots of one queue item use one folder. The
        /// returned UNC path uses this machine's name. Returns true only if the folder, the share
        /// and both permission grants succeed. A share that already exists still counts as success.
        /// </summary>
        private bool CreateSharedFolderForQueueItem(string strBotDomainName, string strBotUserName, ref string strFullSharePath, ref string strSharedFolderPath)
        {
            // Thread ID used to tag this method's trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Receives the error text from CreateFolderPath when the folder cannot be made.
            string strRetError = "";
            string strShareName = "";
            int intRetCode = 0;
            // Set to true only when the folder, the share and both permission grants succeed.
            bool blnRetVal = false;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }


                // Cleared first. It is rebuilt just below, before any step that can fail.
                strFullSharePath = "";

                // The helper's program data path is joined by plain concatenation, so it must end
                // with a separator. For queue item 42 the folder is that path plus
                // SharedMgrData\42.
                strSharedFolderPath = mobjFTWin32.GetFoxtrotProgramDataFolder() + "SharedMgrData\\" + mobjQueueItem.QueueItemID;
                // Example: queue item 42 gives the share name SharedMgrData_42. This is the same
                // name for every bot of the item.
                strShareName = "SharedMgrData_" + mobjQueueItem.QueueItemID;

                // From Mgr's perspective .. 
                strFullSharePath = @"\\" + System.Environment.MachineName + @"\" + strShareName + @"\";


                // The folder is created before the share because the share needs an existing
                // folder.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> CreateFolderPath(" + strSharedFolderPath + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // On failure, the error text goes into strRetError and is traced below.
                if (mobjFTWin32.CreateFolderPath(strSharedFolderPath, ref strRetError))
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CreateFolderPath(" + strSharedFolderPath + ") -> Success!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }

                    // Reset before the call, so the code traced afterwards comes from this call
                    // only.
                    intRetCode = 0;
                    // When the share already exists, the helper can still return true and put 22
                    // in intRetCode. That case goes on to the permission grants like a new share.
                    if (mobjFTWin32.Win32APIHelper.CreateFolderShare(strSharedFolderPath, strShareName, "FoxHub share for Queue Item " + mobjQueueItem.QueueItemID + ".", ref intRetCode))
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                // Both 22 and 0 count as success here; the code only changes the
                                // trace text.
                                if (intRetCode == 22)   // ERROR_ALREADY_SHARED
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CreateFolderShare('" + strSharedFolderPath + "', '" + strShareName + "') -> intRetCode(" + intRetCode + ") -> Folder Share ALREADY exists!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                                else if (intRetCode == 0)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CreateFolderShare('" + strSharedFolderPath + "', '" + strShareName + "') -> intRetCode(" + intRetCode + ") -> Successfully CREATED Folder Share!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                                else
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CreateFolderShare('" + strSharedFolderPath + "', '" + strShareName + "') -> intRetCode(" + intRetCode + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }

                        // Mgr Domain, Mgr User ... Mgt machine has perms, as do Bot, in case mgr goes down.

                        // SET MGR PERMS..........full 
                        if (mobjFTWin32.Win32APIHelper.SetFolderPermissions(strFullSharePath, Environment.UserDomainName, Environment.UserName, false, false, false, false, true))
                        {
                            // The permission grants go to the UNC share path, not the local
                            // folder. The manager's account is granted first and the bot's account
                            // is tried only after that grant succeeds.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SetFolderPermissions() -> Success! -> strSharedFolderPath(" + strSharedFolderPath + ") -> strFullSharePath(" + strFullSharePath + ") -> MgrDomainName=(" + Environment.UserDomainName + "), MgrUserName=(" + Environment.UserName + ") -> Full Control", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }

                            // SET BOT PERMS.........read only
                            if (mobjFTWin32.Win32APIHelper.SetFolderPermissions(strFullSharePath, strBotDomainName, strBotUserName, true, false, false, false, false))
                            {
                                // Both grants succeeded, so the method returns true.
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SetFolderPermissions() -> Success! -> strSharedFolderPath(" + strSharedFolderPath + ") -> strFullSharePath(" + strFullSharePath + ") -> strBotDomainName=(" + strBotDomainName + "), strBotUserName=(" + strBotUserName + ") -> Read Permission", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    }
                                }

                                // The only place where the method's result becomes true.
                                blnRetVal = true;
                            }
                            else
                            {
                                // The bot grant failed, so the result stays false even though the
                                // share exists.
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SetFolderPermissions() -> FAILED! -> strSharedFolderPath(" + strSharedFolderPath + ") -> strFullSharePath(" + strFullSharePath + ") -> strBotDomainName=(" + strBotDomainName + "), strBotUserName=(" + strBotUserName + ") -> Read Permission", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    }
                                }

                            }
                        }
                        else
                        {
                            // The manager grant failed, so the bot grant is not tried.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SetFolderPermissions() -> FAILED! -> strSharedFolderPath(" + strSharedFolderPath + ") -> strFullSharePath(" + strFullSharePath + ") -> MgrDomainName=(" + Environment.UserDomainName + "), MgrUserName=(" + Environment.UserName + ") -> Full Control", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                    }
                    else
                    {
                        // The helper reported failure, so no grants are attempted.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CreateFolderShare('" + strSharedFolderPath + "', '" + strShareName + "') -> intRetCode(" + intRetCode + ") -> FAILED to create Folder Share!", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                    }
                }
                else
                {
                    // The folder could not be created, so no share or grants are attempted.
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CreateFolderPath(" + strSharedFolderPath + ") -> Failed to create Directory! -> strError(" + strRetError + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                }

                // Returned from inside the try; the finally block writes the exit trace.
                return blnRetVal;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }

                // An exception returns whatever result was reached, which is false unless it was
                // thrown after the last grant.
                return blnRetVal;

            }
            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }
            }
        }

        /// <summary>
        /// Waits while the Bot is Paused, then sends the Resume command to the Bot until it reports Success or an Error.
        /// </summary>
        public void Do_PauseWait(ref CRecord objProcessedRecord, ref CVersion objVersion, ref object[] aryBotReturn)
        {
            // Thread ID used to tag this method's trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Replaced by each ResumeRunningBot reply.
            object[] aryTmp = new object[3];

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }


                // The body runs at least once, so ResumeRunningBot is sent even if the bot is no
                // longer Paused on entry. The loop repeats until the bot reports Success or
                // Bot_Error. A reply of Run, for example, sends another resume at once without
                // waiting.
                do
                {

                    // Reads the bot's state, which the caller or the previous resume reply has
                    // just set.
                    if (mobjBot.BotRunState == genmBotRunState.Paused)
                    {
                        // still paused...
                        mobjQueueItem.UpdateErroredBotCount();
                        // Progress is reported before the thread waits, so the UI can show the
                        // pause.
                        mobjQueueItems.RaiseEvent_QueueItemCompletedRecord(mobjQueueItem);

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.None);
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The (objBot.BotRunState == genmBotRunState.Paused) -> Enter Wait state", 0, 0, false, genmTraceLineColor.None, true, false);
                                mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.None);
                            }
                        }

                        // Released in the finally block below, on both the normal and the
                        // exception path.
                        Monitor.Enter(mobjLockObject);
                        try
                        {
                            try
                            {
                                // WakeBotThread pulses only while this flag is true. It is set
                                // while holding the lock, so a wake call that comes before this
                                // point does nothing and the thread waits for the next one.
                                mblnBotEnteredWaitState = true;
                                // Monitor.Wait releases the lock while waiting and takes it back
                                // before returning. Without a timeout it only returns after a
                                // Pulse.
                                if (Monitor.Wait(mobjLockObject))
                                {
                                    // Cleared as soon as the wait ends, so a late WakeBotThread
                                    // call does not pulse again.
                                    mblnBotEnteredWaitState = false;

                                    // set the bot runstate to run for now so that the UI Shows the app as running again ...
                                    mobjBot.SetBotRunState(genmBotRunState.Run, genmBotRunState_Detail.None, true);
                                    // The error count is refreshed and progress reported again,
                                    // after the bot has been set back to Run.
                                    mobjQueueItem.UpdateErroredBotCount();
                                    // Reports the resumed state to listeners.
                                    mobjQueueItems.RaiseEvent_QueueItemCompletedRecord(mobjQueueItem);

                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.None);
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "WAITING Thread has been PULSED .. continue processing", 0, 0, false, genmTraceLineColor.None, true, false);
                                            mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.None);
                                        }
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // An exception from Wait, such as ThreadInterruptedException, is
                                // traced. The code then goes on to the resume send as if the
                                // thread had been pulsed.
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                    }
                                }
                            }
                            // continue in a do-while jumps to the loop condition. The finally
                            // block still releases the lock first.
                            continue;
                        }
                        finally
                        {
                            // Cleared again so that an exception between setting the flag and the
                            // wait cannot leave it true.
                            mblnBotEnteredWaitState = false;
                            // Gives up the monitor that was taken before the wait.
                            Monitor.Exit(mobjLockObject);

                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                                }
                            }
                        }

                    }

                    // Here we return back from the pause wait call above... now we have to check the 
                    // bot state and call it the 'Resume running state' - the bot is no longer paused.

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Call to SendMsgToBot(" + mobjBot.BotComputerName + ", genmBotTransactionEventType.ResumeRunningBot)", 0, 0, false, genmTraceLineColor.None);
                        }
                    }

                    // Resume parameters: 0 is the manager version, 1 a placeholder object, and 2
                    // stays null.
                    object[] aryParams = new object[3];
                    object objReturn = new object();
                    object objRecordReturn = new object();

                    aryParams[0] = mstrMgrExeVersion;
                    aryParams[1] = objRecordReturn;

                    // The resume request goes through the same bot client as the other messages.
                    if (mobjBotClient.SendMsgToBot(mobjBot.BotComputerName, genmBotTransactionEventType.ResumeRunningBot, ref objReturn, aryParams))
                    {

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", genmBotTransactionEventType.ResumeRunningBot) -> Bot SUCCESSFULLY received command -> Resume", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }

                        // A reply that is not an object array throws into the outer catch, which
                        // ends the pause handling.
                        aryTmp = (object[])objReturn;

                        if (aryTmp != null)
                        {
                            // Solo replies carry the state at 1 and 2. Data replies carry the
                            // record at 1 and the state at 2 and 3. The caller's array is updated
                            // at matching positions so the caller reads the state after the
                            // resume.
                            if (mobjQueueItem.JobType == genmMgrJobType.Solo)
                            {
                                // Only emptiness is checked; positions 1 and 2 are read directly.
                                if (aryTmp.Length > 0)
                                {
                                    // Update the Bot State...
                                    mobjBot.SetBotRunState((genmBotRunState)aryTmp[1], (genmBotRunState_Detail)aryTmp[2], true);

                                    // Copies the new Solo state and detail into the caller's array
                                    // at the same positions the caller reads.
                                    aryBotReturn[1] = aryTmp[1];
                                    aryBotReturn[2] = aryTmp[2];

                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState_Detail RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState_Detail.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                        }
                                    }

                                    // Still paused: the do-while condition is not met, so the next
                                    // pass waits on the lock again.
                                    if (mobjBot.BotRunState == genmBotRunState.Paused)
                                    {
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The Bot is 'Paused' call contunue to to 'Sleep' the thread", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendMsgToBot(" + mobjBot.BotComputerName + ", genmBotTransactionEventType.ResumeRunningBot) RETURNED the response aryReturn.Lengty = 0 for a Solo Job.", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                if (aryTmp.Length > 0)
                                {
                                    // For Data jobs the caller's record is replaced with the bot's
                                    // latest copy, which MarkRecordAsRun then writes back.
                                    objProcessedRecord = (CRecord)aryTmp[1];

                                    // Update the Bot State...
                                    mobjBot.SetBotRunState((genmBotRunState)aryTmp[2], (genmBotRunState_Detail)aryTmp[3], true);

                                    // Copies the new Data state and detail into positions 2 and 3
                                    // of the caller's array.
                                    aryBotReturn[2] = aryTmp[2];
                                    aryBotReturn[3] = aryTmp[3];

                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "BotRunState_Detail RETURNED by Bot(" + mobjBot.BotComputerName + ") -> " + mobjBot.BotRunState_Detail.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            // monitor logging for now ...
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Database Record RETURNED by Bot(" + mobjBot.BotComputerName + ") -> Record [" + objProcessedRecord.RecordNumber + "], QueueItemID(" + objProcessedRecord.QueueItemID + "), ProjectID(" + objProcessedRecord.ProjectID + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);

                                            foreach (KeyValuePair<string, object> kvp in objProcessedRecord.FieldValueDictionary)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "[" + kvp.Key + "] = " + kvp.Value.ToString(), 2, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            }
                                        }
                                    }


                                    // Still paused: the next pass of the loop waits again.
                                    if (mobjBot.BotRunState == genmBotRunState.Paused)
                                    {
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The Bot is 'Paused' call contunue to to 'Sleep' the thread", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendMsgToBot(" + mobjBot.BotComputerName + ", genmBotTransactionEventType.ResumeRunningBot) RETURNED the response aryReturn.Lengty = 0 for a Data Job.", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                        }
                                    }

                                }
                            }
                        }
                        else
                        {
                            // A null reply sets the bot to Bot_Error, which ends the loop. The
                            // caller's array keeps its old values.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", SendMsgToBot(" + mobjBot.BotComputerName + ", genmBotTransactionEventType.ResumeRunningBot) RETURNED the response aryReturn = null", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                }
                            }

                            // the bot can no longer respond to the mgr -> we no longer know the state of the bot. 
                            mobjBot.SetBotRunState(genmBotRunState.Bot_Error, genmBotRunState_Detail.Error_Occurred, true);
                        }
                    }
                    else
                    {
                        // A failed send also sets Bot_Error and ends the loop with the caller's
                        // array unchanged. RunRecord then evaluates Paused, which is not Ready, so
                        // its record loop stops.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToBot(" + mobjBot.BotComputerName + ", genmBotTransactionEventType.ResumeRunningBot) -> Bot FAILED to received command -> Resume", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                            }
                        }

                        // the bot can no longer respond to the mgr -> we no longer know the state of the bot. 
                        mobjBot.SetBotRunState(genmBotRunState.Bot_Error, genmBotRunState_Detail.Error_Occurred, true);
                    }

                    // Exit condition here...
                } while (mobjBot.BotRunState != genmBotRunState.Success && mobjBot.BotRunState != genmBotRunState.Bot_Error);
            }
            catch (Exception ex)
            {
                // An exception ends the pause handling at once; the caller continues with whatever
                // state it holds.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }
            }
            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None);
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }
            }
        }

        /// <summary>
        /// Returns null when FindNextUnassignedRecord finds nothing or an exception occurs.
        /// Otherwise returns the engine's cursor, which that call leaves on the found record. The
        /// caller must hold the lock on mobjDataEng.
        /// </summary>
        private int? FindNextUnmarkedRecordIndex()
        {
            // Stays None; it is only passed to the trace call.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.None;
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // The default value of int? is null, which is the "nothing found" result.
            int? intRecordNumber = default;
            // Replaced by the list returned from AssignedRecords.
            List<int> objList = new List<int>();

            try
            {
                // The list of rows already reserved for the queue item is passed to the engine
                // search so those rows are skipped.
                objList = mobjQueueItem.AssignedRecords.GetAssignedRecordIndexesAsList();
                // On success the engine's cursor is left on the row it found.
                if (mobjDataEng.FindNextUnassignedRecord(objList, false, false))
                {
                    // The cursor position is the number of the found row.
                    intRecordNumber = mobjDataEng.CurRecPtr;
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CQueueItem(" + mobjQueueItem.QueueItemID + "), Bot(" + mobjBot.BotID + ", " + mobjBot.BotComputerName + "), Dbase(" + mobjDataEng.DatabaseName + ") -> Return -> intRecordNumber(" + (!intRecordNumber.HasValue ? "null" : intRecordNumber.ToString()) + ")", 0, 0, false, enmTraceLineColor, true, false, intThreadMgdID);
                    }
                }

                // Null when the search found no row.
                return intRecordNumber;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }
                // An exception returns null, and RunRecord treats that as the end of the data.
                return intRecordNumber;
            }
        }

        /// <summary>
        /// Acts on the queue item for the returned state: counts errors and sets the item to Error
        /// or Success. Returns the input state unchanged, except Bot_Error with Bot_Not_Responding,
        /// which becomes Ready after a successful restart and Bot_Error otherwise, and Success with
        /// Status_Ready or CloseProject_No_Error on a Data job, which becomes Ready.
        /// </summary>
        private genmBotRunState EvaluateReturnedBotRunStates(genmBotRunState venmBotRunState, genmBotRunState_Detail venmBotRunState_Detail)
        {
            // Thread ID used to tag this method's trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Starts as the input state. Only the restart and Data-job Success cases below replace
            // it.
            genmBotRunState enmReturnedBotRunState = venmBotRunState;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }

                // The same message is traced by several cases below.
                string strRunStateMessage = "The current Bot Run state is '" + venmBotRunState.ToString() + "' the Detail is '" + venmBotRunState_Detail.ToString() + "'.";

                // States with no case here, such as Ready or Load, are returned unchanged with no
                // effect on the queue item.
                switch (venmBotRunState)
                {
                    case genmBotRunState.Bot_Error:
                        {
                            // Every Bot_Error is counted before the detail is examined.
                            mobjQueueItem.UpdateErroredBotCount();

                            // all secondary detail here...
                            switch (venmBotRunState_Detail)
                            {
                                case genmBotRunState_Detail.Bad_Log_On_Attempt:
                                    {
                                        // A bad log-on sets both queue item run-state properties
                                        // to Error. The state stays Bot_Error, so RunRecord stops.
                                        mobjQueueItem.UpdateCurrentRunState = genmMgrQueueItemRunState.Error;
                                        mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Error;
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), strRunStateMessage, 0, genmTraceLineColor.None, intThreadMgdID);
                                            }
                                        }
                                        break;
                                    }

                                case genmBotRunState_Detail.Bot_Not_Responding:
                                    {
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), strRunStateMessage, 0, genmTraceLineColor.None, intThreadMgdID);
                                            }
                                        }

                                        // Only Bot_Not_Responding triggers a restart. For example,
                                        // Bot_Error with Bot_Not_Responding and a successful
                                        // restart returns Ready, and RunRecord goes on to the next
                                        // record.
                                        if (RestartErroredBot(venmBotRunState_Detail))
                                        {
                                            if (mobjDiag != null)
                                            {
                                                if (mobjDiag.IsTraceOn)
                                                {
                                                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "Aft Call to RestartErroredBot(" + venmBotRunState_Detail.ToString() + ") Successfully Restarted Bot, venmReturnBotRunState = genmBotRunState.Ready", 0, genmTraceLineColor.None, intThreadMgdID);
                                                }
                                            }

                                            enmReturnedBotRunState = genmBotRunState.Ready;
                                        }
                                        else
                                        {
                                            // A failed restart keeps Bot_Error.
                                            enmReturnedBotRunState = genmBotRunState.Bot_Error;
                                            if (mobjDiag != null)
                                            {
                                                if (mobjDiag.IsTraceOn)
                                                {
                                                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "Aft Call to RestartErroredBot(" + venmBotRunState_Detail.ToString() + ") FAILED Restarted Bot, venmReturnBotRunState = genmBotRunState.Stopped", 0, genmTraceLineColor.None, intThreadMgdID);
                                                }
                                            }
                                        }

                                        break;
                                    }

                                // These details are only traced; Bot_Error is returned unchanged.
                                case genmBotRunState_Detail.Error_Occurred:
                                case genmBotRunState_Detail.Status_Mismatch:
                                case genmBotRunState_Detail.Must_Update_Run_Package:
                                case genmBotRunState_Detail.Bot_Needs_Restart:
                                case genmBotRunState_Detail.Firewall_Inbound_Rule_Wrong:
                                case genmBotRunState_Detail.Unknown:
                                    {
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), strRunStateMessage, 0, genmTraceLineColor.None, intThreadMgdID);
                                            }
                                        }
                                        break;
                                    }
                            }

                            break;
                        }

                    case genmBotRunState.Stopped:
                        {
                            // A Stopped bot is counted and puts the queue item into Error.
                            mobjQueueItem.UpdateErroredBotCount();
                            mobjQueueItem.UpdateCurrentRunState = genmMgrQueueItemRunState.Error;
                            mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Error;

                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), strRunStateMessage, 0, genmTraceLineColor.None, intThreadMgdID);
                                }
                            }
                            break;
                        }

                    case genmBotRunState.Success:
                        {
                            // the bot has returned back to the Mgr after processing a record .. check the detail!
                            switch (venmBotRunState_Detail)
                            {
                                // The bot finished a record and is ready for the next one, or
                                // closed its project without error.
                                case genmBotRunState_Detail.Status_Ready:
                                case genmBotRunState_Detail.CloseProject_No_Error:
                                    {
                                        // Data jobs continue with the next record. Solo jobs are
                                        // finished here, so the item itself is marked Success.
                                        if (mobjQueueItem.JobType == genmMgrJobType.Data)
                                        {
                                            // Data jobs keep looping; this Ready result lets
                                            // RunRecord reserve the next record.
                                            enmReturnedBotRunState = genmBotRunState.Ready;
                                        }
                                        else
                                        {
                                            // For Solo jobs the queue item is marked Success and
                                            // Success is returned unchanged.
                                            mobjQueueItem.UpdateCurrentRunState = genmMgrQueueItemRunState.Success;
                                            mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Success;
                                        }

                                        break;
                                    }

                                // Counted as an error, but Success is returned. RunRecord treats
                                // Success as not Ready, so its loop stops.
                                case genmBotRunState_Detail.Error_Occurred:
                                case genmBotRunState_Detail.Must_Update_Run_Package:
                                    {
                                        mobjQueueItem.UpdateErroredBotCount();

                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), strRunStateMessage, 0, genmTraceLineColor.None, intThreadMgdID);
                                            }
                                        }

                                        break;
                                    }

                                // These details are traced and Success is returned unchanged.
                                case genmBotRunState_Detail.Status_Mismatch:
                                case genmBotRunState_Detail.Bad_Log_On_Attempt:
                                case genmBotRunState_Detail.Bot_Needs_Restart:
                                case genmBotRunState_Detail.Bot_Not_Responding:
                                case genmBotRunState_Detail.Firewall_Inbound_Rule_Wrong:
                                case genmBotRunState_Detail.Unknown:
                                    {
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), strRunStateMessage, 0, genmTraceLineColor.None, intThreadMgdID);
                                            }
                                        }

                                        break;
                                    }
                            }

                            break;
                        }

                    case genmBotRunState.Error:
                        {
                            // Every Error is counted. The listed details below are only traced.
                            mobjQueueItem.UpdateErroredBotCount();

                            // all secondary detail here...
                            switch (venmBotRunState_Detail)
                            {
                                case genmBotRunState_Detail.CommunicationFailed:
                                case genmBotRunState_Detail.Service_Missing_Fix_It_Not_Run:
                                case genmBotRunState_Detail.License_Invalid:
                                case genmBotRunState_Detail.Service_Missing_Fix_It_Error:
                                case genmBotRunState_Detail.Service_Missing_Fix_It_Pending:
                                case genmBotRunState_Detail.Framework_License_Invalid:
                                case genmBotRunState_Detail.Missing_Firewall_Inbound_Rule_Fix_It_For_Me:
                                    {
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), strRunStateMessage, 0, genmTraceLineColor.None, intThreadMgdID);
                                            }
                                        }

                                        break;
                                    }
                            }

                            break;
                        }

                    case genmBotRunState.Paused:
                    case genmBotRunState.Run:
                        {
                            // Paused and Run also refresh the error count; the state is returned
                            // unchanged.
                            mobjQueueItem.UpdateErroredBotCount();
                            break;
                        }
                }

                // The result drives RunRecord's decision on whether to continue.
                return enmReturnedBotRunState;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }

                // Returns the input state, or Ready if the exception came after a successful
                // restart.
                return enmReturnedBotRunState;
            }
            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }
            }
        }

        private bool IPAddressExistsInErrorDescription(string strErrorDesc, ref string strIPAddress, ref string strPortNumber)
        {
            // Stays None; it is only passed to the trace calls.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.None;
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Becomes true only when a numeric port and a non-empty address are found.
            bool blnRetVal = false;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadMgdID);
                    }
                }


                // Cleared first. If the text after the last colon is not numeric, strPortNumber
                // keeps that text even though the result is false.
                strIPAddress = "";
                strPortNumber = "";


                int intIndex = -1;
                // The last colon marks the split between address and port.
                intIndex = strErrorDesc.LastIndexOf(":");
                if (intIndex != -1)
                {
                    strPortNumber = strErrorDesc.Substring(intIndex + 1);
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Extracted Port Number from strErrorDesc -> PortNumber(" + strPortNumber + ")", 0, 0, false, enmTraceLineColor, true, false, intThreadMgdID);
                        }
                    }

                    // Uses the Visual Basic IsNumeric test on the port text.
                    if (Microsoft.VisualBasic.Information.IsNumeric(strPortNumber))
                    {
                        int intIndex2 = -1;
                        // Searches backwards from the colon for the space that starts the address.
                        intIndex2 = strErrorDesc.LastIndexOf(" ", intIndex);
                        if (intIndex2 != -1)
                        {
                            strIPAddress = strErrorDesc.Substring(intIndex2 + 1, intIndex - (intIndex2 + 1));
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Extracted IP Address from strErrorDesc -> RETURN -> IP Address(" + strIPAddress + ")", 0, 0, false, enmTraceLineColor, true, false, intThreadMgdID);
                                }
                            }
                            // An address of zero length, as in "x :80", gives false.
                            if (strIPAddress != "")
                            {
                                blnRetVal = true;
                            }
                        }
                    }
                }

                return blnRetVal;
            }
            catch (Exception ex)
            {
                // An exception, for example from a null error text, returns the result reached so
                // far.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }

                return blnRetVal;
            }
            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadMgdID);
                    }
                }
            }
        }

        // Check that the incoming IPAddress matches the Local Manager IP Address ...
        private bool IPAddressMatchesLocalIPAddress(string strIPAddress)
        {
            // Stays None; it is only passed to the trace calls.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.None;
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Filled by the helper with this machine's addresses.
            List<string> strIPAddressList = null;
            // Becomes true only on an exact match.
            bool blnRetval = false;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadMgdID);
                    }
                }


                strIPAddressList = new List<string>();
                // Passes NetworkInterfaceType.Ethernet as the interface type to the helper.
                mobjFTWin32API.GetLocalIPv4Address(NetworkInterfaceType.Ethernet, ref strIPAddressList);

                foreach (var strLocalIPAddress in strIPAddressList)
                {
                    if (strIPAddress == strLocalIPAddress)
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IP Address(" + strIPAddress + ") MATCHES Mgr Computer's Local IP Address(" + strLocalIPAddress + ")", 0, 0, false, enmTraceLineColor, true, false, intThreadMgdID);
                            }
                        }
                        // The first match ends the search.
                        blnRetval = true;
                        break;
                    }
                    else
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IP Address(" + strIPAddress + ") does NOT match Mgr Computer's Local IP Address(" + strLocalIPAddress + ")", 0, 0, false, enmTraceLineColor, true, false, intThreadMgdID);
                            }
                        }
                    }
                }



                // False when the list is empty or nothing matched.
                return blnRetval;
            }

            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }
                // Any exception returns the result reached so far.
                return blnRetval;
            }
            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadMgdID);
                    }
                }
            }
        }

        /// <summary>
        /// Copy data from Individual Record's field Values to assigned database in FoxMgr
        /// Mark record as ran -- very important so we don't rerun it...
        /// RPA_RESULT is set to the returned genmBotRunState_Detail, ADDED is set to "A"
        /// </summary>
        /// <param name="objProcessedRecord"></param>
        public void MarkRecordAsRun(CRecord objProcessedRecord, genmBotRunState_Detail venmBotRunState_Detail)
        {
            // Thread ID used to tag this method's trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }

                // The cursor move, the field writes, the release of the reservation and the cursor
                // restore all happen under the engine lock that the other bot threads share.
                lock (mobjDataEng)
                {
                    // The returned record's RecordNumber selects the row, so the bot must not
                    // change it.
                    int intRecordNumber = objProcessedRecord.RecordNumber;
                    // The cursor is saved because other bots' searches in AssignNewRecord depend
                    // on the shared engine position. It is restored after the writes.
                    int intSavedCurRecPtr = mobjDataEng.CurRecPtr;

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objProcessedRecord.RecordNumber(" + objProcessedRecord.RecordNumber + "), mobjDataEng.CurRecPtr(" + mobjDataEng.CurRecPtr + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }

                    // Moves to the processed row before any field is written.
                    mobjDataEng.MoveTo(intRecordNumber);

                    foreach (KeyValuePair<string, object> kvp in objProcessedRecord.FieldValueDictionary)
                    {
                        // validate that the field exists!
                        if (!mobjDataEng.FieldExists(kvp.Key))
                        {
                            // Fields the database lacks are traced in red and skipped.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: Field " + kvp.Key + " does NOT EXIST in the source database.", 0, 0, true, genmTraceLineColor.Red, true, false);
                                }
                            }
                        }
                        else
                        {
                            // skip adding the attached fields();
                            if ((kvp.Key.ToUpper() != "ADDED") & (kvp.Key.ToUpper() != "RPA_RESULT"))
                            {
                                // Writes the bot's value over the stored one, field by field.
                                mobjDataEng.SetFieldVal(kvp.Key, kvp.Value);
                            }
                        }
                    }

                    // Stored as the enum's integer value as text, not its name. The second trace
                    // line below records the name alongside it.
                    mobjDataEng.SetFieldVal("RPA_RESULT", ((int)venmBotRunState_Detail).ToString());

                    // Example: a detail whose integer value is 3 is stored as the text "3".
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "RecordNumber(" + objProcessedRecord.RecordNumber + "), SetFieldVal '('RPA_RESULT', " + (int)venmBotRunState_Detail + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "genmBotRunstate_Detail(" + (int)venmBotRunState_Detail + "), Literal value -> " + venmBotRunState_Detail.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }


                    // Written last among the field writes, after RPA_RESULT, while the cursor is
                    // still on the processed row.
                    mobjDataEng.SetFieldVal("ADDED", "A");


                    // Remove the record just returned from the list of assigned records... 
                    mobjQueueItem.AssignedRecords.RemoveAssignedRecord(mobjQueueItem.QueueItemID, objProcessedRecord.RecordNumber);

                    // always restor the cursor back to where we were at when we began this function.
                    mobjDataEng.MoveTo(intSavedCurRecPtr);
                }

                // This is a 'Tracking Number'
                mobjQueueItem.CompletedRecords = mobjQueueItem.CompletedRecords + 1;

                // The progress counter and the event run after the engine lock is released, on the
                // worker thread.
                mobjQueueItems.RaiseEvent_QueueItemCompletedRecord(mobjQueueItem);
            }
            catch (Exception ex)
            {
                // An exception inside the lock leaves the cursor where the failure happened. The
                // counter is not incremented.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                    }
                }
            }
            finally
            {
                // Runs on every path and writes two exit traces.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1);
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, intThreadMgdID);
                    }
                }
            }
        }

        /// <summary>
        /// Loads FoxBot.exe on the remote host
        /// </summary>
        /// <returns></returns>
        private bool StartBot()
        {
            // Thread ID used to tag this method's trace lines.
            int intThreadMgdID = Thread.CurrentThread.ManagedThreadId;
            // Replaced by the service's reply.
            object objReturn = new object();
            // Six string parameters: machine name, domain, Windows user name, password, Windows
            // user type as a number, and custom port.
            string[] aryParams = new string[6];
            // Decrypts the stored Windows password before it is sent.
            CAESEncryption encEng = new CAESEncryption();
            // Set by the switch on the returned state below.
            bool blnRetVal = false;
            object[] aryReturn = null;
            CVersion objSvcVersion = null;
            // Overwritten from reply position 2.
            genmBotRunState enmBotRunState = genmBotRunState.None;
            // Overwritten from reply position 3.
            genmBotRunState_Detail enmBotRunState_Detail = genmBotRunState_Detail.Unknown;
            // The service's own success flag. It is used only by the default case of the switch.
            bool blnSvcRet = false;

            try
            {
                // param 0...
                aryParams[0] = System.Environment.MachineName;

                // param 1...
                aryParams[1] = IPGlobalProperties.GetIPGlobalProperties().DomainName;

                // param 2...
                aryParams[2] = mobjBot.WindowsUsername;

                // param 3..
                if (!string.IsNullOrEmpty(this.mobjBot.WindowsPassword))
                {
                    // Decrypted only when a password is stored. Otherwise parameter 3 stays null.
                    aryParams[3] = encEng.Decrypt(this.mobjBot.WindowsPassword);
                }


                // param 4..
                aryParams[4] = ((int)mobjBot.WindowsUser).ToString();

                // param 5...
                aryParams[5] = mintCustomPort.ToString();

                // This trace reads the queue item's ID and nickname.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> SendMsgToSvc(" + mobjBot.BotComputerName + ", StartBot) -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // update the bot running state here ..
                mobjBot.SetBotRunState(genmBotRunState.Load, genmBotRunState_Detail.None, true);

                // Goes to the service, not the bot, because the bot process is not running yet.
                if (mobjServiceClient.SendMsgToSvc(mobjBot.BotComputerName, genmServiceTransactionEventType.StartBot, ref objReturn, aryParams))
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToSvc(" + mobjBot.BotComputerName + ", StartBot) -> Service SUCCESSFULLY received command -> StartBot -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }

                    // A reply that is not an object array throws and returns false.
                    aryReturn = (object[])objReturn;
                    // 0 = strSvcVersion, 1 = blnSvcRet, 2 = enmBotRunState, 3 = enmBotRunState_Dtail

                    if (aryReturn != null)
                    {
                        // Only emptiness is checked; positions 0 to 3 are read directly.
                        if (aryReturn.Length > 0)
                        {
                            // Parsed for the trace and disposed in the finally block.
                            objSvcVersion = new CVersion((string)aryReturn[0]);
                            blnSvcRet = (bool)aryReturn[1];
                            enmBotRunState = (genmBotRunState)aryReturn[2];
                            enmBotRunState_Detail = (genmBotRunState_Detail)aryReturn[3];

                            // Update the Bot State...
                            mobjBot.SetBotRunState(enmBotRunState, enmBotRunState_Detail, true);

                            // Traces all four reply values.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToSvc(" + mobjBot.BotComputerName + ", StartBot) -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ") -> Returned: SvcVersion(" + objSvcVersion.GetVersionAsString() + "), blnSvcRet(" + blnSvcRet + "), BotRunState(" + enmBotRunState + "), BotRunState_Detail(" + enmBotRunState_Detail + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }

                            // Maps the service's state to the result. For example, Ready returns
                            // true, Stopped returns false, and Bot_Error with Bot_Not_Responding
                            // returns true so the project send still runs.
                            switch (enmBotRunState)
                            {
                                case genmBotRunState.None:
                                case genmBotRunState.Error:
                                    {
                                        // License_Invalid raises BotMissingLicense. The result
                                        // stays false for None and Error.
                                        if (enmBotRunState_Detail == genmBotRunState_Detail.License_Invalid)
                                        {
                                            // Inform the UI..
                                            this.BotMissingLicense.Invoke(this, mobjBot.BotComputerName);
                                        }

                                        break;
                                    }

                                case genmBotRunState.Framework_Version_Mismatch:
                                case genmBotRunState.Update_Running_Bot:
                                case genmBotRunState.Stopped:
                                    {
                                        // these one's above do not have the item to be used..
                                        blnRetVal = false;

                                        break;
                                    }

                                case genmBotRunState.Ready:
                                case genmBotRunState.Sending_Project:
                                case genmBotRunState.Processing:
                                case genmBotRunState.After_Task:
                                case genmBotRunState.Run:
                                case genmBotRunState.Success:
                                    {
                                        // These states mean the bot can take the project.
                                        blnRetVal = true;

                                        break;
                                    }

                                case genmBotRunState.Bot_Error:
                                    {
                                        // These two details are the Bot_Error cases that still
                                        // return true.
                                        if (enmBotRunState_Detail == genmBotRunState_Detail.Firewall_Inbound_Rule_Wrong || enmBotRunState_Detail == genmBotRunState_Detail.Bot_Not_Responding)
                                        {
                                            blnRetVal = true;
                                        }
                                        else
                                        {
                                            // Any other Bot_Error detail returns false.
                                            blnRetVal = false;
                                        }

                                        break;
                                    }

                                // States not listed above take the service's success flag from
                                // reply position 1.
                                default:
                                    {
                                        // any other value here should be returned and the aryReturn[1] the bool whould be used.
                                        blnRetVal = blnSvcRet;

                                        break;
                                    }
                            }
                        }
                        else
                        {
                            // There was a failuire to load the bot itself.
                            mobjBot.SetBotRunState(genmBotRunState.None, genmBotRunState_Detail.Unknown, true);

                            // An empty reply counts as a failed load: the bot is set to
                            // None/Unknown and the result is false.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToSvc(" + mobjBot.BotComputerName + ", StartBot) -> Error: aryReturn.Length = " + aryReturn.Length + " -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                    }
                    else
                    {
                        // A null reply leaves the bot in Load and returns false.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToSvc(" + mobjBot.BotComputerName + ", StartBot) -> Error: aryReturn is NULL! -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                    }
                }
                else
                {
                    // The service could not be reached, so the bot becomes Error with
                    // CommunicationFailed and the result is false.
                    mobjBot.SetBotRunState(genmBotRunState.Error, genmBotRunState_Detail.CommunicationFailed, true);

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> SendMsgToSvc(" + mobjBot.BotComputerName + ", StartBot) -> Service FAILED to receive command! -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ") -> Set -> BotRunState =" + mobjBot.BotRunState + ", BotRunStateDetail = " + mobjBot.BotRunState_Detail, 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return => " + blnRetVal + " -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // The result decides whether the worker sends the project.
                return blnRetVal;
            }
            catch (Exception ex)
            {
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "] -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, true, genmTraceLineColor.Red, true, false);
                    }
                }

                // Any exception, including from decryption, returns false.
                return false;
            }
            finally
            {
                // Releases the service version object, if one was created.
                if ((objSvcVersion != null))
                {
                    objSvcVersion.Dispose();
                    objSvcVersion = null;
                }

                objReturn = null;
                encEng = null;
                aryParams = null;
                aryReturn = null;
            }
        }

        /// <summary>
        /// Polls mblnProcessing every 100 ms for up to 600000 ms (10 minutes). On timeout it forces
        /// the flag to false, so a later call does not wait again.
        /// </summary>
        public void WaitToFinishWork()
        {
            // Stays None; it is only passed to the trace calls.
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.None;
            CHighPerformanceTimer objTimerMsgForTimeout = null;
            CHighPerformanceTimer objTimerMsgForSilence = null;
            // Timeout in milliseconds, set to 600000 below.
            double dblTimeout = 0.0D;
            string strError = "";
            // Filled only for tracing, and only when an engine exists (Data jobs).
            string strDatabase = "";

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // Solo jobs have no engine, so the database text stays empty.
                        if (mobjDataEng != null)
                        {
                            strDatabase = mobjDataEng.DatabasePath + @"\" + mobjDataEng.DatabaseName;
                        }
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + "," + mobjBot.BotComputerName + "), mobjDataEng(" + strDatabase + ") -> WAIT for Thread to Complete processing currently assigned Record", 1, enmTraceLineColor);
                    }
                }

                // 600000 ms is 10 minutes. At about 100 ms per pass the loop polls about 6000
                // times at most.
                dblTimeout = 600000;
                objTimerMsgForTimeout = new CHighPerformanceTimer();
                objTimerMsgForSilence = new CHighPerformanceTimer();

                // Only this timer measures the timeout; the other is used for the pause between
                // polls.
                objTimerMsgForTimeout.StartTimer();

                // The worker's finally block clears the flag when the worker ends.
                while (mblnProcessing)
                {
                    // Once the time is over the limit, the loop stops waiting and the finally
                    // block below forces the flag off.
                    if (objTimerMsgForTimeout.GetElapsedMillisecs(false, ref strError) > dblTimeout)
                    {
                        break;
                    } // time is up cancel ...

                    // This inproves Wait Processing...
                    Application.DoEvents();
                    // Waits 100 ms between polls, after DoEvents has processed pending messages.
                    objTimerMsgForSilence.Pause(100, 0);
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + "," + mobjBot.BotComputerName + "), mobjDataEng(" + strDatabase + ") -> Error: [" + ex.ToString() + "]", 1, 0, true, genmTraceLineColor.Red);
                    }
                }
            }
            finally
            {
                // Still true only after a timeout or an exception. A normal finish has already
                // cleared it.
                if (mblnProcessing)
                {
                    // Forced off so that a later call returns at once.
                    mblnProcessing = false;

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + "," + mobjBot.BotComputerName + "), mobjDataEng(" + strDatabase + ") -> Timeout for ThreadWorker to finish EXPIRED -> Reset -> mblnProcessing = false", 1, enmTraceLineColor);
                        }
                    }
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), "CBot(" + mobjBot.BotID + "," + mobjBot.BotComputerName + "), mobjDataEng(" + strDatabase + ")", 1, enmTraceLineColor);
                    }
                }

                // The timers are only released, not disposed.
                objTimerMsgForTimeout = null;
                objTimerMsgForSilence = null;
            }
        }

        /// <summary>
        /// Worker thread. Started by StartThread() ...       
        /// The Goal is to StartBot load FoxBot.exe message handler...
        /// Send out the Project to the Bot...
        /// For a Data job assign Records each loop and run the records until they are all done...
        /// Return the record with the data field..
        /// ... keep going until all records are processed for the Queue Item...
        /// For a Solo job run the job once.
        /// </summary>
        private void ThreadWorker_AssignWorkToBot()
        {
            // Thread ID used to tag the worker's trace lines.
            int intThreadMgdID = System.Threading.Thread.CurrentThread.ManagedThreadId;
            // Becomes true only after RunRecord or RunSoloJob returns. Every early return and
            // every failed start or send leaves it false.
            bool blnSuccess = false;
            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // This trace reads the queue item and the bot, so both must be set.
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Call -> StartBot() -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }

                // StartBot also returns true for Bot_Error when the detail is
                // Firewall_Inbound_Rule_Wrong or Bot_Not_Responding, so the project send below
                // still runs in those states.
                if (StartBot())
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call -> StartBot() -> SUCCESSFULLY launched FoxBot.exe -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }

                    // hook here for ending early...
                    if (mblnStopThread)
                    {
                        // StopThread sets mblnStopThread only after WaitToFinishWork returns,
                        // normally once this thread has cleared mblnProcessing. This check
                        // therefore fires mainly after that 10-minute wait has timed out; a normal
                        // stop arrives through mblnStopBot below.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnStopThread = True -> Abort this Bot Thread -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }

                        // An early return leaves blnSuccess false, so the finally block handles
                        // this as a failed bot.
                        return;
                    }

                    // check to see if the bot has been STOPPED on the Manager
                    if (mblnStopBot == true)
                    {
                        // A stop requested while the bot was loading ends the thread before the
                        // project is sent.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnStopBot = True -> Abort this Bot Thread -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                        // ... and the QueueItem Runstate is User Action = Stop ... the Bot was stopped while we were still starting it up
                        if (mobjQueueItem.QueueItemRunState == genmMgrQueueItemRunState.Stopped)
                        {
                            // The user stopped the queue item itself, so the item's current run
                            // state is also set to Stopped.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "This Bot was Stopped While the Bot was starting  for (" + mobjQueueItem.QueueItemID + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                            // Set before QueueItemRunState, matching the order the error paths in
                            // EvaluateReturnedBotRunStates use.
                            mobjQueueItem.UpdateCurrentRunState = genmMgrQueueItemRunState.Stopped;

                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Setting Runstate -> QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")  Current Update QueueItem Runstate -> " + mobjQueueItem.UpdateCurrentRunState.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                            // Both properties now read Stopped.
                            mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Stopped;

                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft setting Runstate -> QueueItem(" + mobjQueueItem.QueueItemID + ", " + mobjQueueItem.Nickname + ")  Current Update QueueItem Runstate -> " + mobjQueueItem.UpdateCurrentRunState.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                        // The return leaves blnSuccess false, so the finally block records the bot
                        // as failed.
                        return;
                    }

                    // This trace reads mobjQueueItem.ProjectPath.
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Call -> SendProjectToBot() -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + "), Project(" + mobjQueueItem.ProjectPath + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                    // Returning early from here leaves blnSuccess false, so the finally block
                    // records this bot as failed for the queue item.
                    if (SendProjectToBot())
                    {
                        // The project is loaded on the bot.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call -> SendProjectToBot() -> Succeeded -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + "), Project(" + mobjQueueItem.ProjectPath + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }

                        // hook here for ending early...
                        if (mblnStopThread)
                        {
                            // mblnStopThread set during the project send. The worker returns
                            // without running any work.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnStopThread = True -> Abort this Thread -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }

                            // blnSuccess stays false on this return.
                            return;
                        }

                        // check to see if the bot has been STOPPED on the Manager - this does not handle the case if the user STOPS the queue item..
                        if (mblnStopBot == true)
                        {
                            // A stop after the project send ends the thread before any record is
                            // reserved.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnStopBot = True -> Abort this Bot Thread -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }

                            // blnSuccess stays false, so the bot is added to the failed list.
                            return;
                        }

                        // Data jobs loop over records; other job types run once through
                        // RunSoloJob.
                        if (mobjQueueItem.JobType == genmMgrJobType.Data)
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    // This trace reads the engine's path and name through the
                                    // queue item.
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Call -> RunRecord() -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + "), Dbase(" + mobjQueueItem.DataEng.DatabasePath + @"\" + mobjQueueItem.DataEng.DatabaseName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                            // this is where we success the attempt to load the bot..
                            if (mobjQueueItem.AssignedRecords.Count == 0)
                            {
                                // if first record set time
                                mobjQueueItem.StartDate = System.DateTime.Now.ToString();
                            }

                            // StartDate is set above only when no record is reserved. The first
                            // bot to start stamps it, and later bots leave it while rows are out.
                            // Since MarkRecordAsRun releases rows, a bot starting when none are
                            // reserved stamps it again.
                            RunRecord();
                            // Set whether RunRecord stopped normally or after a caught error,
                            // since RunRecord catches its own exceptions.
                            blnSuccess = true;
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    // Written after RunRecord returns.
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call -> RunRecord() -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                        else
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    // This trace reads the queue item and the bot.
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Call -> RunSoloProject() -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                            // Solo jobs stamp StartDate on every run.
                            mobjQueueItem.StartDate = System.DateTime.Now.ToString();
                            // Runs the job once; pauses are handled inside.
                            RunSoloJob();
                            // Set whether RunSoloJob succeeded or caught an error.
                            blnSuccess = true;
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    // Written after RunSoloJob returns.
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call -> RunSoloProject() -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                    }
                    else
                    {
                        // A failed project send leaves blnSuccess false.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call -> SendProjectToBot() -> Failed -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + "), Project(" + mobjQueueItem.ProjectPath + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }
                    }
                }
                else
                {
                    // A failed load leaves blnSuccess false, so the finally block records this bot
                    // as failed.
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call -> StartBot() -> FAILED to launch FoxBot.exe -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception from the worker is traced here. blnSuccess keeps whatever value it
                // had.
                if ((mobjDiag != null))
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "] -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + ")", 0, 0, true, genmTraceLineColor.Red, true, false);

                    }
                }
            }
            finally
            {
                // This must be cleared on every exit path. Otherwise StopThread waits in
                // WaitToFinishWork for the full 600000 ms (10 minutes) before it forces the flag
                // off.
                mblnProcessing = false;
                // Releases the bot's link to the queue item that StartThread set, so the bot can
                // be given another item.
                mobjBot.OwnerQueueItem = null;
                // The next step raises BotFinishedEvent or records this bot as failed.
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Raise Event -> BotFinishedEvent() -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }
                // did the Bot Handle the Thread with no issues...
                if (blnSuccess == false)
                {
                    // Traces the bot's state at the point it failed.
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjQueueItem(" + mobjQueueItem.Nickname + ", " + mobjQueueItem.QueueItemID + ") BotID " + mobjBot.BotID + " returned blnSuccess -> '" + blnSuccess + "' Bot Runstate -> " + mobjBot.BotRunState.ToString(), 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }
                    // Recorded before the checks below, so this bot no longer counts as running or
                    // available.
                    mobjQueueItem.AddFailedBot(mobjBot.BotID);
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Adding  BotID " + mobjBot.BotID + " to mobjQueueItem.FailedBotIDs the count is " + mobjQueueItem.FailedBotIDs.Count, 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Check for HasRunningBots Bots.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                        }
                    }

                    // AddFailedBot runs first, so HasRunningBots and HasAvailableBots are
                    // evaluated with this bot already listed as failed.
                    if (!mobjQueueItem.HasRunningBots())
                    {
                        // No bot of the item is still running, so the code checks whether another
                        // bot could take over.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Check for HasRunningBots Bots there are NO RUNNING BOTS for this QueueItem.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Check for Available Bots.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                            }
                        }

                        // Another bot is available, so BotFinishedEvent tells the manager to
                        // continue with one.
                        if (mobjQueueItem.HasAvailableBots())
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Check for Available Bots This QueueItem HAS Available Bots.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Raise event BotFinishedEvent for QueueItemRunstate -> " + mobjQueueItem.QueueItemRunState, 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                            // Raised on this worker thread; the handlers run before the thread
                            // ends.
                            BotFinishedEvent.Invoke(this, EventArgs.Empty);

                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Raise event BotFinishedEvent for QueueItemRunstate -> " + mobjQueueItem.QueueItemRunState, 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                }
                            }
                        }
                        else
                        {
                            // No bot can continue, so no event is raised.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Check for Available Bots This QueueItem has NO Available Bots.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The Attempt to Run a record FAILED -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ") the event BotFinishedEvent was not RAISED.", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                                }
                            }
                        }

                    }
                    else
                    {
                        // Other bots are still working on the item, so no event is raised for this
                        // failure.
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Check for HasRunningBots This QueueItem has RUNNING Bots.", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The Attempt to Run a record FAILED -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ") the event BotFinishedEvent was not RAISED.", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadMgdID);
                            }
                        }

                    }
                }
                else
                {
                    // A successful run raises the event with no further checks.
                    BotFinishedEvent.Invoke(this, EventArgs.Empty);
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // Last trace of the thread; the thread ends once this finally block
                        // finishes.
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Raise Event -> BotFinishedEvent() -> QueueItem(" + mobjQueueItem.QueueItemID + "," + mobjQueueItem.Nickname + "), Bot(" + mobjBot.BotComputerName + ")", 0, 0, false, genmTraceLineColor.None, true, false, intThreadMgdID);
                    }
                }
            }
        }
    }
}
