/*
 * Declares the COM dual interface for a single design surface inside a part session. It exposes
 * identity (type, name, root, session), deletion, the surface's face, edge and vertex collections,
 * and a local transformation that can be read and written.
 */
namespace ValreVo
{
	using ValreVo;
	using System;
	using System.ComponentModel;
	using System.Runtime.InteropServices;

	/// <summary>
	///    The IADDesignSurface interface
	/// </summary>
	[Guid("709B53A8-BAA4-4f0d-8213-8FD1FF85DD92"),
	ComVisible(true),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADDesignSurface interface")]
	public interface IADDesignSurface
	{
		[DispId(1)]
		[Description("Returns a pre-defined constant that identifies the type of this object")]
		ADObjectType	Type {get;}

		[DispId(2)]
		[Description("Gets/sets the name of this design surface")]
		string Name {get; set;}

		[DispId(3)]
		[Description("Returns the automation root")]
		IADRoot Root {get;}

		[DispId(4)]
		[Description("Returns the part session for the design surface")]
		IADPartSession Session {get;}

		/// <summary>
		/// Deletes the surface from its part session. Any reference to it that is held afterwards
		/// should be treated as stale.
		/// </summary>
		[DispId(5)]
		[Description("Deletes the design surface")]
		void Delete();
		
		/// <summary>
		/// Returns only the faces of this surface, not those of the whole session. Edges and
		/// Vertices are scoped the same way.
		/// </summary>
		[DispId(6)]
		[Description("Get all faces in this surface")]
		IADFaces	Faces{get;}

		[DispId(7)]
		[Description("Get all edges in this surface")]
		IADEdges	Edges{get;}

		[DispId(8)]
		[Description("Get all vertices in this surface")]
		IADVertices	Vertices{get;}

		/// <summary>
		/// The transform can be set as well as read, so assigning it moves the surface locally
		/// without any separate apply call.
		/// </summary>
		[DispId(9)]
		[Description("Sets/Returns the local transformation of this Surface")]
		IADTransformation Transform{set; get;}

	}
}
