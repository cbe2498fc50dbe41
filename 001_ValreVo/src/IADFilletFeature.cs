/*
 * Declares a dual COM interface over a fillet part feature that exposes the selected edges or
 * faces, whether the radius is constant, the radius parameters and the tangent-propagation flag.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	// Interfaces

	[Guid("FF940AD5-4025-4eee-80D1-387DAB509CBE")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADFilletFeature interface")]
	public interface IADFilletFeature : IADPartFeature
	{
		/// <summary>
		/// Edges and faces share one IObjectCollector, so the items are not typed as edges or faces
		/// by this declaration.
		/// </summary>
		[DispId(1)]
		IObjectCollector EdgesOrFaces
		{
			[Description("Returns the collection of Edges/Faces selected to fillet. Note that if the original Edges/Faces were consumed by this feature or any other, it can not be obtained.")]
			get;
		}

		[DispId(2)]
		bool IsConstantRadius
		{
			[Description("Returns whether Constant Radius is used")]
			get;
		}
		
		[DispId(3)]
		IADParameter ConstantRadius
		{
			[Description("Returns the parameter driving the Constant Radius if available")]
			get;
		}
		
		/// <summary>
		/// Start and end radii come back as IObjectCollector collections rather than a single
		/// IADParameter as ConstantRadius does.
		/// </summary>
		[DispId(4)]
		IObjectCollector StartRadiusParams
		{
			[Description("Returns the collection of Start Radius parameters if available")]
			get;
		}
		
		[DispId(5)]
		IObjectCollector EndRadiusParams
		{
			[Description("Returns the collection of End Radius parameters if available")]
			get;
		}
		
		[DispId(6)]
		bool TangentPropagate
		{
			[Description("Returns True if TangentPropagate option was used")]
			get;
		}
	}
}
