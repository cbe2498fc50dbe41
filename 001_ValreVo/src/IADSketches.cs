/*
 * Declares the COM interop contract for the collection of design sketches in a design session. The
 * collection can be enumerated, indexed and counted, links back to its session, and creates new
 * sketches through AddSketch.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADSketches

	[ComVisible(true), ComImport,
	Guid("CB525560-79AA-498d-851B-495A98D5DD38"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSketches interface")
	]
	public interface IADSketches
	{
		
		#region Properties

		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();
		
		/// <summary>
		/// DispId 0 makes Item the default member, and the index is passed as a VARIANT.
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index into the collection, returns the corresponding design sketch")]
		IADSketch Item(object index);
		
		[DispId(1)]
		[Description("Returns the number of design sketches in this collection")]
		int Count { get; }

		[DispId(2)]
		[Description("Returns an enumerator for the collection")]
		DIEnum Enum { get; }
		
		[DispId(3)]
		[Description("Returns the design session for the collection")]
		IADDesignSession Session { get; }
		#endregion
		
		#region Methods
		
		/// <summary>
		/// pSketchPlane is marshaled as IDispatch, so either a planar face or a design plane object
		/// fits through this one parameter. pOccurrence goes with a face. name may be omitted, in
		/// which case the DefaultParameterValue is sent.
		/// </summary>
		[DispId(4)]
		[Description("Adds a new sketch to the design. A planar face or design plane can define a sketch plane; if face, optionally input the Occurrence to which planar face belongs")]
		IADSketch AddSketch([In]IADOccurrence pOccurrence, [In, MarshalAs(UnmanagedType.IDispatch)]object pSketchPlane, [In, Optional, DefaultParameterValue("") ]string name);

		#endregion
		
	}
}
