using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using FOXDiag;
using FOXEnum;

namespace DraroRa
{
    /// <summary>
    /// The service end on a bot machine (in FoxService): answers the hub's alive check and, for
    /// StartBot, starts FoxBot.exe from the service's own folder for the hub, unless a bot
    /// already listens on the port asked for; for TestBotUserIsValid, whether a user is one of
    /// this machine's users.
    /// </summary>
    public class CServiceListener : IDisposable
    {
        private const string mstrBOT_EXE = "FoxBot.exe";
        private const int mintBOT_WAIT_SECONDS = 30;

        private IDisposable mobjListening;

        public CDiag Diag { get; set; }

        /// <summary>Notices for the service's event log; the sender is their EventLogEntryType.</summary>
        public event EventHandler<string> NotifyEvent;

        public void Initialize()
        {
            mobjListening = CRemoting.Listen(CRemoting.ServicePort, CRemoting.ServiceUri, HandleRequest);
            Notify(EventLogEntryType.Information, "Listening on port " + CRemoting.ServicePort + ".");
        }

        public void Dispose()
        {
            mobjListening?.Dispose();
            mobjListening = null;
        }

        private void Notify(EventLogEntryType venmType, string strText)
        {
            NotifyEvent?.Invoke(venmType, strText);
            if (Diag != null && Diag.IsTraceOn)
                Diag.AddTraceItem(MethodBase.GetCurrentMethod(), strText, 0, 0, false, genmTraceLineColor.None, true, false, Thread.CurrentThread.ManagedThreadId);
        }

        private object HandleRequest(int intType, object objParams)
        {
            switch ((genmServiceTransactionEventType)intType)
            {
                case genmServiceTransactionEventType.ClientRequest_CheckServiceAlive:
                    return true;
                case genmServiceTransactionEventType.StartBot:
                    return StartBot((string[])objParams);
                case genmServiceTransactionEventType.TestBotUserIsValid:
                    return TestBotUserIsValid((string)objParams);
                default:
                    return null;
            }
        }

        /// <summary>Valid when strUser names one of this machine's users (/etc/passwd), else Invalid.</summary>
        private static genmBotStatusForSpecificUser TestBotUserIsValid(string strUser) =>
            File.ReadLines("/etc/passwd").Any(strLine => strLine.Split(':')[0] == strUser) ? genmBotStatusForSpecificUser.Valid : genmBotStatusForSpecificUser.Invalid;

        /// <summary>
        /// aryParams: hub machine name, hub domain, Windows user, password, user kind, port ("0" =
        /// the default bot port). Answers [service version, started, run state, detail].
        /// </summary>
        private object[] StartBot(string[] aryParams)
        {
            int intPort = int.TryParse(aryParams[5], out int intCustom) && intCustom > 0 ? intCustom : CRemoting.BotPort;
            string strHub = aryParams[0];
            try
            {
                if (!CRemoting.IsListening("127.0.0.1", intPort))
                {
                    string strExe = Path.Combine(Path.GetDirectoryName(typeof(CServiceListener).Assembly.Location), mstrBOT_EXE);
                    Notify(EventLogEntryType.Information, "Starting " + strExe + " for hub " + strHub + " on port " + intPort + ".");
                    Process.Start(new ProcessStartInfo(strExe, "/HUB=\"" + strHub + "\" /PORT=" + intPort) { UseShellExecute = false });

                    DateTime dtGiveUp = DateTime.Now.AddSeconds(mintBOT_WAIT_SECONDS);
                    while (!CRemoting.IsListening("127.0.0.1", intPort))
                    {
                        if (DateTime.Now > dtGiveUp)
                            return new object[] { CRemoting.Version, true, genmBotRunState.Bot_Error, genmBotRunState_Detail.Bot_Not_Responding };
                        Thread.Sleep(200);
                    }
                }
                return new object[] { CRemoting.Version, true, genmBotRunState.Ready, genmBotRunState_Detail.None };
            }
            catch (Exception ex)
            {
                Notify(EventLogEntryType.Error, "StartBot failed: " + ex.Message);
                return new object[] { CRemoting.Version, false, genmBotRunState.Error, genmBotRunState_Detail.Error_Occurred };
            }
        }
    }
}
