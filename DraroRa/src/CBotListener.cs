using System;
using FOXDiag;
using FOXEnum;

namespace DraroRa
{
    /// <summary>A request from the hub to a bot; the handler sets Response.</summary>
    public class BotReceivedMsgEventArgs : EventArgs
    {
        public genmBotTransactionEventType Type { get; set; }
        public object Parameters { get; set; }
        public object Response { get; set; }
    }

    /// <summary>
    /// The bot's end (in FoxBot): listens on Port (12655 unless the hub gave the bot a port of its
    /// own) and hands each request of the hub to BotReceivedMsgEvent; the handler's Response is
    /// the answer.
    /// </summary>
    public class CBotListener : IDisposable
    {
        private IDisposable mobjListening;

        public CDiag Diag { get; set; }
        public int Port { get; set; } = CRemoting.BotPort;

        public event EventHandler<BotReceivedMsgEventArgs> BotReceivedMsgEvent;

        public void Initialize()
        {
            mobjListening = CRemoting.Listen(Port, CRemoting.BotUri, HandleRequest);
        }

        private object HandleRequest(int intType, object objParams)
        {
            var e = new BotReceivedMsgEventArgs { Type = (genmBotTransactionEventType)intType, Parameters = objParams };
            BotReceivedMsgEvent?.Invoke(this, e);
            return e.Response;
        }

        public void Dispose()
        {
            mobjListening?.Dispose();
            mobjListening = null;
        }
    }
}
