using System;
using FOXEnum;

namespace DraroRa
{
    /// <summary>
    /// One bot the hub knows: the computer it runs on, the Windows user it runs as, its port and
    /// its run state. OwnerQueueItem is the queue item that holds the bot right now.
    /// </summary>
    public class CBot : IDisposable
    {
        private readonly object mobjLock = new object();
        private genmBotRunState mvenmBotRunState = genmBotRunState.None;
        private genmBotRunState_Detail mvenmBotRunState_Detail = genmBotRunState_Detail.None;

        public event EventHandler BotRunStateChanged;

        public CBot() { }

        public CBot(string strBotComputerName, int intBotID)
        {
            BotComputerName = strBotComputerName;
            BotID = intBotID;
        }

        public int BotID { get; set; }
        public string BotComputerName { get; set; } = "";
        public string WindowsUsername { get; set; } = "";
        /// <summary>AES-encrypted, as CAESEncryption writes it.</summary>
        public string WindowsPassword { get; set; } = "";
        public genmWindowsUser WindowsUser { get; set; }
        /// <summary>The bot's own listener port; 0 when it listens on the default one.</summary>
        public int PortNumber { get; set; }
        public string Notes { get; set; } = "";
        public string FoxtrotUsername { get; set; } = "";
        public string FoxtrotPassword { get; set; } = "";
        public FOXDiag.CDiag Diag { get; set; }
        public CQueueItem OwnerQueueItem { get; set; }

        public genmBotRunState BotRunState
        {
            get { lock (mobjLock) return mvenmBotRunState; }
            set { SetBotRunState(value, BotRunState_Detail, true); }
        }

        public genmBotRunState_Detail BotRunState_Detail
        {
            get { lock (mobjLock) return mvenmBotRunState_Detail; }
            set { SetBotRunState(BotRunState, value, true); }
        }

        /// <summary>Sets state and detail together; raises BotRunStateChanged on a change when blnRaiseEvent.</summary>
        public void SetBotRunState(genmBotRunState venmState, genmBotRunState_Detail venmDetail, bool blnRaiseEvent)
        {
            bool blnChanged;
            lock (mobjLock)
            {
                blnChanged = venmState != mvenmBotRunState || venmDetail != mvenmBotRunState_Detail;
                mvenmBotRunState = venmState;
                mvenmBotRunState_Detail = venmDetail;
            }
            if (blnChanged && blnRaiseEvent)
                BotRunStateChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// A bot holds nothing to release. The hub disposes bots it still lists (after a look-up, an
        /// edit form, a pause), so the bot keeps its queue item and trace.
        /// </summary>
        public void Dispose()
        {
        }
    }
}
