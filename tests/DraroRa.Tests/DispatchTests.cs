using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DraroRa;
using FOXCore;
using FOXDiag;
using FOXEnum;
using FOXProject;
using Foxtrot;
using Xunit;

namespace DraroRa.Tests
{
    /// <summary>
    /// A hub with its queue and a bot machine in this process: the service, and as the bot Foxtrot's
    /// main window behind its licence check, as its start leaves it for a hub (/HUB, /PORT), its
    /// session answering the hub through its bot listener.
    /// </summary>
    public sealed class CHubRig : IDisposable
    {
        public readonly CBots Bots = new CBots();
        public readonly CQueueItems QueueItems = new CQueueItems();
        public readonly CQueueItemsThread Dispatcher = new CQueueItemsThread();
        // Each rig's bot gets a port of its own, so threads left by an earlier rig find no bot.
        private static int mintNextPort = 12701;
        public readonly int Port = mintNextPort++;
        public readonly frmMain Bot;
        private readonly CServiceListener mobjService = new CServiceListener();
        public readonly string Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "draro" + Guid.NewGuid().ToString("N"))).FullName;
        /// <summary>The actions each queued job's botflow runs for a record (or once, for a solo job).</summary>
        public readonly List<CAction> Actions = new List<CAction>();

        public CHubRig(bool blnStartDispatcher = true)
        {
            Bots.AddBot(new CBot(Environment.MachineName, 1) { PortNumber = Port });
            mobjService.Initialize();
            Bot = StartBot(Port);
            if (blnStartDispatcher) StartDispatcher();
        }

        /// <summary>Starts the hub's dispatcher, which gives each waiting queue item its thread.</summary>
        public void StartDispatcher() => Dispatcher.StartThread(new CDiag(), QueueItems, Bots, new CServiceClient());

        public static object Member(object objOwner, string strName, object objValue = null, params object[] aryArgs)
        {
            const BindingFlags venmFlags = BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance;
            Type objType = objOwner.GetType();
            MethodInfo objMethod = objType.GetMethods(venmFlags).FirstOrDefault(o => o.Name == strName && o.GetParameters().Length == aryArgs.Length);
            if (objMethod != null) return objMethod.Invoke(objOwner, aryArgs);
            PropertyInfo objProperty = objType.GetProperty(strName, venmFlags);
            FieldInfo objField = objType.GetField(strName, venmFlags);
            if (objValue == null) return objProperty != null ? objProperty.GetValue(objOwner) : objField.GetValue(objOwner);
            if (objProperty != null) objProperty.SetValue(objOwner, objValue); else objField.SetValue(objOwner, objValue);
            return null;
        }

        /// <summary>The start's steps after its licence check, for a bot of this machine's hub on intPort: its session, then the main window, which starts the bot listener.</summary>
        private static frmMain StartBot(int intPort)
        {
            var frm = new frmMain();
            Member(frm, "mobjDiag", new CDiag(false));
            Member(frm, "mobjTheme", new FOXThemes.CTheme());
            Member(frm, "mobjBuildDef", new CBuildDef());
            Member(frm, "mobjBotRunState", new CBotRunState { BotRunState = genmBotRunState.Starting, BotRunState_Detail = genmBotRunState_Detail.None });
            Member(frm, "mblnBotMode", true);
            Member(frm, "mintBotPort", intPort);
            Member(frm, "mstrHubMachineName", Environment.MachineName);
            IntPtr hwnd = frm.Handle;
            Member(frm, "CreateSession");
            Member(frm, "mobjSessionStarter_SessionInit");
            ((FOXSession.CSession)Member(frm, "mobjSession")).CurrentUser = new CUser { UserName = "bot" };
            Member(frm, "AfterLogin");
            return frm;
        }

        /// <summary>The bot's listener, for a test to watch what the hub asks and the bot answers.</summary>
        public CBotListener BotListener => (CBotListener)Member(Bot, "mobjBotListener");

        public static CAction Action(genmAction venmType, params string[] aryNameValues)
        {
            var objAction = new CAction { ActionType = venmType };
            for (int i = 0; i < aryNameValues.Length; i += 2) objAction.ExtProp.SetValue(aryNameValues[i], aryNameValues[i + 1]);
            return objAction;
        }

        /// <summary>A Delay action of intMilliseconds.</summary>
        public static CAction Delay(int intMilliseconds) => Action(genmAction.Delay, "WAITUNIT", "1", "WAITMILLISECONDS", intMilliseconds.ToString());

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
            CTaskGroup objGroup = null;
            for (int i = 0; i < Actions.Count; i++) objProject.Task("Main", ref objGroup).AddAction(Actions[i], i + 1, false);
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

        /// <summary>Waits for fnDone, running this thread's messages meanwhile (the bot answers on it).</summary>
        public static bool WaitFor(Func<bool> fnDone, int intSeconds = 20)
        {
            DateTime dtGiveUp = DateTime.Now.AddSeconds(intSeconds);
            while (!fnDone())
            {
                if (DateTime.Now > dtGiveUp) return false;
                Application.DoEvents();
                Thread.Sleep(10);
            }
            return true;
        }

        /// <summary>Runs a hub call that waits for the bot's answer on a worker, running this thread's messages meanwhile; false when it has not returned in time.</summary>
        public static bool Pumping(Action actCall, int intSeconds = 20)
        {
            var objCall = System.Threading.Tasks.Task.Run(actCall);
            if (!WaitFor(() => objCall.IsCompleted, intSeconds)) return false;
            objCall.Wait();
            return true;
        }

        public void Dispose()
        {
            // Disposed, not only stopped: no hub thread object is left for the finalizer.
            Dispatcher.Dispose();
            BotListener?.Dispose();
            Bot.Dispose();
            mobjService.Dispose();
        }
    }

    public class DispatchTests
    {
        [Fact]
        public void DataJobSendsEachRecordToTheBotAndMarksTheResults()
        {
            using (var objRig = new CHubRig())
            {
                objRig.Actions.Add(CHubRig.Action(genmAction.SetField, "emPROP_Field_Field", "[!Customer]", "emPROP_Field_Value", "done [!Customer]"));
                CQueueItem objItem = objRig.Queue(1, 1, "Ann", "Bob");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();

                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords == 2));
                string strCsv = File.ReadAllText(Path.Combine(objRig.Folder, "orders1.csv"));
                Assert.Contains("done Ann, ,1,A,", strCsv);
                Assert.Contains("done Bob, ,1,A,2", strCsv);
            }
        }
        /// <summary>The bot's botflow takes intDelay ms a record; returns the customers of the records it answered, in order.</summary>
        private static List<string> AnswerRecordsSlowly(CHubRig objRig, int intDelay)
        {
            objRig.Actions.Add(CHubRig.Delay(intDelay));
            var lstSeen = new List<string>();
            objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
            {
                if (e.Type == genmBotTransactionEventType.ProcessRecord)
                    lock (lstSeen) lstSeen.Add((string)((CRecord)((object[])e.Response)[1]).FieldValueDictionary["Customer"]);
            };
            return lstSeen;
        }

        [Fact]
        public void TheHigherPriorityItemGetsTheBotBeforeTheLowerOneEnds()
        {
            // The dispatcher starts once both are queued, so it finds them together.
            using (var objRig = new CHubRig(false))
            {
                List<string> lstSeen = AnswerRecordsSlowly(objRig, 200);
                CQueueItem objLow = objRig.Queue(2, 2, "Z1", "Z2", "Z3", "Z4", "Z5", "Z6");
                CQueueItem objHigh = objRig.Queue(1, 1, "Ann", "Bob");
                objRig.StartDispatcher();

                Assert.True(CHubRig.WaitFor(() => objHigh.CompletedRecords == 2));
                lock (lstSeen) Assert.DoesNotContain("Z6", lstSeen);
            }
        }

        /// <summary>
        /// The item's bot is freed, and its thread woken, after the thread found no bot and before it waits:
        /// the thread still takes the bot. The hook is the thread's trace line as it enters its wait.
        /// </summary>
        [Fact]
        public void ABotFreedJustBeforeTheItemWaitsIsStillTaken()
        {
            using (var objRig = new CHubRig(false))
            {
                CQueueItem objItem = objRig.Queue(1, 1, "Ann");
                CBot objBot = objRig.Bots[1];
                objBot.BotRunState = genmBotRunState.Running;
                var objThread = new CQueueItemThread();
                var objDiag = new CDiag(true) { Virtual = true, ShowDetailsInLiveView = true };
                bool blnFreed = false;
                objDiag.ShowInLiveView += strLine =>
                {
                    if (blnFreed || !strLine.Contains("Enter Wait state")) return;
                    blnFreed = true;
                    objBot.BotRunState = genmBotRunState.Ready;
                    objThread.WakeThreadWorker();
                };
                try
                {
                    objThread.StartThread(objDiag, objItem, objRig.QueueItems, objRig.Bots, new CServiceClient(), "");
                    Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords == 1));
                    Assert.True(blnFreed);
                }
                finally
                {
                    objThread.Dispose();
                }
            }
        }

        /// <summary>
        /// A stop asked after the item's thread found no bot and before it waits (so nothing is pulsed)
        /// still ends the thread at once, not after StopThread's 60 s.
        /// </summary>
        [Fact]
        public void AStopAskedJustBeforeTheItemWaitsEndsItsThreadAtOnce()
        {
            using (var objRig = new CHubRig(false))
            {
                CQueueItem objItem = objRig.Queue(1, 1, "Ann");
                objRig.Bots[1].BotRunState = genmBotRunState.Running;
                var objThread = new CQueueItemThread();
                var objDiag = new CDiag(true) { Virtual = true, ShowDetailsInLiveView = true };
                System.Threading.Tasks.Task objStop = null;
                objDiag.ShowInLiveView += strLine =>
                {
                    if (objStop != null || !strLine.Contains("Enter Wait state")) return;
                    objStop = System.Threading.Tasks.Task.Run(() => objThread.StopThread());
                    // The thread goes on to its wait once the stop is asked.
                    SpinWait.SpinUntil(() => (bool)CHubRig.Member(objThread, "mblnStopThread"), 10000);
                };
                try
                {
                    objThread.StartThread(objDiag, objItem, objRig.QueueItems, objRig.Bots, new CServiceClient(), "");
                    Assert.True(CHubRig.WaitFor(() => objStop != null && objStop.IsCompleted, 10));
                }
                finally
                {
                    objThread.Dispose();
                }
            }
        }

        [Fact]
        public void TheLowerPriorityItemWaitsForTheBotAndRunsAfterTheHigherOne()
        {
            using (var objRig = new CHubRig())
            {
                List<string> lstSeen = AnswerRecordsSlowly(objRig, 300);
                CQueueItem objLow = null;
                bool blnWaited = false;
                // The lower item is queued while the bot answers the higher one's first record.
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    if (e.Type != genmBotTransactionEventType.ProcessRecord || objLow != null) return;
                    objLow = objRig.Queue(2, 2, "Zed");
                    objLow.QueueItemRunStateChanged += (o, a) => blnWaited |= objLow.QueueItemRunState == genmMgrQueueItemRunState.WaitingToRun;
                    objRig.QueueItems.RaiseEvent_AddedQueueItem();
                };
                objRig.Queue(1, 1, "Ann", "Bob");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();

                Assert.True(CHubRig.WaitFor(() => objLow != null && objLow.CompletedRecords == 1));
                Assert.True(blnWaited);
                lock (lstSeen) Assert.Equal(new[] { "Ann", "Bob", "Zed" }, lstSeen);
            }
        }

        [Fact]
        public void AJobFromTheAPIIsQueuedRunAndRemovedWhenItsTimeComes()
        {
            using (var objRig = new CHubRig())
            {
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
                    if (e.Type == genmBotTransactionEventType.RunSoloJob) intRuns++;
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
                // The botflow sets a field the records lack, so each record fails on the bot.
                CAction objFailing = CHubRig.Action(genmAction.SetField, "emPROP_Field_Field", "[!Missing]", "emPROP_Field_Value", "x");
                objRig.Actions.Add(objFailing);
                CQueueItem objItem = objRig.Queue(1, 1, "A", "B", "C");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => objItem.QueueItemRunState == genmMgrQueueItemRunState.Error));
                Assert.Equal(1, objItem.ErroredBots);

                // The botflow mended, the bot is reset.
                objFailing.Disabled = true;
                CBot objBot = objRig.Bots[1];
                bool blnReset = false;
                Assert.True(CHubRig.Pumping(() => blnReset = new CBotClient { UseCustomPort = true, CustomPort = objRig.Port.ToString() }.ResetErroredBot(ref objBot)));
                Assert.True(blnReset);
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
                CQueueItem objItem = objRig.Queue(1, 1, "A", "B");
                // A folder where the bot saves the project it is sent: the bot cannot take it.
                objItem.ProjectFileName = "Job" + Guid.NewGuid().ToString("N");
                string strBlocked = Path.Combine(((FOXSession.CSessionStarter)CHubRig.Member(objRig.Bot, "mobjSessionStarter")).Workstation.UserCfgPath, "BotProjects", objItem.ProjectFileName + ".fsp");
                Directory.CreateDirectory(strBlocked);
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => objItem.FailedBotIDs.Contains(1)));

                Directory.Delete(strBlocked);
                CBot objBot = objRig.Bots[1];
                bool blnReset = false;
                Assert.True(CHubRig.Pumping(() => blnReset = new CBotClient { UseCustomPort = true, CustomPort = objRig.Port.ToString() }.ResetErroredBot(ref objBot)));
                Assert.True(blnReset);
                objRig.Dispatcher.ResetBotAvailable();
                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords == 2));
            }
        }

        [Fact]
        public void PauseHoldsTheItemAndItsBotUntilResumedAndStopEndsIt()
        {
            using (var objRig = new CHubRig())
            {
                AnswerRecordsSlowly(objRig, 300);
                CQueueItem objItem = objRig.Queue(1, 1, "A", "B", "C", "D", "E", "F");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords >= 1));

                Assert.True(CHubRig.Pumping(() => objRig.Dispatcher.PauseQueueItem(1)));
                Assert.Equal(genmMgrQueueItemRunState.Paused, objItem.QueueItemRunState);
                CHubRig.WaitFor(() => false, 1);
                int intAtPause = objItem.CompletedRecords;
                CHubRig.WaitFor(() => false, 1);
                Assert.Equal(intAtPause, objItem.CompletedRecords);
                Assert.Equal(genmBotRunState.Paused, objRig.Bots[1].BotRunState);

                Assert.True(CHubRig.Pumping(() => objRig.Dispatcher.ResumeQueueItemThread(1)));
                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords >= intAtPause + 1));
                Assert.NotEqual(genmMgrQueueItemRunState.Paused, objItem.QueueItemRunState);

                // Stopped while paused again, the item ends at once and leaves its last records.
                Assert.True(CHubRig.Pumping(() => objRig.Dispatcher.PauseQueueItem(1)));
                CHubRig.WaitFor(() => false, 1);
                DateTime dtStop = DateTime.Now;
                Assert.True(CHubRig.Pumping(() => objRig.Dispatcher.StopQueueItem(1)));
                Assert.True(DateTime.Now - dtStop < TimeSpan.FromSeconds(10));
                Assert.Equal(genmMgrQueueItemRunState.Stopped, objItem.QueueItemRunState);
                Assert.True(objItem.CompletedRecords < 6);
            }
        }

        /// <summary>
        /// An idle bot that the hub pauses (as its Bots view does) and resumes (no botflow runs) still closes
        /// when its hub asks; the state it answers the pause with is set on the hub's bot.
        /// </summary>
        [Fact]
        public void AnIdleBotPausedAndResumedStillClosesForItsHub()
        {
            using (var objRig = new CHubRig())
            {
                CBot objBot = objRig.Bots[1];
                bool blnPaused = false;
                Assert.True(CHubRig.Pumping(() => blnPaused = new CServiceClient().PauseRunningBot(ref objBot), 10));
                Assert.True(blnPaused);
                Assert.Equal(((CBotRunState)CHubRig.Member(objRig.Bot, "mobjBotRunState")).BotRunState, objBot.BotRunState);
                var objClient = new CBotClient { UseCustomPort = true, CustomPort = objRig.Port.ToString() };
                object objReply = null;
                foreach (var venmType in new[] { genmBotTransactionEventType.ResumeBot, genmBotTransactionEventType.CloseBot })
                    Assert.True(CHubRig.Pumping(() => objClient.SendMsgToBot(Environment.MachineName, venmType, ref objReply, new object[] { venmType == genmBotTransactionEventType.CloseBot ? Environment.MachineName : "1.0.0.0" }), 10), venmType.ToString());
                Assert.True(objRig.Bot.IsDisposed);
            }
        }
    }
}
