using System.Collections.Generic;

namespace FOXTargetTech
{
    /// <summary>
    /// The browser target that CTarget_Helper holds as TargetBrowser. The session hands it the run's
    /// objects and switches its HTML document handlers for mouse-sequence targeting.
    /// </summary>
    public class CTarget_Browser
    {
        private object mobjCurrentTargetElem;    //Element under targeting, cleared when targeting changes

        public FOXCore.CSessionSettings SessionSettings { get; set; }
        public FOXProject.CStack Stack { get; set; }
        public FOXCore.CRunSettings RunSettings { get; set; }
        public FOXCore.CAbort Abort { get; set; }
        public FOXProject.CProject Project { get; set; }
        public FOXProject.CActionDefs ActionDefs { get; set; }
        public FOXTokens.CEngine_Tokens Engine_Tokens { get; set; }
        public FOXProject.CTargetInfoDefs TargetInfoDefs { get; set; }
        public CBrowsers Browsers { get; } = new CBrowsers();

        /// <summary>
        /// Which HTML document events (click, mouse over, move, up) the target handles; none until switched on.
        /// </summary>
        public Dictionary<FOXEnum.genmHTMLEventType, bool> HandleHTMLDocEvent { get; } = new Dictionary<FOXEnum.genmHTMLEventType, bool>();

        public void ClearCurrentTargetElem()
        {
            mobjCurrentTargetElem = null;
        }
    }

    /// <summary>
    /// The open browser windows and their documents. Under Mono there is no shell-window list to read
    /// or hook, so there is nothing to refresh and no table highlight to clear.
    /// </summary>
    public class CBrowsers
    {
        public void RefreshBrowserCollection()
        {
        }

        public void RefreshDocCollection()
        {
        }

        public void InitializeShellWindowsEventHandlers()
        {
        }

        public void ClearAllTableHighlights()
        {
        }
    }
}
