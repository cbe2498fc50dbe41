using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	#region V5
	/// <summary>
	/// Renvonix Design Vertex Chamfer Feature interface pointer wrapper 
	/// <para>generated from IADVertexChamferFeature</para>
	/// </summary>
	[Guid("289DEC28-BC19-4589-AB45-2E681E8C5EAD")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADVertexChamferFeature interface")]
	public interface IADVertexChamferFeature : IADPartFeature
	{
		/// <summary>
		/// Get consumed vertices
		/// </summary>
		[DispId(1)]
		IObjectCollector Vertices
		{
			// Once a later feature consumes a vertex, it no longer appears here, so the count can
			// shrink after edits further down the tree.
			[Description("Returns the vertices selected for Chamfer. Note that any Vertex consumed by either this feature or any other subsequent feature will not be available.")]
			get;
		}
		
		/// <summary>
		/// Get Distance1
		/// </summary>
		[DispId(2)]
		IADParameter Distance1
		{
			// Each distance is a parameter object, not a plain number, so edits go through the
			// parameter and refresh the feature.
			[Description("Returns the distance from selected vertex to first edge")]
			get;
		}

		/// <summary>
		/// Get Distance2
		/// </summary>
		[DispId(3)]
		IADParameter Distance2
		{
			[Description("Returns the distance from selected vertex to second edge")]
			get;
		}
		
		/// <summary>
		/// Get Distance3
		/// </summary>
		[DispId(4)]
		IADParameter Distance3
		{
			// Three distances line up with the three edges that meet at the chamfered vertex.
			[Description("Returns the distance from selected vertex to third edge")]
			get;
		}
	}
	#endregion
}
