// STAND-IN for UI Automation, which Mono does not ship: the managed client
// (System.Windows.Automation, UIAutomationClient.dll) and the COM interop of UIAutomationCore.dll
// (interop.UIAutomationCore). FOXTargetTech.CTarget_UIA creates a CUIAutomation and keeps
// AutomationElements it is handed; it calls no member of either.
namespace System.Windows.Automation
{
    public sealed class AutomationElement
    {
    }

    public class TextPattern
    {
    }
}

namespace interop.UIAutomationCore
{
    public class CUIAutomation
    {
    }
}
