/*
 * Holds one boolean switch per kind of drawing object that picking in a drawing session should
 * accept, and is reached through IADDrawingSession.SelectionFilter. Each flag can be read and
 * written on its own, and the interface is dual, so script clients set the flags by DispId.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [Guid("905490D0-DD47-444c-B503-64764B8ECA2F"), ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Description("IADDrawingSelectionFilter interface")]
    public interface IADDrawingSelectionFilter
    {
        /// <summary>
        /// Late-bound clients reach these flags by DispIds 1 to 8 and early-bound clients by
        /// declaration order, so neither may change.
        /// </summary>
        [DispId(1), Description("If true, 2D sketches are selectable.")]
        bool Views { get; set; }

        [DispId(2), Description("If true, 2D sketches are selectable.")]
        bool Parts { get; set; }

        [DispId(3), Description("If true, 2D sketches are selectable.")]
        bool Segments { get; set; }

        [DispId(4), Description("If true, 2D sketches are selectable.")]
        bool Sketches2D { get; set; }

        [Description("If true, vertices are selectable."), DispId(5)]
        bool Vertices { get; set; }

        [Description("If true, dimensions are selectable."), DispId(6)]
        bool Dimensions { get; set; }

        [DispId(7), Description("If true, annotations are selectable.")]
        bool Annotations { get; set; }

        [Description("If true, redlines are selectable."), DispId(8)]
        bool Redlines { get; set; }
    }
}
