/*
 * Declares the COM dual interface for a session's design point collection. Callers can enumerate
 * it, index it or count it, and it has factory methods that build a point from coordinates or from
 * existing geometry. Every geometry argument of a factory method is paired with the occurrence
 * that precedes it, which tells the implementation which placed instance that geometry belongs to.
 * Each factory takes a trailing name that defaults to an empty string, so script callers may leave
 * it out.
 */
namespace ValreVo
{
	using ValreVo;
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Runtime.InteropServices;

	/// <summary>
	///    The IADDesignPoints interface
	/// </summary>
	[Guid("52DAABB5-628C-4fbf-A18A-36F3773FA935"),
	ComVisible(true),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADDesignPoints interface")]
	public interface IADDesignPoints
	{
		/// <summary>
		/// DispId -4 is the standard COM identifier for a new enumerator. It lets For Each loops in
		/// scripting clients walk the collection through this method.
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();

		/// <summary>
		/// DispId 0 makes this the default member, so a script can write points(i) instead of
		/// points.Item(i). The index is typed object, so any variant reaches the implementation,
		/// and the implementation decides how to interpret it.
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index into the collection, returns the corresponding design point")]
		IADDesignPoint Item(object index);

		[DispId(1)]
		[Description("Returns the number of design points in this collection")]
		int Count { get; }

		[DispId(2)]
		[Description("Returns an enumerator for the collection")]
		DIEnum Enum { get; }

		[DispId(3)]
		[Description("Returns the design session for the collection")]
		IADDesignSession Session { get; }

		/// <summary>
		/// Creates a point directly from three absolute doubles, with no occurrence or source
		/// geometry involved.
		/// </summary>
		[DispId(4)]
		[Description("Creates a design point given X, Y and Z coordinates")]
		IADDesignPoint CreatePoint([In] double XCoord, [In] double YCoord, [In] double ZCoord, [In, DefaultParameterValue("")] string name);

		[DispId(5)]
		[Description("Creates a design point at the center of a circular edge")]
		IADDesignPoint CreatePointFromCircularEdge([In] IADOccurrence pOccurrence, [In] IADEdge pEdge, [In, DefaultParameterValue("")] string name);

		[DispId(6)]
		[Description("Creates a design point at the center of a toroidal face")]
		IADDesignPoint CreatePointFromToroidalFace([In] IADOccurrence pOccurrence, [In] IADFace pFace, [In, DefaultParameterValue("")] string name);

		/// <summary>
		/// The offsets are typed object rather than double, so each one arrives as a variant. The
		/// source point is marshalled as an IDispatch pointer, so any automation object can be
		/// passed, and the implementation resolves which kinds it accepts.
		/// </summary>
		[DispId(7)]
		[Description("Creates a new design point at a given offset distance from another point/vertex")]
		IADDesignPoint CreateAtOffsetToPoint([In] IADOccurrence pOccurrence, [In, MarshalAs(UnmanagedType.IDispatch)] object pPoint, [In] object XOffset, [In] object YOffset, [In] object ZOffset, [In, DefaultParameterValue("")] string name);

		/// <summary>
		/// The ratio is measured from the start point of the edge. As a worked case, a ratio of 0.5
		/// on an edge of length 10 asks for the point 5 units along it.
		/// </summary>
		[DispId(8)]
		[Description("Creates a new design point on a given edge at a set ratio from its start point")]
		IADDesignPoint CreateOnEdge([In] IADOccurrence pOccurrence, [In] IADEdge pEdge, [In] double ratio, [In, DefaultParameterValue("")] string name);

		/// <summary>
		/// Each point object is paired with its own occurrence, so the two endpoints may come from
		/// different placed instances.
		/// </summary>
		[DispId(9)]
		[Description("Creates a new design point at a set ratio between two given points")]
		IADDesignPoint CreateBetween2Points([In] IADOccurrence pOccurrence1, [In, MarshalAs(UnmanagedType.IDispatch)] object pPoint1, [In] IADOccurrence pOccurrence2, [In, MarshalAs(UnmanagedType.IDispatch)] object pPoint2, [In] double ratio, [In, DefaultParameterValue("")] string name);

		/// <summary>
		/// The point is given in the first occurrence and the target plane in the second. The X and
		/// Y offsets are variants, like those of the offset method.
		/// </summary>
		[DispId(10)]
		[Description("Creates a new design point projected on to a plane")]
		IADDesignPoint CreateByProjectingToPlane([In] IADOccurrence pOccurrence1, [In, MarshalAs(UnmanagedType.IDispatch)] object pPoint, [In] IADOccurrence pOccurrence2, [In, MarshalAs(UnmanagedType.IDispatch)] object pPlane, [In] object XOffset, [In] object YOffset, [In, DefaultParameterValue("")] string name);

		/// <summary>
		/// The three plane arguments are marshalled as IDispatch, so either design planes or faces
		/// can be passed, each with its owning occurrence.
		/// </summary>
		[DispId(11)]
		[Description("Creates a design point at intersection of three design planes/faces")]
		IADDesignPoint CreateBy3Planes([In] IADOccurrence pOccurrence1, [In, MarshalAs(UnmanagedType.IDispatch)] object pPlane1, [In] IADOccurrence pOccurrence2, [In, MarshalAs(UnmanagedType.IDispatch)] object pPlane2, [In] IADOccurrence pOccurrence3, [In, MarshalAs(UnmanagedType.IDispatch)] object pPlane3, [In, DefaultParameterValue("")] string name);

		/// <summary>
		/// Both axis arguments are IDispatch objects, each paired with its own occurrence, so axes
		/// or edges from separate instances can be intersected.
		/// </summary>
		[DispId(12)]
		[Description("Creates a design point at the intersection of two design axes/edges")]
		IADDesignPoint CreateBy2Axes([In] IADOccurrence pOccurrence1, [In, MarshalAs(UnmanagedType.IDispatch)] object pAxis1, [In] IADOccurrence pOccurrence2, [In, MarshalAs(UnmanagedType.IDispatch)] object pAxis2, [In, DefaultParameterValue("")] string name);

		[DispId(13)]
		[Description("Creates a design point at the intersection of an axis/edge and a plane/face")]
		IADDesignPoint CreateByAxisAndPlane([In] IADOccurrence pOccurrence1, [In, MarshalAs(UnmanagedType.IDispatch)] object pAxis, [In] IADOccurrence pOccurrence2, [In, MarshalAs(UnmanagedType.IDispatch)] object pPlane, [In, DefaultParameterValue("")] string name);

	}
}
