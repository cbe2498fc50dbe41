/*
 * Declares COM interop contracts for reading surface geometry: a general surface that maps between
 * (u, v) parameters and 3D points, gives normals and first and second derivatives, and finds
 * closest points and ray hits, plus a sphere view that adds a centre and radius. Results with more
 * than one value come back through out parameters. A failure reported as an HRESULT is thrown in
 * .NET as an exception.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADSphere

	[ComVisible(true), ComImport,
	Guid("A16D828E-DB24-4452-A6F5-6CA1368AEBE8"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSphere interface")
	]
	public interface IADSphere : IADSurface
	{
		
		#region Properties

		[DispId(1)]
		[Description("Gets the center point of the Sphere")]
		IADPoint Center { get; }
		
		[DispId(2)]
		[Description("Gets the radius of the Sphere")]
		double Radius { get; }
		#endregion
		

	}
	//------------------------------------------------------------
	// Interface IADSurface

	[ComVisible(true), ComImport,
	Guid("1B04D655-D0A6-489b-94A4-7D3E532B5417"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSurface interface")
	]
	public interface IADSurface
	{
		
		#region Properties

		[DispId(1)]
		[Description("Get object type")]
		ADObjectType Type { get; }
		
		[DispId(2)]
		[Description("Gets the type of the surface")]
		ADGeometryType SurfaceType { get; }
		#endregion
		
		#region Methods
		
		[DispId(3)]
		[Description("Gets the normal at the given parameters")]
		IADVector NormalAtParam([In]double puParam, [In]double pvParam);
			
		/// <summary>
		/// The point version of NormalAtParam, for callers that hold an IADPoint rather than
		/// parameters.
		/// </summary>
		[DispId(4)]
		[Description("Gets the normal at the given parameters")]
		IADVector NormalAtPoint([In]IADPoint pPoint);
		
		[DispId(5)]
		[Description("Gets the point at the given parameter")]
		IADPoint PointAtParam([In]double pParamU, [In]double pParamV);
		
		/// <summary>
		/// The inverse of PointAtParam; both parameters come back through out arguments.
		/// </summary>
		[DispId(6)]
		[Description("Gets the parameter at the given point")]
		void GetParamAtPoint([In]IADPoint pPoint, out double pParamU, out double pParamV);
		
		/// <summary>
		/// Gives the (u, v) box that the parameter-based methods work in; for example, Umin 0 and
		/// Umax 1 put every u in the range 0 to 1.
		/// </summary>
		[DispId(7)]
		[Description("Gets the parameter extents: Umin, Umax, Vmin, Vmax")]
		void GetParameterExtents(out double pUmin, out double pUmax, out double pVmin, out double pVmax);
		
		[DispId(8)]
		[Description("Gets the first derivative for the given parameter")]
		void GetFirstDerivative([In]double paramU, [In]double paramV, out IADVector ppVectorU, out IADVector ppVectorV);
		
		/// <summary>
		/// UU and VV are the second derivatives along each direction, and UV is the mixed one.
		/// </summary>
		[DispId(9)]
		[Description("Gets the second derivative for the given parameter")]
		void GetSecondDerivative([In]double paramU, [In]double paramV, out IADVector ppVectorUU, out IADVector ppVectorUV, out IADVector ppVectorVV);
		
		/// <summary>
		/// The query point is passed as three doubles, not as an IADPoint. The bool tells whether a
		/// result was found, with the point and distance in the out arguments.
		/// </summary>
		[DispId(10)]
		[Description("Returns closest point and distance from given point")]
		bool GetClosestPoint([In]double pointX, [In]double pointY, [In]double pointZ, out IADPoint ppClosestPoint, out double pDistance);
		
		/// <summary>
		/// The ray is given as a start point and a direction in separate doubles. bBidrection
		/// switches whether hits behind the start are also considered, and the bool tells whether
		/// any hit was found.
		/// </summary>
		[DispId(11)]
		[Description("Returns intersection point and distance from given ray")]
		bool GetRayIntersectionPoint([In]double pointX, [In]double pointY, [In]double pointZ, [In]double rayDirX, [In]double rayDirY, [In]double rayDirZ, [In]bool bBidrection, out IADPoint ppXPoint, out double pDistance);
		#endregion
	}
}
