using System;

namespace FOXTargetTech
{
    public partial class CTarget_Helper
    {
        private FOXDiag.CDiag mobjDiag;
        private FOXSendInput.CSendInput mobjFTSendInput;    //Send-input object, created with the helper

        /// <summary>
        /// Disposes the Win32 helpers this object created and lets go of everything it was handed.
        /// </summary>
        protected virtual void Dispose(bool blnDisposing)
        {
            if (!mblnDisposedValue)
            {
                if (blnDisposing)
                {
                    if (mobjFTWin32 != null) mobjFTWin32.Dispose();
                    if (mobjFTWin32API != null) mobjFTWin32API.Dispose();
                }
                mobjTimer = null;
                mobjFTWin32 = null;
                mobjFTWin32API = null;
                mobjFTSendInput = null;
                mobjRunSettings = null;
                mobjSessionSettings = null;
                mobjEngine_Tokens = null;
                mobjWinTargetHelper = null;
                mobjTargetBrowser = null;
                maryWinCandidates = null;
                mobjDiag = null;
                mblnDisposedValue = true;
            }
        }
    }
}
