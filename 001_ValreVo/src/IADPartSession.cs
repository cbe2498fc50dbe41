/*
 * Declares the COM dual interface for a part design session, extending IADDesignSession and
 * IADSession with display attributes, the part's sketch, feature, body and surface collections,
 * feature regeneration and suppression, and triangle mesh export. Mesh data comes in two shapes.
 * FacetData and FacetDataForConfiguration return flat vertex triplets. The index-based calls pair
 * a sizing method (GetMeshDefinition, GetMeshDefinitionEx) with a data method (GetMeshData,
 * GetMeshDataEx) for the same configuration. Members without a configuration argument work on the
 * active configuration, while the configuration-taking ones target the one passed in.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	/// <summary>
	/// The Guid fixes the interface identity for COM clients, and InterfaceIsDual lets them bind
	/// either through the vtable or late through IDispatch by the DispIds below. Changing the Guid,
	/// a DispId or the member order therefore breaks already-compiled callers.
	/// </summary>
	[Guid("82DFEC3F-AEA5-4733-90D6-620B59F0A97B")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADPartSession interface")]
	public interface IADPartSession : IADDesignSession, IADSession
	{
		/// <summary>
		/// Marshalled as a SAFEARRAY of doubles in which every nine values form one triangle (three
		/// vertices of x, y, z). For example, a mesh of 2 triangles yields 18 doubles.
		/// </summary>
		[DispId(1)]
		Array FacetData{[Description("Returns triangular mesh data for the active configuration. Safe array contains triplets of (x,y,z) co-ordinates corresponding to triangle vertices")]
		[return:MarshalAs(UnmanagedType.SafeArray,SafeArraySubType=VarEnum.VT_R8)]get;}


		/// <summary>
		/// Color, Transparency, Reflectivity and EdgeColor are plain ints both ways, and the In
		/// attribute on each setter marks the value as passed only into the part.
		/// </summary>
		[DispId(2)]
		int Color{[Description("Sets/Returns the part's Color")]get;[param:In]set;}


		[DispId(3)]
		int Transparency{[Description("Sets/Returns the part's Transparency")]get;[param:In]set;}


		[DispId(4)]
		int Reflectivity{[Description("Sets/Returns the part's Reflectivity")]get;[param:In]set;}


		[DispId(5)]
		int FeatureCount{[Description("Returns the features count")]get;}

		[DispId(6)]
		IADSketches Sketches{[Description("Returns the collection of sketches for this design")]get;}

		[DispId(7)]
		IADPartFeatures Features{[Description("Returns the collection of features in this part")]get;}

		[DispId(8)]
		[Description("Regenerate All features")]
		void RegenerateAll();

		[DispId(9)]
		[Description("Unsuppress All features")]
		void UnSuppressAll();

		/// <summary>
		/// Bodies reflects the active configuration; GetBodiesForConfiguration gives the same kind
		/// of collection for a chosen one.
		/// </summary>
		[DispId(10)]
		IADBodies Bodies{[Description("Returns the collection of bodies in this part")]get;}

		[DispId(11)]
		IADDesignSurfaces DesignSurfaces{[Description("Returns the collection of surfaces in this part")]get;}

		[DispId(12)]
		IAD3DSketches Sketches3D{[Description("Returns the collection of 3D sketches for this design")]get;}

		[DispId(13)]
		[Description("Returns triangular mesh data for the specified Configuration. Safe array contains triplets of (x,y,z) co-ordinates corresponding to triangle vertices")]
		[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]
		Array FacetDataForConfiguration([In] IADConfiguration pConfiguration);

		/// <summary>
		/// Both sizes travel by ref, so a caller receives the index-array length and the
		/// coordinate-array length it can use to size the arrays later handed to GetMeshData.
		/// </summary>
		[DispId(14)]
		[Description("Returns definition of index-based triangular mesh data. pFaceDataSize returns size of index array which contains indices of triangles in mesh and pVertexDataSize returns size of an array which contains co-ordinates of vertices in the mesh.")]
		void GetMeshDefinition([In] IADConfiguration pConfiguration, [In, Out] ref int pFaceDataSize, [In, Out]  ref int pVertexDataSize);
		
		/// <summary>
		/// Indices are zero-based and scaled by three into the coordinate array. For example,
		/// faceData[i] = 4 places that point's x at vertexData[12], y at [13] and z at [14].
		/// </summary>
		[DispId(15)]
		[Description("Returns index-based triangular mesh data. The faceData contains zero-based indices for facets in mesh. vertexData contains (x,y,z) co-ordinates for triplets of points. The x co-ordinate of i th point is at [3*faceData[i]] position in vertex array.")]
		void GetMeshData([In] IADConfiguration pConfiguration, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_INT)] ref Array faceData, [In, Out,  MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array vertexData);

		/// <summary>
		/// Extends GetMeshDefinition with a minCircularFacets input and a third size for the normal
		/// array that GetMeshDataEx fills.
		/// </summary>
		[DispId(16)]
		[Description("Returns definition of index-based triangular mesh data. pFaceDataSize returns size of index array which contains indices of triangles in mesh and pVertexDataSize returns size of an array which contains co-ordinates of vertices in the mesh.")]
		void GetMeshDefinitionEx([In] IADConfiguration pConfiguration, [In] int minCircularFacets, [In, Out] ref int pFaceDataSize, [In, Out] ref int pVertexDataSize, [In, Out] ref int pNormalDataSize);
		
		/// <summary>
		/// All three arrays are passed by ref, so the callee can replace them as well as fill them.
		/// Faces are ints (VT_INT), while vertices and normals are doubles (VT_R8).
		/// </summary>
		[DispId(17)]
		[Description("Returns index-based triangular mesh data. The faceData contains zero-based indices for facets in mesh. vertexData contains (x,y,z) co-ordinates for triplets of points. The x co-ordinate of i th point is at [3*faceData[i]] position in vertex array.")]
		void GetMeshDataEx([In] IADConfiguration pConfiguration, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_INT)] ref Array faceData, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array vertexData, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array normalData);
		
		/// <summary>
		/// Suppress and Unsuppress act on every state held in the given IObjectCollector, in
		/// contrast to UnSuppressAll, which takes no argument.
		/// </summary>
		[DispId(18)]
		[Description("Suppress all the states in the given collection.")]
		void Suppress(IObjectCollector states);

		[DispId(19)]
		[Description("Unsuppress all the states in the given collection.")]
		void Unsuppress(IObjectCollector states);

		[DispId(20)]
		[Description("Returns the collection of bodies for a specific configuration of this part.")]
		IADBodies GetBodiesForConfiguration(IADConfiguration pConfiguration);


		[DispId(21)]
		int EdgeColor{[Description("Sets/Returns the part's Edge Color")]get;[param:In]set;}

		[DispId(22)]
		IADBody SectionBody{[Description("Returns the section body in this design.")]get;}

		[DispId(23)]
		bool ShowFeatureColor{[Description("Returns whether the feature color is shown for this design or not.")]get;}
	}
}
