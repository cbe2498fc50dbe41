/*
 * Declares dual COM interfaces through which COM clients reach drawing sheets, body shells, shell
 * features, 2D sketches and their figures and constraints, either late-bound through IDispatch by
 * DispId or early-bound through vtable slots in declaration order. The collection interfaces share
 * one shape: an enumerator at DispId -4, a default Item at DispId 0, a Count, an Enum property and
 * a link back to the owning session or sketch. Items link back to their root, session or parent,
 * so a client can walk from a collection to an item and back again. The GUIDs, DispIds and member
 * order together form the binary contract that compiled clients depend on.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
    // Interface IADSheets
    [Guid("1CD82FD9-5D69-4C3F-BA14-E8CB0A05FACD")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSheets interface")] 

    public interface IADSheets
    {
        /// <summary>
        /// DispId -4 is the COM DISPID_NEWENUM id, so the runtime exposes this method as _NewEnum
        /// and late-bound For Each loops can iterate the collection; without that id only the Enum
        /// property would be left for iteration.
        /// </summary>
        [DispId(-4)]
        [Description("Returns an enumerator for the collection")]
        IEnumerator GetEnumerator();
 
        /// <summary>
        /// DispId 0 is DISPID_VALUE, which makes Item the default member, so a late-bound call
        /// written as sheets(1) reaches this method without naming it. The index is declared as
        /// object and crosses COM as a VARIANT rather than a fixed integer type.
        /// </summary>
        [DispId(0)]
        [Description("Given a numerical index into the collection, returns the corresponding sheet")]
        IADSheet  Item (object index);

        /// <summary>
        /// Late-bound callers bind to the numbers 1 to 6 in this interface, not to the names, so
        /// changing an id breaks compiled scripts even when the member name stays the same.
        /// </summary>
        [DispId(1)]
        [Description("Returns the number of sheets in this collection")]
        int  Count { get; }

        [DispId(2)]
        [Description("Returns an enumerator for the collection")]
        DIEnum  Enum { get; }

        [DispId(3)]
        [Description("Returns the drawing session for the collection")]
        IADDrawingSession  Session { get; }

        /// <summary>
        /// With both accessors declared, COM sees a property get and a property put that share
        /// DispId 4.
        /// </summary>
        [DispId(4)]
        [Description("Gets/sets the currently active drawing sheet")]
        IADSheet  ActiveSheet { get; set; }

        /// <summary>
        /// The trailing parameters carry both Optional and DefaultParameterValue, so COM callers
        /// and C# callers alike may omit them. A C# call CreateSheetFromTemplate("S", "T") compiles
        /// as passing 1.0 and 1.0 for the scale, true for retainTemplateLayers, and false for both
        /// overwrite flags.
        /// </summary>
        [DispId(5)]
        [Description("Adds a new sheet to the drawing using a template.")]
        IADSheet  CreateSheetFromTemplate (string sheetName, string templateName, [In, Optional, DefaultParameterValue(1.0)] double defaultScaleNumerator, [In, Optional, DefaultParameterValue(1.0)] double defaultScaleDenomenator, [In, Optional, DefaultParameterValue(true)] bool retainTemplateLayers, [In, Optional, DefaultParameterValue(false)] bool overwriteExistingLayers, [In, Optional, DefaultParameterValue(false)] bool overwriteExistingDimStyles);

        /// <summary>
        /// Only the two scale arguments are optional here. Width, height and units must always be
        /// supplied, and the omitted scale values default to 1.0 each.
        /// </summary>
        [DispId(6)]
        [Description("Adds a new sheet to the drawing using a template.")]
        IADSheet  CreateBlankSheet (string sheetName, double width, double height, ADUnits units, [In, Optional, DefaultParameterValue(1.0)] double defaultScaleNumerator, [In, Optional, DefaultParameterValue(1.0)] double defaultScaleDenomenator);
    }

    // ############################## End of Interface IADSheets ###############################

    // Interface IADSheet
    [Guid("3E844FC5-636A-4A5E-A912-FE9F92C7A795")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSheet interface")] 

    public interface IADSheet
    {
        /// <summary>
        /// Every member of a dual interface is reachable both by its DispId and by a vtable slot
        /// that follows declaration order. Inserting or reordering members therefore shifts the
        /// slots that early-bound clients were compiled against.
        /// </summary>
        [DispId(1)]
        [Description("Returns a pre-defined constant that identifies the type of this object")]
        ADObjectType  Type { get; }

        [DispId(2)]
        [Description("Sets/Returns the name of this sheet")]
        string  Name { get; set; }

        [DispId(3)]
        [Description("Returns the automation root")]
        IADRoot  Root { get; }

        [DispId(4)]
        [Description("Returns the session to which this sheet belongs")]
        IADDrawingSession  Session { get; }

        /// <summary>
        /// Both corners come back only through the two out parameters, and the method itself
        /// returns nothing.
        /// </summary>
        [DispId(5)]
        [Description("Gets the height and width of the drawing sheet.")]
        void  GetExtents (out IAD2DPoint pLower, out IAD2DPoint pUpper);

        [DispId(6)]
        [Description("Gets the height and width of the drawing sheet.")]
        void  GetSheetSize (out double width, out double height);

        /// <summary>
        /// The optional tail matches the one on IADSheets.CreateBlankSheet, so omitting it leaves
        /// both scale values at 1.0.
        /// </summary>
        [DispId(7)]
        [Description("Modify this drawing sheet to use a blank sheet with the indicated parameters.")]
        void  ModifySheetBlank (string sheetName, double width, double height, ADUnits units, [In, Optional, DefaultParameterValue(1.0)] double defaultScaleNumerator, [In, Optional, DefaultParameterValue(1.0)] double defaultScaleDenomenator);

        /// <summary>
        /// Unlike IADSheets.CreateSheetFromTemplate, this method has four optional arguments and no
        /// overwriteExistingLayers flag. A positional argument list copied from that method would
        /// shift its last flag into the wrong slot.
        /// </summary>
        [DispId(8)]
        [Description("Modify this drawing sheet to use a template with the indicated parameters.")]
        void  ModifySheetTemplate (string sheetName, string templateName, [In, Optional, DefaultParameterValue(1.0)] double defaultScaleNumerator, [In, Optional, DefaultParameterValue(1.0)] double defaultScaleDenomenator, [In, Optional, DefaultParameterValue(true)] bool retainTemplateLayers, [In, Optional, DefaultParameterValue(false)] bool overwriteExistingDimStyles);

        [DispId(9)]
        [Description("Returns the collection of drawing views contained by this sheet.")]
        IADDrawingViews  Views { get; }

        /// <summary>
        /// insertionPoint is required. workspaceOrientation, designConfiguration and explodedView
        /// are Optional with no DefaultParameterValue, so COM callers may leave them out, and the
        /// two declared as object travel as VARIANTs. The results arrive as an IObjectCollector
        /// rather than through Views.
        /// </summary>
        [DispId(10)]
        [Description("Create Standard Views of the specified part or assembly.")]
        IObjectCollector  CreateStandardViews (string designFilePath, ADDrawingViewType viewType, ADDetailingOption detailingOptions, double scaleNumerator, double scaleDenominator, ADViewOrientation viewOrientations, IAD2DPoint insertionPoint, [In, Optional] IADTransformation workspaceOrientation, [In, Optional] object designConfiguration, [In, Optional] object explodedView);

        /// <summary>
        /// This property has no DispId attribute, so the runtime assigns its dispatch id instead of
        /// the declaration fixing one. As the last member, it also occupies the last vtable slot of
        /// IADSheet.
        /// </summary>
        int DissociatedDimensionCount { get; }
    }

    // ############################## End of Interface IADSheet ###############################

    // Interface IADShells
    [Guid("1BD659D3-B286-48a3-9563-FD5476415345")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADShells interface")] 

    public interface IADShells
    {
        /// <summary>
        /// This is the same DISPID_NEWENUM pattern as IADSheets, so For Each works on shells for
        /// late-bound callers.
        /// </summary>
        [DispId(-4)]
        [Description("Returns an enumerator for the collection")]
        IEnumerator GetEnumerator();
 
        /// <summary>
        /// Unlike IADSheets.Item, the index here is a typed int, so a VARIANT from a late-bound
        /// caller must coerce to an integer before the call is made.
        /// </summary>
        [DispId(0)]
        [Description("Given a numerical index into the collection, returns the corresponding Shell")]
        IADShell  Item (int index);

        [DispId(1)]
        [Description("Returns the number of Shells in this collection")]
        int  Count { get; }

        [DispId(2)]
        [Description("Returns an enumerator for the collection")]
        DIEnum  Enum { get; }

        [DispId(3)]
        [Description("Returns the part session for the collection")]
        IADPartSession  Session { get; }
    }

    // ############################## End of Interface IADShells ###############################

    // Interface IADShell
    [Guid("F2708AF0-50D4-4c90-B25F-E7B5AB65C2F3")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADShell interface")] 

    public interface IADShell
    {
        /// <summary>
        /// DispId 3 is unused in this interface. Late-bound ids need not be contiguous, because the
        /// number alone identifies the member.
        /// </summary>
        [DispId(1)]
        [Description("Returns a pre-defined constant that identifies the type of this object")]
        ADObjectType  Type { get; }

        [DispId(2)]
        [Description("Returns a pre-defined constant that identifies the topology type of this object")]
        ADTopologyType  TopologyType { get; }

        [DispId(4)]
        [Description("Get the part session owning the body")]
        IADPartSession  Part { get; }

        [DispId(5)]
        [Description("Get owning body")]
        IADBody  Body { get; }

        [DispId(6)]
        [Description("Get all Faces in a Shell")]
        IADFaces  Faces { get; }

        [DispId(7)]
        [Description("Get all Edges in a Shell")]
        IADEdges  Edges { get; }

        [DispId(8)]
        [Description("Get owning Lump")]
        IADLump  Lump { get; }
    }

    // ############################## End of Interface IADShell ###############################


    // Interface IADShellFeature
    [Guid("0E02476D-4E21-44d1-BB2C-3487AB2FF4EE")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADShellFeature interface")] 

    public interface IADShellFeature : IADPartFeature
    {
        /// <summary>
        /// IADShellFeature derives from IADPartFeature in C#, but COM interop does not carry
        /// managed interface inheritance into the exported interface. To COM this interface holds
        /// only its own five members, so DispIds 1 to 5 are read against them alone, and base
        /// members are reached by querying for IADPartFeature. MarshalAs Interface returns a plain
        /// interface pointer of the declared type.
        /// </summary>
        [DispId(1)]
        [Description("Returns the faces selected for removal if available")]
        IObjectCollector  RemovedFaces { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(2)]
        [Description("Returns the faces with multiple thickness values")]
        IObjectCollector  MultiThicknessFaces { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(3)]
        [Description("Returns the Standard thickness of this shell feature")]
        IADParameter StandardThickness { [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// The thicknesses come back as a SAFEARRAY of VT_R8 surfaced as System.Array. A SAFEARRAY
        /// with a nonzero lower bound becomes a non-vector array that cannot be cast to double[],
        /// so read it through GetLowerBound and GetValue when the bounds are unknown.
        /// </summary>
        [DispId(4)]
        [Description("Returns the thicknesses of Multi-Thickness faces")]
        Array  MultiThicknesses { [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] get; }

        [DispId(5)]
        [Description("Returns true if shell is outward")]
        bool  IsShellOutward { get; }
    }

    // ############################## End of Interface IADShellFeature ###############################

    // Interface IADSketch
    [Guid("498750AD-6DF1-4b08-88DC-091D2DDCD06E")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketch interface")] 

    public interface IADSketch
    {
        [DispId(1)]
        [Description("Returns a pre-defined constant that identifies the type of this object")]
        ADObjectType  Type { get; }

        [DispId(2)]
        [Description("Gets/sets the name of this design sketch")]
        string  Name { get; set; }

        [DispId(3)]
        [Description("Returns the automation root")]
        IADRoot  Root { get; }

        [DispId(4)]
        [Description("Returns the design session containing this sketch")]
        IADDesignSession  Session { get; }

        [DispId(5)]
        [Description("Returns the collection of primitive figures in this sketch")]
        IADSketchFigures  Figures { get; }

        [DispId(6)]
        [Description("Returns True if the sketch is geometrically closed")]
        bool  IsClosed { get; }

        [DispId(7)]
        [Description("Gets the sketch plane normal")]
        IADVector  SketchPlaneNormal { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(8)]
        [Description("Gets the target proxy containing the object used to define sketch plane which can be a design plane or a planar face and Occurrence if any")]
        IADTargetProxy  SketchPlane { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(9)]
        [Description("Returns true if sketch has been consumed by a part feature")]
        bool  IsConsumed { get; }

        [DispId(10)]
        [Description("Returns part feature consuming this sketch")]
        IADPartFeature  ConsumingFeature { get; }

        /// <summary>
        /// Delete, BeginChange and EndChange take no arguments and return nothing, so a COM caller
        /// learns of a failure only through the HRESULT, which the runtime surfaces as an
        /// exception.
        /// </summary>
        [DispId(11)]
        [Description("Removes sketch from design if it is not consumed by a feature")]
        void  Delete ();

        [DispId(12)]
        [Description("Method to signal that the sketch is to enter 'edit' mode.")]
        void  BeginChange ();

        /// <summary>
        /// The origin and the two vectors are marked In, so they flow one way into the call and the
        /// caller keeps its own references to them.
        /// </summary>
        [DispId(13)]
        [Description("Method to signal that the sketch is entering 'edit' mode; a local 2D sketch coordinate system to be used for duration of the edit is also passed in.")]
        void  BeginChangeEx ([In] IADPoint pOrigin, [In] IADVector pXAxis, [In] IADVector pYDirection);

        [DispId(14)]
        [Description("Method to signal that changes to sketch are to be committed and the sketch is to exit 'edit' mode.")]
        void  EndChange ();

        /// <summary>
        /// This method and MapFromSketchToWorld at DispId 19 run in opposite directions. This one
        /// takes an IADPoint and returns u and v through out doubles, while the other takes u and v
        /// and returns the point through an out parameter.
        /// </summary>
        [DispId(15)]
        [Description("Method to transform a point defined in 3D world coordinate system into the sketch's 2D local coordinate system.")]
        void  MapFromWorldToSketch ([In] IADPoint xyzPoint, out double uCoord, out double vCoord);

        [DispId(16)]
        [Description("Returns the collection of dimensions associated with this sketch")]
        IADDimensions  Dimensions { get; }

        [DispId(17)]
        [Description("Returns Range Box that denotes the max/min of a 2D box for this sketch")]
        void  GetExtents (out IAD2DPoint ppLower, out IAD2DPoint ppUpper);

        /// <summary>
        /// The six boolean switches and the tolerance are matched by position. A late-bound caller
        /// that turns on only healing with a tolerance of 0.001 passes false five times, then true,
        /// then 0.001.
        /// </summary>
        [DispId(18)]
        [Description("Returns Analyzed Sketch Data for this sketch.")]
        IAnalyzedSketchData  Analyze ([In] bool bDisjointEnds, [In] bool bOpenLoops, [In] bool bOverLaps, [In] bool bSelfIntersections, [In] bool bDegenerateFigures, [In] bool bHealSketch, [In] double dblHealingTolerance);

        [DispId(19)]
        [Description("Method to transform a point defined in the sketch's 2D local coordinate system into 3D world coordinate system.")]
        void  MapFromSketchToWorld ([In] double uCoord, [In] double vCoord, out IADPoint xyzPoint);

        /// <summary>
        /// Key is marshaled as a SAFEARRAY of VT_UI1, so it arrives as a System.Array whose
        /// elements are bytes.
        /// </summary>
        [DispId(20)]
        [Description("Gets the Persistent Key property of this sketch.")]
        Array  Key { [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] get; }

        [DispId(21)]
        [Description("Gets the suppression state of this sketch.")]
        bool  IsSuppressed { get; }

        [DispId(22)]
        [Description("Gets whether the sketch is active.")]
        bool  IsActive { get; }

        [DispId(23)]
        [Description("Returns the collection of constraints associated with this sketch")]
        IADSketchConstraints  SketchConstraints { get; }

        [DispId(24)]
        [Description("Gets the origin point.")]
        IADSketchPoint  OriginPoint { get; }
    }

    // ############################## End of Interface IADSketch ###############################

    // Interface IADSketchFigure
    [Guid("2686DBA4-A49C-4294-ABA5-5EA6F7003383")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketchFigure interface")] 

    public interface IADSketchFigure
    {
        /// <summary>
        /// The figure interfaces below derive from this one but number their own DispIds from 1
        /// again, which COM accepts because each exported interface carries only its own members.
        /// </summary>
        [DispId(1)]
        [Description("Returns a pre-defined constant that identifies the type of this object")]
        ADObjectType  Type { get; }

        [DispId(2)]
        [Description("Returns the type of this sketch figure")]
        ADGeometryType  FigureType { get; }

        [DispId(3)]
        [Description("Returns the automation root")]
        IADRoot  Root { get; }

        [DispId(4)]
        [Description("Returns the sketch to which this figure belongs")]
        IADSketch  Sketch { get; }

        [DispId(5)]
        [Description("Sets/resets flag indicating if this figure is a reference figure")]
        bool  IsReference { get; set; }

        [DispId(6)]
        [Description("Sets/resets flag indicating if this figure is anchored")]
        bool  IsAnchored { get; set; }

        [DispId(7)]
        [Description("Deletes current sketch figure")]
        void  Delete ();

        [DispId(8)]
        [Description("Returns true if the sketch figure is owned by a shape")]
        bool  IsOwned { get; }

        [DispId(9)]
        [Description("Gets the ID property of this sketch figure.")]
        string  ID { get; }
    }

    // ############################## End of Interface IADSketchFigure ###############################

    // Interface IADSketchBspline
    [Guid("7D12D336-7092-43b2-AD7E-61D8E9ED7DE8")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketchBspline interface")] 

    public interface IADSketchBspline : IADSketchFigure
    {
        /// <summary>
        /// The B-spline's order, control point count, knot count and three flags all come back
        /// through six out parameters in one call.
        /// </summary>
        [DispId(1)]
        [Description("Get Bspline Definition")]
        void  GetDefinition (out int pOrder, out int pNumCtlPoints, out int pNumKnots, out bool pIsRational, out bool pIsClosed, out bool pIsPeriodic);

        /// <summary>
        /// The three arrays are ref with both In and Out, so the marshaler copies each one into the
        /// call and copies back what the callee leaves, which may be a different array. Read the
        /// variables after the call rather than any array held before it.
        /// </summary>
        [DispId(2)]
        [Description("Get Bspline Data")]
        void  GetBsplineData ([In, Out, MarshalAs (UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array pCtlPoints, [In, Out, MarshalAs (UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array pKnotVector, [In, Out, MarshalAs (UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array pWeights);

        [DispId(3)]
        [Description("Returns the start point of the BSpline sketch")]
        IAD2DPoint  StartPoint { get; }

        [DispId(4)]
        [Description("Returns the end point of the BSpline sketch")]
        IAD2DPoint  EndPoint { get; }
    }

    // ############################## End of Interface IADSketchBspline ###############################

    // Interface IADSketchCircle
    [Guid("9F2D35E0-7ACF-4027-89F2-FAF884AB0B39")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketchCircle interface")] 

    public interface IADSketchCircle : IADSketchFigure
    {
        /// <summary>
        /// Through this interface, DispIds 1 and 2 mean Center and Radius. The inherited Type and
        /// FigureType are reached through IADSketchFigure.
        /// </summary>
        [DispId(1)]
        [Description("Returns the Center of the circle")]
        IADSketchPoint  Center { get; }

        [DispId(2)]
        [Description("Returns the Radius of the circle")]
        double  Radius { get; }
    }

    // ############################## End of Interface IADSketchCircle ###############################

    // Interface IADSketchCircularArc
    [Guid("105281A4-8C1D-454a-80B7-31E1457ACBB6")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketchCircularArc interface")] 

    public interface IADSketchCircularArc : IADSketchFigure
    {
        [DispId(1)]
        [Description("Returns the Center of the arc")]
        IADSketchPoint  Center { get; }

        [DispId(2)]
        [Description("Returns the Radius of the arc")]
        double  Radius { get; }

        /// <summary>
        /// The ids jump from 2 to 5, leaving 3 and 4 unused on this interface.
        /// </summary>
        [DispId(5)]
        [Description("Returns the Start point of the arc")]
        IADSketchPoint  Start { get; }

        [DispId(6)]
        [Description("Returns the End point of the arc")]
        IADSketchPoint  End { get; }

        /// <summary>
        /// Since the angle is in radians, arc length is Radius times IncludedAngle. For example, a
        /// radius of 2 and an angle of π/2 give about 3.14.
        /// </summary>
        [DispId(7)]
        [Description("Returns the included angle in radians")]
        double  IncludedAngle { get; }

        [DispId(8)]
        [Description("Indicates whether the arc is drawn from the start point to end point using right-hand rule or not.")]
        bool  IsRightHandRule { get; }
    }

    // ############################## End of Interface IADSketchCircularArc ###############################

    // Interface IADSketchConstraint
    [Guid("5D597F97-726C-43F9-8083-2E2D7E9ED203")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketchConstraint interface")] 

    public interface IADSketchConstraint
    {
        /// <summary>
        /// Numbering starts at DispId 2 here, and 1 is unused.
        /// </summary>
        [DispId(2)]
        [Description("Get the object type")]
        ADObjectType  Type { get; }

        [DispId(3)]
        [Description("Returns the constraint type (Horizontal/Vertical/Coincident/etc...)")]
        ADSketchConstraintType  SketchConstraintType { get; }

        [DispId(4)]
        [Description("Returns the automation root")]
        IADRoot  Root { get; }

        [DispId(5)]
        [Description("Returns the part session for the collection")]
        IADDesignSession  Session { get; }
    }

    // ############################## End of Interface IADSketchConstraint ###############################

    // Interface IADSketchConstraints
    [Guid("33360FB6-5248-4373-8370-2ECF5322C4CD")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketchConstraints interface")] 

    public interface IADSketchConstraints
    {
        [DispId(-4)]
        [Description("Returns an enumerator for the collection")]
        IEnumerator GetEnumerator();
 
        [DispId(0)]
        [Description("Given a numerical index into the collection, returns the corresponding Constraint")]
        IADSketchConstraint  Item (int index);

        [DispId(1)]
        [Description("Returns the number of Constraints in this collection")]
        int  Count { get; }

        [DispId(2)]
        [Description("Returns an enumerator for the collection")]
        DIEnum  Enum { get; }

        [DispId(3)]
        [Description("Returns the parent sketch for the collection")]
        IADSketch  Sketch { get; }

        /// <summary>
        /// The bool return crosses COM as a VARIANT_BOOL, so the outcome comes back as a value. The
        /// targets travel in an IObjectCollector, and type selects the kind of constraint.
        /// </summary>
        [DispId(4)]
        [Description("Places a linear dimension between the end points of the line")]
        bool  AddConstraint ([In] IObjectCollector targets, [In] ADSketchConstraintType type);
    }

    // ############################## End of Interface IADSketchConstraints ###############################

    // Interface IADSketchEllipse
    [Guid("8000FD15-E7A5-4f81-A086-2D04F47F3DC0")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketchEllipse interface")] 

    public interface IADSketchEllipse : IADSketchFigure
    {
        [DispId(1)]
        [Description("Returns the Center of the ellipse")]
        IADSketchPoint  Center { get; }

        [DispId(2)]
        [Description("Gets length of major axis")]
        double  MajorAxis { get; }

        /// <summary>
        /// The minor axis length is MajorAxis times this ratio. For example, a major axis of 10
        /// with a ratio of 0.4 gives 4.
        /// </summary>
        [DispId(3)]
        [Description("Gets the ratio of minor axis to the major axis")]
        double  MinorMajorRatio { get; }

        /// <summary>
        /// An angle of 0 lays the major axis along the x-axis, and π/2 turns it onto the y-axis.
        /// </summary>
        [DispId(4)]
        [Description("Gets the angle in radians, made by major axis with x-axis")]
        double  MajorAxisAngle { get; }
    }

    // ############################## End of Interface IADSketchEllipse ###############################

    // Interface IADSketchEllipticArc
    [Guid("CC1FD288-BDBD-41dc-A552-066A3E38B046")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Description("IADSketchEllipticArc interface")] 

    public interface IADSketchEllipticArc : IADSketchFigure
    {
        [DispId(1)]
        [Description("Gets center point of Elliptical Arc")]
        IADSketchPoint  Center { get; }

        [DispId(2)]
        [Description("Gets length of major axis")]
        double  MajorAxis { get; }

        [DispId(3)]
        [Description("Gets the ratio of minor axis ot the major axis")]
        double  MinorMajorRatio { get; }

        /// <summary>
        /// Start and End alone leave two possible arcs on the ellipse. IsRightHandRule at DispId 7
        /// is the flag that selects between them.
        /// </summary>
        [DispId(4)]
        [Description("Returns start point")]
        IADSketchPoint  Start { get; }

        [DispId(5)]
        [Description("Returns end point")]
        IADSketchPoint  End { get; }

        /// <summary>
        /// The same name sits at different ids on the two ellipse interfaces: MajorAxisAngle is 4
        /// on IADSketchEllipse but 6 here, where 4 is Start. Late-bound code that caches ids must
        /// not share them between the two interfaces.
        /// </summary>
        [DispId(6)]
        [Description("Gets the angle in radians, made by major axis with x-axis")]
        double  MajorAxisAngle { get; }

        [DispId(7)]
        [Description("Indicates whether the arc is drawn from the start point to end point using right-hand rule or not.")]
        bool  IsRightHandRule { get; }
    }

    // ############################## End of Interface IADSketchEllipticArc ###############################
}
