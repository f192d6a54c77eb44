using System;
using System.Reflection;
using FOXDiag;
using FOXEnum;

namespace DraroRa
{
    /// <summary>The hub's end towards one bot's listener.</summary>
    public class CBotClient : IDisposable
    {
        public CDiag Diag { get; set; }
        public string MgrExeVersion { get; set; } = CRemoting.Version;
        public bool UseCustomPort { get; set; }
        public string CustomPort { get; set; } = "0";

        private int Port => UseCustomPort && int.TryParse(CustomPort, out int intPort) && intPort > 0 ? intPort : CRemoting.BotPort;

        /// <summary>Sends a request to the bot on strComputerName; False when it cannot be reached.</summary>
        public bool SendMsgToBot(string strComputerName, genmBotTransactionEventType venmType, ref object objReturn, object[] aryParams)
        {
            try
            {
                objReturn = CRemoting.Send(strComputerName, Port, CRemoting.BotUri, (int)venmType, aryParams);
                return true;
            }
            catch (Exception ex)
            {
                if (Diag != null && Diag.IsTraceOn)
                    Diag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + strComputerName + ":" + Port + ") -> " + venmType + " -> Error: " + ex.Message, 0, 0, true, genmTraceLineColor.Red);
                return false;
            }
        }

        /// <summary>
        /// Asks an errored bot to return to Ready; its answer is set on objBot. True when the bot
        /// answered with a state that is not an error.
        /// </summary>
        public bool ResetErroredBot(ref CBot objBot)
        {
            return AskState(objBot, genmBotTransactionEventType.RecoverErroredBot, new object[] { MgrExeVersion, objBot.BotRunState_Detail }) &&
                objBot.BotRunState != genmBotRunState.Error && objBot.BotRunState != genmBotRunState.Bot_Error;
        }

        /// <summary>
        /// Sends a request the bot answers with [version, state, detail], or for a data job [version, current
        /// record, state, detail], and sets that state on objBot.
        /// </summary>
        internal bool AskState(CBot objBot, genmBotTransactionEventType venmType, object[] aryParams)
        {
            object objReturn = null;
            if (!SendMsgToBot(objBot.BotComputerName, venmType, ref objReturn, aryParams))
                return false;
            object[] aryReturn = objReturn as object[];
            if (aryReturn == null || aryReturn.Length < 3) return false;
            int intState = aryReturn.Length - 2;
            objBot.SetBotRunState((genmBotRunState)aryReturn[intState], (genmBotRunState_Detail)aryReturn[intState + 1], true);
            return true;
        }

        public void Dispose() { }
    }
}
