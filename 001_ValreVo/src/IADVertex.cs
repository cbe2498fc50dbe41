using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	#region V5
	/// <summary>
	/// Renvonix Design Part Vertex interface pointer wrapper 
	/// <para>generated from IADVertex</para>
	/// </summary>
	[Guid("19C4A0D3-DA39-476a-A48C-4C0CC5EA9AE4")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADVertex interface")]
	public interface IADVertex
	{
		/// <summary>
		/// Get the type ADObjectType::AD_OBJECT_VERTEX
		/// </summary>
		[DispId(1)]
		ADObjectType Type
		{
			// For this interface the value is ADObjectType AD_OBJECT_VERTEX, as the summary
			// states.
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get;
		}

		/// <summary>
		/// Get the topology type ADTopologyType::AD_TOPOLOGY_VERTEX
		/// </summary>
		[DispId(2)]
		ADTopologyType TopologyType
		{
			// TopologyType tells vertices, edges and faces apart when objects arrive through a
			// shared collection.
			[Description("Returns a pre-defined constant that identifies the topology type of this object")]
			get;
		}
		
		/// <summary>
		/// Get the part
		/// </summary>
		[DispId(4)]
		IADPartSession Part
		{
			// DispId 3 is skipped in this interface, so DispIds 4 and up must stay fixed for
			// late-bound clients.
			[Description("Get the part session owning the vertex")]
			get;
		}

		/// <summary>
		/// Get the body.
		/// When the Vertex is part of a sketch within a body context, a sketch body will be returned.
		/// </summary>
		[DispId(5)]
		IADBody Body
		{
			// For a vertex in a sketch inside a body context, this returns the sketch body, not
			// the solid.
			[Description("Get owning body")]
			get;
		}

		/// <summary>
		/// Get edges
		/// </summary>
		[DispId(6)]
		IADEdges Edges
		{
			[Description("Get all Edges incident on this vertex")]
			get;
		}

		/// <summary>
		/// Get faces
		/// </summary>
		[DispId(7)]
		IADFaces Faces
		{
			[Description("Get all Faces incident on this vertex")]
			get;
		}

		/// <summary>
		/// Get point
		/// </summary>
		[DispId(8)]
		IADPoint Point
		{
			[Description("Get the point corresonding to the vertex")]
			get;
		}

		/// <summary>
		/// Get the Persistent Key for this vertex.
		/// The key may be used in private store/retrieve method to reference the vertex persistently.
		/// </summary>
		[DispId(9)]
		System.Array Key 
		{
			// The key comes back as a byte SafeArray; store it whole and compare it byte by byte,
			// since its content has no meaning to the caller.
			[Description("Gets the Persistent Key property of this Vertex")]
			[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
			get;
		}
	}
	#endregion
}
