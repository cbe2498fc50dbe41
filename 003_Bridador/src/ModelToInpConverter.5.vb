' Turns the model's unsuppressed load items into CalculiX input blocks, writing into the shared
' ResultingInpModel (model blocks, surfaces, element sets, messages) and the LoadStepBlocks list.
' Force, pressure or traction, moment, hydrostatic and line-pressure items are sampled at derived
' time points into a LoadableTimeVector and summed by one CLoadAccumulator, which writes its
' result once after every item has been visited. Gravity and centrifugal items become *DLOAD lines
' (GRAV, CENTRIF) on the "EAll" element set, with an amplitude block when the value varies only in
' time. Uniform normal pressures and line pressures on named selections become *DSLOAD blocks on
' surfaces, and one face-to-amplitude dictionary across both passes catches time-dependent
' pressures that meet on the same element face. Problems are reported through fatal or warning
' messages rather than exceptions.
Option Strict On

Imports IronPython.Modules
Imports Bridador.CommonCode
Imports Bridador.CommonCode.ModelEnums
Imports g3
Imports Ionic.Zlib
Imports System.IO

Partial Class ModelToInpConverter

    ''' <summary>
    ''' Each handled item goes through the same steps: gather its load components, derive time
    ''' points from them, fill a LoadableTimeVector slot per time point by applying the item's
    ''' loads, then pass the vector and its times to the accumulator. Items of other types are
    ''' skipped. refToRotNodes is handed to every vector built here.
    ''' </summary>
    Private Sub ForceAndMomentToInpModel(Model As ModelData, refToRotNodes As Dictionary(Of Integer, Integer))
        ' One accumulator serves every item, so all contributions are combined before the single
        ' StoreToInp call after the loop.
        Dim loadAccumulator As New CLoadAccumulator(ResultingInpModel)
        For Each selItem In Model.SelectionProperties.UnsuppressedItems
            ' A new list is made for each item, so the time sampling of one item never depends on
            ' another item's components.
            Dim loadComps As New List(Of ILoadComponent)
            If TypeOf selItem Is spForce Then
                Dim force = CType(selItem, spForce)
                loadComps.AddRange(New ILoadComponent() {force.ForceLoadVector(X),
                                                         force.ForceLoadVector(Y),
                                                         force.ForceLoadVector(Z)})
                Dim timePts As New TimePoints(loadComps, Model.TimeStepSettings.TimePeriod,
                                              New VectorDouble(),
                                              minCountMult:=1)

                ' The vector has one slot per time point. SetTimePoint(i) must be called before
                ' applying the loads, because the apply call writes into the currently selected
                ' slot.
                Dim locLoadable As New LoadableTimeVector(timePts.Count, refToRotNodes)
                For i = 0 To timePts.Count - 1
                    locLoadable.SetTimePoint(i)
                    force.ApplyLoadsAtTimeForCcx(Model, Poses, locLoadable, timePts.ByIndex(i))
                Next
                ' The time list is passed in the same order as the slots, so slot i is paired with
                ' timePts.ByIndex(i).
                loadAccumulator.UntransformAndAdd(locLoadable, timePts.GetAsList())

            ElseIf TypeOf selItem Is IPressureOrTraction Then
                Dim pressure = CType(selItem, IPressureOrTraction)
                ' If NormalPressureLoad is Nothing, the ?. yields Nothing, which only takes the
                ' branch when combined with a non-Nothing XYZ load. Pressures that do not depend
                ' on position and have no XYZ load therefore add nothing in this method.
                If ((pressure.NormalPressureLoad?.Component.DependsOnPosition) _
                    Or (pressure.XYZPressureLoad() IsNot Nothing)) Then

                    ' When both loads are present, the single normal component takes precedence
                    ' over the three XYZ components.
                    If pressure.NormalPressureLoad IsNot Nothing Then
                        loadComps.AddRange(New ILoadComponent() {pressure.NormalPressureLoad.Component})
                    ElseIf pressure.XYZPressureLoad() IsNot Nothing Then
                        loadComps.AddRange(New ILoadComponent() {pressure.XYZPressureLoad()(X),
                                       pressure.XYZPressureLoad()(Y),
                                       pressure.XYZPressureLoad()(Z)})
                    End If

                    ' Time points are gathered per sampling location, because a position-dependent
                    ' load can vary in time differently at each point, and are merged into this
                    ' set.
                    Dim timePts As New TimePoints()
                    Dim maxNumberOfPoints As Integer = 1001 'Switches to uniform times if breached.
                    Dim exceededLimit As Boolean = False
                    For Each p In pressure.SamplingPointsForCcx(Model, Poses)
                        Dim newTimePts As New TimePoints(loadComps, Model.TimeStepSettings.TimePeriod,
                                                         p, minCountMult:=1)
                        timePts.Merge(newTimePts)
                        ' The count is checked after every merge, and the loop stops on the first
                        ' breach. For example, if a merge brings the count to 1002, sampling ends
                        ' there and the uniform fallback below is used.
                        If timePts.Count > maxNumberOfPoints Then
                            exceededLimit = True
                            Exit For
                        End If
                    Next
                    If exceededLimit Then
                        ResultingInpModel.AddWarningMessage(Capitalize(selItem.DefaultName) & " load requires too many sampling points. Using " &
                                                            maxNumberOfPoints & " uniformly spaced time values for *AMPLITUDE.")
                        ' The fallback discards every merged point and uses 1001 evenly spaced
                        ' times over the time period.
                        timePts = New TimePoints(Model.TimeStepSettings.TimePeriod, maxNumberOfPoints)
                    End If

                    Dim locLoadable As New LoadableTimeVector(timePts.Count, refToRotNodes)
                    For i = 0 To timePts.Count - 1
                        locLoadable.SetTimePoint(i)
                        pressure.ApplyLoadsAtTimeForCcx(Model, locLoadable, timePts.ByIndex(i), Poses)
                    Next
                    loadAccumulator.UntransformAndAdd(locLoadable, timePts.GetAsList())
                End If

            ElseIf TypeOf selItem Is spMoment Then
                Dim moment = CType(selItem, spMoment)
                loadComps.AddRange(New ILoadComponent() {moment.MomentLoadVector(X),
                                                         moment.MomentLoadVector(Y),
                                                         moment.MomentLoadVector(Z)})
                Dim timePts As New TimePoints(loadComps, Model.TimeStepSettings.TimePeriod,
                                              New VectorDouble(),
                                              minCountMult:=1)
                Dim locLoadable As New LoadableTimeVector(timePts.Count, refToRotNodes)
                For i = 0 To timePts.Count - 1
                    locLoadable.SetTimePoint(i)
                    ' The flag is set on the item itself and is still False after this method
                    ' returns.
                    moment.IncludeOffset = False
                    moment.ApplyLoadsAtTime(Model, locLoadable, timePts.ByIndex(i),
                                       Nothing, Nothing, Poses)
                Next
                loadAccumulator.UntransformAndAdd(locLoadable, timePts.GetAsList())

            ElseIf TypeOf selItem Is spHydrostaticPressure Then
                Dim pressure = CType(selItem, spHydrostaticPressure)
                ' Hydrostatic pressure is sampled at the times needed by every unsuppressed
                ' gravity item's components, since the gravity values drive it.
                For Each loadItemGrav As spGravity In Model.SelectionProperties.UnsuppressedItems(Of spGravity)
                    loadComps.AddRange(New ILoadComponent() {loadItemGrav.ForcePerMassLoadVector(X),
                                                     loadItemGrav.ForcePerMassLoadVector(Y),
                                                     loadItemGrav.ForcePerMassLoadVector(Z)})
                Next
                Dim timePts As New TimePoints(loadComps, Model.TimeStepSettings.TimePeriod,
                                   New VectorDouble(),
                                   minCountMult:=1)
                Dim locLoadable As New LoadableTimeVector(timePts.Count, refToRotNodes)
                For i = 0 To timePts.Count - 1
                    locLoadable.SetTimePoint(i)
                    pressure.ApplyLoadsAtTime(Model, locLoadable, timePts.ByIndex(i),
                                           Nothing, Nothing, Poses)
                Next
                loadAccumulator.UntransformAndAdd(locLoadable, timePts.GetAsList())
                'The hydrostatic contribution has already been included and so we need a zero density
                'to cancel out the gravity contribution inside the ccx solver
                CreateMaterial("ZeroDensity_" & ResultingInpModel.UniqueCode).AddBlock(New InpBlockDensity(0))
            ElseIf TypeOf selItem Is spLinePressure Then
                Dim pressure = CType(selItem, spLinePressure)
                ' Only line pressures with at least one face for global coordinates are sampled
                ' here. Otherwise the item contributes nothing in this method.
                If pressure.FacesForGlobalCoordinates(Model).Count > 0 Then
                    loadComps.AddRange(New ILoadComponent() {pressure.LinePressureVector()(X),
                                                             pressure.LinePressureVector()(Y),
                                                             pressure.LinePressureVector()(Z)})
                    Dim timePts As New TimePoints(loadComps, Model.TimeStepSettings.TimePeriod,
                                                  New VectorDouble(),
                                                  minCountMult:=1)
                    Dim locLoadable As New LoadableTimeVector(timePts.Count, refToRotNodes)
                    For i = 0 To timePts.Count - 1
                        locLoadable.SetTimePoint(i)
                        pressure.ApplyLoadsAtTimeForCcx(Model, locLoadable, timePts.ByIndex(i), Poses)
                    Next
                    loadAccumulator.UntransformAndAdd(locLoadable, timePts.GetAsList())
                End If
            End If
        Next
        ' The accumulated loads are written before the error check, so a reported error does not
        ' stop the blocks from being stored.
        loadAccumulator.StoreToInp(LoadStepBlocks)
        Dim accError As String = loadAccumulator.ErrorCheck()
        If Not String.IsNullOrEmpty(accError) Then
            ResultingInpModel.AddFatalMessage(accError)
        End If
    End Sub
    ''' <summary>
    ''' If there is more than one unsuppressed gravity item, only a fatal message is added and no
    ''' block is written. Otherwise one *DLOAD block per component of the single item is added, each
    ''' with a GRAV line on the "EAll" set.
    ''' </summary>
    Private Sub GravityToInpModel(model As ModelData)
        If model.SelectionProperties.UnsuppressedItems(Of spGravity).Count > 1 Then
            ResultingInpModel.AddFatalMessage("More than one gravity load is not allowed.")
        Else
            For Each loadItem As spGravity In model.SelectionProperties.UnsuppressedItems(Of spGravity)
                ' The set holds every element number and is found again by name if an earlier step
                ' already created it.
                Dim elset = ResultingInpModel.ElemSets.FindOrCreate(ResultingInpModel.ElementNumbers(), "EAll")

                Dim amplitudeBlock As inpBlockAmplitude
                Dim loadValue As Double
                Dim dloadBlock As InpBlockDload
                For Each axis In {X, Y, Z}
                    ' The reset keeps a block from an earlier component from being reused when
                    ' this component falls into the error branch.
                    dloadBlock = Nothing
                    ' A constant value becomes the line magnitude, and the block has no amplitude
                    ' name.
                    If loadItem.ForcePerMassLoadVector(axis).IsConstantUniform() Then
                        loadValue = loadItem.ForcePerMassLoadVector(axis).NativeValue()
                        dloadBlock = New InpBlockDload(InpBlockDload.FaceLoadKeyword.Dload, "")
                    ElseIf Not loadItem.ForcePerMassLoadVector(axis).DependsOnPosition Then
                        ' A value that varies only in time goes into an amplitude block. The
                        ' magnitude is set to 1 so the amplitude alone supplies the value, for
                        ' example 1 × 9.81 at a time where the amplitude reads 9.81.
                        amplitudeBlock = AmplitudeBlockFromLoadComponent(loadItem.ForcePerMassLoadVector(axis), "A" & AxisName(axis) & "_",
                                                                         model.TimeStepSettings.TimePeriod, minCountMult:=1)
                        ResultingInpModel.ModelBlocks.Add(amplitudeBlock)
                        loadValue = 1.0
                        dloadBlock = New InpBlockDload(InpBlockDload.FaceLoadKeyword.Dload, amplitudeBlock.Name)
                    Else
                        ' A position-dependent value leaves dloadBlock as Nothing, so the line
                        ' below is built but never added.
                        ResultingInpModel.AddFatalMessage("Gravity is not either constant or time dependent only.")
                    End If

                    Dim dLoadLine As New InpDLoadLine("GRAV")
                    dLoadLine.ElementSetLabel = elset
                    dLoadLine.Magnitude = loadValue
                    ' The direction is the unit axis for this component, and the signed magnitude
                    ' gives its size and sense.
                    dLoadLine.GravityVector = VectorDouble.UnitAxis(axis)

                    If dloadBlock IsNot Nothing Then
                        dloadBlock.AddLine(dLoadLine)
                        LoadStepBlocks.Add(dloadBlock)
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Works like the gravity conversion: more than one unsuppressed centrifugal item is a fatal
    ''' error. Otherwise a single CENTRIF line on "EAll" is added, using either a constant magnitude
    ''' or a squared time amplitude.
    ''' </summary>
    Private Sub CentrifugalToInpModel(model As ModelData)
        If model.SelectionProperties.UnsuppressedItems(Of spCentrifugal).Count > 1 Then
            ResultingInpModel.AddFatalMessage("More than one centrifugal force is not allowed.")
        Else
            For Each centrifItem As spCentrifugal In model.SelectionProperties.UnsuppressedItems(Of spCentrifugal)
                Dim elset = ResultingInpModel.ElemSets.FindOrCreate(ResultingInpModel.ElementNumbers(), "EAll")
                Dim amplitudeBlock As inpBlockAmplitude
                Dim loadValue As Double
                Dim dloadBlock As InpBlockDload
                If centrifItem.AngularVelocityMagnitude.IsConstantUniform Then
                    loadValue = centrifItem.AngularVelocityMagnitude.NativeValue
                    dloadBlock = New InpBlockDload(InpBlockDload.FaceLoadKeyword.Dload, "")
                ElseIf Not centrifItem.AngularVelocityMagnitude.DependsOnPosition Then 'Time only
                    amplitudeBlock = AmplitudeBlockFromLoadComponent(centrifItem.AngularVelocityMagnitude, "A_",
                                                                     model.TimeStepSettings.TimePeriod, minCountMult:=2, squared:=True)
                    ResultingInpModel.ModelBlocks.Add(amplitudeBlock)
                    loadValue = 1.0 'This value will scale the amplitude.
                    dloadBlock = New InpBlockDload(InpBlockDload.FaceLoadKeyword.Dload, amplitudeBlock.Name)
                Else
                    ' On this branch dloadBlock stays Nothing, so the guard below drops the line.
                    ResultingInpModel.AddFatalMessage("Centrifugal force error.")
                End If
                Dim dLoadLine As New InpDLoadLine("CENTRIF")
                dLoadLine.ElementSetLabel = elset
                ' CENTRIF takes the square of the angular velocity, e.g. 10 gives 100. In the
                ' time-dependent case 1 squared stays 1, so the amplitude, which holds the squared
                ' angular velocity, alone sets the magnitude.
                dLoadLine.Magnitude = loadValue ^ 2
                ' The rotation axis always passes through the origin and points along the item's
                ' axis.
                dLoadLine.CentrifPt1 = New VectorDouble(0, 0, 0)
                dLoadLine.CentrifPt2 = VectorDouble.UnitAxis(centrifItem.Axis)
                If dloadBlock IsNot Nothing Then
                    dloadBlock.AddLine(dLoadLine)
                    LoadStepBlocks.Add(dloadBlock)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs two passes that share faceAmplitudes. The first handles spPressure items on named
    ''' selections whose normal load does not depend on position. The second handles spLinePressure
    ''' items on named selections. Both passes add a *DSLOAD block per surface they create, checking
    ''' each surface for clashing amplitudes first.
    ''' </summary>
    Private Sub UniformNormalPressureToInpModel(model As ModelData)
        Dim faceAmplitudes As New Dictionary(Of InpAFace, AmplitudeType)
        'An error will be produced if a *DLOAD block applied to the same face uses an amplitude.
        'This is a restriction in CalculiX but doesn't affect the results of uniform pressures.
        'The conflict check handles faces as arriving from Bridador on the assumption that pressures
        'are applied per-face and no surface exists.
        'When uniform pressure is applied to a named selection containing faces, new surfaces are created for
        'the faces, which adds an unnecessary complexity to the new inp file. This conflict check with
        'respect to time-dependency will produce a false error when used with a named selection.
        For Each pressureItem As spPressure In model.SelectionProperties.UnsuppressedItems(Of spPressure)
            'Determine the pressure amplitude definition type based on the pressure load components
            Dim normPressureLoad As ILoadComponent = pressureItem.NormalPressureLoad.Component
            ' Only named-selection pressures that are uniform in space are written here. Other
            ' spPressure items add nothing in this loop.
            If pressureItem.GetNamedSelection IsNot Nothing AndAlso
                Not normPressureLoad.DependsOnPosition Then
                'Load applied to a named selection, therefore dependency on faces may exist.
                'Untouched multi-face named selection is handled with a surface.
                'Rather than apply the higher cost of dividing such surfaces
                'into sub-surfaces for building a sparse stiffness matrix, 
                'faces are separated by material first(unless only one material
                'is used).
                Dim nsFaces = pressureItem.GetNamedSelection.FacesOrdered()
                ' Faces are grouped by a key: the element material name when the face shape is
                ' Point, otherwise "". All non-Point faces therefore share the "" group.
                Dim materialToFaces As New Dictionary(Of String, List(Of AFace))
                For Each f As AFace In nsFaces
                    Dim lineFaceMaterialName As String
                    Dim ew As ElementWrapper = model.Element(f.ElemID)
                    If ew.FaceShape(f.FaceID) = FaceShapeType.Point Then
                        lineFaceMaterialName = ew.MaterialNeverNone.Name
                    Else
                        'Use an empty string as the key for non-line elements.
                        lineFaceMaterialName = ""
                    End If
                    If Not materialToFaces.ContainsKey(lineFaceMaterialName) Then
                        materialToFaces(lineFaceMaterialName) = New List(Of AFace)
                    End If
                    materialToFaces(lineFaceMaterialName).Add(f)
                Next
                'Create a surface for each material group of faces from
                'the named selection boundary.
                For Each materialName In materialToFaces.Keys
                    Dim nsID As String
                    ' With only one group, the whole named selection becomes a single surface
                    ' whatever the key. With several groups, each gets its own surface named
                    ' "pressure_" plus the key.
                    If materialToFaces.Count = 1 Then
                        nsID = FaceSelectionToSurface(model, pressureItem.GetNamedSelection)
                    Else
                        nsID = ResultingInpModel.CreateSurfaceFromFaceList(model,
                                                                           "pressure_" & materialName,
                                                                           materialToFaces(materialName))
                    End If

                    'Check the created surface for conflicts.
                    Dim surfaceBlock = ResultingInpModel.Surfaces.GetSet(nsID)
                    ' The check also records the surface's faces in faceAmplitudes, so later
                    ' surfaces in either pass are checked against them.
                    PressureAmplitudeConflictCheck(surfaceBlock,
                                                   normPressureLoad.DependsOnTime,
                                                   faceAmplitudes, "uniform pressure")

                    ' The "" group keeps a factor of 1, so pressures on non-Point faces are
                    ' written unscaled.
                    Dim thicknessScalingFactor As Double = 1
                    If materialName <> "" Then
                        Dim mat As MaterialProperties = model.Materials.GetByName(materialName)
                        Select Case mat.GeometricType
                            Case MaterialTypeType.RectangularBar, MaterialTypeType.ISection
                                ' Scales the pressure by the section area over the a×b rectangle.
                                ' For example, an area of 80 with a=10, b=20 gives 0.4.
                                thicknessScalingFactor = mat.CalcProp(MaterialProp.Area) / (mat.Prop(MaterialProp.Recta) * mat.Prop(MaterialProp.Rectb))
                            Case MaterialTypeType.CircularBar, MaterialTypeType.CircularTube
                                ' Round sections use area over OD squared. For example, area 78.54
                                ' with OD 10 gives 0.7854.
                                thicknessScalingFactor = mat.CalcProp(MaterialProp.Area) / mat.Prop(MaterialProp.RoundOD) ^ 2
                            Case Else
                                ' An unsupported section records a fatal message, but the factor
                                ' stays 1 and the block is still written.
                                ResultingInpModel.AddFatalMessage("Pressure load not supported on line element end face with material """ & materialName & """.")
                        End Select
                    End If

                    ' A surface with no element lines gets no *DSLOAD.
                    If surfaceBlock.ElementLines.Count > 0 Then
                        If normPressureLoad.DependsOnTime Then
                            Dim amplitudeBlock As inpBlockAmplitude =
                                        AmplitudeBlockFromLoadComponent(normPressureLoad, "A_", model.TimeStepSettings.TimePeriod,
                                                                        minCountMult:=1)
                            ResultingInpModel.ModelBlocks.Add(amplitudeBlock)

                            ' In the time-dependent case the factor is the block's magnitude and
                            ' the amplitude carries the pressure values. In the constant case the
                            ' pressure is folded in, for example 5 × 0.4 = 2.
                            LoadStepBlocks.Add(New InpBlockDsload(amplitudeBlock.Name, nsID, thicknessScalingFactor))
                        Else
                            Dim loadValue As Double = normPressureLoad.NativeValue()
                            LoadStepBlocks.Add(New InpBlockDsload("", nsID, loadValue * thicknessScalingFactor))
                        End If
                    End If
                Next
            End If
        Next

        For Each loadItem As spLinePressure In model.SelectionProperties.UnsuppressedItems(Of spLinePressure)
            If loadItem.GetNamedSelection IsNot Nothing Then
                'The load is applied to a named selection and may contain multiple materials.
                Dim materialToElements As New Dictionary(Of String, List(Of Integer))
                ' Elements are grouped by material name so that each group can be scaled by its
                ' own section size.
                For Each elID As Integer In loadItem.ElementsForUvw(model)
                    Dim materialName As String = model.Element(elID).MaterialNeverNone.Name
                    If Not materialToElements.ContainsKey(materialName) Then
                        materialToElements(materialName) = New List(Of Integer)
                    End If
                    materialToElements(materialName).Add(elID)
                Next
                For Each materialName In materialToElements.Keys
                    ' A nonzero first component adds a fatal message, once for each material
                    ' group. Only the Y and Z components are written as loads.
                    If loadItem.LinePressureVector()(X).MightBeNonZero Then
                        ResultingInpModel.AddFatalMessage(loadItem.UComponentErrorMessage)
                    End If
                    For Each axis In {Y, Z}
                        Dim bodyForceVector As ILoadComponent = loadItem.LinePressureVector()(axis)
                        If bodyForceVector.MightBeNonZero Then
                            'CalculiX requires the v and w directions to be handled on separate surfaces.
                            Dim surfaceLabelN, surfaceLabelP As String
                            Select Case axis
                                Case Y
                                    ' Each axis gets a negative-side and a positive-side surface
                                    ' on the group's elements. Y uses face numbers 1 and 2 with
                                    ' "vn"/"vp" labels, and Z uses 5 and 3 with "wn"/"wp" labels.
                                    surfaceLabelN = ResultingInpModel.CreateSurfaceFromInpFaceNum("linepressurevn_" & materialName,
                                                                                                  materialToElements(materialName), 1)
                                    surfaceLabelP = ResultingInpModel.CreateSurfaceFromInpFaceNum("linepressurevp_" & materialName,
                                                                                                  materialToElements(materialName), 2)
                                Case Z
                                    surfaceLabelN = ResultingInpModel.CreateSurfaceFromInpFaceNum("linepressurewn_" & materialName,
                                                                                                  materialToElements(materialName), 5)
                                    surfaceLabelP = ResultingInpModel.CreateSurfaceFromInpFaceNum("linepressurewp_" & materialName,
                                                                                                  materialToElements(materialName), 3)
                            End Select

                            'Check the created surface for conflicts.
                            Dim surfaceBlockN = ResultingInpModel.Surfaces.GetSet(surfaceLabelN)
                            Dim surfaceBlockP = ResultingInpModel.Surfaces.GetSet(surfaceLabelP)
                            ' Both surfaces of the pair are registered in the shared face
                            ' dictionary, so a time-dependent line pressure on faces that already
                            ' carry a pressure is reported.
                            PressureAmplitudeConflictCheck(surfaceBlockN,
                                                           bodyForceVector.DependsOnTime,
                                                           faceAmplitudes, loadItem.DefaultName)
                            PressureAmplitudeConflictCheck(surfaceBlockP,
                                                           bodyForceVector.DependsOnTime,
                                                           faceAmplitudes, loadItem.DefaultName)

                            'Convert the pressure into a force (acts in one direction)
                            Dim mat As MaterialProperties = model.Materials.GetByName(materialName)
                            Dim thicknessScalingFactor As Double
                            ' If GetByName returns Nothing, the ?. yields Nothing, which matches
                            ' no listed type, so the Case Else message is added.
                            Select Case mat?.GeometricType
                                Case MaterialTypeType.RectangularBar, MaterialTypeType.ISection
                                    Select Case axis
                                        Case Y
                                            ' The factor divides by the section size across the
                                            ' loaded direction: 1/b for Y, 1/a for Z, and 1/OD for
                                            ' round sections.
                                            thicknessScalingFactor = 1 / mat.Prop(MaterialProp.Rectb)
                                        Case Z
                                            thicknessScalingFactor = 1 / mat.Prop(MaterialProp.Recta)
                                    End Select
                                Case MaterialTypeType.CircularBar, MaterialTypeType.CircularTube
                                    thicknessScalingFactor = 1 / mat.Prop(MaterialProp.RoundOD)
                                Case Else
                                    ' The factor is still 0 on this branch, so the blocks below
                                    ' are written with zero magnitudes.
                                    ResultingInpModel.AddFatalMessage(loadItem.DefaultName & " load not supported on line element with material """ & materialName & """.")
                            End Select

                            If bodyForceVector.DependsOnTime Then
                                Dim amplitudeBlock As inpBlockAmplitude =
                                    AmplitudeBlockFromLoadComponent(bodyForceVector, "A_", model.TimeStepSettings.TimePeriod,
                                                                    minCountMult:=1)
                                ResultingInpModel.ModelBlocks.Add(amplitudeBlock)
                                ' The load is split in half, with opposite signs on the two
                                ' surfaces. For example, a value of 6 with b = 2 gives a factor of
                                ' 0.5, so the N surface gets 1.5 and the P surface gets −1.5.
                                LoadStepBlocks.Add(New InpBlockDsload(amplitudeBlock.Name, surfaceLabelN, thicknessScalingFactor / 2))
                                LoadStepBlocks.Add(New InpBlockDsload(amplitudeBlock.Name, surfaceLabelP, -thicknessScalingFactor / 2))
                            Else
                                Dim loadValue = bodyForceVector.NativeValue()
                                LoadStepBlocks.Add(New InpBlockDsload("", surfaceLabelN, loadValue * thicknessScalingFactor / 2))
                                LoadStepBlocks.Add(New InpBlockDsload("", surfaceLabelP, loadValue * -thicknessScalingFactor / 2))
                            End If
                        End If
                    Next
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each element face of the surface is looked up in the shared dictionary. If the face already
    ''' carries a pressure and either that earlier pressure or this one is time-dependent, a fatal
    ''' message is added and the remaining faces are neither checked nor recorded. Two constant
    ''' pressures on one face are accepted, but a constant pressure followed by a time-dependent
    ''' one, or the reverse, is rejected.
    ''' </summary>
    Private Sub PressureAmplitudeConflictCheck(surfaceBlock As InpBlockSurface, dependsOnTime As Boolean, faceAmplitudes As Dictionary(Of InpAFace, AmplitudeType), loadName As String)
        'Multiple pressures on the same face are only OK for loads on an unchanging amplitude.
        For Each linePressure In surfaceBlock.ElementLines
            Dim existingAmplitude As AmplitudeType
            If faceAmplitudes.TryGetValue(New InpAFace(linePressure.ElementId, linePressure.FaceNo), existingAmplitude) Then
                If dependsOnTime Or (existingAmplitude = AmplitudeType.TimeDependent) Then
                    ResultingInpModel.AddFatalMessage("A time dependent " & loadName & " is combined with another pressure on " & "the same element face. This gives incorrect results with " & "CalculiX.")
                    Exit For
                End If
            End If
            ' On success the face's entry is overwritten with this load's type. Because the error
            ' path exits before reaching this point, a clashing face keeps its earlier type.
            faceAmplitudes(New InpAFace(linePressure.ElementId, linePressure.FaceNo)) = If(dependsOnTime, AmplitudeType.TimeDependent, AmplitudeType.NoAmplitude)
        Next
    End Sub
End Class
