using System;
using System.Collections.Generic;
using System.Threading;
using FOXDiag;
using FOXEnum;

namespace DraroRa
{
    /// <summary>
    /// Checks bot machines in the background: each bot whose computer is to be scanned is Online
    /// when its FoxService answers the alive check (and takes the state its running FoxBot
    /// reports), else Offline. ScansComplete is raised when no scan is left.
    /// </summary>
    public class CScanBotsThread : IDisposable
    {
        private readonly Queue<KeyValuePair<string, int>> mqueScans = new Queue<KeyValuePair<string, int>>();
        private readonly List<string> mlstComputers = new List<string>();
        private CBots mobjBots;
        private CServiceClient mobjServiceClient;
        private Thread mobjThread;
        private volatile bool mblnStop;

        public event EventHandler ScansComplete;

        public CScanBotsThread() { }

        /// <summary>Scans only the bots on these computers.</summary>
        public CScanBotsThread(IEnumerable<string> colComputerNames)
        {
            foreach (string strName in colComputerNames) mlstComputers.Add(strName);
        }

        public CDiag Diag { get; set; }

        /// <summary>Scans waiting or running.</summary>
        public int Count
        {
            get { lock (mqueScans) return mqueScans.Count; }
        }

        /// <summary>Starts scanning the given computers' bots, or every bot when none were given.</summary>
        public void Start(CDiag objDiag, CBots objBots, CServiceClient objServiceClient, bool blnScanAll = false, string strDomain = "")
        {
            Diag = objDiag;
            mobjBots = objBots;
            mobjServiceClient = objServiceClient;
            foreach (CBot objBot in objBots.Values)
                if (blnScanAll || mlstComputers.Count == 0 || mlstComputers.Exists(s => string.Equals(s, objBot.BotComputerName, StringComparison.OrdinalIgnoreCase)))
                    AddScan(objBot.BotComputerName, objBot.BotID);
            mblnStop = false;
            mobjThread = new Thread(Scan) { IsBackground = true };
            mobjThread.Start();
        }

        /// <summary>Adds a bot to the running scan.</summary>
        public void AddScan(string strComputerName, int intBotID)
        {
            lock (mqueScans) mqueScans.Enqueue(new KeyValuePair<string, int>(strComputerName, intBotID));
        }

        private void Scan()
        {
            while (!mblnStop)
            {
                KeyValuePair<string, int> kvpScan;
                lock (mqueScans)
                {
                    if (mqueScans.Count == 0) break;
                    kvpScan = mqueScans.Peek();
                }
                CBot objBot = mobjBots.Bot(kvpScan.Value);
                if (objBot != null)
                {
                    object objAlive = null;
                    if (mobjServiceClient.SendMsgToSvc(kvpScan.Key, genmServiceTransactionEventType.ClientRequest_CheckServiceAlive, ref objAlive, null) && Equals(objAlive, true))
                    {
                        if (!mobjServiceClient.GetBotCurrentRunState(objBot))
                            objBot.SetBotRunState(genmBotRunState.Online, genmBotRunState_Detail.None, true);
                    }
                    else
                        objBot.SetBotRunState(genmBotRunState.Offline, genmBotRunState_Detail.ServiceConnectionFailed, true);
                }
                lock (mqueScans) if (mqueScans.Count > 0) mqueScans.Dequeue();
            }
            if (!mblnStop) ScansComplete?.Invoke(this, EventArgs.Empty);
        }

        public void StopScan()
        {
            mblnStop = true;
            lock (mqueScans) mqueScans.Clear();
        }

        public void Dispose() => StopScan();
    }
}
