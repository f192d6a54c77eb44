/*
 * Holds the shared Win32, timing and input helpers that the target classes work through. The
 * constructor creates these helpers, while run, session, browser, token and window-target objects
 * arrive later through properties. Setting Diag passes the same diagnostics object down to the
 * Win32 helper and the input sender.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using FOXDiag;
using FOXWin32;
using FOXWin32API;

namespace FOXTargetTech
{
    public partial class CTarget_Helper : System.IDisposable
    {
        #region Class Level Variables
        private FOXCore.CRunSettings mobjRunSettings;
        private FOXTimer.CHighPerformanceTimer mobjTimer;        //Standard High Performance Timer
        private FOXWin32.CWin32Helper mobjFTWin32;
        private FOXWin32API.CWin32APIHelper mobjFTWin32API;
        private FOXTokens.CEngine_Tokens mobjEngine_Tokens;
        private FOXWin32.CWinTargetHelper mobjWinTargetHelper;
        private CTarget_Browser mobjTargetBrowser;
        private FOXCore.CSessionSettings mobjSessionSettings;
        //Variables to support the Win32 technology
        private IntPtr[] maryWinCandidates;
        private bool mblnDisposedValue;     //Flag for Disposal call
        #endregion


        #region Public Properties

        /// <summary>
        /// The setter forwards to mobjFTWin32 and mobjFTSendInput without null checks, so it relies
        /// on the constructor having created both; if either is null the assignment throws
        /// NullReferenceException.
        /// </summary>
        public FOXDiag.CDiag Diag
        {
            set
            {
                mobjDiag = value;
                mobjFTWin32.Diag = value;
                mobjFTSendInput.Diag = value;
            }
            get { return mobjDiag; }
        }

        public FOXCore.CRunSettings RunSettings
        {
            set { mobjRunSettings = value; }
            get { return mobjRunSettings; }
        }

        public FOXCore.CSessionSettings SessionSettings { set => mobjSessionSettings = value; get => mobjSessionSettings; }
        public CTarget_Browser TargetBrowser { get => mobjTargetBrowser; set => mobjTargetBrowser = value; }
        public FOXSendInput.CSendInput SendInput { get => mobjFTSendInput; set => mobjFTSendInput = value; }
        public FOXTokens.CEngine_Tokens EngineTokens { set => mobjEngine_Tokens = value; }
        public FOXWin32.CWinTargetHelper WinTargetHelper { get => mobjWinTargetHelper; set => mobjWinTargetHelper = value; }
        #endregion

        /// <summary>
        /// Any exception from these constructions is caught and the VB Err state cleared, so the
        /// helpers after the failing step stay null.
        /// </summary>
        public CTarget_Helper() : base()
        {
            try
            {
                mobjTimer = new FOXTimer.CHighPerformanceTimer();
                mobjFTWin32 = new FOXWin32.CWin32Helper();
                mobjFTWin32API = new FOXWin32API.CWin32APIHelper();
                //requires object init
                mobjFTSendInput = new FOXSendInput.CSendInput();
            }
            catch (System.Exception excep)
            {
                Information.Err().Clear();
            }
        }

        /// <summary>
        /// Runs the disposing path of Dispose(bool), then suppresses finalization so the GC does
        /// not run cleanup a second time.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }


    }
}
