/*
 * Describes a single view placed on a drawing sheet: its object type, editable name, owning sheet,
 * automation root, view type and 2D extents.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using ValreVo;
    using System.ComponentModel;

    [Guid("8A4C85C2-0ECF-41EB-87A8-3B112D757CFE"), ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Description("IADDrawingView interface")]
    public interface IADDrawingView
    {
        [DispId(1), Description("Returns a pre-defined constant that identifies the type of this object")]
        ValreVo.ADObjectType Type { get; }


        [DispId(2), Description("Sets/Returns the name of this sheet")]
        string Name { get; set; }


        [DispId(3), Description("Returns the automation root")]
        ValreVo.IADRoot Root { get; }


        [Description("Returns the sheet to which this view belongs"), DispId(4)]
        ValreVo.IADSheet Sheet { get; }


        /// <summary>
        /// Both corners come back as out parameters, so the caller derives width and height from
        /// them: lower (10, 20) and upper (110, 70) give a width of 100 and a height of 50.
        /// </summary>
        [DispId(5), Description("Gets the height and width of the drawing view.")]
        void GetExtents(out ValreVo.IAD2DPoint pLower, out ValreVo.IAD2DPoint pUpper);


        [DispId(6)]
        ValreVo.ADDrawingViewType ViewType
        {
            get;
        }
    }
}
