using System;
using System.Reflection;
using FOXDiag;
using FOXEnum;

namespace DraroRa
{
    /// <summary>
    /// The hub's end towards the FoxService of each bot machine, and towards a running bot for
    /// pausing it and reading its state.
    /// </summary>
    public class CServiceClient
    {
        public CDiag Diag { get; set; }

        /// <summary>Sends a request to the service on strComputerName; False when it cannot be reached.</summary>
        public bool SendMsgToSvc(string strComputerName, genmServiceTransactionEventType venmType, ref object objReturn, object objParams)
        {
            try
            {
                objReturn = CRemoting.Send(strComputerName, CRemoting.ServicePort, CRemoting.ServiceUri, (int)venmType, objParams);
                return true;
            }
            catch (Exception ex)
            {
                if (Diag != null && Diag.IsTraceOn)
                    Diag.AddTraceItem(MethodBase.GetCurrentMethod(), "Service(" + strComputerName + ") -> " + venmType + " -> Error: " + ex.Message, 0, 0, true, genmTraceLineColor.Red);
                return false;
            }
        }

        /// <summary>Asks the bot to pause; the bot's answer [version, state, detail] is set on objBot.</summary>
        public bool PauseRunningBot(ref CBot objBot) => AskBot(objBot, genmBotTransactionEventType.PauseRunningBot);

        /// <summary>Reads the bot's run state [version, state, detail] into objBot.</summary>
        public bool GetBotCurrentRunState(CBot objBot) => AskBot(objBot, genmBotTransactionEventType.GetBotRunState);

        private bool AskBot(CBot objBot, genmBotTransactionEventType venmType)
        {
            var objClient = new CBotClient { Diag = Diag, UseCustomPort = objBot.PortNumber != 0, CustomPort = objBot.PortNumber.ToString() };
            return objClient.AskState(objBot, venmType, new object[] { CRemoting.Version });
        }
    }
}
