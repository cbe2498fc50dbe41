/*
 * Declares a COM dual interface for a rack constraint, extending IADAssemblyConstraint with its
 * pinion radius parameter.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	[Guid("53B955DD-3489-4312-B166-1FF13D21C336")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADRackConstraint interface")]
	public interface IADRackConstraint : IADAssemblyConstraint
	{
		[DispId(1)]
		IADParameter PinionRadius{[Description("Gets the Pinion Radius Parameter")]get;}
	}
}
