/*
 * Defines the read-only view of a hole feature, extending IADPartFeature. A single feature can
 * produce several holes, given by NumberOfHoles and StartPoints, that share one set of dimensions
 * returned as plain doubles. HoleType and DepthConditionType select which of those dimensions
 * apply: Depth is described as valid only for blind holes, and LimitingGeometry with its offset
 * applies only to "To Limit Geometry" holes. DispIds run 1–5 and then 7–23, so ID 6 is unassigned.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;

namespace ValreVo
{
	#region IADHoleFeature interface
	/// <summary>
	/// IADHoleFeature interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/IADHoleFeature/*'/>
    [Guid("ECB50B1A-AE2D-4b96-AB8D-7A579DC4AD9A"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADHoleFeature interface")]
	public interface IADHoleFeature : IADPartFeature
	{
		#region Functions


		#region Property get HoleType

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/HoleType/*'/>
		[DispId(1), Description("Returns the type of hole(s), e.g. \"Counter Bored Hole\".")]
		ADHoleType HoleType
		{
			// Determines which dimension groups are relevant. For example, a counter-bored hole
			// uses CounterBoreDiameter and CounterBoreDepth, and the countersink values do not
			// apply to it.
			get;
		}


		#endregion

		#region Property get DepthConditionType

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/DepthConditionType/*'/>
		[DispId(2), Description("Returns the type of depth condition for hole(s), e.g. \"Through All\"")]
		ADHoleDepthCondition DepthConditionType
		{
			// Check this before reading Depth, LimitingGeometry or OffsetFromLimitingGeometry,
			// because each is described as meaningful only under one depth condition.
			get;
		}


		#endregion

		#region Property get StartPlane

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/StartPlane/*'/>
		[DispId(3), Description("Returns the starting plane for all holes in this feature. This plane could be an IADFace or IADDesignPlane.")]
                object StartPlane
		{
			// Declared as object and marshalled as a raw IDispatch pointer, because the plane may
			// be either an IADFace or an IADDesignPlane. Test the type with is or as before
			// casting.
			[return:MarshalAs(UnmanagedType.IDispatch)]
			get;
		}


		#endregion

		#region Property get NumberOfHoles

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/NumberOfHoles/*'/>
		[DispId(4), Description("Returns total number of holes in this feature")]
		int NumberOfHoles
		{
			// The number of holes made by this one feature. All of them share the scalar
			// dimensions that follow.
			get;
		}


		#endregion

		#region Property get StartPoints

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/StartPoints/*'/>
		[DispId(5), Description("Returns the collection of IADPoint for starting points for all the holes in this feature. These starting points are on the start plane.")]
		System.Array StartPoints
		{
			// Marshalled as a SAFEARRAY of VT_DISPATCH, so each element arrives as an object and
			// must be cast to IADPoint before use.
			[return:MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)]
			get;
		}


		#endregion

		#region Property get Diameter

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/Diameter/*'/>
		[DispId(7), Description("Returns the normal diameter of hole(s)")]
		double Diameter
		{
			// DispId 6 is skipped, so Diameter is 7. Late-bound callers must use these exact IDs;
			// the vtable position still follows declaration order.
			get;
		}


		#endregion

		#region Property get Depth

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/Depth/*'/>
		[DispId(8), Description("Returns the blind depth of hole(s). Valid only for blind hole(s).")]
		double Depth
		{
			// Meaningful only when DepthConditionType is blind. Under other conditions the
			// returned number should not be interpreted.
			get;
		}


		#endregion

		#region Property get CounterBoreDiameter

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/CounterBoreDiameter/*'/>
		[DispId(9), Description("Returns the counter bore diameter of hole(s)")]
		double CounterBoreDiameter
		{
			// Relevant only for counter-bored holes, and read together with CounterBoreDepth.
			get;
		}


		#endregion

		#region Property get CounterBoreDepth

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/CounterBoreDepth/*'/>
		[DispId(10), Description("Returns the counter bore depth of hole(s)")]
		double CounterBoreDepth
		{
			get;
		}


		#endregion

		#region Property get DrillAngle

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/DrillAngle/*'/>
		[DispId(11), Description("Returns the drill angle of hole(s)")]
		double DrillAngle
		{
			// An angle value, unlike the length values around it. Keep that in mind when applying
			// unit conversion.
			get;
		}


		#endregion

		#region Property get CounterDrillDiameter

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/CounterDrillDiameter/*'/>
		[DispId(12), Description("Returns the counter drill diameter of hole(s)")]
		double CounterDrillDiameter
		{
			// The counter-drill group has three values (diameter, depth, angle). All of them apply
			// only to counter-drilled holes.
			get;
		}


		#endregion

		#region Property get CounterDrillDepth

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/CounterDrillDepth/*'/>
		[DispId(13), Description("Returns the counter drill depth of hole(s)")]
		double CounterDrillDepth
		{
			get;
		}


		#endregion

		#region Property get CounterDrillAngle

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/CounterDrillAngle/*'/>
		[DispId(14), Description("Returns the counter drill angle of hole(s)")]
		double CounterDrillAngle
		{
			get;
		}


		#endregion

		#region Property get CounterSinkDiameter

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/CounterSinkDiameter/*'/>
		[DispId(15), Description("Returns the counter sink diameter of hole(s)")]
		double CounterSinkDiameter
		{
			// The countersink group has two values (diameter and angle) and no depth.
			get;
		}


		#endregion

		#region Property get CounterSinkAngle

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/CounterSinkAngle/*'/>
		[DispId(16), Description("Returns the counter sink angle of hole(s)")]
		double CounterSinkAngle
		{
			get;
		}


		#endregion

		#region Property get MajorDiameter

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/MajorDiameter/*'/>
		[DispId(17), Description("Returns the major diameter of hole(s)")]
		double MajorDiameter
		{
			// MajorDiameter and MinorDiameter are separate from the plain Diameter above. Use them
			// only when the hole type calls for them.
			get;
		}


		#endregion

		#region Property get MinorDiameter

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/MinorDiameter/*'/>
		[DispId(18), Description("Returns the minor diameter of hole(s)")]
		double MinorDiameter
		{
			get;
		}


		#endregion

		#region Property get LimitingGeometry

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/LimitingGeometry/*'/>
		[DispId(19), Description("Returns the limiting face for the \"To Limit Geometry\" type hole(s)")]
		IADFace LimitingGeometry
		{
			// Returns a face, not a plane, and is described as applying only to "To Limit
			// Geometry" holes.
			get;
		}


		#endregion

		#region Property get OffsetFromLimitingGeometry

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/OffsetFromLimitingGeometry/*'/>
		[DispId(20), Description("Returns the offset distance from limiting face for the \"To Limit Geometry\" type hole(s)")]
		double OffsetFromLimitingGeometry
		{
			// Measured from LimitingGeometry, and meaningful only together with that face.
			get;
		}


		#endregion

		#region Property get HasThread

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/HasThread/*'/>
		[DispId(21), Description("Returns true if the hole feature has threads")]
		bool HasThread
		{
			// Check this before reading TappedThread, which is described as containing thread data
			// only when the hole has threads.
			get;
		}


		#endregion

		#region Property get TappedThread

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/TappedThread/*'/>
		[DispId(22), Description("Returns IADTappedThreadInfo containing the hole’s thread information if the hole feature has threads")]
		IADTappedThreadInfo TappedThread
		{
			// Read only when HasThread is true.
			get;
		}


		#endregion

		#region Property get Sketch

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHoleFeature"]/Sketch/*'/>
		[DispId(23), Description("Returns the sketch used to create hole(s)")]
		IADSketch Sketch
		{
			// The sketch the holes were created from. StartPoints gives the resulting locations
			// directly, so callers do not need to derive them from this sketch.
			get;
		}
		#endregion
		#endregion

	}
	#endregion
}
