''' <summary>
''' Derives longitudinal normal stresses for 2D and 3D beam and truss elements from solved nodal
''' displacements and rotations. It stores them per element end under five field variables: four
''' section corner points and one user-defined recovery point. Generate fills these values and then
''' builds nodal averages for all five, so it needs displacements and rotations already present in
''' the collection. ActiveMaxAndMin and RenderGraphics work together for a combined view: when no
''' single component is active, the color range spans the four corner points, cached per collection,
''' and the contour is drawn with no specific field ids.
''' </summary>
Class FieldMacroBeamStress
	Inherits FieldMacroBase

	''' <summary>
	''' Identifier returned by MacroId and passed to ValidityAnalysisTypeStatic; it reuses the first
	''' corner-point field type rather than a value of its own.
	''' </summary>
	Public Shared ReadOnly OnlyMacroId As FieldVariableType = FieldVariableType.StressLongitudinalPoint1

	''' <summary>
	''' Returns a new instance without the cached combined range, so a copy recomputes that range on
	''' first use.
	''' </summary>
	Public Overrides Function DeepCopyDerived() As FieldMacroBase
		Return New FieldMacroBeamStress()
	End Function

	Public Shared Function DisplayNameStatic() As String
		Return NameForFileStatic()
	End Function

	''' <summary>
	''' The same text serves as the file name and, through DisplayNameStatic, as the display name.
	''' </summary>
	Public Shared Function NameForFileStatic() As String
		Return "longitudinal stress"
	End Function
	Public Overrides Function MacroNameForFile() As String
		Return NameForFileStatic()
	End Function

	Public Overrides Function MacroNameForCombining() As String
		Return MacroDisplayName()
	End Function

	Public Overrides ReadOnly Property MacroId As FieldVariableType
		Get
			Return OnlyMacroId
		End Get
	End Property

	''' <summary>
	''' Maps each of the five component ids to its sub-name; any other id, including None, falls
	''' through to the throw with code E068239.
	''' </summary>
	Public Overrides Function FieldVariableSubName(ByVal fieldVariableId As FieldVariableType) As String
		Select Case fieldVariableId
			Case FieldVariableType.StressLongitudinalPoint1
				Return "point 1"
			Case FieldVariableType.StressLongitudinalPoint2
				Return "point 2"
			Case FieldVariableType.StressLongitudinalPoint3
				Return "point 3"
			Case FieldVariableType.StressLongitudinalPoint4
				Return "point 4"
			Case FieldVariableType.StressLongitudinalUserDefined
				Return "user defined point"
		End Select
		Throw New Exception("E068239")
	End Function

	''' <summary>
	''' Reads the list under the empty-string key, the only key ComponentsStatic creates, so the
	''' included variables and the components always name the same five ids.
	''' </summary>
	Public Shared Function IncludedFieldVariablesStatic() As IList(Of FieldVariableType)
		Return ComponentsStatic()("")
	End Function
	Public Overrides Function IncludedFieldVariables() As IList(Of FieldVariableType)
		Return IncludedFieldVariablesStatic()
	End Function

	Public Overrides Function Components() As Dictionary(Of String, List(Of FieldVariableType))
		Return ComponentsStatic()
	End Function

	''' <summary>
	''' Builds a new dictionary and list on every call, so a caller that edits the result does not
	''' change what later calls return. Generate's nodal averaging walks this list, so an id added
	''' here is also averaged.
	''' </summary>
	Public Shared Function ComponentsStatic() As Dictionary(Of String, List(Of FieldVariableType))
		Dim mapping = New Dictionary(Of String, List(Of FieldVariableType))
		mapping("") = New List(Of FieldVariableType)({FieldVariableType.StressLongitudinalPoint1, FieldVariableType.StressLongitudinalPoint2, FieldVariableType.StressLongitudinalPoint3, FieldVariableType.StressLongitudinalPoint4, FieldVariableType.StressLongitudinalUserDefined})
		Return mapping
	End Function

	''' <summary>
	''' Combined range of the four corner-point fields, valid only for the collection object held in
	''' FieldVariablesForMultiMaxAndMin.
	''' </summary>
	Dim MultiMaxAndMin As MaxAndMinClass
	Dim FieldVariablesForMultiMaxAndMin As SolutionVariableCollection

	''' <summary>
	''' With a single active field the base range is used. Otherwise the combined range of points 1
	''' to 4 is returned, leaving out the user-defined point, and it is recomputed only when a
	''' different collection object is passed.
	''' </summary>
	Public Overrides Function ActiveMaxAndMin(ByVal fieldVariables As SolutionVariableCollection) As MaxAndMinClass
		Dim x = ActiveFieldVariableId(fieldVariables)
		If x <> FieldVariableType.None Then
			Return MyBase.ActiveMaxAndMin(fieldVariables)
		End If
		' Reference comparison: a different collection instance drops the cache, while the same
		' instance reuses it.
		If fieldVariables Is FieldVariablesForMultiMaxAndMin Then
		Else
			MultiMaxAndMin = Nothing
		End If
		If MultiMaxAndMin Is Nothing Then
			MultiMaxAndMin = MaxAndMinClass.CombineMaxAndMin(fieldVariables, ActiveThing, New FieldVariableType() {FieldVariableType.StressLongitudinalPoint1, FieldVariableType.StressLongitudinalPoint2, FieldVariableType.StressLongitudinalPoint3, FieldVariableType.StressLongitudinalPoint4})
			FieldVariablesForMultiMaxAndMin = fieldVariables
		End If
		Return MultiMaxAndMin

	End Function

	''' <summary>
	''' Draws nothing when either the collection or the range is missing.
	''' </summary>
	Public Overrides Sub RenderGraphics(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal activeFieldVariables As SolutionVariableCollection, ByVal maxAndMin As MaxAndMinClass)
		If activeFieldVariables Is Nothing Then
			Return
		End If
		If maxAndMin Is Nothing Then
			Return
		End If
		Dim activeFieldVariable = activeFieldVariables.Item(ActiveFieldVariableId(activeFieldVariables), ActiveThing)

		' A Nothing lookup means no single component is drawn: the contour is rendered with all
		' four field ids set to None, and the color key uses the combined name with the range
		' passed in.
		If activeFieldVariable Is Nothing Then
			activeFieldVariables.RenderGraphicsContourPlot(model, displayInfo, slimDXDevice, maxAndMin, ActiveThing, True, FieldVariableType.None, FieldVariableType.None, FieldVariableType.None, FieldVariableType.None)
			activeFieldVariables.RenderColorKey(displayInfo, slimDXDevice, DisplayUnit, UnitMouseOverArea, maxAndMin, ActiveCombinedName)

		Else
			MyBase.RenderGraphics(model, displayInfo, slimDXDevice, activeFieldVariables, maxAndMin)
		End If
	End Sub

	''' <summary>
	''' Writes stresses for both element ends, then nodal averages. It does nothing for a solution
	''' from an external solver, and it skips all work, averaging included, when the user-defined
	''' field already holds element data.
	''' </summary>
	Public Overrides Sub Generate(model As ModelData, ByVal fieldVariables As SolutionVariableCollection, time As Double?, temperatures As GlobalVector, temperatureDiffs As Double())

		If model.SolutionFromExternalSolver Then
			Return
		End If
		' An existing user-defined element item is taken to mean the stresses were already
		' generated for this collection.
		If fieldVariables.ElementItem(FieldVariableType.StressLongitudinalUserDefined) IsNot Nothing Then
			Return
		End If

		' MinCode and DynResp2D take the 2D path, and Static3D and DynResp3D take the 3D path
		' below. Any other type writes no element values but still reaches the nodal averaging at
		' the end.
		If model.AnalysisType = AnalysisTypeType.MinCode Or model.AnalysisType = AnalysisTypeType.DynResp2D Then '2D
			For Each elem In New FilteredElements(model, Dimension._2D, ElementType.Beam)
				If elem.HasMechanics Then
					' A zero at index 0 pads the array so entries 1 and 2 line up with element
					' ends 1 and 2, looked up through elem(1) and elem(2).
					Dim temperatureDiffsBeam = {0.0, temperatureDiffs(elem(1)), temperatureDiffs(elem(2))}
					Dim nodeDisplacement = fieldVariables.NodeDisplacements(elem, 2)
					Dim nodeRotation = fieldVariables.NodeRotations(elem, 2)
					' Both arrays must be present; an element missing either one gets no stress
					' values at all.
					If nodeDisplacement IsNot Nothing And nodeRotation IsNot Nothing Then
						Dim member_end_forces = fieldVariables.BeamForcesInElementCoordinates2D(elem, nodeDisplacement, nodeRotation, temperatureDiffsBeam)
						' Indices 1 to 4 hold the end 1 corners and 5 its user-defined point; 6 to
						' 9 and 10 do the same for end 2, and index 0 is unused. For example, end
						' I=2 and corner J=3 give 5*2-5+3 = 8, later written as point 3 at end 2.
						Dim stress(10) As Double
						' End 1 reads entry 3 of the end-force array and end 2 reads entry 6; that
						' single value is routed into one of the two bending arguments below.
						For I As Integer = 1 To 2
							Dim localAxialFirt As Double
							If I = 1 Then
								localAxialFirt = member_end_forces(3)
							Else
								localAxialFirt = member_end_forces(6)
							End If
							Dim axialForce As Double
							Dim shearforce As Double
							Dim crosssectionalParameter1 As Double
							Dim crosssectionalParameter2 As Double
							Dim crosssectionalParameter3 As Double
							Dim crosssectionalParameter4 As Double
							Dim bendingM As Double
							Dim bendingN As Double
							Dim shapeId As Integer

							Select Case elem.Material.GeometricType
								Case MaterialTypeType.CSection
									shapeId = -1
									crosssectionalParameter1 = elem.Material()(MaterialProp.Ca)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Cb)
									crosssectionalParameter3 = elem.Material()(MaterialProp.Cc)
									crosssectionalParameter4 = elem.Material()(MaterialProp.Cd)
									If elem.Orientation.Way = OrientationType.OtherOrientation Then
										bendingM = localAxialFirt
										bendingN = 0
									Else
										bendingM = -localAxialFirt
										bendingN = 0
									End If
								Case MaterialTypeType.TSection
									shapeId = -2
									crosssectionalParameter1 = elem.Material()(MaterialProp.Ta)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Tb)
									crosssectionalParameter3 = elem.Material()(MaterialProp.Tc)
									crosssectionalParameter4 = elem.Material()(MaterialProp.Td)
									If elem.Orientation.Way = OrientationType.OtherOrientation Then
										bendingM = 0
										bendingN = -localAxialFirt
									Else
										bendingM = 0
										bendingN = localAxialFirt
									End If
								Case MaterialTypeType.ISection
									shapeId = -4
									crosssectionalParameter1 = elem.Material()(MaterialProp.Ia)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Ib)
									crosssectionalParameter3 = elem.Material()(MaterialProp.Ic)
									crosssectionalParameter4 = elem.Material()(MaterialProp.Id)
									If elem.Orientation.Way <> OrientationType.OtherOrientation Then
										bendingM = 0
										bendingN = localAxialFirt
									Else
										bendingM = localAxialFirt
										bendingN = 0
									End If
								Case MaterialTypeType.RectangularBar
									shapeId = -6
									crosssectionalParameter1 = elem.Material()(MaterialProp.Recta)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Rectb)
									crosssectionalParameter3 = 0
									crosssectionalParameter4 = 0
									bendingM = 0
									bendingN = localAxialFirt
								Case MaterialTypeType.RectangularTube
									shapeId = -5
									crosssectionalParameter1 = elem.Material()(MaterialProp.Recta)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Rectb)
									crosssectionalParameter3 = elem.Material()(MaterialProp.RectThickness)
									crosssectionalParameter4 = 0
									bendingM = 0
									bendingN = localAxialFirt
								Case MaterialTypeType.CircularBar
									shapeId = -8
									' Circular shapes take radii, so the stored diameters are
									' halved.
									crosssectionalParameter1 = elem.Material()(MaterialProp.RoundOD) / 2
									crosssectionalParameter2 = 0
									crosssectionalParameter3 = 0
									crosssectionalParameter4 = 0
									bendingM = 0
									bendingN = localAxialFirt
								Case MaterialTypeType.UniformCircularTube
									shapeId = -7
									crosssectionalParameter1 = elem.Material()(MaterialProp.RoundOD) / 2
									crosssectionalParameter2 = elem.Material()(MaterialProp.RoundID) / 2
									crosssectionalParameter3 = 0
									crosssectionalParameter4 = 0
									bendingM = 0
									bendingN = localAxialFirt
								' A general section has no predefined shape, so shapeId 0 sends it
								' to the area-based formula below, and only its user-defined point
								' gets a value.
								Case MaterialTypeType.UniformGeneralSection
									shapeId = 0
									bendingM = 0
									bendingN = localAxialFirt
							End Select
							If shapeId <> 0 Then
								' For each corner, BeamShapes fills x and y with the corner
								' position and then moves them into the principal centroidal frame
								' before the stress is evaluated there.
								For J As Integer = 1 To 4
									Dim x, y As Double
									BeamShapes.Coords(J, shapeId, crosssectionalParameter1, crosssectionalParameter2, crosssectionalParameter3, crosssectionalParameter4, x, y)
									BeamShapes.CornerToPrincipalCentroidal(shapeId, crosssectionalParameter1, crosssectionalParameter2, crosssectionalParameter3, crosssectionalParameter4, x, y)
									' Entry 4 of the end-force array is passed as the last
									' argument at both ends.
									stress(5 * I - 5 + J) = BeamShapes.NormalStress(x, y, shapeId, crosssectionalParameter1, crosssectionalParameter2, crosssectionalParameter3, crosssectionalParameter4, bendingM, bendingN, member_end_forces(4))
								Next
								' In 2D the user-defined point uses StressRecoveryY, with zero as
								' the second coordinate.
								stress(5 * I) = BeamShapes.NormalStress(elem.Material()(MaterialProp.StressRecoveryY), 0, shapeId, crosssectionalParameter1, crosssectionalParameter2, crosssectionalParameter3, crosssectionalParameter4, bendingM, bendingN, member_end_forces(4))
							Else
								' Iyy is passed as zero in 2D, so only the area and Izz enter the
								' result.
								stress(5 * I) = BeamShapes.NormalStressNonPreDef(elem.Material()(MaterialProp.StressRecoveryY), 0, elem.Material.CalcArea(), 0, elem.Material()(MaterialProp.Izz), bendingM, bendingN, member_end_forces(4))
							End If
						Next
						' Corner values are written only for predefined shapes, because a general
						' section never filled indices 1 to 4 or 6 to 9. User-defined values are
						' written for every section type.
						If elem.Material.GeometricType <> MaterialTypeType.UniformGeneralSection Then
							fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint1, elem.elemID, 1) = stress(1)
							fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint2, elem.elemID, 1) = stress(2)
							fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint3, elem.elemID, 1) = stress(3)
							fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint4, elem.elemID, 1) = stress(4)
							fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint1, elem.elemID, 2) = stress(6)
							fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint2, elem.elemID, 2) = stress(7)
							fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint3, elem.elemID, 2) = stress(8)
							fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint4, elem.elemID, 2) = stress(9)
						End If
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, elem.elemID, 1) = stress(5)
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, elem.elemID, 2) = stress(10)
					End If
				End If
			Next

			' Trusses get only the user-defined value, and it is the same at both ends.
			For Each member In New FilteredElements(model, Dimension._2D, ElementType.Truss)
				If member.HasMechanics Then
					Dim temperatureDiffsTruss = {0.0, temperatureDiffs(member(1)), temperatureDiffs(member(2))}
					Dim node_disp = fieldVariables.NodeDisplacements(member, 2)
					If node_disp IsNot Nothing Then
						Dim localAxialFirst = ElementStressFunctions.LineTensileForceLinear(member, fieldVariables, temperatureDiffsTruss, False)
						' Axial force divided by area: a tensile force of 1000 over an area of
						' 0.01 gives 100000 at end 1 and at end 2. The last argument to
						' LineTensileForceLinear is False here and True in the 3D loop.
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, member.elemID, 1) = localAxialFirst / member.Material.CalcArea
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, member.elemID, 2) = localAxialFirst / member.Material.CalcArea
					End If
				End If


			Next
		End If

		' Follows the 2D path but uses two bending values per end, and it also handles L sections.
		If model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DynResp3D Then
			For Each elem In New FilteredElements(model, Dimension._3D, ElementType.Beam)
				Dim nodeDisplacement = fieldVariables.NodeDisplacements(elem, 3)
				Dim nodeRotation = fieldVariables.NodeRotations(elem, 3)
				If nodeDisplacement IsNot Nothing And nodeRotation IsNot Nothing Then
					Dim temperatureDiffsBeam = {0.0, temperatureDiffs(elem(1)), temperatureDiffs(elem(2))}
					Dim member_end_forces = fieldVariables.BeamForcesInElementCoordinates3D(elem, nodeDisplacement, nodeRotation, temperatureDiffsBeam)
					Dim stress(10) As Double
					For I As Integer = 1 To 2
						Dim localAxialFirt As Double
						Dim localAxialSecond As Double
						' End 1 reads end-force entries 5 and 6 and end 2 reads 11 and 12. They go
						' straight to NormalStress as the two bending arguments, with no
						' orientation-dependent sign change, and entry 7 is the last argument at
						' both ends.
						If I = 1 Then
							localAxialFirt = member_end_forces(5)
							localAxialSecond = member_end_forces(6)
						Else
							localAxialFirt = member_end_forces(11)
							localAxialSecond = member_end_forces(12)
						End If
						If elem.Material.GeometricType <> MaterialTypeType.UniformGeneralSection Then
							Dim shapeId As Integer
							Dim crosssectionalParameter1 As Double
							Dim crosssectionalParameter2 As Double
							Dim crosssectionalParameter3 As Double
							Dim crosssectionalParameter4 As Double
							Select Case elem.Material.GeometricType
								Case MaterialTypeType.CSection
									shapeId = -1
									crosssectionalParameter1 = elem.Material()(MaterialProp.Ca)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Cb)
									crosssectionalParameter3 = elem.Material()(MaterialProp.Cc)
									crosssectionalParameter4 = elem.Material()(MaterialProp.Cd)
								Case MaterialTypeType.TSection
									shapeId = -2
									crosssectionalParameter1 = elem.Material()(MaterialProp.Ta)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Tb)
									crosssectionalParameter3 = elem.Material()(MaterialProp.Tc)
									crosssectionalParameter4 = elem.Material()(MaterialProp.Td)
								Case MaterialTypeType.LSection
									shapeId = -3
									crosssectionalParameter1 = elem.Material()(MaterialProp.La)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Lb)
									crosssectionalParameter3 = elem.Material()(MaterialProp.Lc)
									crosssectionalParameter4 = 0
								Case MaterialTypeType.ISection
									shapeId = -4
									crosssectionalParameter1 = elem.Material()(MaterialProp.Ia)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Ib)
									crosssectionalParameter3 = elem.Material()(MaterialProp.Ic)
									crosssectionalParameter4 = elem.Material()(MaterialProp.Id)
								Case MaterialTypeType.RectangularTube
									shapeId = -5
									crosssectionalParameter1 = elem.Material()(MaterialProp.Recta)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Rectb)
									crosssectionalParameter3 = elem.Material()(MaterialProp.RectThickness)
									crosssectionalParameter4 = 0
								Case MaterialTypeType.RectangularBar
									shapeId = -6
									crosssectionalParameter1 = elem.Material()(MaterialProp.Recta)
									crosssectionalParameter2 = elem.Material()(MaterialProp.Rectb)
									crosssectionalParameter3 = 0
									crosssectionalParameter4 = 0
								Case MaterialTypeType.UniformCircularTube
									shapeId = -7
									crosssectionalParameter1 = elem.Material()(MaterialProp.RoundOD) / 2
									crosssectionalParameter2 = elem.Material()(MaterialProp.RoundID) / 2
									crosssectionalParameter3 = 0
									crosssectionalParameter4 = 0
								Case MaterialTypeType.CircularBar
									shapeId = -8
									crosssectionalParameter1 = elem.Material()(MaterialProp.RoundOD) / 2
									crosssectionalParameter2 = 0
									crosssectionalParameter3 = 0
									crosssectionalParameter4 = 0
							End Select
							For J As Integer = 1 To 4
								Dim x, y As Double
								BeamShapes.Coords(J, shapeId, crosssectionalParameter1, crosssectionalParameter2, crosssectionalParameter3, crosssectionalParameter4, x, y)
								BeamShapes.CornerToPrincipalCentroidal(shapeId, crosssectionalParameter1, crosssectionalParameter2, crosssectionalParameter3, crosssectionalParameter4, x, y)
								stress(5 * I - 5 + J) = BeamShapes.NormalStress(x, y, shapeId, crosssectionalParameter1, crosssectionalParameter2, crosssectionalParameter3, crosssectionalParameter4, localAxialFirt, localAxialSecond, member_end_forces(7))
							Next
							' In 3D the user-defined point uses both StressRecoveryY and
							' StressRecoveryZ.
							stress(5 * I) = BeamShapes.NormalStress(elem.Material()(MaterialProp.StressRecoveryY), elem.Material()(MaterialProp.StressRecoveryZ), shapeId, crosssectionalParameter1, crosssectionalParameter2, crosssectionalParameter3, crosssectionalParameter4, localAxialFirt, localAxialSecond, member_end_forces(7))
						Else
							' General sections use the material's area, Iyy and Izz directly.
							stress(5 * I) = BeamShapes.NormalStressNonPreDef(elem.Material()(MaterialProp.StressRecoveryY), elem.Material()(MaterialProp.StressRecoveryZ), elem.Material.CalcArea, elem.Material()(MaterialProp.Iyy), elem.Material()(MaterialProp.Izz), localAxialFirt, localAxialSecond, member_end_forces(7))
						End If
					Next
					' As in 2D, corner values are written only for predefined shapes, while
					' user-defined values are written for all.
					If elem.Material.GeometricType <> MaterialTypeType.UniformGeneralSection Then
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint1, elem.elemID, 1) = stress(1)
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint2, elem.elemID, 1) = stress(2)
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint3, elem.elemID, 1) = stress(3)
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint4, elem.elemID, 1) = stress(4)
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint1, elem.elemID, 2) = stress(6)
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint2, elem.elemID, 2) = stress(7)
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint3, elem.elemID, 2) = stress(8)
						fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint4, elem.elemID, 2) = stress(9)
					End If
					fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, elem.elemID, 1) = stress(5)
					fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, elem.elemID, 2) = stress(10)
				End If
			Next
			For Each member In New FilteredElements(model, Dimension._3D, ElementType.Truss)
				Dim node_disp = fieldVariables.NodeDisplacements(member, 3)
				If node_disp IsNot Nothing Then
					Dim temperatureDiffsTruss = {0.0, temperatureDiffs(member(1)), temperatureDiffs(member(2))}
					Dim localAxialFirst = ElementStressFunctions.LineTensileForceLinear(member, fieldVariables, temperatureDiffsTruss, True)
					fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, member.elemID, 1) = localAxialFirst / member.Material.CalcArea
					fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, member.elemID, 2) = localAxialFirst / member.Material.CalcArea
				End If
			Next
		End If

		' Averaging covers all five ids, including corner fields that general-section elements
		' never received, whichever analysis path ran.
		For Each componentFields In Components.Values
			For Each fieldId In componentFields
				fieldVariables.GenerateNodalAveragedFieldVariable(model.Mesh, fieldId)
			Next
		Next

	End Sub

	''' <summary>
	''' Only the internal solver lists prerequisite fields, displacement magnitude and X rotation;
	''' every other solver gets an empty list.
	''' </summary>
	Public Overrides Function Dependencies(solver As SolverType) As IList(Of FieldVariableType)
		Select Case solver
			Case SolverType.Internal
				Return New FieldVariableType() {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
			Case Else
				Return New List(Of FieldVariableType)
		End Select
	End Function

	''' <summary>
	''' True only for the internal solver together with MinCode, Static3D, DynResp2D or DynResp3D,
	''' the same four types that Generate handles.
	''' </summary>
	Public Overloads Shared Function ValidityAnalysisTypeStatic(ByVal macroId As FieldVariableType, analysisType As AnalysisTypeType, solver As SolverType) As Boolean
		Return (solver = SolverType.Internal) And ((analysisType = AnalysisTypeType.MinCode) Or (analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.DynResp2D) Or (analysisType = AnalysisTypeType.DynResp3D))
	End Function

	Public Overrides Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
		Return ValidityAnalysisTypeStatic(OnlyMacroId, analysisType, solver)
	End Function

End Class
