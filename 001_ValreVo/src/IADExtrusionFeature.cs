/*
 * Exposes an extrusion feature extending IADPartFeature: whether it cuts, the sketch it sweeps,
 * its depth and draft parameters, its end condition and the direction of extrusion. IsOutwardDraft
 * is the only writable member; everything else is read-only.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [InterfaceType(ComInterfaceType.InterfaceIsDual), Description("IADExtrusionFeature interface"), ComVisible(true), Guid("2DB974D2-B951-425e-9210-85DA8789A49A")]
    public interface IADExtrusionFeature : IADPartFeature
    {
        [Description("Returns True if extrusion is a cutout"), DispId(1)]
        bool IsCutout { get; }

        [Description("Returns the sketch used to create extrusion"), DispId(2)]
        ValreVo.IADSketch Sketch { get; }


        /// <summary>
        /// Read EndConditionType first, because the description restricts this parameter to blind
        /// and mid-plane end conditions.
        /// </summary>
        [Description("Returns the parameter driving the extrusion depth (valid only for blind and mid-plane end conditions)"), DispId(3)]
        ValreVo.IADParameter DepthParameter { get; }


        [Description("Returns the parameter driving the draft angle if it exists"), DispId(4)]
        ValreVo.IADParameter DraftParameter { get; }


        [DispId(5), Description("Gets/sets if draft is outward or not")]
        bool IsOutwardDraft { get; set; }


        [Description("Gets the end condition information"), DispId(6)]
        ValreVo.IADTargetProxy EndCondition { get; }


        [Description("Gets the end conditon type"), DispId(7)]
        ValreVo.ADPartFeatureEndCondition EndConditionType { get; }


        /// <summary>
        /// Direction gives the referenced edge or axis with its occurrence, DirectionVector gives
        /// the resulting vector, IsDirectionReversed says whether it is flipped, and DirectionType
        /// records which method was used.
        /// </summary>
        [DispId(8), Description("Gets the direction proxy with Occurrence and direction object(edge/Axis)")]
        ValreVo.IADTargetProxy Direction { get; }


        [DispId(9), Description("Gets the direction vector")]
        ValreVo.IADVector DirectionVector { get; }


        [DispId(10), Description("Gets if direction is reverse")]
        bool IsDirectionReversed { get; }


        [DispId(11), Description("Gets the direction type used for creating this extrusion")]
        ValreVo.ADDirectionType DirectionType { get; }


        /// <summary>
        /// Unlike the depth and draft values, this offset is a plain double rather than an
        /// IADParameter.
        /// </summary>
        [DispId(12), Description("Returns the distance of the To Geometry Offset if it exists")]
        double ToGeometryOffset { get; }
    }

}
