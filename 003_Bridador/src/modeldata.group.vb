' Part of the model class that links load and constraint menus, pre-solve checks and result tables
' to the model state. Menu handlers ask ShowLoadsAndConstraintsItem and DisableLoadsMenuItem
' whether an item fits the current analysis type and solver. NewSelectionPropertyHelper then
' builds the chosen selection property and hands it to AddNewLoad, which converts its units,
' registers it and opens its editor. SolverErrorPreCheck and OrientationErrorMessage collect
' problems into a progress window before solving. The remaining members fill result tables, store
' reaction forces, push a unit system into each sub-collection, check element geometry and compute
' deformed node positions from the active displacement field.
Imports Bridador.TextInOutput

Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' Condition for showing loads and constraints
    ''' </summary>
    Public Function ShowLoadsAndConstraintsItem(validity As DelegateAnTypeSolverToBoolean) As Boolean

        ' Analysis types are grouped by physics. An item is shown if the current analysis type is
        ' in a group and the delegate accepts any member of that group with any of the three
        ' solvers, so a load valid only for Static3D still shows while working in StaticAxi.
        Dim solid3DTypes() = New AnalysisTypeType() {
            AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D,
            AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D,
            AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D}
        Dim thermal3DTypes() = New AnalysisTypeType() {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
        Dim dcCurrent = New AnalysisTypeType() {AnalysisTypeType.DCCurrent3D}
        Dim acoustics = New AnalysisTypeType() {AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D}

        ' The groups are tried in turn and the first match returns True. An analysis type that
        ' belongs to no group, or whose group has no accepted pair, gives False.
        If SamePhysicsCheck(solid3DTypes, Me.AnalysisType, validity) Then Return True
        If SamePhysicsCheck(thermal3DTypes, Me.AnalysisType, validity) Then Return True
        If SamePhysicsCheck(dcCurrent, Me.AnalysisType, validity) Then Return True
        If SamePhysicsCheck(acoustics, Me.AnalysisType, validity) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Only called here with arrays. The result is False when analysisType is outside the group.
    ''' Otherwise it is True if any group-by-solver pair passes; for a group of two types there are
    ''' six calls to validity, and one passing pair is enough.
    ''' </summary>
    Private Shared Function SamePhysicsCheck(samePhysicsTypes As IList(Of AnalysisTypeType), analysisType As AnalysisTypeType, validity As DelegateAnTypeSolverToBoolean) As Boolean
        Dim valid As Boolean = False
        If Array.IndexOf(samePhysicsTypes, analysisType) >= 0 Then
            For Each t In samePhysicsTypes
                ' The loops do not stop at the first passing pair, so validity is called for every
                ' combination.
                For Each solverKind In {SolverType.Internal, SolverType.CCX, SolverType.Radioss}
                    If validity(t, solverKind) Then
                        valid = True
                    End If
                Next
            Next
        End If
        Return valid
    End Function


    ' Disable a menuitem for loads/constraints if not relevant
    Public Sub DisableLoadsMenuItem(item As ToolStripMenuItem, validity As DelegateAnTypeSolverToBoolean,
                                    allowedSelectionTypes As SelectionType, theSelectionType As SelectionType, enableAll As Boolean)
        ' The bit mask test fails when no bit of the current selection type is set in the allowed
        ' types. enableAll bypasses only this test, not the solver test below.
        If Not enableAll AndAlso (allowedSelectionTypes And theSelectionType) = 0 Then
            item.Enabled = False

            Dim typeText = ""

            ' Selection types other than these three leave typeText empty, so no type is named in
            ' the tooltip.
            Select Case theSelectionType
                Case SelectionType.Nodes : typeText = "(nodes)"
                Case SelectionType.Faces : typeText = "(faces)"
                Case SelectionType.Elements : typeText = "(elements)"
            End Select

            item.ToolTipText = "Not available for this selection type " + typeText
        End If

        ' When both tests fail, this tooltip replaces the selection-type one written above.
        If Not validity(AnalysisType, Solver) Then
            item.Enabled = False
            ' A solver counts only if both the delegate and AnalysisTypeValidity.Useful accept it,
            ' so the tooltip lists only solvers that pass both checks.
            Dim canUseInternal As Boolean = validity(AnalysisType, SolverType.Internal) AndAlso
                AnalysisTypeValidity.Useful(SolverType.Internal, AnalysisType)
            Dim canUseCalculix As Boolean = validity(AnalysisType, SolverType.CCX) AndAlso
                AnalysisTypeValidity.Useful(SolverType.CCX, AnalysisType)
            Dim canUseRadioss As Boolean = validity(AnalysisType, SolverType.Radioss) AndAlso
                AnalysisTypeValidity.Useful(SolverType.Radioss, AnalysisType)

            Dim solverAvailability As String
            ' Pairs are tested before single solvers. If Internal and CCX are both usable, the
            ' Internal-and-CCX text is chosen even when OpenRadioss is also usable.
            If canUseInternal And canUseCalculix Then
                solverAvailability = "Internal and CCX solvers only"
            ElseIf canUseInternal And canUseRadioss Then
                solverAvailability = "Internal and OpenRadioss solvers only"
            ElseIf canUseCalculix And canUseRadioss Then
                solverAvailability = "CCX and OpenRadioss solvers only"
            ElseIf canUseInternal Then
                solverAvailability = "Internal solver only"
            ElseIf canUseCalculix Then
                solverAvailability = "CCX solver only"
            ElseIf canUseRadioss Then
                solverAvailability = "OpenRadioss solver only"
            Else
                solverAvailability = "Not available"
            End If
            item.ToolTipText = solverAvailability + " with this analysis type"
        End If
    End Sub

    ''' <summary>
    ''' The Tag of the clicked menu item holds the default name of the property to create, and each
    ''' Case compares it with a class's shared default name. The undo snapshot is taken before
    ''' anything is built, so it is taken even for tags that create nothing.
    ''' </summary>
    Private Sub NewSelectionPropertyHelper(sender As Object, newNamedSelection As INamedSelection, groupName As String)
        Dim newLoadName As String = CStr(DirectCast(sender, ToolStripItem).Tag)
        CommonCode.Project.SaveForUndo()
        Dim newLoad As ISelectionProperty = Nothing
        ' Passed through AddNewLoad to ChangeUnits. Only the two temperature cases set it to
        ' False.
        Dim keepSamePhysicalMeaning As Boolean = True
        Select Case newLoadName
            Case spFixedSupport.DefaultNameShared : newLoad = New spFixedSupport(newNamedSelection, Configurations)
            Case spPinnedSupport.DefaultNameShared : newLoad = New spPinnedSupport(newNamedSelection, Configurations)
            Case spFrictionlessSupport.DefaultNameShared : newLoad = New spFrictionlessSupport(newNamedSelection, Configurations)
            Case spElasticSupport.DefaultNameShared : newLoad = New spElasticSupport(newNamedSelection, Configurations)
            Case spCompressionOnlySupport.DefaultNameShared : newLoad = New spCompressionOnlySupport(newNamedSelection, Configurations)
            Case spSymmetry.DefaultNameShared : newLoad = New spSymmetry(newNamedSelection, Configurations)
            Case spDisplacement.DefaultNameShared : newLoad = New spDisplacement(newNamedSelection, Configurations)
            Case spNodeRotation.DefaultNameShared : newLoad = New spNodeRotation(newNamedSelection, Configurations)
            Case spVelocity.DefaultNameShared : newLoad = New spVelocity(newNamedSelection, Configurations)
            ' Contact is built from the model itself and node-surface coupling from Configurations
            ' only, so neither uses the named selection passed in.
            Case spContact.DefaultNameShared : newLoad = New spContact(Me, Configurations)
            Case spNodeSurfaceCoupling.DefaultNameShared : newLoad = New spNodeSurfaceCoupling(Configurations)
            Case spPretensionSection.DefaultNameShared : newLoad = New spPretensionSection(newNamedSelection, Configurations)
            Case spFlexibleJoint.DefaultNameShared : newLoad = New spFlexibleJoint(newNamedSelection, Configurations)
            Case spForce.DefaultNameShared : newLoad = New spForce(newNamedSelection, Configurations)
            Case spPressure.DefaultNameShared : newLoad = New spPressure(newNamedSelection, Configurations)
            Case spTraction.DefaultNameShared : newLoad = New spTraction(newNamedSelection, Configurations)
            Case spLinePressure.DefaultNameShared : newLoad = New spLinePressure(newNamedSelection, Configurations)
            Case spHydrostaticPressure.DefaultNameShared : newLoad = New spHydrostaticPressure(newNamedSelection, Configurations)
            Case spMoment.DefaultNameShared : newLoad = New spMoment(newNamedSelection, Configurations)
            Case spMass.DefaultNameShared : newLoad = New spMass(newNamedSelection, Configurations)
            Case spRotationalInertia.DefaultNameShared : newLoad = New spRotationalInertia(newNamedSelection, Configurations)
            Case spTemperature.DefaultNameShared
                newLoad = New spTemperature(newNamedSelection, 0.0, Configurations)
                keepSamePhysicalMeaning = False
            Case spNodeTemperature.DefaultNameShared
                ' Node temperature takes the currently selected nodes rather than the named
                ' selection.
                newLoad = New spNodeTemperature(Configurations, SelectedNodes(False, True))
                keepSamePhysicalMeaning = False
            Case spHeatFlow.DefaultNameShared : newLoad = New spHeatFlow(newNamedSelection, Configurations)
            Case spHeatFlux.DefaultNameShared : newLoad = New spHeatFlux(newNamedSelection, Configurations)
            Case spHeatGeneration.DefaultNameShared : newLoad = New spHeatGeneration(newNamedSelection, Configurations)
            Case spFluidPressure.DefaultNameShared : newLoad = New spFluidPressure(newNamedSelection, Configurations)
            Case spElectricPotential.DefaultNameShared : newLoad = New spElectricPotential(newNamedSelection, Configurations)
            Case spCharge.DefaultNameShared : newLoad = New spCharge(newNamedSelection, Configurations)
            Case spCurrent.DefaultNameShared : newLoad = New spCurrent(newNamedSelection, Configurations)
            Case spConvection.DefaultNameShared : newLoad = New spConvection(newNamedSelection, Configurations)
            Case spRadiation.DefaultNameShared : newLoad = New spRadiation(newNamedSelection, Configurations)
            Case spRobin.DefaultNameShared : newLoad = New spRobin(newNamedSelection, Configurations)
            Case spElementOffset.DefaultNameShared : newLoad = New spElementOffset(newNamedSelection, Configurations)
            Case spElementOrientation.DefaultNameShared : newLoad = New spElementOrientation(newNamedSelection, Configurations, Me, 0)
            Case spMassFlowRate.DefaultNameShared : newLoad = New spMassFlowRate(newNamedSelection, Configurations)
            Case spForcedConvection.DefaultNameShared : newLoad = New spForcedConvection(newNamedSelection, Configurations)
            Case spImpedance.DefaultNameShared : newLoad = New spImpedance(newNamedSelection, Configurations)

            ' The two transfer entries copy a field from the active solution into this model and
            ' show the text result. newLoad stays Nothing, so nothing is added below.
            Case TransferTemperaturesMenuName
                Dim result As String = SelectionProperties.CopyFieldVariableFromSolution(Me, CommonCode.Project.ActiveSolutionModel, FieldVariableType.Temperature)
                CommonCode.WindowView.RefreshAll(False)
                MsgBox(result)

            Case TransferHeatGenerationMenuName
                Dim result As String = SelectionProperties.CopyFieldVariableFromSolution(Me, CommonCode.Project.ActiveSolutionModel, FieldVariableType.PowerDensity)
                CommonCode.WindowView.RefreshAll(False)
                MsgBox(result)

            ' These model-wide properties are built without a named selection.
            Case spThermalStress.DefaultNameShared : newLoad = New spThermalStress(Configurations)
            Case spCyclicSymmetry.DefaultNameShared : newLoad = New spCyclicSymmetry(Configurations)
            Case spConstraintEquation.DefaultNameShared : newLoad = New spConstraintEquation(Configurations)
            Case spRayleighDamping.DefaultNameShared : newLoad = New spRayleighDamping(Configurations)
            Case spGravity.DefaultNameShared : newLoad = New spGravity(Configurations)
            Case spCentrifugal.DefaultNameShared : newLoad = New spCentrifugal(Configurations)
            Case spGroup.DefaultNameShared : newLoad = New spGroup(Configurations)

        End Select

        ' An unmatched tag or a transfer entry leaves newLoad as Nothing and skips the add.
        If newLoad IsNot Nothing Then
            newLoad.GroupName = groupName
            AddNewLoad(newLoad, keepSamePhysicalMeaning)
        End If
    End Sub

    ''' <summary>
    ''' Converts the new property to the project's default unit system, adds it to
    ''' SelectionProperties and opens its editor. If the editor is confirmed, the two SuppressedSelf
    ''' entries are set as shown; if it is cancelled, the property is deleted again. A failed Add
    ''' skips the editor entirely. The view is refreshed in every case, and when a model is active
    ''' the property's last tree node is selected.
    ''' </summary>
    Public Sub AddNewLoad(ByVal newLoad As ISelectionProperty, keepSamePhysicalMeaning As Boolean)
        newLoad.ChangeUnits(CommonCode.DefaultUnitSystem, keepSamePhysicalMeaning)
        If SelectionProperties.Add(newLoad, Nothing) Then
            If newLoad.EditUI(HasTime(), NamedSelections, NumNodes, Solver, AnalysisType, False) Then
                newLoad.SuppressedSelf(True) = True
                newLoad.SuppressedSelf(False) = False
            Else
                SelectionProperties.Delete(newLoad, NamedSelections)
            End If
        End If
        CommonCode.WindowView.RefreshAll(False)
        If CommonCode.Project.AModelActive Then
            frmMain.ManagerSingleSelect(newLoad.LastTreeNode)
        End If
    End Sub

    ''' <summary> Run some checks before using the solver. If there is a problem then add it to
    ''' progress and return true </summary>
    Private Function SolverErrorPreCheck(progress As SolverProgressWindow, poses As List(Of ElementPose)) As Boolean
        ' invalid records fatal problems only. The duplicate-element message below is just a
        ' warning and leaves it False.
        Dim invalid = False
        Dim duplicateChecker As New DuplicateElementChecker(Me)

        ' GenerateCompactList shortens the id list, with a limit of 10, before it goes into the
        ' message.
        If duplicateChecker.ElemIds().Count > 0 Then
            Dim msg = "Warning: Elements "
            msg += CommonUtilities.GenerateCompactList(duplicateChecker.ElemIds(), 10)
            msg = msg & " are duplicates. Use Tools -> " & frmMain.SelectDuplicateElementsToolStripMenuItem.Text & " to show them."
            progress.AddMessage(msg)
        End If

        ' Stops at the first element with no material, so at most one component is named.
        For elemId = 1 To NumElements
            If Element(elemId).MaterialCanBeNone Is Nothing Then
                progress.AddMessage("Error: No material defined for component " & Components.Name(Element(elemId).ComponentId) & ".")
                invalid = True
                Exit For
            End If
        Next

        ' Check that all elements have local orientation if they are bad, and that elements with offsets can support it
        Dim message As String = Nothing
        ' OrientationErrorMessage returns at most one message, for either orientation or offset
        ' problems.
        If OrientationErrorMessage(poses, message) Then
            progress.AddMessage(message)
            invalid = True
        End If

        ' Each property loop below checks only unsuppressed properties, reports at most one error
        ' of its kind and then stops.
        For Each c In SelectionProperties.UnsuppressedItems(Of spCyclicSymmetry)()
            If Not c.OffsetElementsOK(Me, poses) Then
                progress.AddMessage("Error in " & spCyclicSymmetry.DefaultNameShared)
                invalid = True
                Exit For
            End If
        Next

        ' A displacement fails when its selection touches offset elements. Otherwise it fails when
        ' its position dependence is not allowed for this model.
        For Each displacement In SelectionProperties.UnsuppressedItems(Of spDisplacement)()
            If spElementOffset.SelectionHasOffsets(Me, displacement.GetNamedSelection, poses) Then
                progress.AddMessage("Error in " & spDisplacement.DefaultNameShared)
                invalid = True
                Exit For
            Else
                If Not displacement.PositionDependenceAllowed(Me) Then
                    progress.AddMessage("Error in " & spDisplacement.DefaultNameShared)
                    invalid = True
                    Exit For
                End If
            End If
        Next

        For Each coupling In SelectionProperties.UnsuppressedItems(Of spNodeSurfaceCoupling)()
            ' Offsets are a problem only when the coupling does not couple the surface rotational
            ' degrees of freedom.
            If Not coupling.CoupleSurfaceRotDofs AndAlso spElementOffset.SelectionHasOffsets(Me, coupling.SurfaceNamedSelection, poses) Then
                progress.AddMessage("Error in " & spNodeSurfaceCoupling.DefaultNameShared)
                invalid = True
                Exit For
            End If
        Next

        For Each c In SelectionProperties.UnsuppressedItems(Of spContact)()
            ' Only bonded tie contacts with exactly two named selections are checked, and only the
            ' second selection is tested for offsets.
            If c.GetContactType = spContact.ContactTypeType.BondedTie Then
                Dim ns = c.NamedSelections()
                If ns.Count = 2 AndAlso spElementOffset.SelectionHasOffsets(Me, ns(1), poses) Then
                    progress.AddMessage("Error in " & spContact.DefaultNameShared)
                    invalid = True
                    Exit For
                End If
            End If
        Next

        ' gap elements with template poses
        For Each elemId In AllRealElementIds()
            ' poses is indexed by element id, and only LINE2 gap elements are tested.
            If Mesh.Element(elemId).Shape = ShapeType.LINE2 Then
                Dim e As ElementWrapper = Element(elemId)
                If e.IsGap AndAlso e.GapZeroDirectionError(poses(elemId)) Then
                    progress.AddMessage("Gap element with coincident nodes has no element orientation defined. Element " & e.ElemId.ToString & ".")
                    invalid = True
                    Exit For
                End If
            End If
        Next

        Dim matToElem = New MaterialToElement(Me)
        ' Gap values are checked for every material that has elements. Each failing rule adds its
        ' own message, so one material can add up to three. Stiffness must not be negative, while
        ' clearance and open-gap force must be exactly 0.
        For Each m In matToElem.MaterialsHavingElements(False).Keys
            If m.Prop(MaterialProp.GapStiffness) < 0 Then
                progress.AddMessage(m.Name & ": Stiffness of closed gap is negative. It must be positive.")
                invalid = True
            End If
            If m.Prop(MaterialProp.InitialClearance) <> 0 Then
                progress.AddMessage(m.Name & ": Gap initial clearance is " & m(MaterialProp.InitialClearance).ToString & ". It must be 0.")
                invalid = True
            End If
            If m.Prop(MaterialProp.GapForce) <> 0 Then
                progress.AddMessage(m.Name & ": Force of open gap is " & m(MaterialProp.GapForce).ToString & ". It must be 0.")
                invalid = True
            End If
        Next

        For Each m In matToElem.MaterialsHavingElements(True).Keys
            ' Only Fatal errors from a material's own check are reported and make the result
            ' invalid; other severities are dropped.
            For Each e In m.ErrorCheck(Me, matToElem)
                If e.Severity = ErrorSeverity.Fatal Then
                    progress.AddMessage(m.Name & ": " & e.Message)
                    invalid = True
                End If
            Next
        Next

        Return invalid
    End Function

    ''' <summary>
    ''' Scans poses from index 1, so index 0 is not treated as an element. An element is bad if its
    ''' pose flags an orientation error, or failing that, if OrientationWayCheck returns a message
    ''' for its orientation way. Offset errors are gathered separately. Orientation errors take
    ''' precedence: with elements 3 and 4 bad and element 7 having an offset error, only the
    ''' orientation message for 3 and 4 is returned. When nothing is wrong, errorMessage is set to
    ''' Nothing and False is returned.
    ''' </summary>
    Public Function OrientationErrorMessage(poses As List(Of ElementPose), ByRef errorMessage As String) As Boolean
        Dim bad As New List(Of Integer)
        Dim badOffset As New List(Of Integer)
        For elemId = 1 To poses.Count - 1
            If poses(elemId).OrientationError Then
                bad.Add(elemId)
            Else
                Dim elemWay As OrientationType = poses(elemId).Way
                Dim wayCheckMessage = spElementOrientation.OrientationWayCheck(Me, elemId, elemWay)
                If (Not String.IsNullOrEmpty(wayCheckMessage)) Then bad.Add(elemId)
            End If
            If poses(elemId).OffsetError Then badOffset.Add(elemId)
        Next

        If bad.Count > 0 Then
            errorMessage = "Incorrect element orientation for elements " +
                CommonUtilities.GenerateCompactList(bad, 50) + "."
            Return True
        End If
        If badOffset.Count > 0 Then
            errorMessage = "Incorrect offset for elements " +
                CommonUtilities.GenerateCompactList(badOffset, 50) + "."
            Return True
        End If
        errorMessage = Nothing
        Return False
    End Function

    ''' <summary> Fill table with active field variables. They can be node or element based etc</summary>
    Public Sub FillTable(table As TableData, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles))
        ' The options must be initialised with this model before DomainType and the node lists are
        ' read.
        table.Options.InitializeNodesElements(Me)
        Select Case table.Options.DomainType
            Case TableOptions.VariableDomainType.Node
                ' One leading column holds the node id, plus three for coordinates.
                ' FieldVariableGroup.FillTable gets this count and returns startCol, the first of
                ' these leading columns.
                Dim col As Integer = 1
                If table.Options.ShowNodeCoordinates Then col += 3

                Dim startCol = FieldVariableGroup.FillTable(table, col, fieldVarInfo)

                table(startCol + 0) = "Node"
                If table.Options.ShowNodeCoordinates Then
                    table(startCol + 1) = "X"
                    table(startCol + 2) = "Y"
                    table(startCol + 3) = "Z"
                End If

                ' If GetNodes returns no nodes, row stays at 1 and the check below leaves the
                ' loop, which would otherwise never end.
                Dim row As Integer = 1
                While row <= table.NumberOfRows
                    For Each nod In table.Options.GetNodes()
                        table.ValueAt(row, startCol + 0, True) = nod
                        If table.Options.ShowNodeCoordinates Then
                            table.ValueAt(row, startCol + 1, True) = table.Options.NodeCoordinatesUnit.ConvertToUser(Mesh.X(nod))
                            table.ValueAt(row, startCol + 2, True) = table.Options.NodeCoordinatesUnit.ConvertToUser(Mesh.Y(nod))
                            table.ValueAt(row, startCol + 3, True) = table.Options.NodeCoordinatesUnit.ConvertToUser(Mesh.Z(nod))
                        End If
                        row += 1
                    Next
                    If row = 1 Then Exit While ' don't fill table if no data
                End While

            Case TableOptions.VariableDomainType.ElementNode
                Dim elem As ElementWrapper
                ' Element and local node need two leading columns, materials one more and
                ' coordinates three, so with both options on col is 6.
                Dim col As Integer = 2
                If table.Options.ShowMaterials Then col += 1
                If table.Options.ShowNodeCoordinates Then col += 3
                Dim startCol = FieldVariableGroup.FillTable(table, col, fieldVarInfo)
                Dim c = startCol
                If table.Options.ShowMaterials Then
                    table(c) = "Material"
                    c += 1
                End If
                table(c) = "Element"
                c += 1
                table(c) = "Local node"
                c += 1
                If table.Options.ShowNodeCoordinates Then
                    table(c) = "X"
                    c += 1
                    table(c) = "Y"
                    c += 1
                    table(c) = "Z"
                End If

                Dim row As Integer = 1
                While row <= table.NumberOfRows
                    For Each nod In table.Options.GetElementNodes()
                        elem = Element(nod.ElemId)
                        c = startCol
                        If table.Options.ShowMaterials Then
                            table.StringValueAt(row, c) = elem.MaterialNeverNone.Name
                            c += 1
                        End If
                        table.ValueAt(row, c, True) = nod.ElemId
                        c += 1
                        table.ValueAt(row, c, True) = nod.LocalNode
                        c += 1
                        If table.Options.ShowNodeCoordinates Then
                            ' Local node numbers are mapped to global nodes through the element
                            ' before the mesh coordinates are read.
                            table.ValueAt(row, c, True) = table.Options.NodeCoordinatesUnit.ConvertToUser(Mesh.X(elem.Node(nod.LocalNode)))
                            c += 1
                            table.ValueAt(row, c, True) = table.Options.NodeCoordinatesUnit.ConvertToUser(Mesh.Y(elem.Node(nod.LocalNode)))
                            c += 1
                            table.ValueAt(row, c, True) = table.Options.NodeCoordinatesUnit.ConvertToUser(Mesh.Z(elem.Node(nod.LocalNode)))
                        End If
                        row += 1
                    Next
                    If row = 1 Then Exit While ' don't fill table if no data
                End While

            Case TableOptions.VariableDomainType.GlobalVar
                ' Global variables have no leading columns, so 0 is passed and the returned column
                ' is not used.
                Dim startCol = FieldVariableGroup.FillTable(table, 0, fieldVarInfo)
        End Select
    End Sub

    ''' <summary> Store reactions from a linear static analysis as fieldvariables </summary>
    Public Sub StoreReactionForces(reactions As GlobalVector, Optional timeStep As Integer = -1)
        ' For all reaction force nodes
        For Each react In reactions.GetAll()
            ' Reactions equal to this fixed constant are skipped; every other value, zero
            ' included, is stored.
            If react.Value <> 1.0633823966279327E+37 Then
                Dim varType As FieldVariableType
                Dim unknown = False
                ' Only the three displacement and three rotation degrees of freedom map to
                ' reaction types; any other dof is ignored.
                Select Case react.Dof
                    Case PointLoad.PointLoadType.DisplX : varType = FieldVariableType.ReactionForceX
                    Case PointLoad.PointLoadType.DisplY : varType = FieldVariableType.ReactionForceY
                    Case PointLoad.PointLoadType.DisplZ : varType = FieldVariableType.ReactionForceZ
                    Case PointLoad.PointLoadType.RotX : varType = FieldVariableType.ReactionMomentX
                    Case PointLoad.PointLoadType.RotY : varType = FieldVariableType.ReactionMomentY
                    Case PointLoad.PointLoadType.RotZ : varType = FieldVariableType.ReactionMomentZ
                    Case Else : unknown = True
                End Select
                If Not unknown Then
                    ' The default timeStep of -1 stores into the node field variables. A value of
                    ' 0 or more stores into that time step instead.
                    If timeStep > -1 Then
                        TimeSteps(timeStep, varType, react.NodeId) = react.Value
                    Else
                        NodeFieldVariable(varType, react.NodeId) = react.Value
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Passes the new unit system to the mesh, materials, selection properties, initial conditions
    ''' and time steps, in that order.
    ''' </summary>
    Public Sub UpdateUnitSystem(system As UnitSystem)
        Mesh.UpdateUnitSystem(system)
        Materials.UpdateUnitSystem(system)
        SelectionProperties.UpdateUnitSystem(system)
        InitialConditions.UpdateUnitSystem(system)
        TimeSteps.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Solution models never report geometry errors. The result is cached in the mesh element's
    ''' nullable TopologyError, so the topology check runs only once, until the value is cleared to
    ''' Nothing.
    ''' </summary>
    Public Function GeometryError(elemId As Integer, pose As ElementPose) As Boolean
        If IsSolution Then Return False
        Dim meshElement As ElementImplementation = Mesh.Element(elemId)
        ' Gap and six-dof spring line elements are exempt: their cached value is cleared and False
        ' is returned.
        If (meshElement.Shape = ShapeType.LINE2) AndAlso (Element(elemId).IsGap Or Element(elemId).IsSixDofSpring) Then
            meshElement.TopologyError = Nothing
            Return False
        End If
        If Not meshElement.TopologyError.HasValue Then
            ' An element is in error if CheckTopology fails for this pose or if the element is
            ' collapsed.
            meshElement.TopologyError = Not Element(elemId).CheckTopology(pose)
            If Element(elemId).Collapsed Then
                meshElement.TopologyError = True
            End If
        End If

        Return meshElement.TopologyError.Value
    End Function

    ''' <summary> Find the coordinates including offsets of an element </summary>
    Public Function DeformedElementCoordinates(thisElement As ElementWrapper, deformed As Boolean, pose As ElementPose) As VectorDouble()
        ' Deformed coordinates come from the active displacement field. Otherwise the element's
        ' own non-deformed coordinates for the pose are returned.
        If deformed Then
            ' Index 0 is unused; nodes fill indices 1 to Etype.
            Dim c(thisElement.Etype) As VectorDouble
            For n = 1 To thisElement.Etype
                c(n) = DeformedPositions(thisElement.Node(n))
            Next
            ' Line elements get their offsets added first, then the extra shift of each end from
            ' OffsetBeamDeltaDueToRotation.
            If thisElement.Shape = ShapeType.LINE2 Then
                thisElement.AddOffset(c, pose)

                Dim deltas() = OffsetBeamDeltaDueToRotation(thisElement, False, Nothing)
                c(1) = c(1).Plus(deltas(1))
                c(2) = c(2).Plus(deltas(2))
            End If
            Return c
        Else : Return thisElement.GetAllCoordinatesNonDeformed(pose)
        End If
    End Function

    ''' <summary> Find position including displacements for a node </summary>
    Public Function DeformedPositions(nodeId As Integer) As VectorDouble
        ' Each component adds the active displacement to the mesh coordinate. NoValueTo0 turns a
        ' missing value into 0, so a node at X = 10 with no X displacement stays at 10, while one
        ' with a displacement of 0.5 moves to 10.5.
        Dim val As Double
        Dim ret As New VectorDouble()
        val = FieldVariableGroup.ActiveFieldVariables().NodeValue(FieldVariableType.DisplacementX, nodeId)
        val = CommonUtilities.NoValueTo0(val)
        ret.X = Mesh.X(nodeId) + val
        val = FieldVariableGroup.ActiveFieldVariables().NodeValue(FieldVariableType.DisplacementY, nodeId)
        val = CommonUtilities.NoValueTo0(val)
        ret.Y = Mesh.Y(nodeId) + val
        val = FieldVariableGroup.ActiveFieldVariables().NodeValue(FieldVariableType.DisplacementZ, nodeId)
        val = CommonUtilities.NoValueTo0(val)
        ret.Z = Mesh.Z(nodeId) + val
        Return ret
    End Function

End Class
