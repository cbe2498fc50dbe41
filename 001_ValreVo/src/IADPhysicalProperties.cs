/*
 * Declares a read-only COM dual interface reporting a design's topology counts, bounding extents,
 * mass properties and material name. Multi-value results such as extents, centre of gravity,
 * inertia values and principal axes come back through out parameters rather than returned objects.
 * All its methods and properties only read; none of them change the design.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	[Guid("6CFF68C8-5123-4e2d-AEC0-C01986DF9BE6")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADPhysicalProperties interface")]
	public interface IADPhysicalProperties
	{
		[DispId(1)]
		int PartsCount{[Description("Returns the number of parts in design")]get;}

		[DispId(2)]
		int LumpsCount{[Description("Returns the number of lumps in design")]get;}

		[DispId(3)]
		int FacesCount{[Description("Returns the number of faces in design")]get;}

		[DispId(4)]
		int EdgesCount{[Description("Returns the number of edges in design")]get;}

		[DispId(5)]
		int VerticesCount{[Description("Returns the number of vertices in design")]get;}

		[DispId(6)]
		int UniquePartsCount{[Description("Returns the number of unique parts in design")]get;}


		/// <summary>
		/// The box comes back as two IADPoint corners, the lower (minimum) and upper (maximum) of
		/// the 3D range.
		/// </summary>
		[DispId(7)]
		[Description("Returns Range Box that denotes the max/min of a 3D box")]
		void GetExtents(out IADPoint ppLower, out IADPoint ppUpper);

		[DispId(8)]
		double Volume{[Description("Returns volume of design")]get;}

		[DispId(9)]
		double Mass{[Description("Returns the mass of the design")]get;}

		/// <summary>
		/// The three coordinates are written to separate out doubles instead of an IADPoint.
		/// </summary>
		[DispId(10)]
		[Description("Returns the X, Y and Z coordinates of the center of gravity")]
		void GetCenterOfGravity(out double pX, out double pY, out double pZ);
		
		[DispId(11)]
		double SurfaceArea{[Description("Returns the surface-area of design")]get;}

		/// <summary>
		/// Returns six values: the three diagonal terms XX, YY, ZZ, then the products YZ, ZX, XY,
		/// which together fill a symmetric 3×3 inertia tensor.
		/// </summary>
		[DispId(12)]
		[Description("Returns the XX, YY, ZZ, YZ, ZX, XY values of the moment of inertia")]
		void GetMomentsOfInertia(out double pXX, out double pYY, out double pZZ, out double pYZ, out double pZX, out double pXY);
		
		/// <summary>
		/// Principal moments M1 to M3, each matched with the axis returned by GetPrincipalAxis1,
		/// GetPrincipalAxis2 or GetPrincipalAxis3.
		/// </summary>
		[DispId(13)]
		[Description("Returns the principal moments of inertia")]
		void GetPrincipalMomentsOfInertia(out double pM1, out double pM2, out double pM3);

		[DispId(14)]
		[Description("Returns the orientation of the first principal axis")]
		void GetPrincipalAxis1(out double pX, out double pY, out double pZ);

		[DispId(15)]
		[Description("Returns the orientation of the second principal axis")]
		void GetPrincipalAxis2(out double pX, out double pY, out double pZ);

		[DispId(16)]
		[Description("Returns the orientation of the third principal axis")]
		void GetPrincipalAxis3(out double pX, out double pY, out double pZ);
		
		[DispId(17)]
		string Material{[Description("Returns name of the material used for the design")]get;}
	}
}
