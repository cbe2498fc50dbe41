/*
 * Describes one step of an exploded view: its name, description, owning view, position in the
 * sequence and the occurrences it moves. For each moved occurrence, a caller can read the starting
 * transform, the number of motion segments, one transformation per segment and a segment member
 * name.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [Guid("93B4CAC6-7CEA-40d6-837C-E434926F28C5"), ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Description("IADExplodedViewStep interface")]
    public interface IADExplodedViewStep
    {
        [DispId(1), Description("Gets the type of this object")]
        ValreVo.ADObjectType Type { get; }


        [DispId(2), Description("Gets the name of this exploded view step")]
        string Name { get; }


        [DispId(3), Description("Gets the exploded view for this step")]
        ValreVo.IADExplodedView ExplodedView { get; }


        /// <summary>
        /// Steps are ordered by this number within the owning view's sequence.
        /// </summary>
        [DispId(4), Description("Gets the serial number of the step in the sequence of steps")]
        int SerialNumber { get; }


        [DispId(5), Description("Gets the occurrences transformed in this step")]
        ValreVo.IADOccurrences Occurrences { get; }


        /// <summary>
        /// According to the descriptions, the collector holds one IADTransformation per segment, so
        /// its size matches SegmentCount for the same occurrence. For example, an occurrence moved
        /// in three segments gives a count of 3 and three transformations.
        /// </summary>
        [DispId(6), Description("Gets an IObjectCollector of IADTransformation objects, corresponding to each segment for this occurrence")]
        ValreVo.IObjectCollector SegmentTransformations([In] ValreVo.IADOccurrence occurrence);


        [Description("Gets count of the segments for this occurrence"), DispId(7)]
        int SegmentCount([In] ValreVo.IADOccurrence occurrence);


        [DispId(8), Description("Gets the description associated with this step")]
        string Description { get; }


        [DispId(9), Description("Gets initial transformaion of the occurrence")]
        ValreVo.IADTransformation InitialTransform([In] ValreVo.IADOccurrence pOccurrence);


        [DispId(10), Description("Gets an string of InclusionDesignName objects, corresponding to each segment for this occurrence")]
        string SegmentMemberName([In] ValreVo.IADOccurrence occurrence);
    }
}
