/*
 * Lists the exploded views of an assembly session as a COM collection, looked up by unique
 * identifier or index, and names the view that is current.
 */
namespace ValreVo
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("F9713E78-2365-4644-95C4-7DD2193B8E0A"), Description("IADExplodedViews interface")]
    public interface IADExplodedViews
    {
        /// <summary>
        /// DispId -4 lets script clients loop over the exploded views with For Each.
        /// </summary>
        [Description("Returns an enumerator for the collection"), DispId(-4)]
        IEnumerator GetEnumerator();
        [Description("Given an exploded view's unique identifier or index, returns the exploded view")]
        [DispId(0)]
        ValreVo.IADExplodedView Item(object index);


        [Description("Gets count of exploded views in this collection"), DispId(1)]
        int Count { get; }


        [DispId(2), Description("Returns an enumerator for the collection")]
        ValreVo.DIEnum Enum { get; }


        /// <summary>
        /// This returns the current view from the collection side; IADExplodedView.IsCurrent gives
        /// the same flag for a single view.
        /// </summary>
        [DispId(3), Description("Returns current exploded view in this assembly session.")]
        ValreVo.IADExplodedView CurrentExplodedView { get; }
    }

}
