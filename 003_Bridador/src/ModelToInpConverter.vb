' Converts a ModelData into an InpModel for the CCX or FEMaster solver. Convert works on a new
' ModelData built from the input, preprocesses it, then writes nodes and elements. Unless
' mesh-only units are given, it also calls a fixed sequence of helpers that append sets,
' materials, constraints, loads and steps to ResultingInpModel. The private fields hold
' per-conversion state that Convert resets or fills before the helpers run. Exceptions are caught
' and turned into fatal messages on the returned model instead of propagating.
Partial Friend Class ModelToInpConverter
    ''' <summary>
    ''' Replaced with a new InpModel at the start of every Convert call; every helper writes its
    ''' blocks, sets and messages into this instance.
    ''' </summary>
    Private ResultingInpModel As InpModel
    Private LoadStepBlocks As New List(Of IInpStepBlock)
    Private ExtraContactStepBlocks As New List(Of IInpStepBlock)
    Private NodeTemperatureConflictChecktPos As New Dictionary(Of Integer, Double?)
    Private NodeTemperatureConflictCheckt0 As New Dictionary(Of Integer, Double)
    Private Poses As List(Of ElementPose)
    Private BoundingBox As AxisAlignedBoundingBox
    Private Const TimePointsName As String = "timepointsname"
    Private FaceSelectionSurfaces As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    ''' <summary>
    ''' Maps each material name passed to CreateMaterial to the unique upper-case name it received
    ''' in ResultingInpModel.Materials.
    ''' </summary>
    Private MaterialNames As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    Private HasSupportsFemaster As Boolean = False
    ''' <summary>
    ''' Set from model.Femaster during Convert, so it reflects the last converted model; it also
    ''' picks the solver name written in the heading comment.
    ''' </summary>
    Public Femaster As Boolean = False
    Private TemperatureFieldNameFemaster As String


    Public Sub New()

    End Sub


    ''' <summary>
    ''' When meshOnlyUnits is given, coordinates are converted to user units and only the heading,
    ''' nodes and elements are produced. When modifiedModel is passed as a non-Nothing value, it is
    ''' overwritten with the model as it stands after pretension extrusion.
    ''' </summary>
    Public Function Convert(rawModel As ModelData, solutionObjects As SolutionObjectCollection, Optional meshOnlyUnits As UnitSystem = Nothing, Optional ByRef modifiedModel As ModelData = Nothing) As InpModel
        ResultingInpModel = New InpModel

        Try
            'Don't care about solution objects when converting a model.
            CommonCode.Project.Configurations.ResetDeepCopy(False)
            ' The solver switch, pretension extrusion, cyclic symmetry setup, unit conversion and
            ' ZeroZ below are all applied to this model, not to rawModel.
            Dim model = New ModelData(rawModel)
            model.Solver = SolverType.CCX

            Femaster = model.Femaster

            '*Heading
            ResultingInpModel.FirstBlocks.Add(New InpBlockAnyText("** " + CommonUtilities.GeneratedBy() + " for " + If(Femaster, "FEMaster", "CCX")))

            PretensionSectionExtrude(model)
            ' A caller passing Nothing gets nothing back. The snapshot is taken before cyclic
            ' symmetry initialisation and unit conversion, so it does not contain those changes.
            If modifiedModel IsNot Nothing Then
                modifiedModel = New ModelData(model)
            End If

            '*CYCLIC SYMMETRY model (need to make fake sector) 
            model.CyclicSymmetryInitialiseForSolver()


            If meshOnlyUnits IsNot Nothing Then
                ' Node ids run from 1 to NumNodes. For each node, each axis value is converted
                ' with the first quantity unit of meshOnlyUnits, and the changed coordinate is
                ' stored back into the mesh.
                For i = 1 To model.NumNodes
                    Dim coord = model.Mesh.Coordinates(i)
                    For Each axis In CommonCode.AllAxes
                        coord(axis, 0) = meshOnlyUnits(QuantityType.First).ConvertToUser(coord(axis, 0))
                    Next
                    model.Mesh.Coordinates(i) = coord
                Next
            End If


            model.ZeroZ()
            Poses = model.ElementPoses(Nothing, Nothing)
            Dim orientationErrorMessage As String = Nothing
            ' An orientation problem is recorded as fatal, but conversion continues so that
            ' further messages can still be collected.
            If model.OrientationErrorMessage(Poses, orientationErrorMessage) Then
                ResultingInpModel.AddFatalMessage(orientationErrorMessage)
            End If

            BoundingBox = model.BoundingBox(True, True)

            '*NODE
            For i = 1 To model.NumNodes
                ' Nodes keep their model ids in the INP model, so later sets and elements can
                ' refer to the same numbers.
                ResultingInpModel(i) = model.Mesh.Coordinates(i)
            Next

            '*ELEMENTS
            ElementsToInpModel(model)
            ' The helpers below run in a fixed order. Normals must come before the element blocks,
            ' and later helpers depend on results from earlier ones.
            If meshOnlyUnits Is Nothing Then
                '*NORMAL (has to appear before ELEMENT bloacks)
                Normals(model)
                NamedSelectionsToInpModel(model)
                MaterialsToInpModel(model)
                ComponentsToInpModel(model)
                SixDofSpringsToInpModel(model)
                MassToInpModel(model)
                ElasticSupportToInpModel(model)
                CompressionOnlySupportToInpModel(model)
                ' The dictionary returned by the node-surface coupling step is passed to the
                ' mechanical constraints, displacement initial conditions and forces. For that
                ' reason this call has to stay ahead of those three.
                Dim byTargetPosReducedNecessaryTieConstraints As Dictionary(Of Integer, Integer) = NodeSurfaceCouplingToInpModel(model)
                MechanicalConstraintsToInpModel(model, byTargetPosReducedNecessaryTieConstraints)
                PretensionSectionToInpModel(model)

                ' A unique suffix is added so the FEMaster temperature field name cannot clash
                ' with other names; it is set before any temperature step runs.
                TemperatureFieldNameFemaster = "Temperature_" + ResultingInpModel.UniqueCode()

                MechanicalTemperatureToInpModel(model)
                MassFlowRateToInpModel(model)
                ThermalTemperatureToInpModel(model)
                ThermalNodeTemperatureToInpModel(model)
                ThermalTemperatureICsToInpModel(model)
                ThermalStressToInpModel(model)

                ' Runs after all temperature steps and before the initial conditions and loads are
                ' added.
                ResultingInpModel.LinkNodesToTheirTransforms()

                DisplacementAndRotationInitialConditionsToInpModel(model, byTargetPosReducedNecessaryTieConstraints)
                VelocityInitialConditionsToInpModel(model)

                ForceAndMomentToInpModel(model, byTargetPosReducedNecessaryTieConstraints)
                UniformNormalPressureToInpModel(model)
                GravityToInpModel(model)
                CentrifugalToInpModel(model)
                HeatFluxToInpModel(model)
                ConvectionToInpModel(model)
                RadiationToInpModel(model)
                ContactToInpModel(model)
                PinnedSupportToInpModel(model)
                ConstraintEquationsToInpModel(model)
                RayleighDampingToInpModel(model)
                CyclicSymmetryToInpModel(model)
                FlexibleJointOnBeamToInpModel(model)
                TimePointsToInpModel(model)
                ModifyKeywordToInpModel(model)
                CommentToInpModel(model)
                ' Custom model definitions are copied verbatim into the model blocks, in the order
                ' given by SelectionPropertyCollection.Sort.
                For Each cmd As spCCXCustomModelDefinition In SelectionPropertyCollection.Sort(model.SelectionProperties.UnsuppressedItems(Of spCCXCustomModelDefinition)())
                    ResultingInpModel.ModelBlocks.Add(New InpBlockAnyText(cmd.Content))
                Next
                ' The presence of even one unsuppressed spCCXDontGenerateStep skips step
                ' generation entirely.
                If model.SelectionProperties.UnsuppressedItems(Of spCCXDontGenerateStep)().Count = 0 Then
                    AnalysisTypeToInpModel(model, solutionObjects)
                End If
            End If


        Catch ex As Exception
            ' Whatever was built before the exception stays in the returned model, alongside the
            ' fatal message.
            ResultingInpModel.AddFatalMessage(ex.Message)
        End Try

        ' Runs after the Try block, so it also runs when conversion failed part way.
        ResultingInpModel.SetHasRotationBoundaryConditionsOnBeamsOrShells()

        Return ResultingInpModel
    End Function


    ''' <summary>
    ''' Works in three passes. First it warns about fluid-network elements that touch other element
    ''' types. Next it collects custom element-type overrides. Finally it adds every element with
    ''' either its override or a type chosen by ResultingInpModel. Shapes that cannot be converted
    ''' produce one fatal message each.
    ''' </summary>
    Private Sub ElementsToInpModel(model As ModelData)
        ' Holds the first node found that is shared by a fluid-network element and a non-fluid
        ' element. The nested Exit For statements stop the scan at that first hit, so only one
        ' node is ever reported.
        Dim nodeConnectedToFluidAndOtherElements As Integer = 0
        For i = 1 To model.NumElements
            If model.Element(i).IsFluidNetwork Then
                For k = 1 To 3     'when you just check the vertices, the parabolic element is also accounted for
                    Dim node As Integer = model.Element(i)(k)
                    For Each iElement In model.Mesh.ElementsConnectedToNode(node)
                        If Not model.Element(iElement).IsFluidNetwork Then
                            nodeConnectedToFluidAndOtherElements = node
                            Exit For
                        End If
                    Next
                    If nodeConnectedToFluidAndOtherElements > 0 Then Exit For
                Next
            End If
            If nodeConnectedToFluidAndOtherElements > 0 Then Exit For
        Next
        If nodeConnectedToFluidAndOtherElements > 0 Then ResultingInpModel.AddWarningMessage("A fluid network element is connected to another element type at node " & nodeConnectedToFluidAndOtherElements & ".")

        '*ELEMENT
        Dim missingElementTypes As New Dictionary(Of ShapeType, Integer)
        Dim conflictingElementTypes = False
        Dim byId As New Dictionary(Of Integer, InpElementType)
        ' Pyramids are given the node count of a hex: 8 for PYR5 and 20 for PYR13. This matches
        ' the degenerate hex link lists built later.
        For Each spElement In model.SelectionProperties.UnsuppressedItems(Of spCCXCustomElementType)()
            Dim exType As Integer
            Select Case spElement.Shape
                Case ShapeType.PYR5 : exType = 8 'Two Hex8
                Case ShapeType.PYR13 : exType = 20 'Two Hex20
                Case Else : exType = ElementImplementation.EType(spElement.Shape)
            End Select
            Dim ccxElType As New InpElementType(spElement.NewType, exType, spElement.Shape)
            For Each i In spElement.ElementsToUse(model)
                If model.Element(i).Shape = spElement.Shape Then
                    'Conflicting will occur when a fluid element is on top of a non-fluid one
                    If byId.ContainsKey(i) AndAlso byId(i).TypeName <> spElement.NewType Then
                        ResultingInpModel.AddFatalMessage("Element " & i & " has conflicting element types " & byId(i).TypeName & " and " & spElement.NewType & ".")
                        conflictingElementTypes = True
                        Exit For
                    End If
                    byId(i) = ccxElType
                End If
            Next
            If conflictingElementTypes Then Exit For
        Next
        ' After any conflict, all overrides are discarded and every element falls back to
        ' ChooseElementType; the fatal message has already been added.
        If conflictingElementTypes Then byId.Clear()

        Dim materialNamesForNonBridadorElements = New HashSet(Of String)()

        For i = 1 To model.NumElements
            Dim el = model.Element(i)
            Dim mat = el.MaterialNeverNone
            Dim elemtype As InpElementType
            If byId.ContainsKey(i) Then
                elemtype = byId(i)
            Else
                Dim isSpring = el.IsSpring
                Dim isSixDofSpring = el.IsSixDofSpring
                Dim isDamper = mat.MechanicalType = MaterialTypeType.Damper
                Dim isGap = el.IsGap
                Dim isComposite = mat.GeometricType = MaterialTypeType.Composite
                Dim isFluid = el.IsFluidNetwork
                ' A Nothing result means this shape and setting combination has no element type
                ' for the analysis type.
                elemtype = ResultingInpModel.ChooseElementType(model.AnalysisType, el.Shape, el.Truss, mat.Prop(MaterialProp.PlaneStrain) = 1, isSpring, isSixDofSpring, isDamper, isGap, isComposite, isFluid, model.IncompatibleModeHex8)
            End If
            If elemtype IsNot Nothing Then
                Dim ele = New InpElement(elemtype)
                If el.Shape = ShapeType.PYR5 Then
                    ' Index 0 is Nothing so that links are 1-based. PYR5 becomes a degenerate
                    ' 8-node hex: corners 1 to 4, then apex 5 repeated four times.
                    ele.Links = {Nothing, model.Element(i)(1), model.Element(i)(2), model.Element(i)(3), model.Element(i)(4),
                                    model.Element(i)(5), model.Element(i)(5), model.Element(i)(5), model.Element(i)(5)}
                ElseIf el.Shape = ShapeType.PYR13 Then
                    ' The 13-node pyramid is written as a degenerate 20-node hex: corners 1-4,
                    ' apex 5 four times, base mid-side nodes 6-9, apex 5 four more times for the
                    ' collapsed top-face edges, then apex-edge mid-side nodes 10-13. That
                    ' gives 20 links, matching exType 20.
                    ele.Links = {Nothing, model.Element(i)(1), model.Element(i)(2), model.Element(i)(3), model.Element(i)(4),
                                    model.Element(i)(5), model.Element(i)(5), model.Element(i)(5), model.Element(i)(5), model.Element(i)(6),
                                    model.Element(i)(7), model.Element(i)(8), model.Element(i)(9), model.Element(i)(5), model.Element(i)(5),
                                    model.Element(i)(5), model.Element(i)(5), model.Element(i)(10), model.Element(i)(11), model.Element(i)(12),
                                    model.Element(i)(13)}
                Else
                    ele.Links = model.Element(i).Links
                End If
                ResultingInpModel.AddElement(i, ele)
                ' Stores the element's own shape and links, which can differ from the degenerate
                ' hex links written for pyramids.
                ResultingInpModel.Reinterpretations.AddModelerElement(i, el.Shape, el.Links)
            Else
                ' The dictionary is used as a set of shapes, so 50 unconvertible PYR13 elements
                ' still produce a single fatal message.
                missingElementTypes(el.Shape) = 1
            End If
        Next
        For Each sh In missingElementTypes.Keys
            ResultingInpModel.AddFatalMessage(ElementWrapper.ShapeName(sh) & " element in " & ModelData.AnalysisTypeName(model.AnalysisType) & " cannot be converted.")
        Next
    End Sub

    ''' <summary>
    ''' Writes a NORMAL block only when a non-default shell normal preset is chosen. For each shell
    ''' node it writes one line: element id, node id, then the normal's X, Y and Z. The normal is
    ''' computed from the node's undeformed coordinates.
    ''' </summary>
    Private Sub Normals(model As ModelData)

        If model.ShellNormalPreset <> ShellNormalPresetType.Default Then
            Dim ib As New InpBlock("NORMAL", Nothing, Nothing)
            For Each i In model.AllRealElementIds()
                Dim el As ElementWrapper = model.Element(i)
                If el.IsShell Then
                    For iCorner As Integer = 1 To el.Etype
                        Dim normal = CurvedShell.NormalPreset(el.GetCoordinatesNonDeformed(iCorner, Nothing), model.ShellNormalPreset)
                        ib.AddDataLine(InpFile.NumStr(i, False), InpFile.NumStr(el(iCorner), False), InpFile.NumStr(normal.X, False), InpFile.NumStr(normal.Y, False), InpFile.NumStr(normal.Z, False))
                    Next
                End If
            Next
            ' The block is added even when the model has no shells, in which case it has no data
            ' lines.
            ResultingInpModel.ModelBlocks.Add(ib)
        End If
    End Sub

    ''' <summary>
    ''' Each visible named selection becomes a node set and an element set, both under the
    ''' selection's name. A set is created only when the selection contains at least one node or
    ''' element. Face selections are additionally passed to FaceSelectionToSurface.
    ''' </summary>
    Private Sub NamedSelectionsToInpModel(model As ModelData)
        Dim content As String
        For Each ns In model.NamedSelections.Items
            If ns.Hidden Then
                Continue For
            End If
            Dim nodes As New List(Of Integer)
            nodes.AddRange(model.NamedSelections.NodesInSelection(model, False, ns))
            If nodes.Count > 0 Then
                content = ResultingInpModel.NodeSets.CreateEmptySet(ns.Name)
                For Each i In nodes
                    ResultingInpModel.AddToNodeSet(content, i)
                Next
            End If
            Dim elements As New List(Of Integer)
            elements.AddRange(model.NamedSelections.ElementsInSelection(model, False, ns))
            If elements.Count > 0 Then
                content = ResultingInpModel.ElemSets.CreateEmptySet(ns.Name)
                For Each i In elements
                    ResultingInpModel.AddToElemSet(content, i)
                Next
            End If
            If TypeOf ns Is FaceSelection Then
                FaceSelectionToSurface(model, ns)
            End If
        Next
    End Sub
    ''' <summary>
    ''' The name is upper-cased, then made unique against the existing material keys. For example,
    ''' "Steel" becomes "STEEL", or a different unique name if "STEEL" is already taken. Calling
    ''' this twice with the same name overwrites its MaterialNames entry with the newer unique name.
    ''' </summary>
    Private Function CreateMaterial(name As String) As InpMaterial
        Dim nameUnique = CommonUtilities.UniqueName(name.ToUpper, AddressOf ResultingInpModel.Materials.ContainsKey, False)
        Dim inpMaterial = ResultingInpModel.CreateMaterial(nameUnique)
        MaterialNames(name) = nameUnique
        Return inpMaterial
    End Function
End Class
