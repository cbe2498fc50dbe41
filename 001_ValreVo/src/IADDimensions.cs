/*
 * Declares the COM dual interface for the dimensions of one sketch. It has enumeration, indexing
 * and count members, and placement methods that add linear, radial or diametric dimensions to
 * sketch figures and return the new dimension.
 */
namespace ValreVo
{
	using ValreVo;
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Runtime.InteropServices;

	/// <summary>
	///    The IADDimensions interface
	/// </summary>
	[Guid("035F84BC-46B0-42de-84E7-713B9CD01F24"),
	ComVisible(true),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADDimensions interface")]
	public interface IADDimensions
	{

		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();

		/// <summary>
		/// This collection takes an int index, whereas the point and surface collections take a
		/// variant, so script callers must pass a number here.
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index into the collection, returns the corresponding Dimension")]
		IADDimension Item(int index);

		[DispId(1)]
		[Description("Returns the number of Dimensions this collection")]
		int Count {get;}

		[DispId(2)]
		[Description("Returns an enumerator for the collection")]
		DIEnum Enum { get;}

		[DispId(3)]
		[Description("Returns the parent sketch for the collection")]
		IADSketch Sketch{get;}

		/// <summary>
		/// The dimension argument is marked Optional, so it can be omitted. Its variant type lets
		/// the caller supply a value, which presumably sets the dimension's size.
		/// </summary>
		[DispId(4)]
		[Description("Places a linear dimension between the end points of the line")]
		IADDimension PlaceLinearDimension([In] IADSketchLine pSketchLine, [In, Optional] object dimension);

		/// <summary>
		/// Takes a general sketch figure. The description limits it to circles and circular arcs.
		/// </summary>
		[DispId(5)]
		[Description("Places a radial dimension for Circle/CiruclarArc type figures")]
		IADDimension PlaceRadialDimension([In] IADSketchFigure pSketchFigure, [In, Optional] object dimension);

		[DispId(6)]
		[Description("Places a diametric dimension")]
		IADDimension PlaceDiametricDimension([In] IADSketchCircle pSketchCircle, [In, Optional] object dimension);

		/// <summary>
		/// This overload measures between two sketch points instead of the endpoints of one line.
		/// Because COM type libraries cannot hold overloads, type library export gives it a
		/// decorated name for late-bound clients.
		/// </summary>
		[DispId(7)]
		[Description("Places a linear dimension between two points.")]
		IADDimension PlaceLinearDimension([In] IADSketchPoint pStartSketchPoint,[In] IADSketchPoint pEndSketchPoint, [In, Optional] object dimension);
	}
}
