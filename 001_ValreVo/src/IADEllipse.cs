/*
 * Exposes the geometry of a full ellipse curve, derived from IADCurve: its center, plane normal,
 * major axis length and minor-to-major ratio.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true), Guid("A4D47C2E-5E16-403f-BA59-2F8245D6B151"), Description("IADEllipse interface")]
    public interface IADEllipse : IADCurve
    {
        [DispId(1), Description("Gets center point of ellipse")]
        ValreVo.IADPoint Center { get; }

        [DispId(2), Description("Outputs the unit vector perpendicular to the plane of the ellipse")]
        ValreVo.IADVector Axis { get; }

        [DispId(3), Description("Gets length of major axis")]
        double MajorAxis { get; }

        /// <summary>
        /// The minor axis length is MajorAxis times this ratio, so a major axis of 10 with a ratio
        /// of 0.4 gives a minor axis of 4.
        /// </summary>
        [DispId(4), Description("Gets the ratio of minor axis ot the major axis")]
        double MinorMajorRatio { get; }
    }

}
