/*
 * Declares the COM interop contract for read-only data about a tapped thread: its type, name and
 * class, pitch, major, minor, pitch and tap drill diameters, and length.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADTappedThreadInfo

	[ComVisible(true), ComImport,
	Guid("F52C8E2B-A212-4732-A1B2-142AE42031B7"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADTappedThreadInfo interface")
	]
	public interface IADTappedThreadInfo
	{

		#region Properties
		
		[DispId(1)]
		[Description("Returns the thread type.")]
		ADTappedThreadType ThreadType { get; }
		
		[DispId(2)]
		[Description("Returns the name of the thread.")]
		string Name { get; }
		
		[DispId(3)]
		[Description("Returns the class of the thread.")]
		string ThreadClass { get; }
		
		/// <summary>
		/// Every numeric member is a plain double, with no way to mark a value as absent.
		/// </summary>
		[DispId(4)]
		[Description("Returns the pitch of the thread.")]
		double Pitch { get; }
		
		[DispId(5)]
		[Description("Returns the tap drill diameter of the thread.")]
		double TapDrillDiameter { get; }
		
		[DispId(6)]
		[Description("Returns the major diameter of the thread.")]
		double MajorDiameter { get; }
		
		[DispId(7)]
		[Description("Returns the minor diameter of the thread.")]
		double MinorDiameter { get; }
		
		[DispId(8)]
		[Description("Returns the pitch diameter of the thread.")]
		double PitchDiameter { get; }
		
		[DispId(9)]
		[Description("Returns the length of the thread.")]
		double ThreadLength { get; }
		
		/// <summary>
		/// Check this flag before relying on the numeric members, since they cannot signal by
		/// themselves that a thread is not valid.
		/// </summary>
		[DispId(10)]
		[Description("Returns true if the thread is valid.")]
		bool IsValidThread { get; }
		#endregion
		
	}
}
