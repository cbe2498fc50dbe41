using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Renvonix Design Torus interface pointer wrapper 
	/// <para>generated from IADTorus</para>
	/// </summary>
	[Guid("2F003E24-9404-4357-94F3-CEF9BAEE831B")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADTorus interface")]
	public interface IADTorus : IADSurface
	{
		/// <summary>
		/// Get
		/// </summary>
		[DispId(1)]
		IADPoint Center
		{
			// The center is returned as a point, while Axis is a direction vector; the two are
			// separate objects.
			[Description("Gets center point of Torus")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(2)]
		IADVector Axis
		{
			[Description("Gets normal of the Torus")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(3)]
		double MajorRadius
		{
			// MajorRadius runs from the center to the middle of the tube, so a torus with major 10
			// and minor 2 reaches 12 from the center.
			[Description("Gets radius of Torus")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(4)]
		double MinorRadius
		{
			[Description("Gets radius of circular cross section used to create Torus")]
			get;
		}
	}
}
