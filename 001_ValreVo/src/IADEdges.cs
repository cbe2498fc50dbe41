/*
 * Presents the edges of a part session as a COM collection. Unlike the object-indexed view
 * collections it is indexed by an integer, and it has a count, two enumerators and the owning
 * IADPartSession.
 */
namespace ValreVo
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("5993B2B1-7555-4bd5-951C-9E9D5977717B"), Description("IADEdges interface")]
    public interface IADEdges
    {
        /// <summary>
        /// DispId -4 marks the COM new-enum member, and DispId 0 on Item makes it the default
        /// member for late-bound indexing.
        /// </summary>
        [Description("Returns an enumerator for the collection"), DispId(-4)]
        IEnumerator GetEnumerator();
        [Description("Given a numerical index into the collection, returns the corresponding Edge"), DispId(0)]
        ValreVo.IADEdge Item(int index);


        [Description("Returns the number of Edges in this collection"), DispId(1)]
        int Count { get; }


        [Description("Returns an enumerator for the collection"), DispId(2)]
        ValreVo.DIEnum Enum { get; }


        [DispId(3), Description("Returns the part session for the collection")]
        IADPartSession Session
        {
            get;
        }
    }

}
