using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;

namespace ValreVo {
	/// <summary>
	/// An iterator for data structures, providing control over how enumeration is
	/// performed.
	/// </summary>
	[Guid("05EFE169-12B2-4D17-A729-A19AEC3BED80")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("DIEnum interface")]
	public interface DIEnum {

		/// <summary>
		/// Returns the current element in collection, and moves to next element.
		/// </summary>
		[DispId(0)]
		[return: MarshalAs (UnmanagedType.IDispatch)]
		object NextElement();
		/// <summary>
		/// Returns True if enumerator is at some element, False if no element.
		/// </summary>
		[DispId(1610743809)]
		bool HasMoreElements();
	}

	/// <summary>
	/// This is a simple point data structure to hold the coordinates of a 2D point.
	/// </summary>
	[Guid("125BF6DC-6D67-46ad-B388-BDB8E8CB379C")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD2DPoint interface")]
	public interface IAD2DPoint {

		/// <summary>
		/// Returns X coordinate of the 2D point.
		/// </summary>
		[DispId(1)]
		double X { 
			// IAD2DPoint exposes getters only, so a 2D point cannot be changed after it is
			// obtained.
			[Description("Returns X coordinate of the 2D point.")]
			get; 
		}
		/// <summary>
		/// Returns Y coordinate of the 2D point.
		/// </summary>
		[DispId(2)]
		double Y { 
			[Description("Returns Y coordinate of the 2D point.")]
			get; 
		}

	}

	/// <summary>
	/// A 3D sketch contains lines, circles, ellipses, B-splines, points etc., in 3D space.
	/// </summary>
	[Guid("AEA88A0F-A6F2-4D6E-9F1C-B2D55005B19A")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketch interface")]
	public interface IAD3DSketch {

		/// <summary>
		/// Returns a pre-defined constant that identifies the type of this object
		/// </summary>
		[DispId(1)]
		ADObjectType Type { 
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get; 
		}
		/// <summary>
		/// Gets/sets the name of this 3D design sketch
		/// </summary>
		[DispId(2)]
		string Name { 
			[Description("Gets/sets the name of this 3D design sketch")]
			get; 
			// Name is the only settable member on the sketch. Rename through this setter rather
			// than recreating the sketch, because Add3DSketch takes the name only at creation.
			set; 
		}
		/// <summary>
		/// Returns the automation root
		/// </summary>
		[DispId(3)]
		IADRoot Root { 
			[Description("Returns the automation root")]
			get; 
		}
		/// <summary>
		/// Returns the design session for the 3D sketch
		/// </summary>
		[DispId(4)]
		IADDesignSession Session { 
			[Description("Returns the design session for the 3D sketch")]
			get; 
		}
		/// <summary>
		/// Returns true if sketch has been consumed by a part feature
		/// </summary>
		[DispId(5)]
		bool IsConsumed { 
			// Read this together with ConsumingFeature. Delete on the sketch is described as
			// acting only when the sketch is not consumed, so check this flag before deleting.
			[Description("Returns true if sketch has been consumed by a part feature")]
			get; 
		}
		/// <summary>
		/// Returns part feature consuming this sketch
		/// </summary>
		[DispId(6)]
		IADPartFeature ConsumingFeature { 
			// This is meaningful only when IsConsumed is true, since a sketch that no feature
			// consumes has no consuming feature to report.
			[Description("Returns part feature consuming this sketch")]
			get; 
		}
		/// <summary>
		/// Removes sketch from design if it is not consumed by a feature
		/// </summary>
		[DispId(7)]
		[Description("Removes sketch from design if it is not consumed by a feature")]
		void Delete();
		/// <summary>
		/// Returns the collection of primitive figures in this 3D sketch
		/// </summary>
		[DispId(8)]
		IAD3DSketchFigures Figures { 
			[Description("Returns the collection of primitive figures in this 3D sketch")]
			get; 
		}
		/// <summary>
		/// Gets the Persistent Key property of this 3D sketch.
		/// </summary>
		[DispId(9)]
		Array Key { 
			// The key comes back as a SafeArray of unsigned bytes (VT_UI1), so callers receive a
			// one-dimensional byte array boxed as Array and should treat it as opaque, comparing
			// it byte for byte.
			[Description("Gets the Persistent Key property of this 3D sketch.")]
			[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
			get; 
		}
		/// <summary>
		/// Method to signal that the sketch is to enter 'edit' mode.
		/// </summary>
		[DispId(10)]
		[Description("Method to signal that the sketch is to enter 'edit' mode.")]
		void BeginChange();
		/// <summary>
		/// Method to signal that changes to sketch are to be committed and the sketch 
		/// is to exit 'edit' mode.
		/// </summary>
		[DispId(11)]
		[Description("Method to signal that changes to sketch are to be committed and the sketch is to exit 'edit' mode.")]
		void EndChange();
		/// <summary>
		/// Gets the suppression state of this 3D sketch.
		/// </summary>
		[DispId(12)]
		bool IsSuppressed { 
			[Description("Gets the suppression state of this 3D sketch.")]
			get; 
		}
		/// <summary>
		/// Gets whether the 3D sketch is active.
		/// </summary>
		[DispId(13)]
		bool IsActive { 
			[Description("Gets whether the 3D sketch is active.")]
			get; 
		}

	}

	/// <summary>
	/// This BSpline figure consists of control points, knot vectors, and an order.
	/// </summary>
	[Guid("BADA48FA-05BE-4387-A97D-02D571EAC1E6")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchBspline interface")]
	public interface IAD3DSketchBspline : IAD3DSketchFigure {

		/// <summary>
		/// Get Bspline Definition
		/// </summary>
		[DispId(1)]
		[Description("Get Bspline Definition")]
		void GetDefinition(out int pOrder, out int pNumCtlPoints, out int pNumKnots, out bool pIsRational, out bool pIsClosed, out bool pIsPlanar);
		/// <summary>
		/// Get Bspline Data
		/// </summary>
		[DispId(2)]
		[Description("Get Bspline Data")]
		void GetData([In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array pCtlPoints, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array pKnotVector, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array pWeights);
		/// <summary>
		/// Returns the start point of the BSpline sketch figure.
		/// </summary>
		[DispId(3)]
		IADPoint StartPoint { 
			// The start point is returned as an IADPoint rather than an IAD3DSketchPoint, so it is
			// a plain point and not a sketch figure with its own ID or Sketch.
			[Description("Returns the start point of the BSpline sketch figure.")]
			get; 
		}
		/// <summary>
		/// Returns the end point of the BSpline sketch figure.
		/// </summary>
		[DispId(4)]
		IADPoint EndPoint { 
			[Description("Returns the end point of the BSpline sketch figure.")]
			get; 
		}

	}

	/// <summary>
	/// This represents circle sketch figure
	/// </summary>
	[Guid("7447DFEB-DE86-4467-8178-49CC3C4F705F")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchCircle interface")]
	public interface IAD3DSketchCircle : IAD3DSketchFigure {

		/// <summary>
		/// The center point of the circle.
		/// </summary>
		[DispId(1)]
		IAD3DSketchPoint Center { 
			// The center is an IAD3DSketchPoint, which is itself a figure in the same sketch,
			// unlike the IADPoint end points of a B-spline.
			[Description("The center point of the circle.")]
			get; 
		}
		/// <summary>
		/// The normal vector of the circle.
		/// </summary>
		[DispId(2)]
		IADVector Normal { 
			[Description("The normal vector of the circle.")]
			get; 
		}
		/// <summary>
		/// The radius of the circle.
		/// </summary>
		[DispId(3)]
		double Radius { 
			[Description("The radius of the circle.")]
			get; 
		}

	}

	/// <summary>
	/// This represents the circular arc sketch figure.
	/// </summary>
	[Guid("677BB101-6DC2-43ea-9375-816DFE7955A8")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchCircularArc interface")]
	public interface IAD3DSketchCircularArc : IAD3DSketchFigure {

		/// <summary>
		/// Returns the Center of the arc
		/// </summary>
		[DispId(1)]
		IAD3DSketchPoint Center { 
			[Description("Returns the Center of the arc")]
			get; 
		}
		/// <summary>
		/// Returns the Radius of the arc
		/// </summary>
		[DispId(2)]
		double Radius { 
			[Description("Returns the Radius of the arc")]
			get; 
		}
		/// <summary>
		/// Returns the Start point of the arc
		/// </summary>
		[DispId(5)]
		IAD3DSketchPoint Start { 
			// The DispIds in this interface jump from 2 to 5, leaving 3 and 4 unused. Late-bound
			// scripts call members by these numbers, so existing ids must not be renumbered.
			[Description("Returns the Start point of the arc")]
			get; 
		}
		/// <summary>
		/// Returns the End point of the arc
		/// </summary>
		[DispId(6)]
		IAD3DSketchPoint End { 
			[Description("Returns the End point of the arc")]
			get; 
		}
		/// <summary>
		/// Returns the included angle in radians
		/// </summary>
		[DispId(7)]
		double IncludedAngle { 
			// The angle is in radians, so convert before showing it in degrees. For example, a
			// value of 1.5708 is about 90 degrees.
			[Description("Returns the included angle in radians")]
			get; 
		}
		/// <summary>
		/// Indicates whether the arc is drawn from the start point to end point using right-hand rule or not.
		/// </summary>
		[DispId(8)]
		bool IsRightHandRule { 
			// Together with Start and End, this flag picks which of the two arcs between those
			// points is meant. Both arcs share the same center and radius.
			[Description("Indicates whether the arc is drawn from the start point to end point using right-hand rule or not.")]
			get; 
		}

	}

	/// <summary>
	/// This represents the ellipse sketch figure.
	/// </summary>
	[Guid("3E2213B0-4872-4c5c-8116-DB87FBD3267A")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchEllipse interface")]
	public interface IAD3DSketchEllipse : IAD3DSketchFigure {

		/// <summary>
		/// The center point of the ellipse.
		/// </summary>
		[DispId(1)]
		IAD3DSketchPoint Center { 
			[Description("The center point of the ellipse.")]
			get; 
		}
		/// <summary>
		/// The major radius point of the ellipse.
		/// </summary>
		[DispId(2)]
		IAD3DSketchPoint MajorRadiusPoint { 
			[Description("The major radius point of the ellipse.")]
			get; 
		}
		/// <summary>
		/// The minor radius point of the ellipse.
		/// </summary>
		[DispId(3)]
		IAD3DSketchPoint MinorRadiusPoint { 
			[Description("The minor radius point of the ellipse.")]
			get; 
		}

	}

	/// <summary>
	/// This represents elliptic arc sketch figure
	/// </summary>
	[Guid("164C2F64-8B15-4a9b-BBB4-35E4B8AE61EF")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchEllipticArc interface")]
	public interface IAD3DSketchEllipticArc : IAD3DSketchFigure {

		/// <summary>
		/// The center point of the elliptical arc.
		/// </summary>
		[DispId(1)]
		IAD3DSketchPoint Center { 
			[Description("The center point of the elliptical arc.")]
			get; 
		}
		/// <summary>
		/// The major radius point of the elliptical arc.
		/// </summary>
		[DispId(2)]
		IAD3DSketchPoint MajorRadiusPoint { 
			[Description("The major radius point of the elliptical arc.")]
			get; 
		}
		/// <summary>
		/// The minor radius point of the elliptical arc.
		/// </summary>
		[DispId(3)]
		IAD3DSketchPoint MinorRadiusPoint { 
			[Description("The minor radius point of the elliptical arc.")]
			get; 
		}
		/// <summary>
		/// The start point of the elliptical arc.
		/// </summary>
		[DispId(4)]
		IAD3DSketchPoint Start { 
			[Description("The start point of the elliptical arc.")]
			get; 
		}
		/// <summary>
		/// The end point of the elliptical arc.
		/// </summary>
		[DispId(5)]
		IAD3DSketchPoint End { 
			[Description("The end point of the elliptical arc.")]
			get; 
		}
		/// <summary>
		/// Indicates whether the arc is drawn from the start point to end point using right-hand rule or not.
		/// </summary>
		[DispId(6)]
		bool IsRightHandRule { 
			// As with the circular arc, Start, End and this flag together pick one of the two
			// elliptic arcs between the same points.
			[Description("Indicates whether the arc is drawn from the start point to end point using right-hand rule or not.")]
			get; 
		}

	}

	/// <summary>
	/// This interface represents the primitive sketch figure of a 3D sketch.
	/// </summary>
	[Guid("F3D516E7-794E-41b7-8CF8-25A7BE4E10F3")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchFigure interface")]
	public interface IAD3DSketchFigure {

		/// <summary>
		/// Returns a pre-defined constant that identifies the type of this object
		/// </summary>
		[DispId(1)]
		ADObjectType Type { 
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get; 
		}
		/// <summary>
		/// Returns the type of this sketch figure
		/// </summary>
		[DispId(2)]
		ADGeometryType FigureType { 
			// FigureType (ADGeometryType) tells which figure interface to query for, such as line,
			// arc or B-spline, whereas Type only gives the general object kind.
			[Description("Returns the type of this sketch figure")]
			get; 
		}
		/// <summary>
		/// Returns the automation root
		/// </summary>
		[DispId(3)]
		IADRoot Root { 
			[Description("Returns the automation root")]
			get; 
		}
		/// <summary>
		/// Returns the 3D sketch to which this figure belongs
		/// </summary>
		[DispId(4)]
		IAD3DSketch Sketch { 
			[Description("Returns the 3D sketch to which this figure belongs")]
			get; 
		}
		/// <summary>
		/// Gets flag indicating if this figure is a reference figure
		/// </summary>
		[DispId(5)]
		bool IsReference { 
			[Description("Gets flag indicating if this figure is a reference figure")]
			get; 
		}
		/// <summary>
		/// Gets the ID property of this 3D sketch figure.
		/// </summary>
		[DispId(6)]
		string ID { 
			// The string returned here is the value that IAD3DSketchFigures.GetFigureByID accepts
			// to look the same figure up again.
			[Description("Gets the ID property of this 3D sketch figure.")]
			get; 
		}

	}

	/// <summary>
	/// The collection of figures in a 3D sketch.
	/// </summary>
	[Guid("315A9C4D-0A6A-408f-BCE4-231B968B9AF5")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchFigures interface")]
	public interface IAD3DSketchFigures {

		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();
		/// <summary>
		/// Given a numerical index into the collection, returns the corresponding sketch figure
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index into the collection, returns the corresponding sketch figure")]
		IAD3DSketchFigure Item(int index);
		/// <summary>
		/// Returns the number of figures in this collection
		/// </summary>
		[DispId(1)]
		int Count { 
			// Item here takes an int index, while the sketch, constraint and feature collections
			// take an object index, so only this collection is limited to numeric lookup.
			[Description("Returns the number of figures in this collection")]
			get; 
		}
		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(2)]
		DIEnum Enum { 
			// This is a second way to walk the collection, through DIEnum's HasMoreElements and
			// NextElement. GetEnumerator, with DispId -4 (DISPID_NEWENUM), is the one that For
			// Each in COM clients binds to.
			[Description("Returns an enumerator for the collection")]
			get; 
		}
		/// <summary>
		/// Returns the parent sketch for the collection
		/// </summary>
		[DispId(3)]
		IAD3DSketch Sketch { 
			[Description("Returns the parent sketch for the collection")]
			get; 
		}
		/// <summary>
		/// Creates a point figure in the 3D sketch.
		/// </summary>
		[DispId(4)]
		[Description("Creates a point figure in the 3D sketch.")]
		IAD3DSketchPoint AddPoint(IADPoint point);
		/// <summary>
		/// Creates a point figure in the 3D sketch.
		/// </summary>
		[DispId(5)]
		[Description("Creates a point figure in the 3D sketch.")]
		IAD3DSketchPoint AddPoint(double x, double y, double z);
		/// <summary>
		/// Creates a line figure in the 3D sketch.
		/// </summary>
		[DispId(6)]
		[Description("Creates a line figure in the 3D sketch.")]
		IAD3DSketchLine AddLine(double x1, double y1, double z1, double x2, double y2, double z2);
		/// <summary>
		/// Creates a line figure in the 3D sketch.
		/// </summary>
		[DispId(7)]
		[Description("Creates a line figure in the 3D sketch.")]
		IAD3DSketchLine AddLine(IADPoint start, IADPoint end);
		/// <summary>
		/// Adds a circular arc to the sketch given the arc center point, start point and end point.
		/// </summary>
		[DispId(8)]
		[Description("Adds a circular arc to the sketch given the arc center point, start point and end point.")]
		IAD3DSketchCircularArc AddCircularArcByCenterStartEnd(double XCenter, double YCenter, double ZCenter, double XStartPt, double YStartPt, double ZStartPt, double XEndPt, double YEndPt, double ZEndPt);
		/// <summary>
		/// Adds a circular arc to the sketch given the arc center point, start point and end point.
		/// </summary>
		[DispId(9)]
		[Description("Adds a circular arc to the sketch given the arc center point, start point and end point.")]
		IAD3DSketchCircularArc AddCircularArcByCenterStartEnd(IADPoint center, IADPoint start, IADPoint end);
		/// <summary>
		/// Creates a 3D Bspline defined by an array of interpolation points.
		/// </summary>
		[DispId(10)]
		[Description("Creates a 3D Bspline defined by an array of interpolation points.")]
		IAD3DSketchBspline AddBsplineByInterpolation([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array pInterpolationPoints);
		/// <summary>
		/// Returns the 3D sketch figure for the input figure ID.
		/// </summary>
		[DispId(11)]
		[Description("Returns the 3D sketch figure for the input figure ID.")]
		IAD3DSketchFigure GetFigureByID([In] string ID);
		/// <summary>
		/// Creates a 3D polyline defined by an array of points.
		/// </summary>
		[DispId(12)]
		[Description("Creates a 3D polyline defined by an array of points.")]
		IObjectCollector AddPolyline([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array pPoints);
		/// <summary>
		/// Adds a 3D Bspline to sketch given array of control points, knot vector and weights.
		/// </summary>
		[DispId(13)]
		[Description("Adds a 3D Bspline to sketch given array of control points, knot vector and weights.")]
		IAD3DSketchBspline AddBspline([In] int order, [In] int numCtlPoints, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array pCtlPoints, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array pKnotVector, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array pWeights);
	}

	/// <summary>
	/// This represents a line sketch figure.
	/// </summary>
	[Guid("A6C72BC8-8B4E-4209-81AB-3904A74C2EF2")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchLine interface")]
	public interface IAD3DSketchLine : IAD3DSketchFigure {

		/// <summary>
		/// Returns Start point
		/// </summary>
		[DispId(1)]
		IAD3DSketchPoint Start { 
			[Description("Returns Start point")]
			get; 
		}
		/// <summary>
		/// Returns End point
		/// </summary>
		[DispId(2)]
		IAD3DSketchPoint End { 
			[Description("Returns End point")]
			get; 
		}
		/// <summary>
		/// Returns the Length of the line
		/// </summary>
		[DispId(3)]
		double Length { 
			[Description("Returns the Length of the line")]
			get; 
		}

	}

	/// <summary>
	/// This represents sketch point figure.
	/// </summary>
	[Guid("92B1A723-C999-425e-B55B-21D750AA79DD")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketchPoint interface")]
	public interface IAD3DSketchPoint : IAD3DSketchFigure {

		/// <summary>
		/// Returns X coordinate of the point.
		/// </summary>
		[DispId(1)]
		double X { 
			// Coordinates are read-only, and no member moves a point. New positions are made
			// through AddPoint on the figures collection.
			[Description("Returns X coordinate of the point.")]
			get; 
		}
		/// <summary>
		/// Returns Y coordinate of the point.
		/// </summary>
		[DispId(2)]
		double Y { 
			[Description("Returns Y coordinate of the point.")]
			get; 
		}
		/// <summary>
		/// Returns Z coordinate of the point.
		/// </summary>
		[DispId(3)]
		double Z { 
			[Description("Returns Z coordinate of the point.")]
			get; 
		}
		/// <summary>
		/// Returns True if this figure is a sketch node
		/// </summary>
		[DispId(4)]
		bool IsSketchNode { 
			[Description("Returns True if this figure is a sketch node")]
			get; 
		}

	}

	/// <summary>
	/// The collection of 3D sketches in the design.
	/// </summary>
	[Guid("BF71B7D1-28A6-4F10-A94C-85EFDD2D9139")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IAD3DSketches interface")]
	public interface IAD3DSketches {

		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();
		/// <summary>
		/// Given a numerical index into the collection, returns the corresponding design sketch
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index into the collection, returns the corresponding design sketch")]
		IAD3DSketch Item(object index);
		/// <summary>
		/// Returns the number of 3D design sketches in this collection
		/// </summary>
		[DispId(1)]
		int Count { 
			// Count pairs with Item(object index). The index is passed as a VARIANT, so the
			// late-bound caller decides its type.
			[Description("Returns the number of 3D design sketches in this collection")]
			get; 
		}
		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(2)]
		DIEnum Enum { 
			[Description("Returns an enumerator for the collection")]
			get; 
		}
		/// <summary>
		/// Returns the design session for the collection
		/// </summary>
		[DispId(3)]
		IADDesignSession Session { 
			// The sketches collection and each IAD3DSketch expose the session as IADDesignSession.
			[Description("Returns the design session for the collection")]
			get; 
		}
		/// <summary>
		/// Creates a new 3D Sketch with the specified name.
		/// </summary>
		[DispId(4)]
		[Description("Creates a new 3D Sketch with the specified name.")]
		IAD3DSketch Add3DSketch(string name);
	}

	/// <summary>
	/// The ADAddOns interface allows users to import and export a file from and to another file.
	/// </summary>
	[Guid("922A4936-C391-4598-B7C8-57A3B8A7BBE5")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("Interface for Renvonix Add-On system.")]
	public interface IADAddOns {

		/// <summary>
		/// Exports an active design document from ValreVo session to another file
		/// </summary>
		void ExportFile(string targetFileName, IADSession session);
		/// <summary>
		/// Exports an active design document from ValreVo session to another file,
		/// using the export options given in an option file.
		/// </summary>
		void ExportFile(string targetFileName, IADSession session, string optionFilePath);
		/// <summary>
		/// Imports a file into a session.
		/// </summary>
		/// <returns>An IADSession object that contains the imported data</returns>
		IADSession ImportFile(string filePath, IADSession session);
	}

	/// <summary>
	/// This type of constraint locks two target proxies at a specified offset.
	/// </summary>
	[Guid("E533C0A8-2B68-454b-A2D9-14B0DD11712E")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADAlignConstraint interface")]
	public interface IADAlignConstraint : IADAssemblyConstraint {

		/// <summary>
		/// Gets Offset Parameter if exists
		/// </summary>
		[DispId(1)]
		IADParameter Offset { 
			// The word "if exists" in the member comments means this parameter may be absent for
			// some constraints, so callers should test the result before using it.
			[Description("Gets Offset Parameter if exists")]
			get; 
		}
		/// <summary>
		/// Gets Maximum Offset Parameter if exists
		/// </summary>
		[DispId(2)]
		IADParameter MaximumOffset { 
			[Description("Gets Maximum Offset Parameter if exists")]
			get; 
		}
		/// <summary>
		/// Gets Minimum Offset Parameter if exists
		/// </summary>
		[DispId(3)]
		IADParameter MinimumOffset { 
			[Description("Gets Minimum Offset Parameter if exists")]
			get; 
		}

	}

	/// <summary>
	/// This type of constraint locks two target proxies at a specified angle.
	/// </summary>
	[Guid("382717FE-9DDA-4e12-892C-26521F55C1F8")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADAngleConstraint interface")]
	public interface IADAngleConstraint : IADAssemblyConstraint {

		/// <summary>
		/// Gets Angle Parameter if exists
		/// </summary>
		[DispId(1)]
		IADParameter Angle { 
			[Description("Gets Angle Parameter if exists")]
			get; 
		}
		/// <summary>
		/// Gets Maximum Angle Parameter if exists
		/// </summary>
		[DispId(2)]
		IADParameter MaximumAngle { 
			[Description("Gets Maximum Angle Parameter if exists")]
			get; 
		}
		/// <summary>
		/// GetsMinimum Angle Parameter if exists
		/// </summary>
		[DispId(3)]
		IADParameter MinimumAngle { 
			[Description("GetsMinimum Angle Parameter if exists")]
			get; 
		}

	}

	/// <summary>
	/// This interface is a base for all assembly constraint objects
	/// </summary>
	[Guid("118EBC42-7D5C-491f-B98C-ED9F95D1F5F9")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADAssemblyConstraint interface")]
	public interface IADAssemblyConstraint {

		/// <summary>
		/// Gets Type of the Constraint
		/// </summary>
		[DispId(1)]
		ADAssemblyConstraintType ConstraintType { 
			// ConstraintType identifies the kind of constraint, while Type below is the general
			// ADObjectType shared with other objects. Check ConstraintType before casting to
			// IADAlignConstraint or IADAngleConstraint.
			[Description("Gets Type of the Constraint")]
			get; 
		}
		/// <summary>
		/// Gets Name of the Constraint
		/// </summary>
		[DispId(2)]
		string Name { 
			[Description("Gets Name of the Constraint")]
			get; 
		}
		/// <summary>
		/// Returns list of Target Proxies participating in this constraint
		/// </summary>
		[DispId(3)]
		IObjectCollector Participants { 
			[Description("Returns list of Target Proxies participating in this constraint")]
			get; 
		}
		/// <summary>
		/// Gets/sets the suppression state of this constraint
		/// </summary>
		[DispId(4)]
		bool IsSuppressed { 
			[Description("Gets/sets the suppression state of this constraint")]
			get; 
			// Unlike IAD3DSketch.IsSuppressed, which is read-only, a constraint's suppression
			// state can be written here.
			set; 
		}
		/// <summary>
		/// Returns a pre-defined constant that identifies the type of this object
		/// </summary>
		[DispId(5)]
		ADObjectType Type { 
			// This DispId 5 follows the constraint-specific members, so its position differs from
			// the other interfaces, where Type has DispId 1. Late-bound callers must use this
			// interface's own numbering.
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get; 
		}
		/// <summary>
		/// Returns True if an error was encountered in evaluating the constraint
		/// </summary>
		[DispId(6)]
		bool HasError { 
			[Description("Returns True if an error was encountered in evaluating the constraint")]
			get; 
		}
		/// <summary>
		/// Gets Bound Type of the Constraint
		/// </summary>
		[DispId(7)]
		ADAssemblyConstraintBoundType BoundType { 
			// This reports the bound type that was chosen when the constraint was created. Only
			// AddConstraintEx takes a bound type, and it defaults to AD_LOGICAL_TYPE, while
			// AddConstraint takes none.
			[Description("Gets Bound Type of the Constraint")]
			get; 
		}
		/// <summary>
		/// Removes constraint from assembly
		/// </summary>
		[DispId(8)]
		[Description("Removes constraint from assembly")]
		void Delete();
	}

	/// <summary>
	/// The collection of assembly constraints in an assembly part.
	/// </summary>
	[Guid("362D8986-814B-4654-9423-290236532604")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADAssemblyConstraints interface")]
	public interface IADAssemblyConstraints {

		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();
		/// <summary>
		/// Gets count of Constraints
		/// </summary>
		[DispId(1)]
		int Count { 
			[Description("Gets count of Constraints")]
			get; 
		}
		/// <summary>
		/// Given a name or index, returns the corresponding constraint
		/// </summary>
		[DispId(0)]
		[Description("Given a name or index, returns the corresponding constraint")]
		IADAssemblyConstraint Item(object index);
		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(2)]
		DIEnum Enum { 
			[Description("Returns an enumerator for the collection")]
			get; 
		}
		/// <summary>
		/// Creates a mating constraint between two target proxies.
		/// </summary>
		[DispId(3)]
		IADAssemblyConstraint AddConstraint(IADTargetProxy first, IADTargetProxy second, ADAssemblyConstraintType type, object parameterValue = null, bool isReversed = false, string name = "", string parameterName = "");
		/// <summary>
		/// Creates a mating constraint between two target proxies, with a bound type
		/// and up to two parameter values.
		/// </summary>
		[DispId(4)]
		IADAssemblyConstraint AddConstraintEx(IADTargetProxy first, IADTargetProxy second, ADAssemblyConstraintType eConstraintType, ADAssemblyConstraintBoundType eBoundType = ADAssemblyConstraintBoundType.AD_LOGICAL_TYPE, object parameterValue = null, object parameter2Value = null, bool isReversed = false, string name = "", string parameterName = "", string parameter2Name = "");
	}

	/// <summary>
	/// This interface is a base for all assembly feature objects in an assembly part session.
	/// </summary>
	[Guid("9C3735AD-3F04-4D24-95E8-EEB24A98980B")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADAssemblyFeature interface")]
	public interface IADAssemblyFeature {

		/// <summary>
		/// Returns a pre-defined constant that identifies the type of this object
		/// </summary>
		[DispId(1)]
		ADObjectType Type { 
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get; 
		}
		/// <summary>
		/// Returns the name of this design feature
		/// </summary>
		[DispId(2)]
		string Name { 
			[Description("Returns the name of this design feature")]
			get; 
		}
		/// <summary>
		/// Returns the automation root
		/// </summary>
		[DispId(3)]
		IADRoot Root { 
			[Description("Returns the automation root")]
			get; 
		}
		/// <summary>
		/// Returns the session to which this feature belongs
		/// </summary>
		[DispId(4)]
		IADSession Session { 
			[Description("Returns the session to which this feature belongs")]
			get; 
		}
		/// <summary>
		/// Returns the feature type (extrusion, hole etc.)
		/// </summary>
		[DispId(6)]
		ADAssemblyFeatureType FeatureType { 
			// DispId 5 is skipped before FeatureType. Keep 6, because late-bound clients may
			// already call by that id.
			[Description("Returns the feature type (extrusion, hole etc.)")]
			get; 
		}

	}

	/// <summary>
	/// The collection of features in an assembly part session.
	/// </summary>
	[Guid("0946B7DD-9F78-45CB-8D1A-9CF8B7A90485")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADAssemblyFeatures interface")]
	public interface IADAssemblyFeatures {

		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();
		/// <summary>
		/// Given a numerical index/name into the collection, returns the corresponding part feature
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index/name into the collection, returns the corresponding part feature")]
		IADAssemblyFeature Item(object index);
		/// <summary>
		/// Returns the number of features in this collection
		/// </summary>
		[DispId(1)]
		int Count { 
			[Description("Returns the number of features in this collection")]
			get; 
		}
		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(2)]
		DIEnum Enum { 
			[Description("Returns an enumerator for the collection")]
			get; 
		}
		/// <summary>
		/// Returns the assembly part session for the collection
		/// </summary>
		[DispId(3)]
		IADAssemblySession Session { 
			// This collection reports an IADAssemblySession, while each IADAssemblyFeature.Session
			// is typed as the more general IADSession.
			[Description("Returns the assembly part session for the collection")]
			get; 
		}

	}

}
