/*
 * Declares COM interop contracts for 2D sketch geometry: a figure collection that lists the
 * figures of a sketch and also creates new points, lines, circles, arcs, rectangles, B-splines and
 * ellipses in it, plus typed views of lines, points, shape patterns and text. Each interface is
 * ComImport and dual, so calls reach the object either through the vtable, in declaration order,
 * or late-bound through the DispId numbers. Both the order and the numbers must stay as they are
 * for existing callers to bind. A creation method returns the new figure's own interface, which is
 * then read through properties such as Start, End, X and Y.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADSketchFigures

	[ComVisible(true), ComImport,
	Guid("4E8BF3EC-781F-496c-ADE9-65B6B1892361"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSketchFigures interface")
	]
	public interface IADSketchFigures
	{
		
		#region Properties

		/// <summary>
		/// DispId -4 is the standard new-enum slot, which the interop layer maps to an enumerator
		/// so that C# foreach and scripting For Each can walk the figures.
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();
		
		/// <summary>
		/// DispId 0 makes Item the default member, so late-bound clients may write figures(i). The
		/// index travels as a VARIANT, so the implementing object decides which types and which
		/// range it accepts.
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index into the collection, returns the corresponding sketch figure")]
		IADSketchFigure Item(object index);
		
		/// <summary>
		/// Gives the bound for index loops over Item; this declaration does not fix whether
		/// indexing starts at 0 or 1.
		/// </summary>
		[DispId(1)]
		[Description("Returns the number of figures in this collection")]
		int Count { get; }
		
		/// <summary>
		/// A separate enumerator object of type DIEnum, alongside the GetEnumerator slot.
		/// </summary>
		[DispId(2)]
		[Description("Returns an enumerator for the collection")]
		DIEnum Enum { get; }
		
		[DispId(3)]
		[Description("Returns the parent sketch for the collection")]
		IADSketch Sketch { get; }
		#endregion
		
		#region Methods
		
		/// <summary>
		/// Takes only X and Y, so the point lies in the 2D coordinates of the sketch; the new point
		/// comes back as its own interface.
		/// </summary>
		[DispId(4)]
		[Description("Adds a sketch point")]
		IADSketchPoint AddSketchPoint( [In]double XCoord, [In]double YCoord );
		
		/// <summary>
		/// The two points become the line's Start and End; Length is then the distance between
		/// them, so (0,0) to (3,4) gives 5.
		/// </summary>
		[DispId(5)]
		[Description("Adds a line to sketch")]
		IADSketchLine AddLine( [In] double X1, [In] double Y1, [In] double X2, [In] double Y2 );
		
		/// <summary>
		/// Radius is an object, marshaled as a VARIANT, unlike the double centre coordinates, so it
		/// can be passed in forms other than a plain number; the implementing object decides which
		/// forms it accepts.
		/// </summary>
		[DispId(6)]
		[Description("Adds a circle to sketch given circle's center point and radius")]
		IADSketchCircle AddCircle( [In] double XCenter, [In] double YCenter, [In] object Radius );
		
		/// <summary>
		/// The distance from the centre to the start point fixes the radius, so centre (0,0) and
		/// start (2,0) give radius 2; ArcAngle then sets how far the arc sweeps.
		/// </summary>
		[DispId(7)]
		[Description("Adds a circular arc to sketch given arc center point, arc start point and an arc angle which follows right hand rule")]
		IADSketchCircularArc AddCircularArcByCenterStartAngle([In] double XCenter, [In] double YCenter, [In] double XStartPt, [In] double YStartPt, [In] double ArcAngle);
		
		/// <summary>
		/// For a circular arc, the end point only fits if its distance from the centre equals that
		/// of the start point.
		/// </summary>
		[DispId(8)]
		[Description("Adds a circular arc to sketch given arc center point, start point and end point")]
		IADSketchCircularArc AddCircularArcByCenterStartEnd	([In] double XCenter, [In] double YCenter, [In] double XStartPt, [In] double YStartPt, [In] double XEndPt, [In] double YEndPt );
		
		/// <summary>
		/// Returns an IObjectCollector rather than one figure because four lines are created. For
		/// example, Xlow=0, Ylow=0, Xhigh=2, Yhigh=1 gives corners (0,0), (2,0), (2,1) and (0,1).
		/// </summary>
		[DispId(9)]
		[Description("Adds four sketch lines that form a rectangle with horizontal and vertical sides")]
		IObjectCollector AddRectangle( [In] double Xlow, [In] double Ylow, [In] double Xhigh, [In] double Yhigh );
		
		/// <summary>
		/// Each Array is passed by ref as a SAFEARRAY of VT_R8, so its elements must be doubles. In
		/// a standard B-spline the knot vector has numCtlPoints + order entries, so order 4 with 5
		/// control points needs 9 knots, and there is one weight per control point.
		/// </summary>
		[DispId(10)]
		[Description("Adds a Bspline to sketch given array of control points, knot vector and weights")]
		IADSketchBspline AddBspline([In] int order, [In] int numCtlPoints, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]ref Array pCtlPoints, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]ref Array pKnotVector, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]ref Array pWeights);
		
		[DispId(11)]
		[Description("Adds a circular arc to sketch given arc center point, start point and end point")]
		IADSketchCircularArc AddCircularArcBy3Points([In] double XCenter, [In] double YCenter, [In] double XStartPt, [In] double YStartPt, [In] double XEndPt, [In] double YEndPt);
		
		[DispId(12)]
		[Description("Adds a circular arc to sketch given arc center point, arc start point and an arc angle which follows right hand rule")]
		IADSketchCircularArc AddCircularArc([In] double XCenter, [In] double YCenter, [In] double XStartPt, [In] double YStartPt, [In] double ArcAngle);

		/// <summary>
		/// ID is marshaled as a BSTR. If the object reports failure through its HRESULT, the
		/// default signature transformation turns that into a thrown exception.
		/// </summary>
		[DispId(13)]
		[Description("Returns the sketch figure for the input figure ID.")]
		IADSketchFigure GetFigureByID([In] string ID);

		/// <summary>
		/// The curve is fitted to pass through the given points, so unlike AddBspline there is no
		/// order, knot or weight input; the array must still hold doubles.
		/// </summary>
		[DispId(14)]
		[Description("Creates a Bspline defined by an array of interpolation points.")]
		IADSketchBspline AddBsplineByInterpolation([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]ref Array pInterpolationPoints);

		/// <summary>
		/// minorMajorRatio scales the major length to give the minor one, so majorAxis 4 with ratio
		/// 0.5 gives a minor axis of 2. majorAxisAngle turns the major axis within the sketch.
		/// </summary>
		[DispId(15)]
		[Description("Adds an Ellipse to sketch given the center point, major axis length, minor major ratio and major axis angle.")]
		IADSketchEllipse AddEllipse( [In] double XCenter, [In] double YCenter, [In] double majorAxis, [In] double minorMajorRatio, [In] double majorAxisAngle );

		/// <summary>
		/// The axis sizes come from distances to the centre instead of a length and ratio, so
		/// centre (0,0), major (3,0) and minor (0,1) give a ratio of 1/3.
		/// </summary>
		[DispId(16)]
		[Description("Adds an Ellipse to sketch given the center point, major axis point and minor axis point.")]
		IADSketchEllipse AddEllipseBy3Points( [In] double XCenter, [In] double YCenter, [In] double XMajor, [In] double YMajor, [In] double XMinor, [In] double YMinor );

		/// <summary>
		/// Uses the same length, ratio and angle inputs as AddEllipse, plus start and end points
		/// that bound the part of the ellipse kept as the arc.
		/// </summary>
		[DispId(17)]
		[Description("Adds an EllipticArc to sketch given the center point, major axis length, minor major ratio, start point, end point and major axis angle.")]
		IADSketchEllipticArc AddEllipticArc ( [In] double XCenter, [In] double YCenter, [In] double majorAxis, [In] double minorMajorRatio, [In] double XStart, [In] double YStart, [In] double XEnd, [In] double YEnd, [In] double majorAxisAngle );


		#endregion
		
	}
	//------------------------------------------------------------
	// Interface IADSketchLine

	[ComVisible(true), ComImport,
	Guid("17417E4B-F694-41f6-BDD1-5365A11BBE00"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSketchLine interface")
	]
	public interface IADSketchLine : IADSketchFigure
	{
		
		#region Properties

		/// <summary>
		/// The ends are exposed as sketch points rather than raw coordinates, so X, Y and
		/// IsSketchNode are read through IADSketchPoint.
		/// </summary>
		[DispId(1)]
		[Description("Returns Start point")]
		IADSketchPoint Start { get; }
		
		[DispId(2)]
		[Description("Returns End point")]
		IADSketchPoint End { get; }
		
		[DispId(3)]
		[Description("Returns the Length of the line")]
		double Length { get; }
		#endregion

	}
	//------------------------------------------------------------
	// Interface IADSketchPoint

	[ComVisible(true), ComImport,
	Guid("90BAFDFC-23D7-471b-A5A9-4781D11709E4"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSketchPoint interface")
	]
	public interface IADSketchPoint : IADSketchFigure
	{
		
		#region Properties
		
		[DispId(1)]
		[Description("Returns X coordinate of the point.")]
		double X { get; }
		
		[DispId(2)]
		[Description("Returns Y coordinate of the point.")]
		double Y { get; }
		
		[DispId(3)]
		[Description("Returns True if this figure is a sketch node")]
		bool IsSketchNode { get; }
		#endregion

	}
	//------------------------------------------------------------
	// Interface IADSketchShapePattern

	[ComVisible(true), ComImport,
	Guid("C261D69B-2F6A-42fc-A48A-0625C3041C8A"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSketchShapePattern interface")
	]
	public interface IADSketchShapePattern : IADComplexSketchFigure
	{
		
		#region Properties
		
		/// <summary>
		/// Reach the figures of the pattern through this composite rather than through the pattern
		/// itself.
		/// </summary>
		[DispId(1)]
		[Description("Returns the IADCompositeFigure containing the collection of sketch figures in the shape.")]
		IADCompositeFigure CompositeFigure { get; }
		#endregion

	}
	//------------------------------------------------------------
	// Interface IADSketchText

	[ComVisible(true), ComImport,
	Guid("301754E9-BB54-4927-8178-A78E4C18985A"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADSketchShapePattern interface")
	]
	public interface IADSketchText : IADComplexSketchFigure
	{
		
		#region Properties
		
		/// <summary>
		/// The text and the three font settings that follow are separate read-write properties,
		/// each set through its own DispId.
		/// </summary>
		[DispId(1)]
		[Description("Sets/Returns the text string of this sketch text")]
		string TextString{ get; set; }
		
		[DispId(2)]
		[Description("Sets/Returns the name of the font for this sketch text")]
		string FontName{ get; set; }
		
		[DispId(3)]
		[Description("Sets/Returns the Bold property for this sketch text")]
		bool Bold{ get; set; }
		
		[DispId(4)]
		[Description("Sets/Returns the Italic property for this sketch text")]
		bool Italic{ get; set; }
		#endregion

	}
}
