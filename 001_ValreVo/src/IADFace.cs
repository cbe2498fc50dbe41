/*
 * Declares the COM-visible dual interface through which a face of a body reaches automation
 * clients. It exposes the face's type and topology constants, its owning part session, body and
 * shell, and its loops, edges and vertices. It also gives the face's surface geometry, extents,
 * colour and appearance, and several ways to pull tessellated or spline data out as SafeArrays.
 * Clients can bind early through the vtable or late through IDispatch by DispId, so the Guid,
 * every DispId and the order of members are all part of the contract and must stay fixed once
 * clients exist.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	// Interfaces

	[Guid("9E8E4DF7-4D59-49a5-8A26-4C4B86689176")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADFace interface")]
    public interface IADFace
	{
		/// <summary>
		/// Late-bound clients resolve each member by its DispId, so these numbers must stay unique
		/// within the interface and unchanged; a new member needs a fresh number rather than a
		/// reused one.
		/// </summary>
		[DispId(1)]
		ADObjectType Type
		{
			[Description("Returns a pre-defined constant that identifies the type of this object.")]
			get;
		}

		[DispId(2)]
		ADTopologyType TopologyType
		{
			[Description("Returns a pre-defined constant that identifies the topology type of this object.")]
			get;
		}

		[DispId(4)]
		IADPartSession Part
		{
			[Description("Get the part session owning the body.")]
			get;
		}

		[DispId(5)]
		IADBody Body
		{
			[Description("Get owning body.")]
			get;
		}

		[DispId(6)]
		IADShell Shell
		{
			[Description("Get owning shell.")]
			get;
		}

		[DispId(7)]
		IADLoops Loops
		{
			[Description("Get all Loops in a Face.")]
			get;
		}

		[DispId(8)]
		IADEdges Edges
		{
			[Description("Get all Edges in a Face.")]
			get;
		}

		[DispId(9)]
		IADVertices Vertices
		{
			[Description("Get all Vertices in a Face.")]
			get;
		}

		/// <summary>
		/// The key is marshalled as a SafeArray of unsigned bytes (VT_UI1), so a .NET caller
		/// receives a byte array typed as Array; no length is fixed by this declaration.
		/// </summary>
		[DispId(10)]
		Array Key
		{
			[Description("Gets the Persistent Key property of this face.")]
			[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
			get;
		}

		[DispId(11)]
		IADSurface Geometry
		{
			[Description("Get the surface geometry associated with this face.")]
			get;
		}

		/// <summary>
		/// Both corners come back through out parameters, so an early-bound caller must supply two
		/// IADPoint variables to receive them.
		/// </summary>
		[DispId(18), Description("Returns Range Box that denotes the max/min of a 3D box for this face.")]
		void GetExtents(out IADPoint ppLower, out IADPoint ppUpper);

		[DispId(19)]
		bool IsSenseReversed
		{
			[Description("Returns true if the normal of the Surface is not in the direction of the Face normal.")]
			get;
		}

		[DispId(20), Description("Returns true of the input point lies on the face.")]
		ADEntityPointRelation PointOnFace([In] IADPoint pPoint);

		/// <summary>
		/// The result is a SafeArray of doubles (VT_R8); how the triangle values are laid out
		/// inside it is set by the implementation, not by this declaration.
		/// </summary>
		[DispId(21), Description("Returns triangular mesh data for face given the surface tolerance, normal tolerance and maximum edge length of a facet.")]
		[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)]
		Array FacetData([In] double surfaceTol);

		/// <summary>
		/// MarshalAs I4 pins the stamp to a signed 32-bit integer on the COM side; comparing two
		/// reads shows whether the face changed between them.
		/// </summary>
		[DispId(22)]
		int TimeStamp
		{
			[Description("Returns time stamp of this face; the time stamp changes when the face is modified")]
			[return: MarshalAs(UnmanagedType.I4)]
			get;
		}

		[DispId(24), Description("Returns triangular mesh data for face given the surface tolerance, normal tolerance and maximum edge length of a facet.")]
		[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)]
		Array FacetDataEx([In] double surfaceTol, [In] double normalTol, [In] double maxEdgeLength);

		/// <summary>
		/// Every argument is an In/Out ref SafeArray, sixteen in all, with VT_I4 for orders, counts
		/// and indices and VT_R8 for control points, weights and knots. The caller passes an Array
		/// variable for each and gets back whatever array the implementation writes into it.
		/// </summary>
		[DispId(25), Description("Get Trimmed Curves Data along with the spline surfaces data")]
		void GetBSplineCurvesData([In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array surfaceOrderUVArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array surfaceInfoArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array surfaceNumControlPointsUV, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array surfaceNoOfKnotsUV, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array surfaceControlPoints, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array surfaceWeights, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array surfaceKnotVectorU, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array surfaceKnotVectorV, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array regionInfoForLoopsArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array noOfTrimmedCurvesForLoopsArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array noOfControlPointsArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array noOfKnotsArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array surfaceIndicesArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array controlPointsArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array knotsArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array weightsArray);

		/// <summary>
		/// Uses the same ref SafeArray pattern with three outputs: an integer faceArray (VT_I4) and
		/// double normalArray and vertexArray (VT_R8). The three tolerances go in by value.
		/// </summary>
		[DispId(26), Description("Returns the raw mesh data for a face given the surface tolerance, normal tolerance and maximum edge length of a facet.")]
		void GetMeshData([In] double surfaceTol, [In] double normalTol, [In] double maxEdgeLength, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array faceArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array normalArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array vertexArray);

		[DispId(27)]
		int Color
		{
			[Description("Returns the color applied to this face for the active configuration.")]
			get;
		}

		/// <summary>
		/// pConfiguration carries no In or MarshalAs attribute, so it uses default interface
		/// marshalling as an input argument.
		/// </summary>
		[DispId(28), Description("Returns the color applied to this face for a given configuration.")]
		int GetColorForConfiguration(IADConfiguration pConfiguration);

		[DispId(29)]
		string AppearanceID
		{
			[Description("Returns the appearance id for this face.")]
			get;
		}
		
		/// <summary>
		/// Unlike GetMeshData, this takes no tolerances, yet its three ref arrays have the same
		/// names and element types as GetMeshData's outputs.
		/// </summary>
		[DispId(30), Description("Returns the raw mesh data for the face using the facet settings in the corresponding part session.")]
		void GetRenvonixMeshData([In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] ref Array faceArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array normalArray, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array vertexArray);
	}
}
