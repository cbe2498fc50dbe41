/*
 * Reports the unit system of a drawing and holds its editable number and description text. Only
 * Number and Description have setters; the two unit properties are read-only, so units cannot be
 * changed through this interface.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using ValreVo;
    using System.ComponentModel;

    [ComVisible(true), Guid("4D585754-D354-4243-815E-A48263B4F3D1"), InterfaceType(ComInterfaceType.InterfaceIsDual), Description("IADDrawingProperties interface")]
    public interface IADDrawingProperties
    {
        [DispId(1), Description("Returns the length units of design")]
        ValreVo.ADUnits LengthUnits { get; }


        [DispId(2), Description("Returns the angle units of design")]
        ValreVo.ADUnits AngleUnits { get; }


        [DispId(3), Description("Sets/Returns Drawing Number")]
        string Number { get; set; }


        [DispId(4), Description("Sets/Returns Drawing Description")]
        string Description { get; set; }

    }

}
