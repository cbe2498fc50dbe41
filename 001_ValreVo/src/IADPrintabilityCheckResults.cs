/*
 * Declares a read-only COM dual interface holding the results of a printability check. It reports
 * a separate int count for each error category, such as wall thickness, gap, void, bottleneck,
 * overhang and manifold-solid errors.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	[Guid("E316CEC3-1283-45B6-B977-C09EFD95B18F")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADPrintabilityCheckResult interface")]
	public interface IADPrintabilityCheckResults
	{
		[DispId(1)]
		int WallThicknessErrors{[Description("Returns the number of Wallthickness errors in design")]get;}


		[DispId(2)]
		int GapThicknessErrors{[Description("Returns the number of Gapthickness errors in design")]get;}


		[DispId(3)]
		int InterlockingErrors{[Description("Returns the number of Interlocking Errors in design")]get;}


		[DispId(4)]
		int VoidErrors{[Description("Returns the number of Void errors in design")]get;}


		[DispId(5)]
		int BottleneckErrors{[Description("Returns the number of Bottleneck errors in design")]get;}


		[DispId(6)]
		int OverhangErrors{[Description("Returns the number of Overhang errors in design")]get;}


		[DispId(7)]
		int ManifoldsolidErrors{[Description("Returns the number of Manifoldsolid errors in design")]get;}


		/// <summary>
		/// Alongside the counts, PrinterName returns the printer the check was run for, and
		/// ModelSizeError reports the size error as a single int.
		/// </summary>
		[DispId(8)]
		string PrinterName{[Description("Returns the current printer name")]get;}

		[DispId(9)]
		int ModelSizeError{[Description("Returns model size error in design")]get;}
	}

}
