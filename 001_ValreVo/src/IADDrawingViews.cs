/*
 * Exposes the drawing views of a session as a COM collection with a count, an indexed Item, two
 * enumerators and a back-reference to the owning IADDrawingSession.
 */
namespace ValreVo
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using ValreVo;
    using System.ComponentModel;

    [Description("IADDrawingViews interface"), Guid("E92D76B0-7EAB-4EA7-812B-F8F8F2B4C11C"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true)]
    public interface IADDrawingViews
    {
        /// <summary>
        /// DispId -4 is the COM new-enum slot, which lets scripting clients loop over the views
        /// with For Each.
        /// </summary>
        [DispId(-4)]
        [Description("Returns an enumerator for the collection")]
        IEnumerator GetEnumerator();
        /// <summary>
        /// DispId 0 makes Item the default member, so late-bound clients can index the collection
        /// directly. Because index is typed as object, the implementation decides which kinds of
        /// index it accepts.
        /// </summary>
        [Description("Given a numerical index into the collection, returns the corresponding view")]
        [DispId(0)]
        ValreVo.IADDrawingView Item(object index);


        [DispId(1), Description("Returns the number of views in this collection")]
        int Count { get; }


        [Description("Returns an enumerator for the collection"), DispId(2)]
        ValreVo.DIEnum Enum { get; }


        [DispId(3), Description("Returns the drawing session for the collection")]
        ValreVo.IADDrawingSession Session { get; }

    }
}
