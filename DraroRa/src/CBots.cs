using System;
using System.Collections.Generic;

namespace DraroRa
{
    /// <summary>
    /// The hub's bots keyed by BotID. BotRunStateChanged passes on each bot's state change with
    /// the bot as sender and its BotID.
    /// </summary>
    public class CBots
    {
        private readonly Dictionary<int, CBot> mdicBots = new Dictionary<int, CBot>();

        public event EventHandler<int> BotRunStateChanged;

        public CBot this[int intBotID] => Bot(intBotID);

        /// <summary>The bot with that ID, or null.</summary>
        public CBot Bot(int intBotID)
        {
            lock (mdicBots)
                return mdicBots.TryGetValue(intBotID, out CBot objBot) ? objBot : null;
        }

        public bool ContainsKey(int intBotID)
        {
            lock (mdicBots) return mdicBots.ContainsKey(intBotID);
        }

        public int Count
        {
            get { lock (mdicBots) return mdicBots.Count; }
        }

        public List<CBot> Values
        {
            get { lock (mdicBots) return new List<CBot>(mdicBots.Values); }
        }

        public void AddBot(CBot objBot)
        {
            lock (mdicBots) mdicBots[objBot.BotID] = objBot;
            objBot.BotRunStateChanged += HandleBotStateChanged;
        }

        public void RemoveByKey(int intBotID)
        {
            CBot objBot = Bot(intBotID);
            if (objBot == null) return;
            objBot.BotRunStateChanged -= HandleBotStateChanged;
            lock (mdicBots) mdicBots.Remove(intBotID);
        }

        private void HandleBotStateChanged(object sender, EventArgs e) => HandleBotRunStateChanged(sender, ((CBot)sender).BotID);

        /// <summary>Raises BotRunStateChanged for the bot (the hub calls it to redraw a bot).</summary>
        public void HandleBotRunStateChanged(object sender, int intBotID)
        {
            BotRunStateChanged?.Invoke(sender, intBotID);
        }

        /// <summary>Computer name to (BotID to port), as the hub reads them from its store (it clears and fills this).</summary>
        public Dictionary<string, Dictionary<int, int>> Ports { get; } = new Dictionary<string, Dictionary<int, int>>(StringComparer.OrdinalIgnoreCase);

        /// <summary>True when the bot listens on a port of its own, given in intPort.</summary>
        public bool BotRequiresPort(int intBotID, out int intPort)
        {
            CBot objBot = Bot(intBotID);
            intPort = objBot == null ? 0 : objBot.PortNumber;
            return intPort != 0;
        }

        /// <summary>
        /// Hands the bot that a copy of objQueueItem owns (same QueueItemID) to objQueueItem and
        /// returns its BotID; 0 when no bot is owned by that item.
        /// </summary>
        public int SetBotsNewOwnerQueueItem(ref CQueueItem objQueueItem)
        {
            foreach (CBot objBot in Values)
            {
                CQueueItem objOwner = objBot.OwnerQueueItem;
                if (objOwner != null && objOwner.QueueItemID == objQueueItem.QueueItemID)
                {
                    objBot.OwnerQueueItem = objQueueItem;
                    return objBot.BotID;
                }
            }
            return 0;
        }
    }
}
