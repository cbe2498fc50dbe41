/*
 * Declares the COM interop contract for a proxy that pairs a target object with the occurrence it
 * belongs to and a display name.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADTargetProxy

	[ComVisible(true), ComImport,
	Guid("FDD89A8C-9235-4f8f-8CE3-4B3BFDFEDB9E"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADTargetProxy interface")
	]
	public interface IADTargetProxy
	{
		
		#region Properties
		
		[DispId(1)]
		[Description("Returns the occurrence of this target proxy")]
		IADOccurrence Occurrence{ get; }
		
		/// <summary>
		/// The return value is marshaled as IDispatch, so the target arrives as a late-bound
		/// object; cast it to its specific interface or call it dynamically.
		/// </summary>
		[DispId(2)]
		[Description("Returns the object of this target proxy")]
		object Target{ [return: MarshalAs(UnmanagedType.IDispatch)] get; }

		[DispId(3)]
		string DisplayName { get; }

		#endregion

	}
}
