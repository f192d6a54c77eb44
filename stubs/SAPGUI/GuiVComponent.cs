// STAND-IN for SAP GUI Scripting (SAPFEWSELib, the interop of the SAP GUI scripting type library).
// FOXTargetTech.CTarget_SAP only keeps the last targeted component in a GuiVComponent and calls none
// of its members. The running SAP instances themselves are reached through the "SAPGUI" object that
// SAP GUI registers for GetObject; no such object exists on this machine, so none are found.
namespace SAPFEWSELib
{
    public interface GuiVComponent
    {
    }
}
