using FOXDiag;
using Xunit;

namespace FOXTargetTech.Tests
{
    public class CTargetTests
    {
        [Fact]
        public void HelperHandsItsDiagnosticsToTheSendInputObject()
        {
            var objDiag = new CDiag();
            using (var objHelper = new CTarget_Helper())
            {
                objHelper.Diag = objDiag;
                Assert.Same(objDiag, objHelper.SendInput.Diag);
            }
        }

        [Fact]
        public void UIATargetHandsItsDiagnosticsToTheElementHelper()
        {
            var objDiag = new CDiag();
            using (var objUIA = new CTarget_UIA())
            {
                objUIA.Diag = objDiag;
                Assert.Same(objDiag, objUIA.UIAElemHelper.Diag);
            }
        }
    }
}
