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

        /// <summary>The hub's bots, for UpdateBotServiceStatus (set by the hub session).</summary>
        public CBots Bots { get; set; }

        /// <summary>Set by StopScan: the running scan tries no more computers.</summary>
        public bool StopTryingConnections { get; set; }

        /// <summary>Raised by ScanDomain with the name of each computer whose service answers.</summary>
        public event EventHandler<string> NotifyRPABotClientAdded;

        /// <summary>The bot is Online when its computer's service answers, else Offline.</summary>
        public void UpdateBotServiceStatus(int intBotID)
        {
            CBot objBot = Bots?.Bot(intBotID);
            if (objBot == null) return;
            if (IsServiceAlive(objBot.BotComputerName))
                objBot.SetBotRunState(genmBotRunState.Online, genmBotRunState_Detail.None, true);
            else
                objBot.SetBotRunState(genmBotRunState.Offline, genmBotRunState_Detail.ServiceConnectionFailed, true);
        }

        private bool IsServiceAlive(string strComputerName)
        {
            object objAlive = null;
            return SendMsgToSvc(strComputerName, genmServiceTransactionEventType.ClientRequest_CheckServiceAlive, ref objAlive, null) && Equals(objAlive, true);
        }

        /// <summary>
        /// Looks for bot machines: this machine alone (the wire is 127.0.0.1). Raises
        /// NotifyRPABotClientAdded when its service answers, then lets objScanBotsThread raise
        /// ScansComplete. False when stopped (StopTryingConnections).
        /// </summary>
        public bool ScanDomain(CScanBotsThread objScanBotsThread, ref string strDomainName, ref int lngErrorNumber, object objComputerNames, bool blnScanForBots)
        {
            strDomainName = Environment.UserDomainName;
            lngErrorNumber = 0;
            if (StopTryingConnections) return false;
            if (IsServiceAlive(Environment.MachineName) && !StopTryingConnections)
                NotifyRPABotClientAdded?.Invoke(this, Environment.MachineName);
            if (StopTryingConnections) return false;
            objScanBotsThread?.Start(Diag, new CBots(), this);
            return true;
        }

        public void StopScan() => StopTryingConnections = true;

        /// <summary>
        /// Asks the service on the bot's computer whether the bot's Windows user is one of that
        /// machine's users (Valid or Invalid); Unknown without a bot or an answer.
        /// </summary>
        public genmBotStatusForSpecificUser TestBotUserIsValid(CBot objBot)
        {
            object objValid = null;
            return objBot != null && SendMsgToSvc(objBot.BotComputerName, genmServiceTransactionEventType.TestBotUserIsValid, ref objValid, objBot.WindowsUsername)
                && objValid is genmBotStatusForSpecificUser venmValid ? venmValid : genmBotStatusForSpecificUser.Unknown;
        }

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

        /// <summary>Asks the bot to pause; the state and detail of its answer are set on objBot.</summary>
        public bool PauseRunningBot(ref CBot objBot) => AskBot(objBot, genmBotTransactionEventType.PauseRunningBot);

        /// <summary>Reads the bot's run state [version, state, detail] into objBot.</summary>
        public bool GetBotCurrentRunState(CBot objBot) => AskBot(objBot, genmBotTransactionEventType.GetBotRunState);

        private bool AskBot(CBot objBot, genmBotTransactionEventType venmType)
        {
            var objClient = new CBotClient { Diag = Diag, UseCustomPort = objBot.PortNumber != 0, CustomPort = objBot.PortNumber.ToString() };
            return objClient.AskState(objBot, venmType, new object[] { CRemoting.Version });
        }
    }

    /// <summary>A connection error the service client reports.</summary>
    public class ConnectionEventArgs : EventArgs
    {
    }
}
