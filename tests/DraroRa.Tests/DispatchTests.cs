using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using DraroRa;
using FOXCore;
using FOXDiag;
using FOXEnum;
using FOXProject;
using Xunit;

namespace DraroRa.Tests
{
    /// <summary>A hub with its queue and a bot machine (service and bot listener) in this process.</summary>
    public sealed class CHubRig : IDisposable
    {
        public readonly CBots Bots = new CBots();
        public readonly CQueueItems QueueItems = new CQueueItems();
        public readonly CQueueItemsThread Dispatcher = new CQueueItemsThread();
        // Each rig's bot gets a port of its own, so threads left by an earlier rig find no bot.
        private static int mintNextPort = 12701;
        public readonly int Port = mintNextPort++;
        public readonly CBotListener BotListener;
        private readonly CServiceListener mobjService = new CServiceListener();
        public readonly string Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "draro" + Guid.NewGuid().ToString("N"))).FullName;

        public CHubRig()
        {
            BotListener = new CBotListener { Port = Port };
            Bots.AddBot(new CBot(Environment.MachineName, 1) { PortNumber = Port });
            mobjService.Initialize();
            BotListener.Initialize();
            Dispatcher.StartThread(new CDiag(), QueueItems, Bots, new CServiceClient());
        }

        /// <summary>A Data job over a CSV of the given customers (or a Solo job when none).</summary>
        public CQueueItem Queue(int intID, int intPriority, params string[] aryCustomers)
        {
            CEngine_Database objDataEng = null;
            if (aryCustomers.Length > 0)
            {
                string strFile = Path.Combine(Folder, "orders" + intID + ".csv");
                File.WriteAllText(strFile, "Customer\r\n" + string.Join("\r\n", aryCustomers) + "\r\n");
                objDataEng = new CEngine_Database { RunSettings = new CRunSettings { RunState = genmRunState.rsRun }, SessionSettings = new CSessionSettings(), MgrDatabase = true };
                objDataEng.GetDatabase(strFile, genmDataSourceType.dstText, true);
            }
            var objProject = new CProject();
            objProject.AddTask("Main", genmTaskType.taskNormal, "", "", "", false, false, false, false, false);
            var objItem = new CQueueItem("Job" + intID, ref objProject, ref objDataEng, new List<int> { 1 }, Bots)
            {
                QueueItemID = intID,
                Priority = intPriority,
                JobType = aryCustomers.Length > 0 ? genmMgrJobType.Data : genmMgrJobType.Solo,
                AssignedRecords = new CAssignedRecords()
            };
            objItem.QueueItemRunStateChanged += QueueItems.HandleQueueItemRunStateChanged;
            QueueItems.Add(intID.ToString(), objItem);
            objItem.InitializeRunningQueueItem(false, genmMgrSourceType.genmMgrSourceTypeManual);
            return objItem;
        }

        public static bool WaitFor(Func<bool> fnDone, int intSeconds = 20)
        {
            DateTime dtGiveUp = DateTime.Now.AddSeconds(intSeconds);
            while (!fnDone())
            {
                if (DateTime.Now > dtGiveUp) return false;
                Thread.Sleep(100);
            }
            return true;
        }

        public void Dispose()
        {
            Dispatcher.StopThread();
            BotListener.Dispose();
            mobjService.Dispose();
        }
    }

    public class DispatchTests
    {
        private static readonly string mstrVER = "15.0.0.0";

        [Fact]
        public void DataJobSendsEachRecordToTheBotAndMarksTheResults()
        {
            using (var objRig = new CHubRig())
            {
                var lstSeen = new List<string>();
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    switch (e.Type)
                    {
                        case genmBotTransactionEventType.ReceiveProject:
                            Assert.IsType<CRemotableProjectCore>(((object[])e.Parameters)[1]);
                            e.Response = new object[] { mstrVER, true, 0, "", "", "" };
                            break;
                        case genmBotTransactionEventType.ProcessRecord:
                            var objRecord = (CRecord)((object[])e.Parameters)[1];
                            string strCustomer = (string)objRecord.FieldValueDictionary["Customer"];
                            lstSeen.Add(strCustomer);
                            objRecord.FieldValueDictionary["Customer"] = "done " + objRecord.FieldValueDictionary["Customer"];
                            e.Response = new object[] { mstrVER, objRecord, genmBotRunState.Success, genmBotRunState_Detail.Status_Ready };
                            break;
                        default:
                            e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                            break;
                    }
                };
                CQueueItem objItem = objRig.Queue(1, 1, "Ann", "Bob");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();

                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords == 2));
                Assert.Equal(new[] { "Ann", "Bob" }, lstSeen);
                string strCsv = File.ReadAllText(Path.Combine(objRig.Folder, "orders1.csv"));
                Assert.Contains("done Bob,,1,A,2", strCsv);
            }
        }
        /// <summary>The rig's bot takes the project and succeeds each record after intDelay ms; returns the customers it saw.</summary>
        private static List<string> AnswerRecordsSlowly(CHubRig objRig, int intDelay)
        {
            var lstSeen = new List<string>();
            objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
            {
                if (e.Type == genmBotTransactionEventType.ReceiveProject)
                    e.Response = new object[] { mstrVER, true, 0, "", "", "" };
                else if (e.Type == genmBotTransactionEventType.ProcessRecord)
                {
                    var objRecord = (CRecord)((object[])e.Parameters)[1];
                    lock (lstSeen) lstSeen.Add((string)objRecord.FieldValueDictionary["Customer"]);
                    Thread.Sleep(intDelay);
                    e.Response = new object[] { mstrVER, objRecord, genmBotRunState.Success, genmBotRunState_Detail.Status_Ready };
                }
                else
                    e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
            };
            return lstSeen;
        }

        [Fact]
        public void TheHigherPriorityItemGetsTheBotBeforeTheLowerOneEnds()
        {
            using (var objRig = new CHubRig())
            {
                List<string> lstSeen = AnswerRecordsSlowly(objRig, 200);
                CQueueItem objLow = objRig.Queue(2, 2, "Z1", "Z2", "Z3", "Z4", "Z5", "Z6");
                CQueueItem objHigh = objRig.Queue(1, 1, "Ann", "Bob");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();

                Assert.True(CHubRig.WaitFor(() => objHigh.CompletedRecords == 2));
                lock (lstSeen) Assert.DoesNotContain("Z6", lstSeen);
            }
        }

        [Fact]
        public void TheLowerPriorityItemWaitsForTheBotAndRunsAfterTheHigherOne()
        {
            using (var objRig = new CHubRig())
            {
                List<string> lstSeen = AnswerRecordsSlowly(objRig, 300);
                objRig.Queue(1, 1, "Ann", "Bob");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => { lock (lstSeen) return lstSeen.Count > 0; }));
                CQueueItem objLow = objRig.Queue(2, 2, "Zed");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => objLow.QueueItemRunState == genmMgrQueueItemRunState.WaitingToRun, 5));

                Assert.True(CHubRig.WaitFor(() => objLow.CompletedRecords == 1));
                lock (lstSeen) Assert.Equal(new[] { "Ann", "Bob", "Zed" }, lstSeen);
            }
        }

        [Fact]
        public void TwoItemsNeverShareTheBot()
        {
            using (var objRig = new CHubRig())
            {
                var lstItemIDs = new List<int>();
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    if (e.Type == genmBotTransactionEventType.ReceiveProject)
                        e.Response = new object[] { mstrVER, true, 0, "", "", "" };
                    else if (e.Type == genmBotTransactionEventType.ProcessRecord)
                    {
                        var objRecord = (CRecord)((object[])e.Parameters)[1];
                        lock (lstItemIDs) lstItemIDs.Add(objRecord.QueueItemID);
                        Thread.Sleep(100);
                        e.Response = new object[] { mstrVER, objRecord, genmBotRunState.Success, genmBotRunState_Detail.Status_Ready };
                    }
                    else
                        e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                };
                CQueueItem objFirst = objRig.Queue(1, 1, "A1", "A2", "A3");
                CQueueItem objSecond = objRig.Queue(2, 1, "B1", "B2", "B3");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();

                Assert.True(CHubRig.WaitFor(() => objFirst.CompletedRecords + objSecond.CompletedRecords == 6));
                // One item's records all come before the other's.
                lock (lstItemIDs) Assert.Equal(1, lstItemIDs.Zip(lstItemIDs.Skip(1), (a, b) => a != b).Count(b => b));
            }
        }

        [Fact]
        public void AJobFromTheAPIIsQueuedRunAndRemovedWhenItsTimeComes()
        {
            using (var objRig = new CHubRig())
            {
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    if (e.Type == genmBotTransactionEventType.ReceiveProject)
                        e.Response = new object[] { mstrVER, true, 0, "", "", "" };
                    else if (e.Type == genmBotTransactionEventType.RunSoloJob)
                        e.Response = new object[] { mstrVER, genmBotRunState.Success, genmBotRunState_Detail.SoloJobFinished_Successfully };
                    else
                        e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                };
                var objProject = new CProject();
                objProject.AddTask("Main", genmTaskType.taskNormal, "", "", "", false, false, false, false, false);
                Assert.True(objRig.QueueItems.AddItemToQueueFromAPI(new CJob("ApiJob", 9, objProject, null, new List<int> { 1 }) { JobType = genmMgrJobType.Solo }));

                CQueueItem objItem = objRig.QueueItems.Values[0];
                Assert.Equal(genmMgrSourceType.API, objItem.SourceType);
                Assert.True(CHubRig.WaitFor(() => objItem.QueueItemRunState == genmMgrQueueItemRunState.Completed));

                CQueueItem objRemoved = null;
                objRig.QueueItems.QueueItemRemoved += (s, o) => objRemoved = o;
                objItem.DeletQueueItemAfterTimeSpan = true;
                objItem.CalculateDeleteDate(TimeSpan.FromDays(1), out string strDeleteDate);
                Assert.False(objRig.QueueItems.RefreshQueueItems());
                objItem.CalculateDeleteDate(TimeSpan.Zero, out strDeleteDate);
                Assert.True(objRig.QueueItems.RefreshQueueItems());
                Assert.Same(objItem, objRemoved);
                Assert.Equal(0, objRig.QueueItems.Count);
            }
        }

        [Fact]
        public void SoloJobRunsOnceAndCompletes()
        {
            using (var objRig = new CHubRig())
            {
                int intRuns = 0;
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    if (e.Type == genmBotTransactionEventType.ReceiveProject)
                        e.Response = new object[] { mstrVER, true, 0, "", "", "" };
                    else if (e.Type == genmBotTransactionEventType.RunSoloJob)
                    {
                        intRuns++;
                        e.Response = new object[] { mstrVER, genmBotRunState.Success, genmBotRunState_Detail.SoloJobFinished_Successfully };
                    }
                    else
                        e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                };
                CQueueItem objItem = objRig.Queue(3, 1);
                objRig.QueueItems.RaiseEvent_AddedQueueItem();

                Assert.True(CHubRig.WaitFor(() => objItem.QueueItemRunState == genmMgrQueueItemRunState.Completed));
                Thread.Sleep(500);
                Assert.Equal(1, intRuns);
            }
        }

        [Fact]
        public void ResetBringsAStoppedBotBackAndClearsTheItemsErroredCount()
        {
            using (var objRig = new CHubRig())
            {
                bool blnFail = true;
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    object[] aryParams = (object[])e.Parameters;
                    switch (e.Type)
                    {
                        case genmBotTransactionEventType.ReceiveProject:
                            e.Response = new object[] { mstrVER, true, 0, "", "", "" };
                            break;
                        case genmBotTransactionEventType.ProcessRecord:
                            e.Response = blnFail
                                ? new object[] { mstrVER, aryParams[1], genmBotRunState.Stopped, genmBotRunState_Detail.ErrorWhileRunning }
                                : new object[] { mstrVER, aryParams[1], genmBotRunState.Success, genmBotRunState_Detail.Status_Ready };
                            break;
                        case genmBotTransactionEventType.RecoverErroredBot:
                            blnFail = false;
                            e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                            break;
                        default:
                            e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                            break;
                    }
                };
                CQueueItem objItem = objRig.Queue(1, 1, "A", "B", "C");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => objItem.QueueItemRunState == genmMgrQueueItemRunState.Error));
                Assert.Equal(1, objItem.ErroredBots);

                CBot objBot = objRig.Bots[1];
                Assert.True(new CBotClient { UseCustomPort = true, CustomPort = objRig.Port.ToString() }.ResetErroredBot(ref objBot));
                objRig.Dispatcher.ResetBotAvailable();
                Assert.Equal(genmBotRunState.Ready, objBot.BotRunState);
                Assert.Equal(0, objItem.ErroredBots);
                // The item waits for its bot again, which no longer counts as failed for it, and (errored,
                // not failed to start) still has its thread and project to process all its records.
                Assert.Equal(genmMgrQueueItemRunState.WaitingToRun, objItem.QueueItemRunState);
                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords == 3));
            }
        }

        [Fact]
        public void ResetGivesABotThatFailedTheItemBackToIt()
        {
            using (var objRig = new CHubRig())
            {
                bool blnFail = true;
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    if (e.Type == genmBotTransactionEventType.ReceiveProject)
                        e.Response = new object[] { mstrVER, !blnFail, 0, "", "", "" };
                    else if (e.Type == genmBotTransactionEventType.ProcessRecord)
                        e.Response = new object[] { mstrVER, ((object[])e.Parameters)[1], genmBotRunState.Success, genmBotRunState_Detail.Status_Ready };
                    else if (e.Type == genmBotTransactionEventType.RecoverErroredBot)
                    {
                        blnFail = false;
                        e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                    }
                    else
                        e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                };
                CQueueItem objItem = objRig.Queue(1, 1, "A", "B");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => objItem.FailedBotIDs.Contains(1)));

                CBot objBot = objRig.Bots[1];
                Assert.True(new CBotClient { UseCustomPort = true, CustomPort = objRig.Port.ToString() }.ResetErroredBot(ref objBot));
                objRig.Dispatcher.ResetBotAvailable();
                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords == 2));
            }
        }

        [Fact]
        public void PauseHoldsTheItemAndItsBotUntilResumedAndStopEndsIt()
        {
            using (var objRig = new CHubRig())
            {
                bool blnPaused = false;
                CRecord objHeld = null;
                int intProcessed = 0;
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    object[] aryParams = (object[])e.Parameters;
                    switch (e.Type)
                    {
                        case genmBotTransactionEventType.ReceiveProject:
                            e.Response = new object[] { mstrVER, true, 0, "", "", "" };
                            break;
                        case genmBotTransactionEventType.ProcessRecord:
                            Thread.Sleep(300);
                            objHeld = (CRecord)aryParams[1];
                            e.Response = blnPaused
                                ? new object[] { mstrVER, objHeld, genmBotRunState.Paused, genmBotRunState_Detail.PausedByMgr }
                                : new object[] { mstrVER, objHeld, genmBotRunState.Success, genmBotRunState_Detail.Status_Ready };
                            if (!blnPaused) intProcessed++;
                            break;
                        case genmBotTransactionEventType.PauseRunningBot:
                            blnPaused = true;
                            e.Response = new object[] { mstrVER, genmBotRunState.Paused, genmBotRunState_Detail.PausedByMgr };
                            break;
                        case genmBotTransactionEventType.ResumeRunningBot:
                            blnPaused = false;
                            intProcessed++;
                            e.Response = new object[] { mstrVER, objHeld, genmBotRunState.Success, genmBotRunState_Detail.Status_Ready };
                            break;
                        default:
                            e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                            break;
                    }
                };
                CQueueItem objItem = objRig.Queue(1, 1, "A", "B", "C", "D", "E", "F");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => intProcessed >= 1));

                objRig.Dispatcher.PauseQueueItem(1);
                Assert.Equal(genmMgrQueueItemRunState.Paused, objItem.QueueItemRunState);
                Thread.Sleep(1000);
                int intAtPause = intProcessed;
                Thread.Sleep(1000);
                Assert.Equal(intAtPause, intProcessed);
                Assert.Equal(genmBotRunState.Paused, objRig.Bots[1].BotRunState);

                objRig.Dispatcher.ResumeQueueItemThread(1);
                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords >= intAtPause + 1));
                Assert.NotEqual(genmMgrQueueItemRunState.Paused, objItem.QueueItemRunState);

                // Stopped while paused again, the item ends at once and leaves its last records.
                objRig.Dispatcher.PauseQueueItem(1);
                Thread.Sleep(1000);
                DateTime dtStop = DateTime.Now;
                objRig.Dispatcher.StopQueueItem(1);
                Assert.True(DateTime.Now - dtStop < TimeSpan.FromSeconds(10));
                Assert.Equal(genmMgrQueueItemRunState.Stopped, objItem.QueueItemRunState);
                Assert.True(objItem.CompletedRecords < 6);
            }
        }
    }
}
