/*
 * Releases this target's references once, since mblnDisposedValue makes every later call do
 * nothing. Only when blnDisposing is true are the encryption helper and the two Win32 helpers
 * disposed. On either path every helper and handed-in reference is then set to null, including the
 * diagnostics, wrapper and component fields declared here, so this object no longer holds any of
 * them.
 */
using System;

namespace FOXTargetTech
{
    public partial class CTarget_SAP
    {
        private FOXDiag.CDiag mobjDiag;
        private FOXTechSAP.CSapWrapper mobjSapWrapper;
        private FOXTechSAP.CSAPComponent mobjSAPComponentHelper;

        /// <summary>
        /// Disposes the helpers this object created and lets go of everything it was handed.
        /// </summary>
        protected virtual void Dispose(bool blnDisposing)
        {
            if (!mblnDisposedValue)
            {
                if (blnDisposing)
                {
                    if (mobjEncryption != null) mobjEncryption.Dispose();
                    if (mobjWin32Helper != null) mobjWin32Helper.Dispose();
                    if (mobjWin32APIHelper != null) mobjWin32APIHelper.Dispose();
                }
                mobjEncryption = null;
                mobjWin32Helper = null;
                mobjWin32APIHelper = null;
                mobjSapWrapper = null;
                mobjSAPComponentHelper = null;
                mobjConst = null;
                mobjLastTargetGuiVComponent = null;
                mobjTargetHelper = null;
                mobjOCRBitmap = null;
                mobjDiag = null;
                mblnDisposedValue = true;
            }
        }
    }
}
