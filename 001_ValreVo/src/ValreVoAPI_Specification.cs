/*
 * Declares the COM-visible automation contract for sketch composite figures, analytic cone,
 * cylinder and curve geometry, design configurations, fonts, and design axes, meshes, planes and
 * points. Every interface is dual, so clients can bind early through the vtable or late through
 * IDispatch using the fixed DispIds. The collection interfaces share one shape: an enumerator at
 * DISPID_NEWENUM (-4), an Item default member at DispId 0, then Count and Enum. Several
 * collections also hold the factory methods that create their items from occurrence-qualified
 * geometry. Objects link back to their owning session or root, so callers can navigate upward from
 * any item.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Collections;


namespace ValreVo
{
	/// <summary>
	/// The Guid is the interface's IID that compiled clients bind to. Changing it, or reordering or
	/// retyping members, breaks existing early-bound callers, because a dual interface's vtable
	/// layout follows declaration order.
	/// </summary>
	[Guid("635D96E7-2593-479a-8FD3-E7A354BB1D98")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADCompositeFigure interface")]
	public interface IADCompositeFigure
	{
		[DispId(-4)]		// DISPID_NEWENUM
#pragma warning disable CA1043 // Use Integral Or String Argument For Indexers
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();
#pragma warning restore CA1043 // Use Integral Or String Argument For Indexers

		/// <summary>
		/// DispId 0 makes Item the default member, so a late-bound client can write figures(1)
		/// instead of figures.Item(1). The index is typed object so it crosses COM as a VARIANT.
		/// </summary>
		[DispId(0)] 
#pragma warning disable CA1045 // Do not pass types by reference
		[Description("Given a numerical index into the collection, returns the corresponding constituent sketch figure.")]
		IADSketchFigure Item(object index);
#pragma warning restore CA1045 // Do not pass types by reference

		[DispId(1)]
		int Count { [Description("Returns the number of constituent sketch figures in this composite figure")] get; }

		/// <summary>
		/// Enum offers a second enumeration route through DIEnum, separate from the IEnumerator
		/// returned at DispId -4.
		/// </summary>
		[DispId(2)]
		DIEnum Enum { [Description("Returns an enumerator for the collection")] get; }

		/// <summary>
		/// ShapePattern and SketchFigure both point back to owners, so a composite figure can be
		/// reached from either a shape pattern or a complex sketch figure.
		/// </summary>
		[DispId(3)]
		IADSketchShapePattern ShapePattern { [Description("Returns the sketch shape pattern which owns this composite figure")] get; }

		[DispId(4)]
		IADComplexSketchFigure SketchFigure { [Description("Returns the sketch figure which owns this composite figure")] get; }
	}

	/// <summary>
	/// IADCone derives from IADSurface, so IADSurface's members come first in the vtable and the
	/// cone-specific members below are appended after them.
	/// </summary>
	[Guid("71B4A236-5AE1-4209-96DB-C8A45C384294")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADCone interface")]
	public interface IADCone : IADSurface
	{
		[DispId(1)]
		IADPoint BasePoint { [Description("Gets center point of bottom face of cone")] get; }

		/// <summary>
		/// The axis carries the height in its length as well as the direction. For example, an axis
		/// of (0, 0, 5) means a height of 5 along +Z. Normalize it before using it as a pure
		/// direction.
		/// </summary>
		[DispId(2)]
		IADVector Axis { [Description("Gets vector along cone's height whose magnitude measures cone height")] get; }

		[DispId(3)]
		double Radius { [Description("Gets radius of bottom face of cone")] get; }

		[DispId(4)]
		double HalfAngle { [Description("Gets half angle for the cone")] get; }

		/// <summary>
		/// IsExpanding gives the sense of the taper relative to Axis, which Radius and HalfAngle
		/// alone do not.
		/// </summary>
		[DispId(5)]
		bool IsExpanding { [Description("Gets whether the radius is increasing in the axis direction")] get; }
	}

	/// <summary>
	/// A configuration is identified both by Name and by a numeric ID, and is tied to the design
	/// session returned by DesignSession.
	/// </summary>
	[Guid("CB30884C-9C67-4e4b-AB96-67AB54A7A804")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADConfiguration interface")]
	public interface IADConfiguration
	{
		[DispId(1)]
		ADObjectType Type { [Description("Returns a pre-defined constant that identifies the type of this object")] get; }

		[DispId(2)]
		string Name { [Description("Returns the configuration's name")] get; }

		/// <summary>
		/// Locks is the only writable member of this interface. Its ADConfigurationLockType value
		/// is described as a set of lock bits.
		/// </summary>
		[DispId(3)]
		ADConfigurationLockType Locks { [Description("Gets/sets the configuration's lock bits")] get; set; }

		[DispId(4)]
		IADDesignSession DesignSession { [Description("Returns session in which this configuration is defined")] get; }

		[DispId(5)]
		int ID { [Description("Returns the ID of this configuration")] get; }
	}

	[Guid("B54D57D2-B64B-44e7-9FB2-F458EA22C243")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADConfigurations interface")]
	public interface IADConfigurations
	{
		[DispId(-4)]		// DISPID_NEWENUM
#pragma warning disable CA1043 // Use Integral Or String Argument For Indexers
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();
#pragma warning restore CA1043 // Use Integral Or String Argument For Indexers

		/// <summary>
		/// Because index is a VARIANT, the same default member accepts either a configuration name
		/// string or a numeric position.
		/// </summary>
		[DispId(0)]	
#pragma warning disable CA1045 // Do not pass types by reference
		[Description("Given a configuration's name or index, returns the configuration")]
		IADConfiguration Item(object index);
#pragma warning restore CA1045 // Do not pass types by reference

		[DispId(1)]
		int Count { [Description("Gets count of configurations in this collection")] get; }

		[DispId(2)]
		DIEnum Enum { [Description("Returns an enumerator for the collection")] get; }

		/// <summary>
		/// AddConfiguration has no partial-lock option. The new configuration starts either fully
		/// locked or fully unlocked, and finer lock bits must be set afterward through
		/// IADConfiguration.Locks.
		/// </summary>
		[DispId(3)]
		[Description("Adds a new configuration to the design. If 'lockOption' is true, the configuration created is fully locked, else, it is fully unlocked")]
		IADConfiguration AddConfiguration([In] string name, [In] bool lockOption);
	}

	/// <summary>
	/// IADCurve has no base interface. Type gives the automation object kind, while CurveType gives
	/// the geometric kind as an ADGeometryType.
	/// </summary>
	[Guid("6B2179A3-D4DC-43e6-9C80-C0CA030B1A05")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADCurve interface")]
	public interface IADCurve
	{
		// Dual interface functions

		[DispId(1)]
		ADObjectType Type { [Description("Get object type")] get; }

		[DispId(2)]
		ADGeometryType CurveType { [Description("Gets the type of the curve")] get; }

		/// <summary>
		/// PointAtParam and ParamAtPoint map between the curve's parameter domain and model space.
		/// </summary>
		[DispId(3)]
		[Description("Gets the point at the given parameter")]
		IADPoint PointAtParam([In] double pParam);

		[DispId(4)]
		[Description("Gets the parameter at the given point")]
		double ParamAtPoint([In] IADPoint pPoint);

		/// <summary>
		/// The two out values bound the domain that PointAtParam, Curvature and Tangent take their
		/// parameter from. Scripting clients must pass variables by reference to receive them.
		/// </summary>
		[DispId(5)]
		[Description("Gets the Parameter Extents: Start Param and End Param")]
		void GetParameterExtents(out double pParamMin, out double pParamMax);

		/// <summary>
		/// Curvature and Tangent both return vectors evaluated at a parameter value, not at a
		/// point.
		/// </summary>
		[DispId(6)]
		[Description("Gets curvature at the given parameter")]
		IADVector Curvature([In] double pParam);

		[DispId(7)]
		[Description("Gets tangent at the given parameter")]
		IADVector Tangent([In] double pParam);

		[DispId(9)]
		bool IsClosed { [Description("Returns true if this curve is closed")] get; }

		/// <summary>
		/// Unlike ParamAtPoint, the query point is passed as three raw coordinates, so no IADPoint
		/// object is needed. The closest point and distance come back through out parameters
		/// alongside the bool result.
		/// </summary>
		[DispId(10)]
		[Description("Returns closest point and distance from given point")]
		bool GetClosestPoint([In] double pointX, [In] double pointY, [In] double pointZ, out IADPoint ppClosestPoint, out double pDistance);
	}

	/// <summary>
	/// IADCylinder also extends IADSurface.
	/// </summary>
	[Guid("DB731A14-374F-41ac-BEBE-F5FC0199F655")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADCylinder interface")]
	public interface IADCylinder :IADSurface
	{
		[DispId(1)]		// base point
		IADPoint BasePoint { [Description("Gets center point of bottom face of cylinder")] get; }

		/// <summary>
		/// As with the cone, the length of Axis encodes the height. An axis of (3, 4, 0) means a
		/// height of 5.
		/// </summary>
		[DispId(2)]	    // Cylinder direction
		IADVector Axis { [Description("Gets vector along cylinder's height whose magnitude measures cylinder height")] get; }
	
		[DispId(3)]	    // cylinder radius
		double Radius { [Description("Gets radius of cylinder")] get; }
	}

	/// <summary>
	/// All font properties are read-only, so this interface only reports the font of existing text.
	/// </summary>
	[Guid("D6395B93-E317-4637-9451-C5FFA61D3509")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADDataFont interface")]
	public interface IADDataFont
	{
		[DispId(1)]
		ADObjectType Type { [Description("Gets the type of this object")] get; }

		[DispId(2)]
		string Name { [Description("Gets the name of the font")] get; }

		[DispId(3)]
		double Size { [Description("Gets the size of the font")] get; }

		[DispId(4)]
		bool IsItalic { [Description("Returns true if text is in Italics")] get; }

		[DispId(5)]
		bool IsUnderline { [Description("Returns true if text is Underline")] get; }

		[DispId(6)]
		bool IsStrikeThrough { [Description("Returns true if text is StrikeThrough")] get; }
	}

	/// <summary>
	/// Besides indexing, this collection acts as the factory for design axes, and each Create
	/// method returns the new axis.
	/// </summary>
	[Guid("DFE9F38A-A24E-4194-B23F-146D285F6EE5")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADDesignAxes interface")]
	public interface IADDesignAxes
	{
		[DispId(-4)]		// DISPID_NEWENUM
#pragma warning disable CA1043 // Use Integral Or String Argument For Indexers
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();
#pragma warning restore CA1043 // Use Integral Or String Argument For Indexers

		[DispId(0)]
#pragma warning disable CA1045 // Do not pass types by reference
		[Description("Given a numerical index into the collection, returns the corresponding design axis")]
		IADDesignAxis Item(object index);
#pragma warning restore CA1045 // Do not pass types by reference

		[DispId(1)]
		int Count { [Description("Returns the number of design axes in this collection")] get; }

		[DispId(2)]
		DIEnum Enum { [Description("Returns an enumerator for the collection")] get; }

		[DispId(3)]
		IADDesignSession Session { [Description("Returns the design session for the collection")] get; }

		/// <summary>
		/// Each point argument is paired with the occurrence it belongs to. The points are
		/// marshaled as IDispatch, so any automation object that represents a point or vertex can
		/// be passed. The name parameter defaults to an empty string, which makes it optional for
		/// COM callers.
		/// </summary>
		[DispId(4)]
		[Description("Creates a design axis given two points/vertices")]
		IADDesignAxis CreateBy2Points(
										[In] IADOccurrence pOccurrence1,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPoint1,
										[In] IADOccurrence pOccurrence2,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPoint2,
										[In, DefaultParameterValue("")] string name);

		/// <summary>
		/// A single occurrence and face pair is enough here, because the axis is derived from the
		/// cylindrical face itself.
		/// </summary>
		[DispId(5)]
		[Description("Creates a design axis touching a cylindrical face")]
		IADDesignAxis CreateFromCylindricalFace(
										[In] IADOccurrence pOccurrence,
										[In] IADFace pFace,
										[In, DefaultParameterValue("")] string name);

		/// <summary>
		/// The two plane arguments are IDispatch so that either design planes or planar faces can
		/// be given, each with its own occurrence.
		/// </summary>
		[DispId(6)]
		[Description("Creates a design axis from two intersecting design planes/faces")]
		IADDesignAxis CreateBy2Planes(
										[In] IADOccurrence pOccurrence1,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPlane1,
										[In] IADOccurrence pOccurrence2,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPlane2,
										[In, DefaultParameterValue("")] string name);
	}

	/// <summary>
	/// A design axis exposes its identity, creation type, owning session and root, plus its
	/// geometry and lifecycle operations.
	/// </summary>
	[Guid("B4190F49-05D2-413a-BC68-6864B2437798")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADDesignAxis interface")]
	public interface IADDesignAxis
	{
		[DispId(1)]
		ADObjectType Type { [Description("Returns a pre-defined constant that identifies the type of this object.")] get; }

		[DispId(2)]
		string Name { [Description("Gets/sets this design axis's name.")] get; set; }

		[DispId(3)]
		ADDesignGeometryType AxisType { [Description("Returns a pre-defined constant that identifies how this design geometry was created.")] get; }

		[DispId(4)]
		IADRoot Root { [Description("Returns the automation root")] get; }

		[DispId(5)]
		IADDesignSession Session { [Description("Returns the design session for the design axis.")] get; }

		/// <summary>
		/// GetGeometry outputs a point on the axis and the direction together. Direction at DispId
		/// 10 returns the direction alone as an IADVector.
		/// </summary>
		[DispId(6)]
		[Description("Outputs a point on the axis and a direction vector.")]
		void GetGeometry(out IADPoint ppPoint1, out IADPoint ppVector);

		/// <summary>
		/// Parameters and SourceObjects are returned as IObjectCollector collections, holding
		/// IADParameter and IADTargetProxy objects respectively.
		/// </summary>
		[DispId(7)]
		IObjectCollector Parameters { [Description("Get a collection object containing IADParameter objects associated with this design geometry.")] get; }

		[DispId(8)]
		IObjectCollector SourceObjects { [Description("Get a collection object containing IADTargetProxy objects.")] get; }

		/// <summary>
		/// After Delete, the axis object no longer refers to a design axis in the session.
		/// </summary>
		[DispId(9)]
		[Description("Deletes the design axis.")]
		void Delete();

		[DispId(10)]
		IADVector Direction { [Description("Returns the direction of the axis.")] get; }

		/// <summary>
		/// Show and Hide change only visibility and leave the axis's definition unchanged.
		/// </summary>
		[DispId(11)]
		[Description("Shows the design axis.")]
		void Show();

		[DispId(12)]
		[Description("Hides the design axis.")]
		void Hide();
	}

	/// <summary>
	/// A design mesh has no creation-type or geometry accessors, only identity, surfacing status
	/// and size.
	/// </summary>
	[Guid("BF3EC6D9-85CA-4FFE-99A8-694C3D1189B5")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADDesignMesh interface")]
	public interface IADDesignMesh
	{
		[DispId(1)]
		ADObjectType Type { [Description("Returns a pre-defined constant that identifies the type of this object.")] get; }

		[DispId(2)]
		string Name { [Description("Gets/sets this design mesh's name")] get; set; }

		[DispId(4)]
		IADRoot Root { [Description("Returns the automation root")] get; }

		[DispId(5)]
		IADDesignSession Session { [Description("Returns the design session for the design plane")] get; }

		/// <summary>
		/// IsSurfaced reports whether surfacing has finished.
		/// </summary>
		[DispId(6)]
		bool IsSurfaced { [Description("Returns true if surfacing of the DesignMesh is complete")] get; }

		/// <summary>
		/// TriangleCount is a C# long, so COM clients see a 64-bit integer rather than a 32-bit
		/// one.
		/// </summary>
		[DispId(7)]
		long TriangleCount { [Description("Returns total triangle count")] get; }
	}

	/// <summary>
	/// Like the other design collections, this one pairs indexing with creation, here from a file.
	/// </summary>
	[Guid("E5F10486-F6BF-4AAE-847A-6728B9AE18DD")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADDesignMeshes interface.")]
	public interface IADDesignMeshes
	{
		[DispId(-4)]		// DISPID_NEWENUM
#pragma warning disable CA1043 // Use Integral Or String Argument For Indexers
		[Description("Returns an enumerator for the collection.")]
		IEnumerator GetEnumerator();
#pragma warning restore CA1043 // Use Integral Or String Argument For Indexers

		[DispId(0)]
#pragma warning disable CA1045 // Do not pass types by reference
		[Description("Given a numerical index into the collection, returns the corresponding design mesh.")]
		IADDesignMesh Item(object index);
#pragma warning restore CA1045 // Do not pass types by reference

		[DispId(1)]
		int Count { [Description("Returns the number of design meshes in this collection.")] get; }

		[DispId(2)]
		DIEnum Enum { [Description("Returns an enumerator for the collection.")] get; }

		[DispId(3)]
		IADDesignSession Session { [Description("Returns the design session for the collection.")] get; }

		/// <summary>
		/// The result is an IObjectCollector, not a single mesh, because one file may produce
		/// several meshes. meshName defaults to empty, and adUnits defaults to AD_UNITLESS when the
		/// caller gives no unit.
		/// </summary>
		[DispId(4)]
		[Description("Create design mesh(s) from file")]
		IObjectCollector CreateFromFile([In] string fileName, [In, DefaultParameterValue("")] string meshName, [In, DefaultParameterValue(ADUnits.AD_UNITLESS)] ADUnits adUnits);
	}

	/// <summary>
	/// A design plane mirrors the design axis interface, with three-point geometry and a normal in
	/// place of a direction.
	/// </summary>
	[Guid("B2435CEA-AF54-47ac-AE75-4119BBECB4C5")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADDesignPlane interface")]
	public interface IADDesignPlane
	{
		[DispId(1)]
		ADObjectType Type { [Description("Returns a pre-defined constant that identifies the type of this object.")] get; }

		[DispId(2)]
		string Name { [Description("Gets/sets this design plane's name")] get; set; }

		[DispId(3)]
		ADDesignGeometryType PlaneType { [Description("Returns a pre-defined constant that identifies how this design geometry was created")] get; }

		[DispId(4)]
		IADRoot Root { [Description("Returns the automation root")] get; }

		[DispId(5)]
		IADDesignSession Session { [Description("Returns the design session for the design plane")] get; }

		/// <summary>
		/// The plane's extent comes back as three corner points: lower, upper and top-left.
		/// </summary>
		[DispId(6)]
		[Description("Returns the lower, upper, and top left corner points for the plane")]
		void GetGeometry(out IADPoint ppPoint1, out IADPoint ppPoint2, out IADPoint ppPoint3);

		[DispId(7)]
		IADVector Normal { [Description("Returns the plane normal")] get; }

		[DispId(8)]
		IObjectCollector Parameters { [Description("Get a collection object containing IADParameter objects associated with this design geometry")] get; }

		[DispId(9)]
		IObjectCollector SourceObjects { [Description("Get a collection object containing IADTargetProxy objects")] get; }

		[DispId(10)]
		[Description("Deletes the design plane")]
		void Delete();

		[DispId(11)]
		[Description("Shows the design plane.")]
		void Show();

		[DispId(12)]
		[Description("Hides the design plane.")]
		void Hide();
	}

	/// <summary>
	/// This collection provides three ways to construct a design plane. Every plane or axis
	/// argument is paired with the occurrence it belongs to.
	/// </summary>
	[Guid("0357E5EB-7E85-4a90-B52F-99948809806E")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADDesignPlanes interface.")]
	public interface IADDesignPlanes
	{
		[DispId(-4)]		// DISPID_NEWENUM
#pragma warning disable CA1043 // Use Integral Or String Argument For Indexers
		[Description("Returns an enumerator for the collection.")]
		IEnumerator GetEnumerator();
#pragma warning restore CA1043 // Use Integral Or String Argument For Indexers

		[DispId(0)]
#pragma warning disable CA1045 // Do not pass types by reference
		[Description("Given a numerical index into the collection, returns the corresponding design plane.")]
		IADDesignPlane Item(object index);
#pragma warning restore CA1045 // Do not pass types by reference

		[DispId(1)]
		int Count { [Description("Returns the number of design planes in this collection.")] get; }

		[DispId(2)]
		DIEnum Enum { [Description("Returns an enumerator for the collection.")] get; }

		[DispId(3)]
		IADDesignSession Session { [Description("Returns the design session for the collection.")] get; }

		/// <summary>
		/// Three points or vertices, each qualified by its own occurrence, define the plane.
		/// </summary>
		[DispId(4)]
		[Description("Create design plane by three points/vertices.")]
		IADDesignPlane CreateBy3Points(
										[In] IADOccurrence pOccurrence1,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPnt1,
										[In] IADOccurrence pOccurrence2,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPnt2,
										[In] IADOccurrence pOccurrence3,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPnt3,
										[In, DefaultParameterValue("")] string name);

		/// <summary>
		/// Offset is an untyped VARIANT rather than a double, so its interpretation is left to the
		/// implementation. Its sign picks the side of the source plane or face.
		/// </summary>
		[DispId(5)]
		[Description("Create design plane by offsetting existing plane or planar face; offset can be negative.")]
		IADDesignPlane CreateAtOffsetToPlane(
										[In] IADOccurrence pOcc,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPlaneObject,
										[In] object Offset,
										[In, DefaultParameterValue("")] string name);

		/// <summary>
		/// The plane passes through the given axis or edge and is rotated from the reference plane
		/// or face by Angle, which is also passed as a VARIANT.
		/// </summary>
		[DispId(6)]
		[Description("Create design plane at an angle to existing plane/face and passing through an axis/edge.")]
		IADDesignPlane CreateAtAngleToPlane(
										[In] IADOccurrence pPlaneOcc,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pPlane,
										[In] IADOccurrence pAxisOcc,
										[In, MarshalAs(UnmanagedType.IDispatch)] object pAxis,
										[In] object Angle,
										[In, DefaultParameterValue("")] string name);
	}

	/// <summary>
	/// A design point follows the same member pattern as the design axis and plane, with a single
	/// IADPoint as its geometry.
	/// </summary>
	[Guid("4930ED59-E3ED-4c13-B5D5-38DDB76A5763")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADDesignPoint interface")]
	public interface IADDesignPoint
	{
		[DispId(1)]
		ADObjectType Type { [Description("Returns a pre-defined constant that identifies the type of this object")] get; }

		[DispId(2)]
		string Name { [Description("Gets/sets this design point's name")] get; set; }

		[DispId(3)]
		ADDesignGeometryType PointType { [Description("Returns a pre-defined constant that identifies how this design geometry was created")] get; }

		[DispId(4)]
		IADRoot Root { [Description("Returns the automation root")] get; }

		[DispId(5)]
		IADDesignSession Session { [Description("Returns the design session for the design point")] get; }

		/// <summary>
		/// Geometry returns the point's location as an IADPoint.
		/// </summary>
		[DispId(6)]
		IADPoint Geometry { [Description("Returns the point definition")] get; }

		[DispId(7)]
		IObjectCollector Parameters { [Description("Get a collection object containing IADParameter objects associated with this design geometry")] get; }

		[DispId(8)]
		IObjectCollector SourceObjects { [Description("Get a collection object containing IADTargetProxy objects")] get; }

		/// <summary>
		/// Delete, Show and Hide act on the design point itself, mirroring the design axis and
		/// plane.
		/// </summary>
		[DispId(9)]
		[Description("Deletes current design point")]
		void Delete();

		[DispId(10)]
		[Description("Shows the design point.")]
		void Show();

		[DispId(11)]
		[Description("Hides the design point.")]
		void Hide();
	}
}
