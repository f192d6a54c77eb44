/*
 * Wraps a general keyed collection as a COM-visible list of mouse-event objects. Each lookup, by
 * position through get_Item or the integer indexer or by key through the string indexer, first
 * asks the base ItemExists and returns null for a missing entry, then casts the stored item to
 * CMouseEvent. Count and Clear pass through to the base, and Diagnostics is a plain stored
 * reference.
 */
using System;
using FOXCollection;
using FOXDiag;

namespace ValraRa
{
	[Microsoft.VisualBasic.ComClass()]
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class CMouseEvents : CGeneric_Collection, CMouseEvents._CMouseEvents
	{
		// A creatable COM class must have a Public Sub New() 
		// with no parameters, otherwise, the class will not be 
		// registered in the COM registry and cannot be created 
		// via CreateObject.
		public CMouseEvents()
		{
		}
		
		[System.Runtime.InteropServices.ComVisible(true)]
		public interface _CMouseEvents
		{
			[System.Runtime.InteropServices.DispId(1)]
			int Count {get;}
			[System.Runtime.InteropServices.DispId(2)]
			FOXDiag.CDiag Diagnostics {get; set;}
			[System.Runtime.CompilerServices.IndexerName("NewMouseEvent")]
			[System.Runtime.InteropServices.DispId(3)]
			ValraRa.CMouseEvent this[int intPositionIndex] {get;}
			[System.Runtime.CompilerServices.IndexerName("NewMouseEvent")]
			[System.Runtime.InteropServices.DispId(4)]
			ValraRa.CMouseEvent this[string strKey] {get;}
			/// <summary>
			/// DispId 0 marks this as the default member, so COM callers can write the collection
			/// followed by an index without naming the method.
			/// </summary>
			[System.Runtime.InteropServices.DispId(0)]
			ValraRa.CMouseEvent get_Item(int intPositionIndex);
			[System.Runtime.InteropServices.DispId(6)]
			bool get_ItemExistsByKey(string strKey);
			[System.Runtime.InteropServices.DispId(7)]
			bool get_ItemExistsByPosIndex(int intPositionIndex);
			[System.Runtime.InteropServices.DispId(8)]
			void Clear();
		}
		
		public override int Count
		{
			get
			{
				return base.Count;
			}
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
		
		[System.Runtime.CompilerServices.IndexerName("NewMouseEvent")]
		public ValraRa.CMouseEvent this[int intPositionIndex]
		{
			get
			{
				if (this.ItemExists(intPositionIndex))
				{
					// The cast throws InvalidCastException if the base holds an object that is not
					// a CMouseEvent.
					return (ValraRa.CMouseEvent) this.get_ItemByIndex(intPositionIndex);
				}
				else
				{
					return null;
				}
			}
		}
		[System.Runtime.CompilerServices.IndexerName("NewMouseEvent")]
		public ValraRa.CMouseEvent this[string strKey]
		{
			get
			{
				if (this.ItemExists(strKey))
				{
					// A missing key returns null here too, so callers must test for null rather
					// than catch an exception.
					return (ValraRa.CMouseEvent) this.get_ItemByKey(strKey);
				}
				else
				{
					return null;
				}
			}
		}
		
		/// <summary>
		/// Gives the same result as the integer indexer, exposed as a method for COM clients.
		/// </summary>
		public ValraRa.CMouseEvent get_Item(int intPositionIndex)
		{
			
			if (this.ItemExists(intPositionIndex))
			{
				return (ValraRa.CMouseEvent) this.get_ItemByIndex(intPositionIndex);
			}
			else
			{
				return null;
			}
			
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public bool get_ItemExistsByKey(string strKey)
		{
			return this.ItemExists(strKey);
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public bool get_ItemExistsByPosIndex(int intPositionIndex)
		{
			return this.ItemExists(intPositionIndex);
		}

		public override void Clear()
		{
			try
			{
				base.Clear();
			}
			catch (Exception ex)
			{
				// Recording and at once clearing the VB error state means a failing base Clear is
				// dropped and the caller sees no error.
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}
	}
}
