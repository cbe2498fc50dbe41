/*
 * Defines the COM surface of a drawing session, extending IADSession with file exports, access to
 * the selection filter, the sheet collection and the drawing properties, and reprojection of
 * views. Each export takes a destination path. ExportPDF's description limits it to the active
 * sheet, and its append flag is the only export option beyond the path.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using ValreVo;
    using System.ComponentModel;

    [ComVisible(true), Guid("134EA0F1-F368-4c02-AD49-CD4592D53AE4"), Description("IADDrawingSession interface"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADDrawingSession : IADSession
    {
        /// <summary>
        /// The In attribute marks fileName as passed into the session only; it is not marshalled
        /// back to the caller.
        /// </summary>
        [DispId(1), Description("Exports the drawing session as a Renvonix STEP file at the specified filepath")]
        void ExportSTEP([In] string fileName);


        [DispId(2), Description("Exports the drawing session as a AUTOCAD DWG file at the specified filepath")]
        void ExportDWG([In] string fileName);


        [Description("Exports the drawing session as a AUTOCAD DXF file at the specified filepath"), DispId(3)]
        void ExportDXF([In] string fileName);


        [Description("Export the bill of materials as a .csv file at the specified path. This is an obsolete method."), DispId(4)]
        void ExportBOM([In] string fileName);


        [Description("Gets the interface to this drawing session's selection filter."), DispId(5)]
        ValreVo.IADDrawingSelectionFilter SelectionFilter { get; }


        [Description("Gets the collection of sheets in the drawing."), DispId(6)]
        ValreVo.IADSheets Sheets { get; }


        [DispId(7), Description("Returns the drawing properties of the drawing")]
        ValreVo.IADDrawingProperties Properties { get; }


        /// <summary>
        /// views is an IObjectCollector of the views to reproject, and the description allows all
        /// views or a subset. projectViewMode picks the target ADDrawingViewType, and
        /// retainViewType is passed alongside it as a separate flag.
        /// </summary>
        [Description("Reproject all or a set of drawing views contained in the drawing session."), DispId(8)]
        void ReprojectViews(IObjectCollector views, ADDrawingViewType projectViewMode, bool retainViewType);


        [DispId(9), Description("Exports the active drawing sheet to a PDF file.")]
        void ExportPDF(string filePath, bool append);
    }

}
