/*
 * Lists the steps of one exploded view as a COM collection with a count, two enumerators and an
 * Item lookup by name or index.
 */
namespace ValreVo
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [ComVisible(true), Guid("0896C891-8A11-443f-B4C9-7527C0148942"), InterfaceType(ComInterfaceType.InterfaceIsDual), Description("IADExplodedViewSteps interface")]
    public interface IADExplodedViewSteps
    {
        /// <summary>
        /// DispId -4 is the COM new-enum slot that For Each uses, and DispId 0 makes Item the
        /// default member.
        /// </summary>
        [DispId(-4)]
        [Description("Returns an enumerator for the collection")]
        IEnumerator GetEnumerator();
        [Description("Given an exploded view step's name or index, returns the exploded view step"), DispId(0)]
        ValreVo.IADExplodedViewStep Item(object index);


        [Description("Gets count of exploded view steps in this collection"), DispId(1)]
        int Count { get; }


        [Description("Returns an enumerator for the collection"), DispId(2)]
        ValreVo.DIEnum Enum { get; }
    }

}
