/*
 * Declares a read-only COM dual interface for a 3D point whose X, Y and Z coordinates are each
 * returned as a double. Other interfaces, such as IADPlane and IADPhysicalProperties, hand points
 * out in this form.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	[Guid("D823497E-7965-4808-A681-62DE11A420F6")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADPoint interface")]
	public interface IADPoint
	{
		[DispId(1)]
		double X{[Description("Returns the X coordinate of the 3D point.")]get;}


		[DispId(2)]
		double Y{[Description("Returns the Y coordinate of the 3D point.")]get;}


		[DispId(3)]
		double Z{[Description("Returns the Z coordinate of the 3D point.")]get;}
	}
}
