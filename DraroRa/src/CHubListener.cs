using System;
using FOXDiag;
using FOXEnum;

namespace DraroRa
{
    /// <summary>A request from a bot to the hub; the handler sets Response.</summary>
    public class HubEventArgs : EventArgs
    {
        public genmHubTransactionEventType TransactionType { get; set; }
        public object Parameters { get; set; }
        public object Response { get; set; }
    }

    /// <summary>The hub's end towards its bots (in FoxHub), on TCP port 12650.</summary>
    public class CHubListener : IDisposable
    {
        private IDisposable mobjListening;

        public CDiag Diag { get; set; }

        public event EventHandler<HubEventArgs> BotEvent;

        public void Initialize()
        {
            mobjListening = CRemoting.Listen(CRemoting.HubPort, CRemoting.HubUri, HandleRequest);
        }

        private object HandleRequest(int intType, object objParams)
        {
            var e = new HubEventArgs { TransactionType = (genmHubTransactionEventType)intType, Parameters = objParams };
            BotEvent?.Invoke(this, e);
            return e.Response;
        }

        public void Dispose()
        {
            mobjListening?.Dispose();
            mobjListening = null;
        }
    }

    /// <summary>A bot's end towards its hub.</summary>
    public class CHubClient
    {
        public CDiag Diag { get; set; }

        /// <summary>Sends a request to the hub on strHubMachineName; False when it cannot be reached.</summary>
        public bool SendMsgToHub(string strHubMachineName, genmHubTransactionEventType venmType, ref object objReturn, object[] aryParams)
        {
            try
            {
                objReturn = CRemoting.Send(strHubMachineName, CRemoting.HubPort, CRemoting.HubUri, (int)venmType, aryParams);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
