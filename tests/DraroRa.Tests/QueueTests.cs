using System.Collections.Generic;
using DraroRa;
using FOXEnum;
using Xunit;

namespace DraroRa.Tests
{
    public class QueueTests
    {
        private const string mstrVER = "1.0.0.0";

        /// <summary>
        /// An item whose bot stopped is errored, not failed to start: once the bot is reset the
        /// item still has its thread and project, and processes all its records.
        /// </summary>
        [Fact]
        public void AnErroredItemFinishesAfterItsBotIsReset()
        {
            using (var objRig = new CHubRig())
            {
                bool blnFail = true;
                objRig.BotListener.BotReceivedMsgEvent += (s, e) =>
                {
                    object[] aryParams = (object[])e.Parameters;
                    if (e.Type == genmBotTransactionEventType.ReceiveProject)
                        e.Response = new object[] { mstrVER, true, 0, "", "", "" };
                    else if (e.Type == genmBotTransactionEventType.ProcessRecord)
                        e.Response = blnFail
                            ? new object[] { mstrVER, aryParams[1], genmBotRunState.Stopped, genmBotRunState_Detail.ErrorWhileRunning }
                            : new object[] { mstrVER, aryParams[1], genmBotRunState.Success, genmBotRunState_Detail.Status_Ready };
                    else
                    {
                        if (e.Type == genmBotTransactionEventType.RecoverErroredBot) blnFail = false;
                        e.Response = new object[] { mstrVER, genmBotRunState.Ready, genmBotRunState_Detail.None };
                    }
                };
                CQueueItem objItem = objRig.Queue(1, 1, "A", "B", "C");
                objRig.QueueItems.RaiseEvent_AddedQueueItem();
                Assert.True(CHubRig.WaitFor(() => objItem.QueueItemRunState == genmMgrQueueItemRunState.Error));

                CBot objBot = objRig.Bots[1];
                Assert.True(new CBotClient { UseCustomPort = true, CustomPort = objRig.Port.ToString() }.ResetErroredBot(ref objBot));
                objRig.Dispatcher.ResetBotAvailable();
                Assert.True(CHubRig.WaitFor(() => objItem.CompletedRecords == 3));
            }
        }
    }
}
