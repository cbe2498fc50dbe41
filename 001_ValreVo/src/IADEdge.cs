/*
 * Gives COM access to one topological edge of a body: its owning part session and body, the faces
 * sharing it, its coedge on a given face, its start and end vertices, its curve geometry, a 3D
 * bounding box and identity data. Key and TimeStamp let a caller keep track of an edge across
 * model changes: Key is a persistent byte key, and TimeStamp is a value that changes when the edge
 * is modified. IsSenseReversed relates the direction of Geometry to the direction of the edge.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("3CBB1377-A7BB-4f01-8948-59CB0D02046A"), Description("IADEdge interface")]
    public interface IADEdge
    {
        [DispId(1), Description("Returns a pre-defined constant that identifies the type of this object")]
        ValreVo.ADObjectType Type { get; }

        [Description("Returns a pre-defined constant that identifies the topology type of this object"), DispId(2)]
        ValreVo.ADTopologyType TopologyType { get; }

        [Description("Get the part session owning the body"), DispId(4)]
        ValreVo.IADPartSession Part { get; }

        [Description("Get the owning body"), DispId(5)]
        ValreVo.IADBody Body { get; }

        [DispId(6), Description("Get all faces sharing this edge")]
        ValreVo.IADFaces Faces { get; }

        /// <summary>
        /// face should be one of the faces returned by Faces, and the result is a single coedge on
        /// that face.
        /// </summary>
        [DispId(7), Description("Get one Coedge of the Edge on the given face")]
        ValreVo.IADCoedge Coedge([In] ValreVo.IADFace face);

        [Description("Gets the start vertex of the edge"), DispId(8)]
        ValreVo.IADVertex StartVertex { get; }

        [DispId(9), Description("Gets the end vertex of the edge")]
        ValreVo.IADVertex EndVertex { get; }

        /// <summary>
        /// The getter's return value is marshalled as a SAFEARRAY of VT_UI1, so managed callers
        /// receive an Array whose elements are bytes. Compare two keys element by element, because
        /// Array equality only compares references.
        /// </summary>
        [Description("Gets the Persistent Key property of this Edge"), DispId(10)]
        Array Key { [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] get; }

        [Description("Get the curve geometry associated with this edge"), DispId(11)]
        ValreVo.IADCurve Geometry { get; }

        [Description("Returns Range Box that denotes the max/min of a 3D box for this edge"), DispId(12)]
        void GetExtents(out ValreVo.IADPoint ppLower, out ValreVo.IADPoint ppUpper);

        /// <summary>
        /// When true, walking the edge from StartVertex to EndVertex runs against the parameter
        /// direction of Geometry.
        /// </summary>
        [Description("Returns true if the direction Geometry is not in the direction of the Edge"), DispId(13)]
        bool IsSenseReversed { get; }

        [Description("Returns time stamp of this edge; the time stamp changes when the edge is modified"), DispId(14)]
        int TimeStamp { get; }

    }

}
