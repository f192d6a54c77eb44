using System;
using FOXDiag;
using ValraRaAPI;

namespace ValraRa
{
	/// <summary>
	/// Only the _CMouseEvent interface is exposed to COM, so any new member that clients need must
	/// also be declared there.
	/// </summary>
	[Microsoft.VisualBasic.ComClass()]
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class CMouseEvent : CMouseEvent._CMouseEvent
	{
		// A creatable COM class must have a Public Sub New() 
		// with no parameters, otherwise, the class will not be 
		// registered in the COM registry and cannot be created 
		// via CreateObject.
		public CMouseEvent()
		{
		}
		
		[System.Runtime.InteropServices.ComVisible(true)]
		public interface _CMouseEvent
		{
			/// <summary>
			/// Late-bound clients call members by these dispatch ids, so keep them fixed when
			/// adding or reordering members.
			/// </summary>
			[System.Runtime.InteropServices.DispId(1)]
			FOXDiag.CDiag Diagnostics {get; set;}
			[System.Runtime.InteropServices.DispId(2)]
			ValraRaAPI.CMouseHookAPI.genmMouseButtonEvent MouseEvent {get; set;}
			[System.Runtime.InteropServices.DispId(3)]
			int ScreenX {get; set;}
			[System.Runtime.InteropServices.DispId(4)]
			int ScreenY {get; set;}
		}
		
		//local variable(s) to hold property value(s)
		private FOXDiag.CDiag mobjDiagnostics;
		public FOXDiag.CDiag Diagnostics
		{
			get
			{
				return mobjDiagnostics;
			}
			set
			{
				mobjDiagnostics = value;
			}
		}

		//local variable(s) to hold property value(s)
		private ValraRaAPI.CMouseHookAPI.genmMouseButtonEvent mvenmMouseEvent;
		public ValraRaAPI.CMouseHookAPI.genmMouseButtonEvent MouseEvent
		{
			get
			{
				return mvenmMouseEvent;
			}
			set
			{
				mvenmMouseEvent = value;
			}
		}

		//local variable(s) to hold property value(s)
		private int mintScreenX;
		public int ScreenX
		{
			get
			{
				return mintScreenX;
			}
			set
			{
				mintScreenX = value;
			}
		}

		//local variable(s) to hold property value(s)
		private int mintScreenY;
		public int ScreenY
		{
			get
			{
				return mintScreenY;
			}
			set
			{
				mintScreenY = value;
			}
		}
		/// <summary>
		/// objDiagnostics is never assigned here, so passing it by ref leaves the caller's variable
		/// unchanged.
		/// </summary>
		public CMouseEvent(ref CDiag objDiagnostics, CMouseHookAPI.genmMouseButtonEvent venmMouseEvent, int intScreenX, int intScreenY)
		{
			try
			{
				mobjDiagnostics = objDiagnostics;
				mvenmMouseEvent = venmMouseEvent;
				mintScreenX = intScreenX;
				mintScreenY = intScreenY;
			}
			catch (Exception ex)
			{
				// Any exception is recorded in the VB Err state and cleared at once, so the
				// constructor never reports a failure.
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}
	}
}
