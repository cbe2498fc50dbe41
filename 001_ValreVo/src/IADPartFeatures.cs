/*
 * Declares a COM-visible collection interface for part features. Members read the collection
 * (enumerate, index, count, parent session) and get or set the current feature, and a long run of
 * factory methods create new features from sketches, object collectors, occurrences and numeric
 * values. Most dimensions are typed object, so they cross COM as VARIANTs, and many methods take
 * optional parameter-name strings next to them. Tapped holes take two calls:
 * CreateTappedThreadInfo builds the thread description, and that object is then passed to a hole
 * method. Because the interface is dual, both member order and DispId numbers are part of its
 * binary contract.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	/// <summary>
	/// InterfaceIsDual exposes the members through a vtable and through IDispatch. Early-bound
	/// clients depend on declaration order for the vtable layout, and late-bound clients depend on
	/// the DispId numbers. Inserting, removing or reordering members, or renumbering a DispId,
	/// breaks compiled clients, so new members belong at the end with the next unused DispId.
	/// </summary>
	[ComVisible(true)]
	[Guid("D8F13F3A-2EE3-4856-92A5-6834CCA559F1")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADPartFeatures interface")]
	public interface IADPartFeatures
	{
		/// <summary>
		/// DispId -4 is the standard COM DISPID_NEWENUM. It lets late-bound clients such as
		/// scripting hosts iterate the collection with for-each, and .NET callers can also use the
		/// collection in foreach through this IEnumerator.
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();

		/// <summary>
		/// DispId 0 is DISPID_VALUE, so late-bound callers can write collection(index) without
		/// naming Item. The index is a VARIANT and may be a number or a name.
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index/name into the collection, returns the corresponding part feature")]
		IADPartFeature Item(object index);

		/// <summary>
		/// Count is declared as a get-only property, so clients cannot assign it.
		/// </summary>
		[DispId(1)]
		int Count { [Description("Returns the number of features in this collection")] get; }

		/// <summary>
		/// This exposes a second enumeration route through the DIEnum type, separate from
		/// GetEnumerator and its DispId -4.
		/// </summary>
		[DispId(2)]
		DIEnum Enum { [Description("Returns an enumerator for the collection")] get; }

		[DispId(3)]
		IADPartSession Session { [Description("Returns the parent part session for the collection")] get; }

		/// <summary>
		/// CurrentFeature and CurrentState (DispId 11) are both read/write properties of
		/// IADPartFeature type, but they are separate members with their own DispIds. Code that
		/// sets one should not assume the other changes.
		/// </summary>
		[DispId(4)]
		IADPartFeature CurrentFeature { [Description("Returns/Sets the last active feature")] get; set; }

		/// <summary>
		/// AddExtrudedBoss and AddExtrudedCutout have identical parameter lists, so which method is
		/// called is the only difference. Each geometry reference arrives as a pair: an
		/// IADOccurrence plus an object marshaled as IDispatch, so that slot expects a COM object,
		/// not a number or string. toGeometryOffset is a plain double, while depth and draftAngle
		/// are VARIANTs. The trailing parameter-name strings default to "", so callers may omit
		/// them.
		/// </summary>
		[DispId(5)]
		[Description("Adds an extruded boss feature. 'To Geometry' specifies any face in assembly context. 'Along Edge' specifies any edge in assembly context. If created feature has error, Error is thrown and feature still remains in features list")]
		IADExtrusionFeature AddExtrudedBoss([In] IADSketch pSketch, [In] object depth, [In] ADPartFeatureEndCondition endCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] ADDirectionType direction, [In] IADOccurrence pDirectionOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object pDirectionObject, [In] bool isDirectionReversed, [In] object draftAngle, [In] bool IsOutwardDraft, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string angleParameterName = "");

		/// <summary>
		/// Because this signature matches AddExtrudedBoss slot for slot, a swapped call compiles
		/// and runs but creates the other kind of feature. Check the method name when copying call
		/// sites.
		/// </summary>
		[DispId(6)]
		[Description("Adds an extruded cutout feature. 'To Geometry' specifies any face in assembly context. 'Along Edge' specifies any edge in assembly context. If created feature has error, Error is thrown and feature still remains in features list")]
		IADExtrusionFeature AddExtrudedCutout([In] IADSketch pSketch, [In] object depth, [In] ADPartFeatureEndCondition endCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] ADDirectionType direction, [In] IADOccurrence pDirectionOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object pDirectionObject, [In] bool isDirectionReversed, [In] object draftAngle, [In] bool IsOutwardDraft, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string angleParameterName = "");

		/// <summary>
		/// The axis is given as an occurrence plus an IDispatch object, and revolveAngle is a
		/// VARIANT. No parameter-name string is accepted for the angle, unlike the extrude depth
		/// and draft angle.
		/// </summary>
		[DispId(7)]
		[Description("Creates a revolved boss feature using the input sketch that is revolved around a design axis or a linear edge. If created feature has error, Error is thrown and feature still remains in features list")]
		IADRevolutionFeature AddRevolvedBoss([In] IADSketch pSketch, [In] IADOccurrence axisOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object axisObject, [In] object revolveAngle, [In] [DefaultParameterValue("")] string name);

		[DispId(8)]
		[Description("Creates a revolved cutout feature using the input sketch that is revolved around a design axis or a linear edge. If created feature has error, Error is thrown and feature still remains in features list")]
		IADRevolutionFeature AddRevolvedCutout([In] IADSketch pSketch, [In] IADOccurrence axisOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object axisObject, [In] object revolveAngle, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// The profile is a single IADSketch, but the path is passed as an IObjectCollector despite
		/// the pPathSketch name. Callers therefore assemble the path in a collector first. The
		/// end-condition geometry uses the same occurrence plus IDispatch pairing as the extrude
		/// methods, and AddSweptCutout shares this exact signature.
		/// </summary>
		[DispId(9)]
		[Description("Creates a sweep boss feature using the given profile and path sketches. If created feature has error, Error is thrown and feature still remains in features list")]
		IADSweepFeature AddSweptBoss([In] IADSketch pProfileSketch, [In] IObjectCollector pPathSketch, [In] bool IsRigid, [In] ADPartFeatureEndCondition endCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] object draftAngle, [In] bool IsOutwardDraft, [In] [DefaultParameterValue("")] string name);

		[DispId(10)]
		[Description("Creates a sweep cut feature using the given profile and path sketches. If created feature has error, Error is thrown and feature still remains in features list")]
		IADSweepFeature AddSweptCutout([In] IADSketch pProfileSketch, [In] IObjectCollector pPathSketch, [In] bool IsRigid, [In] ADPartFeatureEndCondition endCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] object draftAngle, [In] bool IsOutwardDraft, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// CurrentState is a read/write IADPartFeature property with its own DispId; see the note
		/// on CurrentFeature.
		/// </summary>
		[DispId(11)]
		IADPartFeature CurrentState { [Description("Sets/Returns the current active feature")] get; set; }

		/// <summary>
		/// Both chamfer distances and the angle are passed as VARIANTs regardless of chamferType.
		/// Each has its own optional parameter-name string, and name is the last argument.
		/// </summary>
		[DispId(12)]
		[Description("Creates an EdgeChamfer Feature by chamfering the given Edges and Faces")]
		IADChamferFeature AddEdgeChamferFeature([In] IObjectCollector colEdgesAndFaces, [In] ADEdgeChamferType chamferType, [In] object chamferDistance1, [In] object chamferDistance2, [In] object chamferAngle, [In] bool tangentPropagate, [In] [DefaultParameterValue("")] string dist1ParameterName, [In] [DefaultParameterValue("")] string dist2ParameterName, [In] [DefaultParameterValue("")] string chamferAngleParameterName, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// The three distance parameter names carry [Optional] plus [DefaultParameterValue], so
		/// callers can omit them. name carries only [DefaultParameterValue], so early-bound C#
		/// callers must still pass it explicitly even though it follows the optional ones.
		/// </summary>
		[DispId(13)]
		[Description("Creates a Vertex Chamfer feature")]
		IADVertexChamferFeature AddVertexChamferFeature([In] IObjectCollector colVertices, [In] object distance1, [In] object distance2, [In] object distance3, [In] [Optional] [DefaultParameterValue("")] string dist1ParameterName, [In] [Optional] [DefaultParameterValue("")] string dist2ParameterName, [In] [Optional] [DefaultParameterValue("")] string dist3ParameterName, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// The radius is a single VARIANT applied to every edge and face in the collector.
		/// bTangentPropagate is a required bool with no default.
		/// </summary>
		[DispId(14)]
		[Description("Creates fillet feature on given Edges and/or Faces with the given constant radius")]
		IADFilletFeature AddConstantRadiusFilletFeature([In] IObjectCollector colEdgesAndFaces, [In] object vConstantRadius, [In] bool bTangentPropagate, [In] [DefaultParameterValue("")] string strConstRadParameterName, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// Radii go in as SAFEARRAYs of VARIANT, one array for starts and one for ends, rather than
		/// as typed double arrays. Each element can therefore be any VARIANT-compatible value. The
		/// arrays are passed by ref but marked [In], which asks for caller-to-callee marshaling
		/// only, so callers should not expect values written back into their arrays.
		/// </summary>
		[DispId(15)]
		[Description("Creates fillet feature on given Edges and/or Faces with the given variable radius. Note that no. of Start/End Radii should match the number of Edges and Faces in the given colEdgesAndFaces")]
		IADFilletFeature AddVariableRadiusFilletFeature([In] IObjectCollector colEdgesAndFaces, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_VARIANT)] ref Array pStartRadiui, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_VARIANT)] ref Array pEndRadiui, [In] bool bTangentPropagate, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// Unlike most factory methods here, name comes before the parameter-name string, so
		/// positional calls must keep that order.
		/// </summary>
		[DispId(16)]
		[Description("Creates offset face feature")]
		IADOffsetFaceFeature AddOffsetFaceFeature([In] IObjectCollector pFaces, [In] object vOffset, [In] [DefaultParameterValue("")] string name, [In] [DefaultParameterValue("")] string strOffsetParameterName);

		/// <summary>
		/// All four factors are passed on every call as VARIANTs, each with its own optional
		/// parameter-name string, together with the uniformScaling flag. Callers fill every slot
		/// even when only some factors apply.
		/// </summary>
		[DispId(17)]
		[Description("The scale feature is used to transform the part as required")]
		IADScaleFeature AddScaleFeature([In] bool scaleAboutCenteroid, [In] bool uniformScaling, [In] object uniformScaleFactor, [In] object scaleFactorX, [In] object scaleFactorY, [In] object scaleFactorZ, [In] [DefaultParameterValue("")] string uniformScaleParamName, [In] [DefaultParameterValue("")] string scaleFactorXParameterName, [In] [DefaultParameterValue("")] string scaleFactorYParameterName, [In] [DefaultParameterValue("")] string scaleFactorZParameterName, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// The neutral plane is an occurrence plus an IDispatch object, and the angle is a VARIANT.
		/// isOutwardDraft is a required bool, and angleParameterName is optional.
		/// </summary>
		[DispId(18)]
		[Description("Creates a Draft Feature for given faces corresponding to a given plane or face.")]
		IADDraftFeature AddDraftFeature([In] IObjectCollector draftFaces, [In] IADOccurrence toDraftPlaneOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object draftNeutralPlane, [In] object draftAngle, [In] bool isOutwardDraft, [In] [Optional] [DefaultParameterValue("")] string angleParameterName, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// The standard thickness is a VARIANT, but per-face thicknesses arrive as a by-ref
		/// SAFEARRAY of VT_R8, so those elements must be doubles. The extra faces come in their own
		/// collector, colMultiThickFaces, separate from the faces to remove.
		/// </summary>
		[DispId(19)]
		[Description("Creates Shell Feature")]
		IADShellFeature AddShellFeature([In] IObjectCollector colFacesToRemove, [In] object vStandardThickness, [In] bool isShellOutward, [In] IObjectCollector colMultiThickFaces, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array multiThicknesses, [In] [Optional] [DefaultParameterValue("")] string thicknessParameterName, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// The hole methods share a common tail: isReversed, a tappedThread built by
		/// CreateTappedThreadInfo, a depth condition, the occurrence plus IDispatch end geometry, a
		/// double offset, then name and optional parameter names. This non-Ex form accepts a
		/// parameter name only for depth.
		/// </summary>
		[DispId(20)]
		[Description("Creates a simple Hole feature")]
		IADHoleFeature AddSimpleHole([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		/// <summary>
		/// The drilled variants insert drillAngle directly after the diameter argument or
		/// arguments. Every later argument therefore shifts one position compared with the
		/// undrilled method of the same family.
		/// </summary>
		[DispId(21)]
		[Description("Creates a drilled simple Hole feature")]
		IADHoleFeature AddDrilledHole([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object drillAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		[DispId(22)]
		[Description("Creates a tapered Hole feature")]
		IADHoleFeature AddTaperedHole([In] IADSketch pSketch, [In] object depth, [In] object majorDiameter, [In] object minorDiameter, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		[DispId(23)]
		[Description("Creates a drilled tapered Hole feature")]
		IADHoleFeature AddTaperedDrilledHole([In] IADSketch pSketch, [In] object depth, [In] object majorDiameter, [In] object minorDiameter, [In] object drillAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		/// <summary>
		/// counterSinkDiameter and counterSinkAngle follow diameter. In the drilled form (DispId
		/// 25), drillAngle sits between diameter and these two.
		/// </summary>
		[DispId(24)]
		[Description("Creates a counter sunk Hole feature")]
		IADHoleFeature AddCounterSunkHole([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object counterSinkDiameter, [In] object counterSinkAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		[DispId(25)]
		[Description("Creates a drilled counter sunk Hole feature")]
		IADHoleFeature AddCounterSunkDrilledHole([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object drillAngle, [In] object counterSinkDiameter, [In] object counterSinkAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		/// <summary>
		/// counterBoreDepth comes before counterBoreDiameter, which is the reverse of the
		/// diameter-then-angle order used by the countersink methods.
		/// </summary>
		[DispId(26)]
		[Description("Creates a counter bored Hole feature")]
		IADHoleFeature AddCounterBoredHole([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object counterBoreDepth, [In] object counterBoreDiameter, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		[DispId(27)]
		[Description("Creates a drilled counter bored Hole feature")]
		IADHoleFeature AddCounterBoredDrilledHole([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object drillAngle, [In] object counterBoreDepth, [In] object counterBoreDiameter, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		/// <summary>
		/// The counter-drill values go in the order depth, diameter, angle, all as VARIANTs after
		/// the main diameter.
		/// </summary>
		[DispId(28)]
		[Description("Creates a counter drilled Hole feature")]
		IADHoleFeature AddCounterDrilledHole([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object counterDrillDepth, [In] object counterDrillDiameter, [In] object counterDrillAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		/// <summary>
		/// This has the longest positional list among the non-Ex holes, with drillAngle plus three
		/// counter-drill values. Named arguments reduce the risk of shifting a value into the wrong
		/// slot.
		/// </summary>
		[DispId(29)]
		[Description("Creates a drilled counter drilled Hole feature")]
		IADHoleFeature AddCounterDrilledDrilledHole([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object drillAngle, [In] object counterDrillDepth, [In] object counterDrillDiameter, [In] object counterDrillAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "");

		/// <summary>
		/// Every thread dimension here is a plain double, not a VARIANT, and none has a
		/// parameter-name string. name and threadClass default to "". The returned object is what
		/// the hole methods expect in their tappedThread argument, so a tapped hole is created by
		/// calling this first.
		/// </summary>
		[DispId(30)]
		[Description("Returns IADTappedThreadInfo containing the Tapped Thread information to be used for Hole feature creation")]
		IADTappedThreadInfo CreateTappedThreadInfo([In] ADTappedThreadType threadType, [In] [DefaultParameterValue("")] string name, [In] [DefaultParameterValue("")] string threadClass, [In] double pitch, [In] double tapDrillDiameter, [In] double majorDiameter, [In] double minorDiameter, [In] double pitchDiameter, [In] double threadLength);

		/// <summary>
		/// The operator defaults to AD_UNION, and the mesh arrives with the occurrence that places
		/// it.
		/// </summary>
		[DispId(31)]
		[Description("Creates Mesh Boolean Feature")]
		IADMeshBooleanFeature AddMeshBooleanFeature([In] IADDesignMesh designMesh, [In] IADOccurrence designMeshOcc, [In] [DefaultParameterValue(ADBooleanOperator.AD_UNION)] ADBooleanOperator adBooleanOperator, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// Every input list, including cross sections, tangents, tangent magnitudes, tangent angles
		/// and guide curves, travels as its own IObjectCollector. The four bool options are
		/// required. AddLoftCut has the identical parameter list.
		/// </summary>
		[DispId(32)]
		[Description("Creates Loft Boss Feature")]
		IADLoftFeature AddLoftBoss([In] IObjectCollector CrossSections, [In] IObjectCollector Tangents, [In] IObjectCollector TangentMagnitudes, [In] IObjectCollector TangentAngles, [In] IObjectCollector GuideCurves, [In] ADLoftGuideType GuideCurveType, [In] bool MinimizeTwist, [In] bool MinimizeCurvature, [In] bool SimplifySurface, [In] bool ConnectEnds, [In] [DefaultParameterValue("")] string Name);

		[DispId(33)]
		[Description("Creates Loft Cut Feature")]
		IADLoftFeature AddLoftCut([In] IObjectCollector CrossSections, [In] IObjectCollector Tangents, [In] IObjectCollector TangentMagnitudes, [In] IObjectCollector TangentAngles, [In] IObjectCollector GuideCurves, [In] ADLoftGuideType GuideCurveType, [In] bool MinimizeTwist, [In] bool MinimizeCurvature, [In] bool SimplifySurface, [In] bool ConnectEnds, [In] [DefaultParameterValue("")] string Name);

		/// <summary>
		/// The Ex hole methods keep the non-Ex argument order and then add one optional
		/// parameter-name string for each object-typed dimension, in the same order as those
		/// dimensions. With every trailing name left at "", an Ex call takes the same argument list
		/// as its non-Ex counterpart. Here that adds diameterParameterName after
		/// depthParameterName.
		/// </summary>
		[DispId(34)]
		[Description("Creates a simple Hole feature")]
		IADHoleFeature AddSimpleHoleEx([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string diameterParameterName = "");

		/// <summary>
		/// The trailing names follow the dimension order: depth, diameter, then drill angle.
		/// </summary>
		[DispId(35)]
		[Description("Creates a drilled simple Hole feature")]
		IADHoleFeature AddDrilledHoleEx([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object drillAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string diameterParameterName = "", [In] string drillAngleParameterName = "");

		/// <summary>
		/// The trailing names cover depth, majorDiameter and minorDiameter in that order.
		/// </summary>
		[DispId(36)]
		[Description("Creates a tapered Hole feature")]
		IADHoleFeature AddTaperedHoleEx([In] IADSketch pSketch, [In] object depth, [In] object majorDiameter, [In] object minorDiameter, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string majorDiameterParameterName = "", [In] string minorDiameterParameterName = "");

		/// <summary>
		/// drillAngle follows the two diameters, and its parameter name is likewise the last
		/// string.
		/// </summary>
		[DispId(37)]
		[Description("Creates a drilled tapered Hole feature")]
		IADHoleFeature AddTaperedDrilledHoleEx([In] IADSketch pSketch, [In] object depth, [In] object majorDiameter, [In] object minorDiameter, [In] object drillAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string majorDiameterParameterName = "", [In] string minorDiameterParameterName = "", [In] string drillAngleParameterName = "");

		/// <summary>
		/// The four trailing names match depth, diameter, counterSinkDiameter and counterSinkAngle
		/// in order.
		/// </summary>
		[DispId(38)]
		[Description("Creates a counter sunk Hole feature")]
		IADHoleFeature AddCounterSunkHoleEx([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object counterSinkDiameter, [In] object counterSinkAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string diameterParameterName = "", [In] string counterSinkDiameterParameterName = "", [In] string counterSinkAngleParameterName = "");

		[DispId(39)]
		[Description("Creates a drilled counter sunk Hole feature")]
		IADHoleFeature AddCounterSunkDrilledHoleEx([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object drillAngle, [In] object counterSinkDiameter, [In] object counterSinkAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string diameterParameterName = "", [In] string drillAngleParameterName = "", [In] string counterSinkDiameterParameterName = "", [In] string counterSinkAngleParameterName = "");

		/// <summary>
		/// The trailing names match depth, diameter, counterBoreDepth and counterBoreDiameter,
		/// keeping depth before diameter for the counterbore pair.
		/// </summary>
		[DispId(40)]
		[Description("Creates a counter bored Hole feature")]
		IADHoleFeature AddCounterBoredHoleEx([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object counterBoreDepth, [In] object counterBoreDiameter, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string diameterParameterName = "", [In] string counterBoreDepthParameterName = "", [In] string counterBoreDiameterParameterName = "");

		[DispId(41)]
		[Description("Creates a drilled counter bored Hole feature")]
		IADHoleFeature AddCounterBoredDrilledHoleEx([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object drillAngle, [In] object counterBoreDepth, [In] object counterBoreDiameter, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string diameterParameterName = "", [In] string drillAngleParameterName = "", [In] string counterBoreDepthParameterName = "", [In] string counterBoreDiameterParameterName = "");

		/// <summary>
		/// The trailing names match depth, diameter and the three counter-drill values in their
		/// depth, diameter, angle order.
		/// </summary>
		[DispId(42)]
		[Description("Creates a counter drilled Hole feature")]
		IADHoleFeature AddCounterDrilledHoleEx([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object counterDrillDepth, [In] object counterDrillDiameter, [In] object counterDrillAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string diameterParameterName = "", [In] string counterDrillDepthParameterName = "", [In] string counterDrillDiameterParameterName = "", [In] string counterDrillAngleParameterName = "");

		/// <summary>
		/// This takes six dimension VARIANTs and six matching parameter names. A name left at ""
		/// leaves only that one dimension without a name, while the others still bind to the
		/// strings given.
		/// </summary>
		[DispId(43)]
		[Description("Creates a drilled counter drilled Hole feature")]
		IADHoleFeature AddCounterDrilledDrilledHoleEx([In] IADSketch pSketch, [In] object depth, [In] object diameter, [In] object drillAngle, [In] object counterDrillDepth, [In] object counterDrillDiameter, [In] object counterDrillAngle, [In] bool isReversed, [In] IADTappedThreadInfo tappedThread, [In] ADHoleDepthCondition depthCondition, [In] IADOccurrence toGeometryOcc, [In] [MarshalAs(UnmanagedType.IDispatch)] object toGeometryObject, [In] double toGeometryOffset, [In] [DefaultParameterValue("")] string name, [In] string depthParameterName = "", [In] string diameterParameterName = "", [In] string drillAngleParameterName = "", [In] string counterDrillDepthParameterName = "", [In] string counterDrillDiameterParameterName = "", [In] string counterDrillAngleParameterName = "");

		/// <summary>
		/// The target face is marshaled as IDispatch without an accompanying occurrence, unlike the
		/// extrude and hole methods. depth is a VARIANT, and the operator defaults to AD_UNION.
		/// </summary>
		[DispId(44)]
		[Description("Creates a wrap feature using the input sketch and target face. If created feature has error, Error is thrown and feature still remains in features list")]
		IADWrapFeature AddWrap([In] IADSketch pSketch, [In] [MarshalAs(UnmanagedType.IDispatch)] object targetFaceObject, [In] object depth, [In] ADWrapFocusType FocusType, [In] [DefaultParameterValue(ADBooleanOperator.AD_UNION)] ADBooleanOperator BooleanOperator, [In] [DefaultParameterValue("")] string name);

		/// <summary>
		/// The operator defaults to AD_UNION, and IsIntoSketchPlane is a required bool placed
		/// before name.
		/// </summary>
		[DispId(45)]
		[Description("Creates a project feature using the input sketch.  If created feature has error, Error is thrown and feature still remains in features list")]
		IADProjectFeature AddProject([In] IADSketch pSketch, [In] object depth, [In] [DefaultParameterValue(ADBooleanOperator.AD_UNION)] ADBooleanOperator BooleanOperator, [In] bool IsIntoSketchPlane, [In] [DefaultParameterValue("")] string name);
	}
}
