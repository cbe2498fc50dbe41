/*
 * Declares a COM dual interface for a project feature, extending IADPartFeature. It reports the
 * cutout flag, the source sketch, the parameter driving the depth, and whether the projection
 * direction goes into the sketch plane.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	[Guid("AF0BEE6D-208B-45AC-9624-FE89DDCCD7BB")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADProjectFeature interface")]
	public interface IADProjectFeature : IADPartFeature
	{
		[DispId(1)]
		bool IsCutout{[Description("Returns True if project is a cutout")]get;}


		[DispId(2)]
		IADSketch Sketch{[Description("Returns the sketch used to create project")]get;}


		[DispId(3)]
		IADParameter DepthParameter{[Description("Returns the parameter driving the project depth")]get;}


		[DispId(4)]
		bool IsIntoSketchPlane{[Description("Gets if project direction is into sketch plane")]get;}
	}
}
