using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace FOXTargetTech
{
    /// <summary>
    /// The browser target that CTarget_Helper holds as TargetBrowser. The session hands it the run's
    /// objects and switches its HTML document handlers for mouse-sequence targeting. This machine has
    /// no browser windows to read: its Browsers know the running browsers by process only.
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
    /// The open browsers (known by their process names) and their documents, so that a later step can
    /// tell the browsers started since from those already open. This machine runs no browser whose
    /// windows can be read: under Mono a process shows no window title and there is no shell-window
    /// list to hook, so the documents stay unknown here and no document holds a table highlight to clear.
    /// </summary>
    public class CBrowsers
    {
        private static readonly string[] marystrBROWSER_NAMES = { "iexplore", "msedge", "chrome", "chromium", "chromium-browser", "firefox", "firefox-esr" };

        /// <summary>The process IDs of the browsers running at the last refresh.</summary>
        public List<int> BrowserCollection { get; } = new List<int>();

        /// <summary>The titles of the documents the browsers showed at the last refresh.</summary>
        public List<string> DocCollection { get; } = new List<string>();

        public void RefreshBrowserCollection()
        {
            BrowserCollection.Clear();
            foreach (Process objProcess in Process.GetProcesses())
            {
                try
                {
                    if (Array.IndexOf(marystrBROWSER_NAMES, objProcess.ProcessName.ToLowerInvariant()) >= 0) BrowserCollection.Add(objProcess.Id);
                }
                catch (InvalidOperationException) { }   // ended meanwhile
            }
        }

        public void RefreshDocCollection()
        {
            DocCollection.Clear();
            foreach (int intID in BrowserCollection)
            {
                try
                {
                    string strTitle = Process.GetProcessById(intID).MainWindowTitle;
                    if (!string.IsNullOrEmpty(strTitle)) DocCollection.Add(strTitle);
                }
                catch (ArgumentException) { }   // ended meanwhile
            }
        }

        /// <summary>
        /// The shell's window events would keep both collections current as browsers open and close;
        /// with none to hook here, they are read once at the session's start.
        /// </summary>
        public void InitializeShellWindowsEventHandlers()
        {
            RefreshBrowserCollection();
            RefreshDocCollection();
        }

        /// <summary>Table highlights live in a browser's document window, which none is here.</summary>
        public void ClearAllTableHighlights()
        {
        }
    }
}
