/*
 * Describes an elliptical arc curve with the same center, normal, major axis and ratio members as
 * IADEllipse, plus start and end points. It derives from IADCurve directly, not from IADEllipse,
 * so an arc cannot be cast to IADEllipse and code that reads both must handle each interface
 * separately.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("01EE5FAC-C570-4563-9C50-22A0EA76B96D"), Description("IADEllipticalArc interface")]
    public interface IADEllipticalArc : IADCurve
    {
        [DispId(1), Description("Gets the center point of the Elliptical Arc")]
        ValreVo.IADPoint Center { get; }

        [DispId(2), Description("Outputs the unit vector perpendicular to the plane of the Elliptical Arc")]
        ValreVo.IADVector Axis { get; }

        [DispId(3), Description("Gets length of major axis")]
        double MajorAxis { get; }

        [DispId(4), Description("Gets the ratio of the minor axis to the major axis")]
        double MinorMajorRatio { get; }

        /// <summary>
        /// Start and End bound the arc on the ellipse defined by the members above.
        /// </summary>
        [DispId(5), Description("Returns start point")]
        ValreVo.IADPoint Start { get; }

        [Description("Returns end point"), DispId(6)]
        ValreVo.IADPoint End { get; }
    }

}
