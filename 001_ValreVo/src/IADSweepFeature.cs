/*
 * Declares the COM interop contract for a sweep feature of a part: the profile sketch, the path,
 * draft and rigid settings, and end-condition details. IsOutwardDraft and IsRigid are the only
 * members that can be written.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADSweepFeature

	[ComVisible(true), ComImport,
	Guid("A81EE12D-B836-4710-A8E3-91FD7FDBF448"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSweepFeature interface")
	]
	public interface IADSweepFeature : IADPartFeature
	{

		#region Properties
		
		[DispId(1)]
		[Description("Returns True if sweep feature is a cutout")]
		bool IsCutout{ get; }
		
		[DispId(2)]
		[Description("Returns the profile sketch that is swept along a path")]
		IADSketch Sketch{ get; }
		
		/// <summary>
		/// Returned as an IObjectCollector, so the path can be made of several objects rather than
		/// one sketch.
		/// </summary>
		[DispId(3)]
		[Description("Returns the path sketch used to create sweep feature")]
		IObjectCollector Path{ get; }
		
		[DispId(4)]
		[Description("Returns the parameter driving the draft angle if it exists")]
		IADParameter DraftParameter{ get; }

		[DispId(5)]
		[Description("Gets/sets if draft is outward or not")]
		bool IsOutwardDraft{ get; set; }

		[DispId(6)]
		[Description("Gets/sets if rigid mode is used")]
		bool IsRigid{ get; set; }

		[DispId(7)]
		[Description("Gets the end condition information")]
		IADTargetProxy EndCondition{ get; }

		/// <summary>
		/// EndConditionType tells which kind of end applies, while EndCondition gives, through a
		/// proxy, the target that end refers to.
		/// </summary>
		[DispId(8)]
		[Description("Gets the end conditon type")]
		ADPartFeatureEndCondition EndConditionType{ get; }

		[DispId(9)]
		[Description("Returns the distance of the To Geometry Offset if it exists")]
		double ToGeometryOffset{ get; }

		#endregion

	}
}
