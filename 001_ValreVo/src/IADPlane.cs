/*
 * Declares a COM dual interface for a planar surface, extending IADSurface with the plane's root
 * point and normal vector.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	[Guid("EB9DB43E-FAD2-4c05-8A3B-36FDAF3570B7")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADPlane interface")]
	public interface IADPlane : IADSurface
	{
		[DispId(1)]
		IADPoint RootPoint{[Description("Gets root point of Plane")]get;}


		[DispId(2)]
		IADVector Normal{[Description("Gets Plane normal")]get;}
	}
}
