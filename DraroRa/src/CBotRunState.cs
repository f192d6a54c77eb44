using System;
using FOXEnum;

namespace DraroRa
{
    /// <summary>A bot's own record of its run state, as it reports it to the hub.</summary>
    [Serializable]
    public class CBotRunState
    {
        public genmBotRunState BotRunState { get; set; }
        public genmBotRunState_Detail BotRunState_Detail { get; set; }
    }
}
