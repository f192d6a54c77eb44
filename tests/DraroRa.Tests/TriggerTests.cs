/*
 * Drives a CTriggerItemsThread holding one trigger and detects firing through RunTriggerItemJobs.
 * Start marks the trigger Started, hooks the event to a wait handle and starts the thread with a
 * CDiag, a CWin32Helper and a CServiceClient. The file test shows that the pattern "*.TXT" matches
 * orders.txt but not a .csv. A matched file is moved to the move-to folder, and after StopThread a
 * new matching file stays put. The idle test waits for two seconds of idle time to fire.
 */
using System;
using System.IO;
using System.Threading;
using DraroRa;
using FOXDiag;
using FOXEnum;
using FOXWin32;
using Xunit;

namespace DraroRa.Tests
{
    public class TriggerTests
    {
        /// <summary>
        /// Start returns the thread so that a test can stop it.
        /// </summary>
        private static CTriggerItemsThread Start(CTriggerItem objTrigger, ManualResetEvent objFired)
        {
            objTrigger.TriggerItemRunState = genmTriggerItemRunState.Started;
            objTrigger.RunTriggerItemJobs += (s, e) => objFired.Set();
            var objTriggers = new CTriggerItems();
            objTriggers.AddTrigger(objTrigger);
            var objThread = new CTriggerItemsThread { Win32Helper = new CWin32Helper() };
            objThread.StartThread(new CDiag(), objTriggers, new CServiceClient());
            return objThread;
        }

        [Fact]
        public void FileTriggerFiresOnAMatchingFileAndMovesItUntilStopped()
        {
            string strRoot = Path.Combine(Path.GetTempPath(), "ftrig" + Guid.NewGuid().ToString("N"));
            string strIn = Directory.CreateDirectory(Path.Combine(strRoot, "in")).FullName;
            // The done folder is not created here, yet the moved file is found in it afterwards.
            string strDone = Path.Combine(strRoot, "done");
            var objTrigger = new CTriggerItem { TriggerItemID = 1, TriggerType = genmMgrTriggerType.File_Trigger, FolderToLookIn = strIn, FolderToMoveTo = strDone };
            objTrigger.FilesToLookFor.Add("*.TXT");
            var objFired = new ManualResetEvent(false);
            CTriggerItemsThread objThread = Start(objTrigger, objFired);

            File.WriteAllText(Path.Combine(strIn, "other.csv"), "x");
            // The pause gives the trigger time to look at the folder while only the csv is there,
            // so the check below shows that the csv did not fire it.
            Thread.Sleep(1500);
            Assert.False(objFired.WaitOne(0));
            File.WriteAllText(Path.Combine(strIn, "orders.txt"), "x");

            // A fire must come within ten seconds of the matching file appearing. Only after that
            // are the file locations checked.
            Assert.True(objFired.WaitOne(10000));
            Assert.False(File.Exists(Path.Combine(strIn, "orders.txt")));
            Assert.True(File.Exists(Path.Combine(strDone, "orders.txt")));
            Assert.True(File.Exists(Path.Combine(strIn, "other.csv")));

            // A stopped trigger's timer no longer looks in the folder.
            objThread.StopThread();
            // The pause after StopThread lets any check already under way finish before late.txt
            // is written.
            Thread.Sleep(1000);
            File.WriteAllText(Path.Combine(strIn, "late.txt"), "x");
            Thread.Sleep(1500);
            // late.txt matches the pattern, so it staying in place shows the folder is no longer
            // checked.
            Assert.True(File.Exists(Path.Combine(strIn, "late.txt")));
        }

        [Fact]
        public void IdleTriggerFiresAfterItsIdleTime()
        {
            // Firing depends on the machine seeing two seconds without input. The test allows 15
            // seconds for that.
            var objTrigger = new CTriggerItem { TriggerItemID = 2, TriggerType = genmMgrTriggerType.Idle_Trigger, IdleTriggerTime = 2, IdleTriggerTimeType = genmIdleTriggerTimeType.SECONDS };
            var objFired = new ManualResetEvent(false);
            Start(objTrigger, objFired);

            Assert.True(objFired.WaitOne(15000));
        }
    }
}
