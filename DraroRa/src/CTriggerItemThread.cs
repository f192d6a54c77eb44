/*
 * Runs one trigger item on a one-shot 500 ms timer that re-arms itself after each tick, and lets a
 * controller start, wake and stop that work. StartThread stores the shared objects and starts a
 * background thread that only creates tmrMain; ticks then run ThreadWorker_RunTriggerItem_Inner on
 * pool threads. A tick parks on mobjLockObject while the item is disabled or not started, and
 * otherwise runs the file-scan or idle-time logic. WakeThreadWorker and StopThread release a
 * parked tick with Monitor.Pulse, guided by mblnWorkerEnteredWaitState, while mblnStopThread and
 * mblnDisposedValue keep the timer from re-arming.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Timers;
using System.Windows.Forms;
using Microsoft.VisualBasic.FileIO;
using System.Security;

using FOXEnum;
using FOXDiag;
using FOXWin32;
using FOXCore;
using FOXTimer;

namespace DraroRa
{
    /// <summary>
    /// The constructor only creates the lock and StartThread supplies everything else. Public
    /// members are called from the controller's thread while timer ticks run on pool threads, so
    /// the two bool flags and the lock object are the only coordination between the two sides.
    /// </summary>
    public class CTriggerItemThread
    {

        #region Constructors / Destructors, etc

        /// <summary>
        /// Creates the lock object that parked ticks wait on and that StopThread and
        /// WakeThreadWorker pulse. mobjDiag is always null during construction, so the catch below
        /// can never write a trace line.
        /// </summary>
        public CTriggerItemThread()
        {
            try
            {
                mobjLockObject = new Object();
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
                    }
                }
            }
        }

        /// <summary>
        /// Runs its body once; the mblnDisposedValue guard makes later calls skip straight to
        /// setting the flag again. blnDisposing only chooses which trace line is written, so the
        /// explicit path and the finalizer path clear the same fields and dispose the same timer.
        /// </summary>
        protected virtual void Dispose(bool blnDisposing)
        {
            
            int intManagedThreadId = 0;

            try
            {
                // Mark the current managed Thread ID
                intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

                if (!this.mblnDisposedValue)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                            if (blnDisposing)
                            {
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically", 0, 0, false, genmTraceLineColor.Blue, true, false, intManagedThreadId);
                            }
                            else
                            {
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method", 0, 0, false, genmTraceLineColor.Blue, true, false, intManagedThreadId);
                            }
                        }
                    }

                    // Dropping these references does not by itself stop the worker; only the timer
                    // steps below and the disposed flag set at the end keep further ticks from
                    // being scheduled.
                    mobjTriggerItems = null;
                    mobjTriggerItem = null;
                    mobjLockObject = null;
                    mobjFTWin32Helper = null;
                    mobjThread = null;

                    // remove our event handler for the timer (tmrMain)
                    if (tmrMain != null)
                    {
                        // Unsubscribing first means any Elapsed event raised after this point
                        // calls no handler, and it also drops the timer's reference back to this
                        // instance.
                        tmrMain.Elapsed -= new ElapsedEventHandler(ThreadWorker_RunTriggerItem_Inner);
                        tmrMain.Stop();
                        tmrMain.Dispose();
                    }

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                        }
                    }
                    // mobjDiag is cleared last so that the exit trace just above can still be
                    // written.
                    mobjDiag = null;
                }
                // Setting the flag also makes the finally block of a tick that is still running
                // skip re-arming tmrMain.
                this.mblnDisposedValue = true;
            }

            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                    }
                }
            }

        }



        
        // This code added by Visual Basic to correctly implement the disposable pattern.
        public void Dispose()
        {
            
            // Explicit disposal runs the shared cleanup with blnDisposing true, then tells the
            // collector not to run the finalizer, so the cleanup does not run a second time
            // through ~CTriggerItemThread.
            try
            {
                // Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
                Dispose(true);
                GC.SuppressFinalize(this);
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
                    }
                }
            }

        }

        //' Finalize() method is implicitly invoked by the garbage 
        //' collector (GC) when the Object no longer has any 
        //' references to it.  Among other things, the GC ensures 
        //' that any unmanaged resources are released when the Object 
        //' is GC'd.  No code in Finalize() is ever guaranteed to be called. 
        //' Finalize() is inherited from System.Object.  
        //' 
        //' If this method removed, the Dispose(False) call in the 
        //' Dispose mehtod above will not be made.
        ~CTriggerItemThread()
        {
            
            // Runs on the finalizer thread and reaches Dispose(false) only when Dispose() was
            // never called, because Dispose() suppresses finalization after its own cleanup.
            try
            {
                // Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
                Dispose(false);
                return;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
                    }
                }
            }

        }

        #endregion

        //***

        #region Public Methods

        public void PauseTriggerItem()
        {

            // Only writes an enter and an exit trace line; it changes no flag, does not stop the
            // timer and does not park the worker, so calling it has no effect on processing.
            int intManagedThreadId = 0;

            try
            {
                // Mark the current managed Thread ID
                intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                    }
                }
            }

            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }
            }

        }

        /// <summary>
        /// Stores the shared objects, then starts the worker thread. The fields are assigned before
        /// the null check, so a rejected call still replaces whatever the instance held before; the
        /// method returns nothing, and a refused call is visible only through the trace.
        /// </summary>
        public void StartThread(CDiag objDiag, CTriggerItem objTriggerItem, CTriggerItems objTriggerItems, CWin32Helper objFTWin32Helper, string strMgrExeVersion)
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Blue;


            try
            {
                // Set members of the class

                mobjDiag = objDiag;
                mobjTriggerItem = objTriggerItem;
                mobjTriggerItems = objTriggerItems;
                mobjFTWin32Helper = objFTWin32Helper;
                mstrMgrExeVersion = strMgrExeVersion;


                if (objTriggerItem == null || objTriggerItems == null || objDiag == null || objFTWin32Helper == null)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error -> Invalid incoming Param -> Abort!", 0, 0, false, enmTraceLineColor);
                        }
                    }
                    return;
                }

                // The ID and name are copied so that trace lines in the tick code can name the
                // item without going through mobjTriggerItem.
                mintTriggerItemID = mobjTriggerItem.TriggerItemID;
                mstrTriggerItemName = mobjTriggerItem.TriggerItemName;


                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), "Processing CTriggerItem(" + mobjTriggerItem.TriggerItemID + ", " + mobjTriggerItem.TriggerItemName + ") -> Start NEW Thread");
                    }
                }

                // Cleared before the thread starts so each tick's finally re-arms the timer; a
                // value left true by an earlier StopThread would end the ticks after the first
                // one.
                mblnStopThread = false;

                // The thread only runs ThreadWorker_RunTriggerItem, which creates and enables
                // tmrMain and returns, so this thread ends right away while the timer keeps going.
                // IsBackground keeps it from holding the process open, and the STA setting applies
                // to this short-lived thread only, not to the timer ticks, which run on pool
                // threads.
                mobjThread = new Thread(ThreadWorker_RunTriggerItem);
                mobjThread.IsBackground = true;
                mobjThread.SetApartmentState(ApartmentState.STA);

                // Set this so that if the 'ThreadWorker' method blindly hangs, 
                // then the calling 'proc' knows to forcefully abort it

                mblnWorkerEnteredWaitState = false;
                // With the wait flag false, a WakeThreadWorker call made before the first tick has
                // parked does nothing; a parked tick is released only by a pulse that comes after
                // it has set the flag inside the lock.
                mobjThread.Start();

                return;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Processing CTriggerItem(" + objTriggerItem.TriggerItemID + ") -> Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
                    }
                }
            }

            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), "Processing CTriggerItem(" + mobjTriggerItem.TriggerItemID + ", " + mobjTriggerItem.TriggerItemName + ")", 0, enmTraceLineColor, -1);
                    }
                }
            }
        }

        public void StopTriggerItem()
        {

            int intManagedThreadId = 0;

            try
            {
                // Mark the current managed Thread ID
                intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                    }
                }
            }

            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }
            }

        }

        /// <summary>
        /// Stops the worker. It stops the timer, sets the stop flag, pulses the lock if the worker is parked, and
        /// then polls for up to 60 s while pumping Windows messages. If the thread is still alive
        /// after that, it is aborted and given 50 ms more. When there is no thread, or the thread
        /// is unstarted, stopped or aborted, it only stops the timer, sets the flag and pulses a
        /// parked tick before returning.
        /// </summary>
        public void StopThread()
        {

            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Blue;

            // Measures the two waits below; it is created only when there is a live thread to wait
            // for.
            CHighPerformanceTimer objHiPerfTimer = null;
            double dblTimeoutMillisecs = 0;
            string strErrmsg = "";

            try
            {
                // The timer keeps ticking after the thread entry returns, so it is stopped here in
                // every case. The flag is set before any pulse below, so a woken tick sees it at
                // its stop check.
                mblnStopThread = true;
                // tmrMain is null until the worker thread has run ThreadWorker_RunTriggerItem, and
                // also when that method failed to create the timer.
                if (tmrMain != null)
                {
                    tmrMain.Stop();
                }

                // With no thread, or one that has not started or has already ended, there is
                // nothing to wait for or abort, so only a parked tick, if any, is released before
                // returning.
                if (mobjThread == null || (mobjThread != null && (mobjThread.ThreadState == ThreadState.Unstarted || mobjThread.ThreadState == ThreadState.Aborted || mobjThread.ThreadState == ThreadState.Stopped)))
                {
                    // The Thread is NOT Running - still set the variable to - Not Running
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            if (mobjThread != null)
                            {
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> mobjThread.ThreadState = " + mobjThread.ThreadState.ToString() + " -> Thread is ALREADY STOPPED! -> Exit Function");
                            }
                            else
                            {
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemName + ") -> NO Thread to STOP! -> mobjThread Is NOTHING -> Exit Function");
                            }
                        }
                    }
                    // mblnStopThread is already true, so the tick released here returns at its
                    // stop check instead of processing, and its finally does not re-arm the timer.
                    if (mblnWorkerEnteredWaitState == true)
                    {
                        lock (mobjLockObject)
                        {
                            Monitor.Pulse(mobjLockObject);
                        }
                    }
                    return;
                }

                // ***

                if (mblnWorkerEnteredWaitState == true)
                {
                    // pulse the lock Object to UNPause the thread and 
                    // stop it from executing the reminder of trigger job logic
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Blue);
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> mblnWorkerEnteredWaitState = True -> "
                                + "PULSE the Lock Object to RELEASE the Lock and TERMINATE the STA ThreadWorker funct!", 0, 0, false, enmTraceLineColor);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Blue);
                        }
                    }

                    // Pulse must be called while holding the same monitor the tick waits on, which
                    // the lock statement provides. It wakes one waiter, which then takes the lock
                    // back once this block has released it.
                    try
                    {
                        lock (mobjLockObject)
                        {
                            Monitor.Pulse(mobjLockObject);
                        }
                    }
                    catch (Exception ex)
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                    "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> Error: [" + ex.ToString() + "] -> After trying to PULSE the Lock Object to UNPause it!",
                                    0, 0, true, genmTraceLineColor.Red, true, false, -1);
                                mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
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
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Blue);
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> mblnWorkerEnteredWaitState = False -> Thread is NOT Locked", 0, 0, false, enmTraceLineColor);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Blue);
                        }
                    }
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Blue);
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> Start WAITING for mobjThread to STOP!", 0, 0, false, genmTraceLineColor.Blue);
                        mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Blue);
                    }
                }

                // Wait (at most dblTimeoutMillisecs time, initially set to 60 seconds) for the thread to STOP on its own
                dblTimeoutMillisecs = 60000;
                // The loop calls Application.DoEvents on every pass, so window messages on the
                // calling thread keep being processed during the wait of up to 60000 ms, that is
                // 60 s.
                objHiPerfTimer = new CHighPerformanceTimer();

                objHiPerfTimer.StartTimer();
                // The loop spins without sleeping and ends either when IsAlive turns false or when
                // the elapsed time passes the limit.
                while (mobjThread.IsAlive)
                {
                    // If Timer has expired -> Break LOOP
                    if (objHiPerfTimer.GetElapsedMillisecs(false, ref strErrmsg) > dblTimeoutMillisecs)
                    {
                        break;
                    }
                    // DoEvents runs on the thread that called StopThread, so handlers triggered by
                    // those messages can run in the middle of this method.
                    Application.DoEvents();
                }

                // test if thread has stopped
                if (mobjThread.IsAlive)
                {

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Blue);
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> Timer EXPIRED (after Waiting for " + dblTimeoutMillisecs.ToString()
                                + " ms) -> Thread is STILL RUNNING -> FORCE the Thread to STOP -> Call mobjThread.Abort()", 0, 0, false, enmTraceLineColor);
                            mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Blue);
                        }
                    }

                    // dblTimeoutMillisecs expired -> The thread is STILL RUNNING!  -> FORCE it to stop:
                    mobjThread.Abort();

                    // After Abort the thread gets a second window of 50 ms; StartTimer is called
                    // again so that this window is measured on its own.
                    dblTimeoutMillisecs = 50;
                    objHiPerfTimer.StartTimer();
                    while (mobjThread.IsAlive)
                    {
                        // If Timer has expired -> Break LOOP
                        if (objHiPerfTimer.GetElapsedMillisecs(false, ref strErrmsg) > dblTimeoutMillisecs)
                        {
                            break;
                        }
                        Application.DoEvents();
                    }

                    // If the thread is still alive after the 50 ms window only a trace line is
                    // written; the method returns without waiting any further.
                    if (!mobjThread.IsAlive)
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Blue);
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> THREAD STOPPED", 0, 0, false, enmTraceLineColor);
                            }
                        }
                    }
                    else
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider("*", 0, 100, genmTraceLineColor.Blue);
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID
                                    + ") -> TIMEOUT has been reached (" + dblTimeoutMillisecs + "ms) but it is EXPECTED to be ABORTED", 0, 0, false, enmTraceLineColor);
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
                            mobjDiag.AddTraceDivider("<>", 0, 100, genmTraceLineColor.Blue);
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> Thread has been SUCCESSFULLY STOPPED!", 0, 0, false, enmTraceLineColor);
                            mobjDiag.AddTraceDivider("<>", 0, 100, genmTraceLineColor.Blue);
                        }
                    }
                }

                return;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        // Any exception, including one raised by Abort, ends the method here with
                        // only a trace line.
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "CTriggerItem(" + mobjTriggerItem.TriggerItemID + ") -> Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
                    }
                }
            }

            finally
            {
                objHiPerfTimer = null;
            }

        }

        /// <summary>
        /// Releases a parked tick so the worker re-reads the trigger item's state. It pulses only
        /// when mblnWorkerEnteredWaitState is true; if no tick is parked the call has no effect and
        /// nothing records it for later. The released tick, unless stopping, ends normally and its
        /// finally re-arms the timer, so the next tick, about 500 ms later, sees the current
        /// Disabled and TriggerItemRunState values and either parks again or starts processing.
        /// </summary>
        public void WakeThreadWorker()
        {
            genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Blue;

            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mblnWorkerEnteredWaitState == true)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Blue);
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mblnWorkerEnteredWaitState = True -> mobjTriggerItem(" + mobjTriggerItem.TriggerItemID + ", "
                                + mobjTriggerItem.TriggerItemName + ") -> PULSE the Lock Object to UNPause it!", 0, 0, false, enmTraceLineColor, true, false, intManagedThreadId);
                            mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Blue);
                        }
                    }

                    try
                    {
                        lock (mobjLockObject)
                        {
                            Monitor.Pulse(mobjLockObject);
                        }
                    }
                    catch (Exception ex)
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                    "Error -> '" + ex.ToString() + "' -> After trying to PULSE the Lock Object to UNPause it! -> "
                                    + "TriggerItem(" + mobjTriggerItem.TriggerItemID + ", " + mobjTriggerItem.TriggerItemName + ")",
                                    0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                                mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                            "Error: [" + ex.ToString() + "] -> TriggerItem(" + mobjTriggerItem.TriggerItemID + ", " + mobjTriggerItem.TriggerItemName + ")",
                            0, 0, true, genmTraceLineColor.Red, true);
                    }
                }
            }
        }

        #endregion

        //***

        #region Private Methods

        private bool CreateWorkFolder(string strWorkFolder)
        {

            // Makes sure a folder exists, creating the whole path through the helper when needed,
            // and returns true when it exists or was created. It returns false when the helper is
            // missing, when creation fails or when any step throws, such as Substring on a null or
            // one-character argument. An invalid path is only traced; the method still goes on to
            // test and create it.
            int intManagedThreadId = 0;
            bool blnRetVal = false;
            string strTempDir = string.Empty;
            string strDriveOrMachine = string.Empty;
            bool blnIsUNCPath = false; ;
            string strErrMsg = string.Empty;

            try
            {
                // Mark the current managed Thread ID
                intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

                if (mobjFTWin32Helper == null)
                {
                    return (blnRetVal);
                }

                // Check if 'strFolder' is a valid path.
                if (strWorkFolder.Substring(strWorkFolder.Length - 2, 1).Contains("\\") == false)
                {
                    // The test above looks at the second-to-last character, not the last: for
                    // "C:\Work" that is 'r', so the path becomes "C:\Work\".
                    strWorkFolder = strWorkFolder + "\\";
                }

                // The three ref outputs are not read afterwards; only the true or false result
                // matters here, and false leads to a trace line only.
                if (mobjFTWin32Helper.IsValidPath(strWorkFolder, ref strTempDir, ref strDriveOrMachine, ref blnIsUNCPath) == false)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The folder path " + strWorkFolder + " is NOT a valid path.  It may contain invalid characters.",
                                0, 0, true, genmTraceLineColor.Red, true, false, -1);
                        }
                    }
                }

                // This test looks at the character at index 1, which is ':' for a drive path and
                // '\' for a UNC path, so a drive path gets another backslash appended here while a
                // UNC path does not.
                if (strWorkFolder.Substring(1,1).Contains("\\") == false)
                {
                    strWorkFolder = strWorkFolder + "\\";
                }

                // Check if the folder already exists, if not create it.
                if (FileSystem.DirectoryExists(strWorkFolder) == true)
                {
                    // An existing folder returns true at once; the finally still writes the exit
                    // trace.
                    return true;
                }
                else
                {
                    // Create the folder
                    if (mobjFTWin32Helper.CreateFolderPath(strWorkFolder, ref strErrMsg) == false)
                    {
                        // The default message is filled in when the helper returns none, but only
                        // the fixed trace text below is logged.
                        if (strErrMsg == "")
                        {
                            strErrMsg = "Failed to create the folders in the path " + strWorkFolder + ".";
                        }

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The call to mobjFTWin32.CreateFolderPath Failed to create the folder path.", 0, 0, true, genmTraceLineColor.Red);
                            }
                        }
                    }
                    else
                    {
                        // The call to create the new folder succeeded
                        blnRetVal = true;
                    }
                }

                return (blnRetVal);

            }

            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                    }
                }

                // An exception from any step, including FileSystem.DirectoryExists, turns into
                // false.
                return (blnRetVal);
            }

            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }
            }

        }

        // FileNameMatchesFilter
        // ***

        private bool FileNameMatchesFilter(string strFileName, string strFileMask)
        {

            // Matches a bare file name against a mask of the form name.ext, ignoring case because
            // both sides are upper-cased first. An exact match of the whole name wins; otherwise
            // the mask needs a '*' and exactly one '.', and the name and extension parts are
            // matched separately and must both match. Each part is "*", a literal, a literal with
            // a leading '*' for a suffix test, or one with a trailing '*' for a prefix test; '?'
            // is an ordinary character here.
            bool blnFileNameMatchesFilenameMask = false;
            bool blnFileExtensionMatchesExtensionMask = false;

            string strTempDir = string.Empty;
            string strFileNameWOExt = string.Empty;
            string strFileExt = string.Empty;
            string[] arrNameAndExt = new string[2];
            try
            {
                strFileName = strFileName.ToUpper();
                strFileMask = strFileMask.ToUpper();

                strFileNameWOExt = System.IO.Path.GetFileNameWithoutExtension(strFileName);
                // GetExtension returns only the last extension with its period, so "DATA.OLD.TXT"
                // splits into "DATA.OLD" and ".TXT"; a name without a period gets an empty
                // extension, and the period is removed on the next lines.
                strFileExt = System.IO.Path.GetExtension(strFileName);

                arrNameAndExt[0] = strFileNameWOExt;
                arrNameAndExt[1] = strFileExt.Replace(".", "");


                // If the filenamemask matches exactly with the full name of the file 
                if (strFileName == strFileMask)
                {
                    return true;
                }

                // If the filenamemask contains a PERIOD AND a '*' then we will compare each part seperately
                if (strFileMask.Contains("*"))
                {

                    // Only masks containing '*' are matched part by part; a mask without '*' had
                    // its one chance in the exact comparison above, so "A.TXT" matches "a.txt" and
                    // nothing else.
                    string strMyFileName = arrNameAndExt[0];
                    string strMyFileExtension = arrNameAndExt[1];

                    // Without a period a wildcard mask is rejected, so a lone "*" matches nothing
                    // and "*.*" is needed to match every file.
                    if (strFileMask.Contains("."))
                    {
                        // Proceed to compare the Filename and Extension separately
                        string[] arrDelimiter = strFileMask.Split('.');
                        // Split('.') must yield exactly two parts, so a mask such as "*.TAR.GZ",
                        // which gives three, is rejected.
                        if (arrDelimiter.Length == 2)
                        {
                            // The first element represents the FILE NAME
                            // The second element represents the FILE EXTENSION

                            string strFileNameMask = arrDelimiter[0];
                            string strExtensionMask = arrDelimiter[1];



                            // Compare Filenames
                            if (strFileNameMask == "*")
                            {
                                blnFileNameMatchesFilenameMask = true;
                            }
                            // Compare the names if the mask contains a '*'
                            else if (strFileNameMask.Contains("*"))
                            {
                                // With a leading '*' every '*' in the part is removed and the rest
                                // must end the name: mask "*LOG" becomes "LOG" and matches
                                // "ERRORLOG". A part with '*' only in the middle, such as "A*B",
                                // fits neither branch and leaves the flag false.
                                if (strFileNameMask.StartsWith("*"))
                                {
                                    // wildcards before the name mask
                                    // Strip out the '*'
                                    strFileNameMask = strFileNameMask.Replace("*", "");
                                    // Compare the remainder with the end of strMyFileName
                                    if (strMyFileName.EndsWith(strFileNameMask))
                                    {
                                        blnFileNameMatchesFilenameMask = true;
                                    }
                                }
                                else if (strFileNameMask.EndsWith("*"))
                                {
                                    // wildcards after the name mask
                                    // Strip out the '*'
                                    strFileNameMask = strFileNameMask.Replace("*", "");
                                    // Compare the remainder with the start of strMyFileName
                                    if (strMyFileName.StartsWith(strFileNameMask))
                                    {
                                        // Mask "REP*" is reduced to "REP", so "REPORT_2" passes
                                        // the StartsWith test and sets the flag.
                                        blnFileNameMatchesFilenameMask = true;
                                    }
                                }
                            }
                            else
                            {
                                // A name part without '*' must equal the file name exactly after
                                // upper-casing.
                                if (strMyFileName == strFileNameMask)
                                {
                                    blnFileNameMatchesFilenameMask = true;
                                }
                            }



                            // Compare the extensions if the mask contains a '*'
                            if (strExtensionMask == "*")
                            {
                                // The extension part follows the same rules, compared against the
                                // extension without its period; "*" accepts any extension,
                                // including none, so "*.*" matches "README".
                                blnFileExtensionMatchesExtensionMask = true;
                            }
                            // Compare the extensions if the mask contains a '*'
                            else if (strExtensionMask.Contains("*"))
                            {

                                if (strExtensionMask.StartsWith("*"))
                                {
                                    // wildcards before the extension mask
                                    // Strip out the '*'
                                    strExtensionMask = strExtensionMask.Replace("*", "");
                                    // Compare the remainder with the end of strMyFileExtension
                                    if (strMyFileExtension.EndsWith(strExtensionMask))
                                    {
                                        blnFileExtensionMatchesExtensionMask = true;
                                    }
                                }
                                else if (strExtensionMask.EndsWith("*"))
                                {
                                    // wildcards after the extension mask
                                    // Strip out the '*'
                                    strExtensionMask = strExtensionMask.Replace("*", "");
                                    // Compare the remainder with the start of strMyFileExtension
                                    if (strMyFileExtension.StartsWith(strExtensionMask))
                                    {
                                        blnFileExtensionMatchesExtensionMask = true;
                                    }
                                }
                            }
                            else
                            {
                                // A literal extension part must equal the file's extension, so
                                // "TXT" does not match "TXT2", and the mask "*." matches only
                                // files without an extension.
                                if (strMyFileExtension == strExtensionMask)
                                {
                                    blnFileExtensionMatchesExtensionMask = true;
                                }
                            }


                            // Finalize 
                            if (blnFileNameMatchesFilenameMask)
                            {
                                // Worked example: "REPORT_2.TXT" against "REP*.TXT" gets the name
                                // flag from the prefix test and the extension flag from equality,
                                // so the result is true; against "REP*.CSV" the extension flag
                                // stays false and the result is false.
                                if (blnFileExtensionMatchesExtensionMask)
                                {
                                    return true;
                                }
                            }

                            // One or both of the actual FileName or the files Extension didn't match the respective
                            return false;
                        }
                        else
                        {
                            // Not a valid Filter
                            return false;
                        }
                    }
                    else
                    {
                        // Not a valid Filter
                        return false;
                    }
                }
                else
                {
                    // Let's give this up - we have used to copious code to analyze and match - simply return false
                    return false;
                }
            }
            catch (Exception)
            {
                // Any exception, such as from a null name or mask, makes the file count as not
                // matching.
                return (false);
            }
        }

        /// <summary>
        /// Moves one file to a destination path and reports success by checking that the
        /// destination exists afterwards. Invalid-path results from the helper are only traced.
        /// When the destination name is taken, a numbered name is chosen instead of overwriting the
        /// existing file.
        /// </summary>
        private bool MoveFileToWorkFolder(string strSourceFileFullPath, string strDestinationFileFullPath)
        {
            int intManagedThreadId = 0;
            bool blnRetVal = false;
            string strTempDir = String.Empty;
            string strDriveOrMachine = string.Empty;
            bool blnIsUNCPath = false; ;
            string strErrMsg = String.Empty;

            string strDir = string.Empty;
            string strFileName = string.Empty;
            string strExt = string.Empty;
            string strPath = string.Empty;
            bool blnIsRootPath = false;

            int intFileCounter = 0;
            bool blnUniqueNameFound = false;

            try
            {
                // Mark the current managed Thread ID
                intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }


                if (mobjFTWin32Helper == null)
                {
                    return (blnRetVal);
                }

                // Check if 'strSourceFileFullPath' is a valid path.
                if (mobjFTWin32Helper.IsValidPath(strSourceFileFullPath, ref strTempDir, ref strDriveOrMachine, ref blnIsUNCPath) == false)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The folder path " + strSourceFileFullPath + " is NOT a valid path.  It may contain invalid characters.", 0, 0, true, genmTraceLineColor.Red, true, false, -1);
                        }
                    }
                }

                if (mobjFTWin32Helper.IsValidPath(strDestinationFileFullPath, ref strTempDir, ref strDriveOrMachine, ref blnIsUNCPath) == false)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The folder path " + strDestinationFileFullPath + " is NOT a valid path.  It may contain invalid characters.", 0, 0, true, genmTraceLineColor.Red, true, false, -1);
                        }
                    }
                }

                // Check if the destination file's name is already in use -  If so, then rename the destination file
                if (mobjFTWin32Helper.FileExists(strDestinationFileFullPath) == true)
                {

                    // Splits the taken destination into directory, name and extension so the
                    // numbered suffix can be placed between name and extension.
                    mobjFTWin32Helper.GetPathElements(strDestinationFileFullPath, ref strDir, ref strFileName, ref strExt, ref strPath, ref blnIsRootPath);

                    // The counter starts at 1 and rises until FileExists reports false for the
                    // candidate, so when "a.txt" and "a_1.txt" are taken the next candidate tried
                    // is "a_2.txt". The loop has no upper bound on the counter.
                    intFileCounter = 1;
                    while (blnUniqueNameFound == false)
                    {
                        strDestinationFileFullPath = strDir + strFileName + "_" + intFileCounter.ToString() + strExt;
                        if (mobjFTWin32Helper.FileExists(strDestinationFileFullPath) == false)
                        {
                            blnUniqueNameFound = true;
                        }
                        else
                        {
                            intFileCounter += 1;
                        }
                    }
                }

                // MoveFile with overwrite false throws if the destination exists, for example when
                // the name was taken between the check above and this call; the catch then returns
                // false.
                FileSystem.MoveFile(strSourceFileFullPath, strDestinationFileFullPath, false);

                // The result rests on the destination existing after the move, not on the move
                // call itself.
                if (mobjFTWin32Helper.FileExists(strDestinationFileFullPath) == true)
                {
                    blnRetVal = true;
                }
                return (blnRetVal);
            }

            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                       mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                    }
                }
                return (blnRetVal);
            }

            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }
            }

        }

        // Process a file trigger job
        private void ProcessFileTriggerItem()
        {
            // Scans FolderToLookIn once per tick. Each file directly in that folder is tested
            // against every mask in FilesToLookFor; on a match the item's counters are updated,
            // the move-to folder is ensured, the file is moved and, only after a successful move,
            // the item's jobs run. A missing look-in folder means nothing happens this tick, and
            // an exception anywhere ends the whole scan for this tick.
            int intManagedThreadId = 0;

            int intCounter = 0;

            string strMyFileName = string.Empty;
            string strMyTargetFile = string.Empty;

            try
            {
                // Mark the current managed Thread ID
                intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

                // Check if the path to look for files exist
                if (System.IO.Directory.Exists(mobjTriggerItem.FolderToLookIn) == true)
                {

                    // GetFiles lists only the top level and takes no search pattern, since the
                    // masks are applied by FileNameMatchesFilter. The list is taken once, so files
                    // arriving during the scan wait for the next tick.
                    foreach (string objFile in System.IO.Directory.GetFiles(mobjTriggerItem.FolderToLookIn))
                    {


                        // Loop thru the masks in the array of TargetFileFilters
                        intCounter = 0;
                        // Masks are tried in order, and every mask is tried even after one
                        // matched; the existence check below keeps a file that has already been
                        // moved from being handled again by a later mask.
                        while (intCounter <= mobjTriggerItem.FilesToLookFor.Count - 1)
                        {
                            // In V1.3.4 - adding wildcard processing: while looking for files
                            string strTempDir = string.Empty;
                            string strFileNameWOExt = string.Empty;
                            string strFileExt = string.Empty;
                            string strTempPath = string.Empty;
                            string strTempFileName = string.Empty;
                            bool blnIsRootPath = false;
                            // The name is rebuilt from the helper's name and extension parts, and
                            // that rebuilt name is what gets matched and used for both source and
                            // target paths.
                            mobjFTWin32Helper.GetPathElements(objFile, ref strTempDir, ref strFileNameWOExt, ref strFileExt, ref strTempPath, ref blnIsRootPath);

                            strTempFileName = strFileNameWOExt + strFileExt;

                            // FileNameMatchesFilter(strFileName, strFileMask)
                            if (FileNameMatchesFilter(strTempFileName, mobjTriggerItem.FilesToLookFor[intCounter]) == true)   
                            {
                                strMyFileName = mobjTriggerItem.FolderToLookIn + "\\" + strTempFileName;
                                // Verify that the File Exists
                                if (mobjFTWin32Helper.FileExists(strMyFileName) == true)
                                {
                                    strMyTargetFile = mobjTriggerItem.FolderToMoveTo  + "\\" + strTempFileName;

                                    DateTime dtNow = DateTime.Now;

                                    // The fire time, run count and last file name are recorded
                                    // before the folder and move steps, so they change even when
                                    // the move then fails.
                                    mobjTriggerItem.LastTimeFired = dtNow;
                                    mobjTriggerItem.IncrementTimesRun(1);
                                    mobjTriggerItem.LastFiredFileName = strTempFileName;

                                    // Check if the folder exists -> Create folder if necessary

                                    if (CreateWorkFolder(mobjTriggerItem.FolderToMoveTo) == false)
                                    {
                                        // Disable the trigger job to ensure the cause of this failure is addressed
                                        mobjTriggerItem.Disabled = true;

                                        // Disabling does not end this scan; later matches in this
                                        // tick still go through the same steps. From the next tick
                                        // on, the Disabled check in
                                        // ThreadWorker_RunTriggerItem_Inner parks the worker
                                        // instead of scanning.
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The Folder to 'MOVE TO' -> '" + mobjTriggerItem.FolderToMoveTo + "' Does not Exist and CANNOT BE created", 0, 0, false, genmTraceLineColor.Blue, true, false, intManagedThreadId);
                                            }
                                        }
                                    }
                                    // Move the file
                                    else if (MoveFileToWorkFolder(strMyFileName, strMyTargetFile) == false)
                                    {
                                        // A failed move leaves the file in place and skips
                                        // RunJobs, so the next tick finds it again and records
                                        // another run.
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The Move file operation for file " + strMyTargetFile + " FAILED!", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // Run the job
                                        mobjTriggerItem.RunJobs();
                                    }
                                }
                            }

                            // The counter advances on every path, matched or not, so each mask is
                            // tried once per file.
                            intCounter += 1;
                        }

                    }

                }

                return;
            }

            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                    }
                }
            }

            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }
            }

        }

        /// <summary>
        /// Fires the item's jobs once the system has been idle longer than the configured limit,
        /// and re-arms after user input. The run state moves from NotStarted to InProgress here
        /// when the limit is passed, and from JRS_TriggerJobCompleted back to NotStarted when the
        /// idle time drops between two ticks. This method never sets JRS_TriggerJobCompleted
        /// itself.
        /// </summary>
        private void ProcessIdleTriggerItem()
        {

            int intManagedThreadId = 0;

            int intCurIdleTimeMilliseconds = 0;
            int intCurIdleTimeSeconds = 0;
            int intIdleLimitSeconds = 0;

            // Variable indicated whether the Idle Limit (e.g., 30 secs, 45 minutes or 2 hours) was valid
            bool blnValidIdleLimit = false;

            // Variable indicating whether a valid Idle Time value was abtained during the time consuming looping
            bool blnValidIdleTime = false;

            genmTriggerJobRunState venmTriggerJobRunState = genmTriggerJobRunState.JRS_Unknown;

            try
            {
                // Mark the current managed Thread ID
                intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

                // Assume fail
                blnValidIdleLimit = false;
                blnValidIdleTime = false;

                // The state is read once into a local; the switch below works on this copy even if
                // the item's state changes while the method runs.
                venmTriggerJobRunState = mobjTriggerItem.TriggerJobRunState;

                // A trigger job that new has JRS_Unknown -> Set to JRS_NotStarted
                if (venmTriggerJobRunState == genmTriggerJobRunState.JRS_Unknown)
                {
                    venmTriggerJobRunState = genmTriggerJobRunState.JRS_NotStarted;
                    // Writing NotStarted back to the item means the Unknown state is handled only
                    // on the first tick.
                    mobjTriggerItem.TriggerJobRunState = venmTriggerJobRunState;
                }

                try
                {

                    // Convert the 'IdleTriggerTime' into Seconds
                    if (mobjTriggerItem.IdleTriggerTimeType == FOXEnum.genmIdleTriggerTimeType.CTITT_Seconds)
                    {
                        // Seconds are used as they are, minutes are multiplied by 60 and any other
                        // type is treated as hours times 3600: 45 minutes gives 2700 and 2 hours
                        // gives 7200.
                        intIdleLimitSeconds = mobjTriggerItem.IdleTriggerTime;
                    }
                    else if (mobjTriggerItem.IdleTriggerTimeType == FOXEnum.genmIdleTriggerTimeType.CTITT_Minutes)
                    {
                        intIdleLimitSeconds = mobjTriggerItem.IdleTriggerTime * 60;
                    }
                    else
                    {
                        intIdleLimitSeconds = mobjTriggerItem.IdleTriggerTime * 60 * 60;
                    }

                    // Reached only if none of the conversion code threw; otherwise the limit
                    // counts as invalid and the switch below is skipped.
                    blnValidIdleLimit = true;
                }
                catch (Exception ex)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() +
                                "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                        }
                    }
                }

                try
                {
                    // Get idle time in millisecs
                    // Note that the system idle time is calculated from the moment a service is started, 
                    // not from the start of a Windows session. The information comes from the
                    // GetLastInputInfo system call.

                    intCurIdleTimeMilliseconds = (int) mobjFTWin32Helper.GetSystemIdleTime();

                    // Integer division truncates, so 30999 ms becomes 30 s.
                    intCurIdleTimeSeconds = intCurIdleTimeMilliseconds / 1000;
                    blnValidIdleTime = true;

                    // -1 marks an item that has not been sampled yet; the first sample fills both
                    // slots, so the first comparison sees no drop in idle time.
                    if (mobjTriggerItem.LastIdleTimeLogged == -1)
                    {
                        // For the very 1st call
                        mobjTriggerItem.LastIdleTimeLogged = intCurIdleTimeMilliseconds;
                        mobjTriggerItem.CurrentIdleTimeLogged = intCurIdleTimeMilliseconds;
                    }
                    else
                    {
                        // Shifts the previous reading into LastIdleTimeLogged so the pair holds
                        // the two latest samples, taken about one tick apart; a smaller current
                        // value means input reset the idle count in between.
                        mobjTriggerItem.LastIdleTimeLogged = mobjTriggerItem.CurrentIdleTimeLogged;
                        mobjTriggerItem.CurrentIdleTimeLogged = intCurIdleTimeMilliseconds;
                    }

                }
                catch (Exception ex)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                        }
                    }
                }

                //  Log some summary debug info about this trigger processing
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: blnValidIdleLimit = " + blnValidIdleLimit.ToString(), 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: blnValidIdleTime = " + blnValidIdleTime.ToString(), 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: venmTriggerJobRunState = " + venmTriggerJobRunState.ToString(), 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: intIdleTime(milliSeconds) = " + intCurIdleTimeMilliseconds.ToString(), 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: intIdleLimitSeconds = " + intIdleLimitSeconds.ToString(), 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: blnValidIdleLimit = " + blnValidIdleLimit.ToString(), 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: blnValidIdleLimit = " + blnValidIdleLimit.ToString(), 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                    }
                }



                // Now check if all the debug conditionals are true
                if (blnValidIdleLimit == true)
                {
                    // Both inputs must be valid; if either step threw, the method returns without
                    // changing the run state.
                    if (blnValidIdleTime == true)
                    {

                        switch (venmTriggerJobRunState)
                        {

                            // Nothing in this method advances InProgress, so the trigger cannot
                            // fire again until the state becomes JRS_TriggerJobCompleted and an
                            // idle drop is then seen.
                            case genmTriggerJobRunState.JRS_InProgress:
                                // A trigger has be fired and DID NOT finish in time an Idles Limit event has ocurred
                                // DO NOTHING - wait for a KeyPress or Mouse Event to reset trigger to be 'NotStarted' state
                                break;
                            case genmTriggerJobRunState.JRS_NotStarted:
                                // The comparison is strictly greater: with a 30 s limit, 31000 ms
                                // (31 s) fires, while 30999 ms (30 s after truncation) does not.
                                if (intCurIdleTimeSeconds > intIdleLimitSeconds)
                                {

                                    // The state is set to InProgress before RunJobs, so it is
                                    // already in place while the jobs run and later ticks take the
                                    // InProgress case.
                                    mobjTriggerItem.TriggerJobRunState = genmTriggerJobRunState.JRS_InProgress;
                                    mobjTriggerItem.LastTimeFired = DateTime.Now;

                                    DateTime dtNow = DateTime.Now;

                                    mobjTriggerItem.LastTimeFired = dtNow;
                                    mobjTriggerItem.IncrementTimesRun(1);

                                    // Run the job
                                    mobjTriggerItem.RunJobs();

                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: trigger fired!", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                                        }
                                    }
                                }
                                break;
                            case genmTriggerJobRunState.JRS_TriggerJobCompleted:
                                // A drop between the last two samples means input occurred; for
                                // example 95000 ms followed by 1200 ms resets the state to
                                // NotStarted, and the item fires again only after a fresh idle
                                // period longer than the limit.
                                if (mobjTriggerItem.CurrentIdleTimeLogged < mobjTriggerItem.LastIdleTimeLogged)
                                {
                                    // Reset the trigger job to go through its delay process and trigger
                                    mobjTriggerItem.TriggerJobRunState = genmTriggerJobRunState.JRS_NotStarted;

                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "In ProcessIdleTriggerItem: trigger job set back to not started state!", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                                        }
                                    }
                                }

                                break;

                            default:
                                // Any other state is only traced and left unchanged.
                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: unkwown trigger job state!", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                                    }
                                }
                                break;
                        }
                    }
                }

                return;
            }

            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intManagedThreadId);
                    }
                }
            }

            finally
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }
            }
        }


        /// <summary>
        /// Body of the worker thread. It only creates and enables tmrMain and returns, so the
        /// thread ends right away and all trigger work happens in ThreadWorker_RunTriggerItem_Inner
        /// on pool threads. tmrMain is assigned on this thread and read by StopThread and Dispose
        /// on another.
        /// </summary>
        private void ThreadWorker_RunTriggerItem()
        {

            int intManagedThreadId = 0;

            try
            {
                // Mark the current managed Thread ID
                intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), "TriggerItem(" + mintTriggerItemID + "," + mstrTriggerItemName + ")", 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

                // Setup the timer event
                tmrMain = new System.Timers.Timer();
                // 500 ms between ticks. AutoReset is false and each tick re-arms the timer when it
                // ends, so a tick never starts while an earlier one is still running.
                tmrMain.Interval = 500;
                // The handler is an instance method, so the timer holds a reference to this object
                // until Dispose unsubscribes it.
                tmrMain.Elapsed += new System.Timers.ElapsedEventHandler(ThreadWorker_RunTriggerItem_Inner);
                tmrMain.AutoReset = false;
                // Enabled = true starts the first countdown; the first tick runs about 500 ms
                // after this line.
                tmrMain.Enabled = true;

                return;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]" + " -> " + "TriggerItem(" + mintTriggerItemID + ", "
                            + mstrTriggerItemName + ")", 0, 0, true, genmTraceLineColor.Red, true, false, -1);
                    }
                }
                // A timer that failed to start is dropped.
                tmrMain = null;
            }

            finally
            {
                // The field keeps the running timer so StopThread and Dispose can stop it.

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), "TriggerItem(" + mintTriggerItemID + "," + mstrTriggerItemName + ")", 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

            }
        }


        /// <summary>
        /// Handles one timer tick. A missing trigger item is only traced. An item that is disabled
        /// or not yet started parks this pool thread on mobjLockObject until StopThread or
        /// WakeThreadWorker pulses it; after waking it checks the file folder and the stop flag and
        /// ends the tick without processing. A started, enabled item is processed according to its
        /// type. The finally re-arms the one-shot timer unless stopping or disposed.
        /// </summary>
        private void ThreadWorker_RunTriggerItem_Inner(object source, ElapsedEventArgs e)
        {
            int intManagedThreadId = Thread.CurrentThread.ManagedThreadId;

            try
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), "TriggerItem(" + mintTriggerItemID + "," + mstrTriggerItemName + ")", 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

                // Check if there is a valid reference to our TriggerItem
                if (mobjTriggerItem == null)
                {
                    // Invalid Reference to our TriggerItem -> Exit thread
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjTriggerItem = null -> Abort! -> TriggerItem(" + mintTriggerItemID + ", " + mstrTriggerItemName + ")", 0, 0, false, genmTraceLineColor.Blue, true, false, intManagedThreadId);
                        }
                    }
                }
                else
                {
                    // The parked branch is taken whenever the item is disabled, whatever its run
                    // state, so a disabled item never reaches the file or idle processing.
                    if (mobjTriggerItem.Disabled == true || mobjTriggerItem.TriggerItemRunState != genmTriggerItemRunState.ITRS_Started)
                    {
                        // NOT Started yet - Since this is the first time thru send the thread to sleep until it is woken

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.Blue);
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Enter Wait state -> TriggerItem(" + mintTriggerItemID + ", " + mstrTriggerItemName + ")", 0, 0, false, genmTraceLineColor.Blue, true, false, intManagedThreadId);
                                mobjDiag.AddTraceDivider("<-", 0, 50, genmTraceLineColor.Blue);
                            }
                        }

                        // Enter is paired with the Exit in the finally below, so the monitor is
                        // released on every path, including the returns inside the try.
                        Monitor.Enter(mobjLockObject);
                        try
                        {
                            // enter Wait state
                            mblnWorkerEnteredWaitState = true;
                            // The flag is set while holding the lock, and Wait releases the lock
                            // while blocked, so a caller that sees the flag can take the lock and
                            // pulse. Wait without a timeout returns only after a pulse, and then
                            // always with true.
                            if (Monitor.Wait(mobjLockObject) == true)
                            {
                                // Coming out of WAIT state 
                                mblnWorkerEnteredWaitState = false;

                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Locking object was PULSED -> TriggerItem(" + mintTriggerItemID
                                            + ", " + mstrTriggerItemName + ") -> Current Runstate -> " + mobjTriggerItem.TriggerItemRunState.ToString(), 0, 0, false, genmTraceLineColor.Blue,
                                            true, false, intManagedThreadId);
                                    }
                                }

                                // Validate some things with this TriggerItem
                                switch (mobjTriggerItem.TriggerType)
                                {
                                    // For a file item the move-to folder is created on waking; if
                                    // that fails the item is disabled and the tick ends, and the
                                    // next tick parks again because of the Disabled check.
                                    case genmMgrTriggerType.TT_File:
                                        if (CreateWorkFolder(mobjTriggerItem.FolderToMoveTo) == false)
                                        {
                                            // Disable the trigger job to ensure the cause of this failure is addressed
                                            mobjTriggerItem.Disabled = true;
                                            return;
                                        }
                                        break;
                                    // TT_Idle matches no case here and passes through like
                                    // TT_IdleTask.
                                    case genmMgrTriggerType.TT_IdleTask:
                                        break;
                                }


                                // A wake from StopThread ends here: the flag was set before the
                                // pulse, so the tick returns and the finally below does not re-arm
                                // the timer.
                                if (mblnStopThread == true)
                                {
                                    // Stop processing
                                    return;
                                }

                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.Blue);
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "WAITING Thread has been PULSED .. continue processing -> TriggerItem(" + mintTriggerItemID + ", "
                                            + mstrTriggerItemName + ")", 0, 0, false, genmTraceLineColor.Blue, true, false, intManagedThreadId);
                                        mobjDiag.AddTraceDivider("+>", 0, 50, genmTraceLineColor.Blue);
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "] -> TriggerItem(" + mintTriggerItemID + ", " + mstrTriggerItemName + ")", 0,
                                        0, true, genmTraceLineColor.Red, true, false, -1);
                                }
                            }
                        }

                        finally
                        {
                            // Cleared again in the finally so that a tick ending by exception does
                            // not leave StopThread or WakeThreadWorker believing a worker is
                            // parked.
                            mblnWorkerEnteredWaitState = false;
                            Monitor.Exit(mobjLockObject);
                        }
                    }
                    else
                    {
                        if (mobjTriggerItem.TriggerItemRunState == genmTriggerItemRunState.ITRS_NotStarted)
                        {
                            // Job just started 
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The mobjTriggerItem(" + mobjTriggerItem.TriggerItemID + ")  is Starting", 0, 0, false, genmTraceLineColor.Blue, true, false, intManagedThreadId);
                                }
                            }

                            mobjTriggerItem.TriggerItemRunState = genmTriggerItemRunState.ITRS_Started;

                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft setting Runstate -> TriggerItem(" + mintTriggerItemID + ", " + mstrTriggerItemName + ")"
                                        + "  Current Update TriggerItem Runstate -> " + mobjTriggerItem.TriggerItemRunState.ToString(), 0, 0, false, genmTraceLineColor.Blue, true, false, intManagedThreadId);
                                }
                            }
                        }

                        // Process the TriggerItem based on its TriggerType
                        try
                        {
                            // Unknown types are accepted but do nothing on a tick.
                            switch (mobjTriggerItem.TriggerType)
                            {
                                case genmMgrTriggerType.TT_File:
                                    // While the item is started and enabled the folder is scanned
                                    // on every tick, that is about every 500 ms plus the time the
                                    // scan itself takes.
                                    ProcessFileTriggerItem();
                                    break;
                                case genmMgrTriggerType.TT_IdleTask:
                                case genmMgrTriggerType.TT_Idle:
                                    // Both idle types share the same idle-time logic.
                                    ProcessIdleTriggerItem();
                                    break;
                                default:
                                    break;
                            }
                        }
                        catch (Exception ex)
                        {
                            // An error from processing is only traced; the tick still ends
                            // normally and the timer is re-armed for the next attempt.
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "] -> TriggerItem(" + mintTriggerItemID + ", " + mstrTriggerItemName + ")", 0,
                                        0, true, genmTraceLineColor.Red, true, false, -1);
                                }
                            }
                        }
                    }
                }

                return;

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]" + " -> " + "TriggerItem(" + mintTriggerItemID + ", " + mstrTriggerItemName + ")", 0, 0, true, genmTraceLineColor.Red, true);
                    }
                }
            }

            finally
            {
                // AutoReset is off, so the next tick is armed only after this one ends.
                if (mblnStopThread == false && mblnDisposedValue == false)
                {
                    ((System.Timers.Timer)source).Start();
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), "TriggerItem(" + mintTriggerItemID + "," + mstrTriggerItemName + ")", 0, genmTraceLineColor.Blue, intManagedThreadId);
                    }
                }

            }

        }


        #endregion

        #region Private Objects
        // Class level reference to objects
        private CDiag mobjDiag;
        /// <summary>
        /// Stored by StartThread or the TriggerItems property and cleared by Dispose.
        /// </summary>
        private CTriggerItems mobjTriggerItems;
        /// <summary>
        /// The one trigger item this instance runs; its Disabled and TriggerItemRunState values
        /// decide on each tick whether the worker parks or processes, and the tick code writes its
        /// counters and run states.
        /// </summary>
        private CTriggerItem mobjTriggerItem;
        /// <summary>
        /// Path, file and idle-time helper used by the file and idle processing; CreateWorkFolder
        /// and MoveFileToWorkFolder return false when it is null.
        /// </summary>
        private CWin32Helper mobjFTWin32Helper;


        // Private Lock object - used for Producer-Consumer Sync pulsing/pausing/resuming/terminating
        private Object mobjLockObject;
        /// <summary>
        /// The thread started by StartThread; StopThread polls its IsAlive and aborts it after the
        /// 60 s wait.
        /// </summary>
        private Thread mobjThread;

        /// <summary>
        /// True only while a tick is parked in Monitor.Wait; the tick sets and clears it under the
        /// lock, while StopThread and WakeThreadWorker read it without the lock to decide whether
        /// to pulse.
        /// </summary>
        private bool mblnWorkerEnteredWaitState;  // State of the Wait for thread
        /// <summary>
        /// False from StartThread and true from StopThread; checked by a woken tick and by every
        /// tick's finally before re-arming tmrMain.
        /// </summary>
        private bool mblnStopThread;  // Flag to stop the thread
        /// <summary>
        /// Copies of the item's ID and name used in trace text, so tick logging does not go through
        /// mobjTriggerItem.
        /// </summary>
        private int mintTriggerItemID;
        /// <summary>
        /// Set by StartThread or the MgrExeVersion property.
        /// </summary>
        private string mstrMgrExeVersion = "";
        private string mstrTriggerItemName = "";


        #endregion

        #region Private Objects
        /// <summary>
        /// The one-shot tick timer; with no SynchronizingObject set, System.Timers.Timer raises
        /// Elapsed on pool threads, so ticks do not run on mobjThread.
        /// </summary>
        System.Timers.Timer tmrMain;
        #endregion

        #region Public Properties

        /// <summary>
        /// Replaces the trace sink used by every method; a null value turns tracing off, since each
        /// trace call is guarded by a null check.
        /// </summary>
        public CDiag Diag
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

        /// <summary>
        /// Setting this while ticks run changes the item the next tick reads; a null value makes
        /// each tick write a trace line and re-arm without doing any work.
        /// </summary>
        public CTriggerItem TriggerItem
        {
            get { return mobjTriggerItem; }
            set { mobjTriggerItem = value; }
        }

        public CTriggerItems TriggerItems
        {
            set { mobjTriggerItems = value; }
            get { return mobjTriggerItems; }
        }

        /// <summary>
        /// The worker thread, or null before StartThread and after Dispose.
        /// </summary>
        public Thread Thread
        {
            get { return mobjThread;}
        }

        #endregion

        #region Private Properties

        #endregion

        #region Public Events 

        /// <summary>
        /// The empty delegate initializer means invoking the event needs no null check.
        /// </summary>
        public event EventHandler TimerElapsed = delegate { };

        #endregion

        #region Private Events 

        /// <summary>
        /// Set at the end of Dispose(bool); it keeps cleanup from running twice and stops ticks
        /// from re-arming tmrMain.
        /// </summary>
        private bool mblnDisposedValue;

        #endregion
    }
}
