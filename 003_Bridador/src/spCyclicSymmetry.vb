''' <summary>
''' Defines a cyclic symmetry boundary condition that ties a master named selection to a slave named
''' selection, rotated about a chosen global axis. GenerateCyclicSymmetryNodePairs pairs each master
''' node with a slave node and stores the pairs in _CyclicSymmetryNodes, which the default indexer
''' reads as Me(row, pair): row 0 is the master, row 1 the slave, and equal IDs mark a node on the
''' axis. ApplyMpcs turns the pairs into thermal or static constraints.
''' GenerateCyclicSymmetryConstraints builds eigen couplings and fills AxisNodes, which
''' ApplyRotatedConstraint reads together with NodalDiameters, so pairing must run before either of
''' them. The class also reads and writes XML, edits itself in a dialog and validates itself in the
''' manager tree.
''' </summary>
Friend Class spCyclicSymmetry
    Inherits SelectionPropertyBase0

    ''' <summary>
    ''' Sector count of the full circle; each sector spans 2π/NumSegments radians, so 12 segments
    ''' give 30°. The pairing and MaxNodalDiameter both derive their values from it.
    ''' </summary>
    Public NumSegments As Integer
    ''' <summary>
    ''' Zero means all segments: the dialog shows it as "All", WriteLimlFile omits it, and
    ''' ActualNumOutputSegments falls back to NumSegments.
    ''' </summary>
    Private NumOutputSegments As Integer
    Public Axis As AxisType

    Private _MasterNamedSelection As INamedSelection
    Private _SlaveNamedSelection As INamedSelection
    ''' <summary>
    ''' Pair table with bounds (1, nodeCount). Column 0 is left unused so that pairs run from 1 to
    ''' NumPairs. It is filled only by GenerateCyclicSymmetryNodePairs and cloned by
    ''' DeepCopyDerivedOnce.
    ''' </summary>
    Private _CyclicSymmetryNodes(,) As Integer

    ''' <summary>
    ''' Rebuilt by GenerateCyclicSymmetryConstraints for eigen analyses. ApplyRotatedConstraint uses
    ''' only its keys, and every value stored here is 0.
    ''' </summary>
    Public AxisNodes As New Dictionary(Of Integer, Integer) 'refers to axis nodes and the related cyclic symmetry pair
    ''' <summary>
    ''' Chooses which DOFs of the axis nodes ApplyRotatedConstraint fixes: 0, 1 or any other value.
    ''' </summary>
    Public NodalDiameters As Integer 'used in buckling

    ''' <summary>
    ''' Starts with one segment, the Z axis and all output segments. Both named selections stay
    ''' Nothing until they are edited or copied.
    ''' </summary>
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        NumSegments = 1
        Axis = AxisType.Z
        NumOutputSegments = 0
    End Sub

    ''' <summary>
    ''' Reads the attributes that WriteLimlFile writes. The master and slave selections are resolved
    ''' by name through the supplied collection.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim nsName As String = xpiter.Current.GetAttribute("selectionmaster", "")
        _MasterNamedSelection = namedSelections.GetByName(nsName)
        nsName = xpiter.Current.GetAttribute("selectionslave", "")
        _SlaveNamedSelection = namedSelections.GetByName(nsName)
        Axis = ValAxis(xpiter.Current.GetAttribute("axis", "")) 'Axis is optional

        NumSegments = ValInt(xpiter.Current.GetAttribute("segments", "")) 'number of segments is optional
        NumOutputSegments = ValInt(xpiter.Current.GetAttribute("segmentsoutput", "")) 'number of output segments is optional
    End Sub

    ''' <summary>
    ''' Loads the current settings into the dialog and writes them back only when the user presses
    ''' OK. It returns True in that case; on cancel the object is left untouched and False is
    ''' returned.
    ''' </summary>
    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Dim dialog = New frmCyclicSymmetry
        namedSelections.PopulateComboBox(dialog.cboNsMaster, _MasterNamedSelection, AllowedSelectionTypes, DefaultName, True, False)
        namedSelections.PopulateComboBox(dialog.cboNsSlave, _SlaveNamedSelection, AllowedSelectionTypes, DefaultName, False, False)
        Select Case Axis
            Case AxisType.X : dialog.rdoX.Checked = True
            Case AxisType.Y : dialog.rdoY.Checked = True
            Case AxisType.Z : dialog.rdoZ.Checked = True
        End Select
        dialog.txtNumSegments.Text = NumSegments
        ' Zero is shown as "All", which matches the fallback in ActualNumOutputSegments.
        If NumOutputSegments = 0 Then
            dialog.txtOutputSegments.Text = "All"
        Else
            dialog.txtOutputSegments.Text = NumOutputSegments
        End If

        ' ViewChanges.Manager is raised here, and ManagerTreeNode lowers it again after rebuilding
        ' the node.
        If UIState.ShowForm(dialog, True) = DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(_MasterNamedSelection, namedSelections, dialog.cboNsMaster)
            SelectionPropertyHelper.ChangeNamedSelection(_SlaveNamedSelection, namedSelections, dialog.cboNsSlave)
            ' If no radio button is checked, Axis keeps its previous value.
            If dialog.rdoX.Checked Then
                Axis = AxisType.X
            ElseIf dialog.rdoY.Checked Then
                Axis = AxisType.Y
            ElseIf dialog.rdoZ.Checked Then
                Axis = AxisType.Z
            End If
            NumSegments = ValInt(dialog.txtNumSegments.Text)
            NumOutputSegments = ValInt(dialog.txtOutputSegments.Text)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds an independent copy. Both named selections are copied through CopyOfMe and the pair
    ''' table is cloned. AxisNodes and NodalDiameters are not carried over, so the copy starts with
    ''' an empty dictionary and zero diameters.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim copy As New spCyclicSymmetry(Nothing)
        copy.NumSegments = NumSegments
        copy.Axis = Axis
        copy.NumOutputSegments = NumOutputSegments
        If _MasterNamedSelection IsNot Nothing Then
            copy._MasterNamedSelection = _MasterNamedSelection.CopyOfMe
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            copy._SlaveNamedSelection = _SlaveNamedSelection.CopyOfMe
        End If
        If _CyclicSymmetryNodes IsNot Nothing Then
            ' A shallow array clone is enough here, because the elements are Integers.
            copy._CyclicSymmetryNodes = _CyclicSymmetryNodes.Clone
        End If
        Return copy
    End Function

    ''' <summary>
    ''' Writes a "cyclicsymmetry" element whose attribute names match the XML constructor. A missing
    ''' master or slave selection is written as an empty name through NsNameMaster and NsNameSlave.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal writer As Xml.XmlWriter)
        writer.WriteStartElement(TypeName)
        writer.WriteAttributeString("axis", Axis)
        writer.WriteAttributeString("segments", NumSegments)
        ' The output-segment attribute is left out when it is 0, which is how "all segments" is
        ' stored.
        If NumOutputSegments > 0 Then writer.WriteAttributeString("segmentsoutput", NumOutputSegments)
        ' This overload takes the local name, an empty namespace and then the value.
        writer.WriteAttributeString("selectionmaster", "", NsNameMaster)
        writer.WriteAttributeString("selectionslave", "", NsNameSlave)
        WriteLimlFileCommon(writer)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Builds the tree node with Master and Slave children for whichever selections exist. The
    ''' validation runs only when the condition is not suppressed, and each failed check is attached
    ''' to the node as an error.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
        Dim treeNode = New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 63, "")
        SelectionPropertyHelper.ShowSuppressState(treeNode, SuppressedSomehow(container))

        If _MasterNamedSelection IsNot Nothing Then
            treeNode.Nodes.Add(_MasterNamedSelection.ManagerTreeNode(model, namedSelections, "Master"))
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            treeNode.Nodes.Add(_SlaveNamedSelection.ManagerTreeNode(model, namedSelections, "Slave"))
        End If

        If Not SuppressedSomehow(container) Then
            ' The master is always checked with True. The slave check also carries
            ' ValidityAnalysisType, so an unsupported analysis or solver combination is reported
            ' against the slave.
            SelectionPropertyHelper.ErrorCheck(model, treeNode, AllowedSelectionTypes, _MasterNamedSelection, True)
            SelectionPropertyHelper.ErrorCheck(model, treeNode, AllowedSelectionTypes, _SlaveNamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            ' For eigen analyses or the CCX solver, a 3D model with any flat or beam element gives
            ' one fatal error. The loop scans every element even after it finds one.
            If model.AnalysisType = AnalysisTypeType.Eigen3D Or model.Solver = SolverType.CCX Then
                Dim shellsOrBeams As Boolean = False
                If model.Is3D Then
                    For i = 1 To model.NumElements
                        If model.Element(i).IsFlat OrElse model.Element(i).IsBeam Then shellsOrBeams = True
                    Next
                End If
                If shellsOrBeams = True Then
                    treeNode.ReportError("Cyclic symmetry cannot be used with shell or beam elements with this analysis type and solver.", ErrorSeverity.Fatal)
                End If
            End If
            ' OffsetElementsOK can return False only for Static3D with the internal solver, so
            ' this error appears only in that case.
            If OffsetElementsOK(model, model.DisplayCache.Poses()) = False Then
                treeNode.ReportError("Cyclic symmetry cannot be used on offset shell or beam element faces. Apply it to nodes instead.", ErrorSeverity.Fatal)
            End If
            ' The internal solver needs equal node counts, because GenerateCyclicSymmetryNodePairs
            ' builds no pairs when the counts differ.
            If model.Solver = SolverType.Internal And _MasterNamedSelection IsNot Nothing And _SlaveNamedSelection IsNot Nothing Then
                If namedSelections.NodesInSelection(model, True, _MasterNamedSelection).Count <> namedSelections.NodesInSelection(model, True, _SlaveNamedSelection).Count Then treeNode.ReportError("Node count mismatch. The master named selection must contain the same number of nodes as the slave named selection.", ErrorSeverity.Fatal)
            End If
            ' A count of 0 is fatal and a count of 1 is only a warning. Any other count passes
            ' this check.
            If NumSegments = 0 Then treeNode.ReportError("Number of segments is 0.", ErrorSeverity.Fatal) Else If NumSegments = 1 Then treeNode.ReportError("Number of segments is 1 which is probably too low.", ErrorSeverity.Warning)

            ' The first piezoelectric element found reports one fatal error and ends the scan.
            For numElements = 1 To model.NumElements
                If model.Element(numElements).IsPiezoElectric Then
                    treeNode.ReportError("Cyclic symmetry cannot be used with piezoelectric material.", ErrorSeverity.Fatal)
                    Exit For
                End If
            Next
        End If

        ' Restores the expansion state the user left the node in.
        If ManagerNodeExpanded Then treeNode.Expand()
        ViewChanges.Manager = False
        Return treeNode
    End Function

    ''' <summary>
    ''' Returns False only when the analysis is Static3D with the internal solver and
    ''' spElementOffset.SelectionHasOffsets finds offsets in the master or the slave selection.
    ''' Every other analysis and solver combination returns True without checking.
    ''' </summary>
    Public Function OffsetElementsOK(model As ModelData, poses As List(Of ElementPose)) As Boolean
        If model.AnalysisType = AnalysisTypeType.Static3D And model.Solver = SolverType.Internal Then
            For Each selection In {_MasterNamedSelection, _SlaveNamedSelection}
                If spElementOffset.SelectionHasOffsets(model, selection, poses) Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Working record for one master node during pairing. OnAxisSlave holds the node's own ID when
    ''' the node also appears in the slave selection, and 0 otherwise. Slave0 and Slave1 hold the
    ''' nearest slave found after rotating by +1 and by −1 sector.
    ''' </summary>
    Public Structure MasterNodeDetails
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public OnAxisSlave As Integer
        Public Slave0 As Integer
        Public Slave1 As Integer
    End Structure

    ''' <summary>
    ''' Working record for one slave node. Its coordinates are overwritten with the rotated position
    ''' in each pass. IsSlaveOnAxis removes the node from the nearest-neighbour search.
    ''' </summary>
    Public Structure SlaveNodeDetails
        Public slaveX As Double
        Public slaveY As Double
        Public slaveZ As Double
        Public IsSlaveOnAxis As Boolean
    End Structure

    ''' <summary>
    ''' Returns an empty string when no master selection is set; WriteLimlFile relies on this.
    ''' </summary>
    Public ReadOnly Property NsNameMaster As String
        Get
            If _MasterNamedSelection Is Nothing Then
                Return ""
            Else
                Return _MasterNamedSelection.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string when no slave selection is set.
    ''' </summary>
    Public ReadOnly Property NsNameSlave As String
        Get
            If _SlaveNamedSelection Is Nothing Then
                Return ""
            Else
                Return _SlaveNamedSelection.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' Matches the deleted selection by reference rather than by name, and only clears the field.
    ''' </summary>
    Public Overrides Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection)
        If _MasterNamedSelection Is deletedNamedSelection Then _MasterNamedSelection = Nothing
        If _SlaveNamedSelection Is deletedNamedSelection Then _SlaveNamedSelection = Nothing
    End Sub

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    ''' <summary>
    ''' Display name used by DefaultName.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "cyclic symmetry"
        End Get
    End Property
    ''' <summary>
    ''' XML element name that WriteLimlFile uses.
    ''' </summary>
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "cyclicsymmetry"
        End Get
    End Property

    Public Overrides Function IsUnique() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Because column 0 is unused, the upper bound equals the number of pairs: 8 master nodes give
    ''' ReDim (1, 8), so this returns 8. GenerateCyclicSymmetryNodePairs must have filled the table
    ''' first.
    ''' </summary>
    Public Function NumPairs() As Integer
        NumPairs = _CyclicSymmetryNodes.GetUpperBound(1)
    End Function

    ''' <summary>
    ''' Turns the pair table into low-level MPCs. For steady thermal analyses it links temperatures.
    ''' For static 3D analyses it pins the axis nodes and links the displacements and rotations of
    ''' each off-axis pair through the sector rotation. Any other analysis type adds nothing.
    ''' </summary>
    Public Overrides Sub ApplyMpcs(model As ModelData, target As MpcCombiner, poses As List(Of ElementPose))

        Dim thermalConstraint As MpcLowLevel

        If model.AnalysisType = AnalysisTypeType.ThermalSteady3D Then

            Dim ct As Integer = Me.NumPairs
            For ctA = 1 To ct
                ' An on-axis pair has the same node on both sides, so no thermal equation is built
                ' for it.
                If (Me(0, ctA) <> Me(1, ctA)) Then
                    thermalConstraint = New MpcLowLevel(False)
                    ' The master temperature gets coefficient −1 and the slave temperature +1. The
                    ' axial equations below use the same pattern.
                    thermalConstraint.AddRetainedTerm(New NodeDofValue(Me(0, ctA), PointLoad.PointLoadType.Temperature, -1))
                    thermalConstraint.CondensedTerm = New NodeDofValue(Me(1, ctA), PointLoad.PointLoadType.Temperature, 1)
                    target.AddMpc(thermalConstraint)
                End If
            Next

        ElseIf model.AnalysisType = AnalysisTypeType.Static3D Then

            Dim constraint As MpcLowLevel
            Dim coupledDofs As New CoupledDofCollection
            Dim masterCoords As VectorDouble
            Dim slaveCoords As VectorDouble
            Dim radius As Double
            Dim slaveAngle As Double
            Dim localCoords As VectorDouble
            Dim cosAngle As Double
            Dim sinAngle As Double
            Dim inPlaneDof1 As PointLoad.PointLoadType
            Dim inPlaneDof2 As PointLoad.PointLoadType
            Dim axialDof As PointLoad.PointLoadType
            Dim inPlaneRot1 As PointLoad.PointLoadType
            Dim inPlaneRot2 As PointLoad.PointLoadType
            Dim axialRot As PointLoad.PointLoadType

            Dim ctB As Integer
            For ctA = 1 To Me.NumPairs
                ' An on-axis node only needs to stay on the axis. Its two transverse translations
                ' and rotations are set to 0 and its axial DOFs stay free; with Axis Z, for
                ' example, DisplX, DisplY, RotX and RotY are fixed.
                If (Me(0, ctA) = Me(1, ctA)) Then
                    'For the axis nodes, ensure that the nodeID is on the specific axis of rotation:
                    Select Case Axis
                        Case AxisType.X
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.DisplY, 0))
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.DisplZ, 0))

                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.RotY, 0))
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.RotZ, 0))

                        Case AxisType.Y
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.DisplZ, 0))
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.DisplX, 0))

                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.RotZ, 0))
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.RotX, 0))

                        Case AxisType.Z
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.DisplX, 0))
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.DisplY, 0))

                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.RotX, 0))
                            target.AddMpc(New MpcLowLevel(Me(1, ctA), PointLoad.PointLoadType.RotY, 0))

                    End Select
                Else
                    ' The radius comes from the master node but the angle comes from the slave
                    ' node. The coefficients below depend on both.
                    masterCoords = model.Mesh.Coordinates(Me(0, ctA))
                    slaveCoords = model.Mesh.Coordinates(Me(1, ctA))

                    ' Each axis is permuted into a local frame whose Z is the rotation axis, with
                    ' the two in-plane DOFs and rotations chosen to match. For Axis X the local
                    ' coordinates are (Y, Z, X).
                    Select Case Axis
                        Case AxisType.X
                            radius = Math.Sqrt(Math.Pow(masterCoords.Z, 2) + Math.Pow(masterCoords.Y, 2))
                            ' Atan2 gives the angle in −π..π, measured from +Y toward +Z. The Y
                            ' and Z cases use the same in-plane pairs as the local frame.
                            slaveAngle = Math.Atan2(slaveCoords.Z, slaveCoords.Y)

                            localCoords.X = masterCoords.Y
                            localCoords.Y = masterCoords.Z
                            localCoords.Z = masterCoords.X

                            inPlaneDof1 = PointLoad.PointLoadType.DisplY
                            inPlaneDof2 = PointLoad.PointLoadType.DisplZ
                            axialDof = PointLoad.PointLoadType.DisplX

                            inPlaneRot1 = PointLoad.PointLoadType.RotY
                            inPlaneRot2 = PointLoad.PointLoadType.RotZ
                            axialRot = PointLoad.PointLoadType.RotX

                        Case AxisType.Y
                            radius = Math.Sqrt(Math.Pow(masterCoords.X, 2) + Math.Pow(masterCoords.Z, 2))
                            slaveAngle = Math.Atan2(slaveCoords.X, slaveCoords.Z)

                            localCoords.X = masterCoords.Z
                            localCoords.Y = masterCoords.X
                            localCoords.Z = masterCoords.Y

                            inPlaneDof1 = PointLoad.PointLoadType.DisplZ
                            inPlaneDof2 = PointLoad.PointLoadType.DisplX
                            axialDof = PointLoad.PointLoadType.DisplY

                            inPlaneRot1 = PointLoad.PointLoadType.RotZ
                            inPlaneRot2 = PointLoad.PointLoadType.RotX
                            axialRot = PointLoad.PointLoadType.RotY

                        Case AxisType.Z
                            radius = Math.Sqrt(Math.Pow(masterCoords.Y, 2) + Math.Pow(masterCoords.X, 2))
                            slaveAngle = Math.Atan2(slaveCoords.Y, slaveCoords.X)

                            localCoords.X = masterCoords.X
                            localCoords.Y = masterCoords.Y
                            localCoords.Z = masterCoords.Z

                            inPlaneDof1 = PointLoad.PointLoadType.DisplX
                            inPlaneDof2 = PointLoad.PointLoadType.DisplY
                            axialDof = PointLoad.PointLoadType.DisplZ

                            inPlaneRot1 = PointLoad.PointLoadType.RotX
                            inPlaneRot2 = PointLoad.PointLoadType.RotY
                            axialRot = PointLoad.PointLoadType.RotZ

                    End Select

                    ' Computed once per pair, then shared by the displacement and rotation
                    ' equations.
                    cosAngle = Math.Cos(slaveAngle)
                    sinAngle = Math.Sin(slaveAngle)

                    ' Pass 0 writes the translation equations and pass 1 reuses the same
                    ' coefficients for rotations by overwriting the DOF variables. The axis Select
                    ' above runs again for each pair, so this overwrite does not leak into the
                    ' next pair.
                    For ctB = 0 To 1

                        If (ctB = 1) Then
                            inPlaneDof1 = inPlaneRot1
                            inPlaneDof2 = inPlaneRot2
                            axialDof = axialRot
                        End If

                        ' With the master at r·cosθm, r·sinθm, the retained coefficients reduce to
                        ' r·cos(θs−θm) and −r·sin(θs−θm), balanced by −r on the slave. Example for
                        ' Axis Z: master at (10,0) and slave at 90° give 0 and −10 here, so the
                        ' slave's X component corresponds to minus the master's Y component.
                        constraint = New MpcLowLevel(False)
                        constraint.CondensedTerm = New NodeDofValue(Me(1, ctA), inPlaneDof1, -radius)
                        constraint.AddRetainedTerm(New NodeDofValue(Me(0, ctA), inPlaneDof1, localCoords.X * cosAngle + localCoords.Y * sinAngle))
                        constraint.AddRetainedTerm(New NodeDofValue(Me(0, ctA), inPlaneDof2, localCoords.Y * cosAngle - localCoords.X * sinAngle))

                        target.AddMpc(constraint)

                        ' This is the second row of the same rotation. In the example above the
                        ' coefficients are 10 on the master's first component and 0 on its second,
                        ' so the slave's Y component corresponds to the master's X component.
                        constraint = New MpcLowLevel(False)
                        constraint.CondensedTerm = New NodeDofValue(Me(1, ctA), inPlaneDof2, -radius)
                        constraint.AddRetainedTerm(New NodeDofValue(Me(0, ctA), inPlaneDof1, localCoords.X * sinAngle - localCoords.Y * cosAngle))
                        constraint.AddRetainedTerm(New NodeDofValue(Me(0, ctA), inPlaneDof2, localCoords.Y * sinAngle + localCoords.X * cosAngle))

                        target.AddMpc(constraint)

                        ' The axial component is unaffected by the rotation: the slave gets −1 and
                        ' the master +1.
                        constraint = New MpcLowLevel(False)
                        constraint.CondensedTerm = New NodeDofValue(Me(1, ctA), axialDof, -1)
                        constraint.AddRetainedTerm(New NodeDofValue(Me(0, ctA), axialDof, 1))

                        target.AddMpc(constraint)

                    Next

                End If
            Next

        End If


    End Sub

    ''' <summary>
    ''' Pairs each master node with the slave node that lands nearest to it after one sector of
    ''' rotation. If the two selections have different node counts, nothing is done and any earlier
    ''' pair table is kept.
    ''' </summary>
    Public Sub GenerateCyclicSymmetryNodePairs(model As ModelData)

        ' The node sets are copied into lists so that their positions can be matched with the
        ' 1-based detail arrays.
        Dim masterNodes As New List(Of Integer)(model.NamedSelections.NodesInSelection(model, True, _MasterNamedSelection))
        Dim slaveNodes As New List(Of Integer)(model.NamedSelections.NodesInSelection(model, True, _SlaveNamedSelection))

        If masterNodes.Count = slaveNodes.Count Then

            Dim nodeCount As Integer = masterNodes.Count

            Dim masterNodeDetails() As MasterNodeDetails
            Dim slaveNodeDetails() As SlaveNodeDetails

            ' The upper bound nodeCount leaves index 0 unused in all three arrays, in keeping with
            ' the 1-based loops below.
            ReDim _CyclicSymmetryNodes(1, nodeCount)
            ReDim masterNodeDetails(nodeCount)
            ReDim slaveNodeDetails(nodeCount)

            'There is a requirement that masterNodes column 1 Ascend in order and
            'that any slave nodes that are on the axis be placed at the same element
            'in slaveNodes as the corresponding master node.
            'This for these purposes :
            'masterNodes must be in ascending order (which could have been checked or sorted)
            'slaveNodes that are on the axis are copied to the same index as for the master.

            Dim indexFind As Integer
            Dim counter As Integer

            ' A node that appears in both selections is treated as lying on the axis. For example,
            ' with master {5,7} and slave {7,9}, master position 2 gets OnAxisSlave = 7 and slave
            ' position 1 is flagged.
            For Each NodeIdFind In masterNodes
                counter += 1
                indexFind = 0
                For Each nodeIdBig In slaveNodes
                    indexFind += 1
                    If NodeIdFind = nodeIdBig Then
                        masterNodeDetails(counter).OnAxisSlave = nodeIdBig
                        slaveNodeDetails(indexFind).IsSlaveOnAxis = True
                    End If
                Next
            Next

            'For the master and slave arrays the coordinates are, if in cartesian
            'coordinates are changed to cylindrical, and stored back in the arrays too.

            'For Simplicity Cycle through all possible nodes in Cartesian coordinates:

            Dim minDistance0 As Double
            Dim minDistance1 As Double
            Dim rad As Double
            Dim cyc As Double
            Dim cartLoop As Integer
            Dim loopTot As Integer

            ' The direction that carries the slave sector onto the master is not known in advance,
            ' so pass 0 rotates the slaves by +2π/NumSegments and pass 1 by −2π/NumSegments.
            For loopTot = 0 To 1

                ' Coordinates are reloaded from the mesh in each pass, so pass 1 rotates the
                ' original slave positions and not the ones already moved in pass 0.
                counter = 0
                For Each NodeIdLoop In masterNodes
                    counter += 1
                    masterNodeDetails(counter).X = model.Mesh.X(NodeIdLoop)
                    masterNodeDetails(counter).Y = model.Mesh.Y(NodeIdLoop)
                    masterNodeDetails(counter).Z = model.Mesh.Z(NodeIdLoop)
                Next

                indexFind = 0
                For Each nodeIdbig In slaveNodes
                    indexFind += 1
                    slaveNodeDetails(indexFind).slaveX = model.Mesh.X(nodeIdbig)
                    slaveNodeDetails(indexFind).slaveY = model.Mesh.Y(nodeIdbig)
                    slaveNodeDetails(indexFind).slaveZ = model.Mesh.Z(nodeIdbig)
                Next

                ' Converts each slave to polar form in the plane of the axis, shifts its angle by
                ' one sector and converts it back. A radius that NonZero rejects is treated as
                ' zero, so that node stays on the axis.
                For cartLoop = 1 To nodeCount

                    If (Axis = AxisType.X) Then

                        cyc = Math.Sqrt(slaveNodeDetails(cartLoop).slaveY ^ 2 + slaveNodeDetails(cartLoop).slaveZ ^ 2)
                        If (NonZero(cyc)) Then
                            ' Asin alone covers only −π/2..π/2; for points in the other
                            ' half-plane, π − Asin gives the angle. For example, with Axis Z the
                            ' point (−1,1) gives π/4 from Asin, so rad = 3π/4; with 4 segments,
                            ' pass 0 moves it to 5π/4, which is (−1,−1).
                            If (slaveNodeDetails(cartLoop).slaveY > 0) Then
                                rad = Math.Asin(slaveNodeDetails(cartLoop).slaveZ / cyc)
                            Else
                                rad = Math.PI - Math.Asin(slaveNodeDetails(cartLoop).slaveZ / cyc)
                            End If
                        Else
                            rad = 0
                            cyc = 0
                        End If
                        If (loopTot = 0) Then
                            rad += 2 * Math.PI / NumSegments
                        Else
                            rad -= 2 * Math.PI / NumSegments
                        End If
                        slaveNodeDetails(cartLoop).slaveY = cyc * Math.Cos(rad)
                        slaveNodeDetails(cartLoop).slaveZ = cyc * Math.Sin(rad)

                    ElseIf (Axis = AxisType.Y) Then

                        cyc = Math.Sqrt(slaveNodeDetails(cartLoop).slaveZ ^ 2 + slaveNodeDetails(cartLoop).slaveX ^ 2)
                        If (NonZero(cyc)) Then
                            If (slaveNodeDetails(cartLoop).slaveZ > 0) Then
                                rad = Math.Asin(slaveNodeDetails(cartLoop).slaveX / cyc)
                            Else
                                rad = Math.PI - Math.Asin(slaveNodeDetails(cartLoop).slaveX / cyc)
                            End If
                        Else
                            rad = 0
                            cyc = 0
                        End If
                        If (loopTot = 0) Then
                            rad += 2 * Math.PI / NumSegments
                        Else
                            rad -= 2 * Math.PI / NumSegments
                        End If
                        slaveNodeDetails(cartLoop).slaveZ = cyc * Math.Cos(rad)
                        slaveNodeDetails(cartLoop).slaveX = cyc * Math.Sin(rad)

                    ElseIf (Axis = AxisType.Z) Then

                        cyc = Math.Sqrt(slaveNodeDetails(cartLoop).slaveX ^ 2 + slaveNodeDetails(cartLoop).slaveY ^ 2)
                        If (NonZero(cyc)) Then
                            If (slaveNodeDetails(cartLoop).slaveX > 0) Then
                                rad = Math.Asin(slaveNodeDetails(cartLoop).slaveY / cyc)
                            Else
                                rad = Math.PI - Math.Asin(slaveNodeDetails(cartLoop).slaveY / cyc)
                            End If
                        Else
                            rad = 0
                            cyc = 0
                        End If
                        If (loopTot = 0) Then
                            rad += 2 * Math.PI / NumSegments
                        Else
                            rad -= 2 * Math.PI / NumSegments
                        End If
                        slaveNodeDetails(cartLoop).slaveX = cyc * Math.Cos(rad)
                        slaveNodeDetails(cartLoop).slaveY = cyc * Math.Sin(rad)

                    End If

                Next

                counter = 0
                Dim vComp As Double
                Dim counterSlave As Integer

                ' For each off-axis master, scans every off-axis slave by squared distance.
                ' Starting vComp at 10^200 makes the first candidate always win, and on a tie the
                ' earlier slave is kept. In this loop indexFind holds the chosen slave's node ID,
                ' and it stays 0 if no slave is eligible.
                For Each NodeIdMaster In masterNodes
                    counter += 1
                    ' Row 0 gets the same master order in both passes.
                    _CyclicSymmetryNodes(0, counter) = NodeIdMaster
                    If (masterNodeDetails(counter).OnAxisSlave = 0) Then
                        vComp = 10 ^ 200
                        indexFind = 0
                        counterSlave = 0
                        For Each nodeId In slaveNodes
                            counterSlave += 1
                            If (slaveNodeDetails(counterSlave).IsSlaveOnAxis = False) Then
                                If ((masterNodeDetails(counter).X - slaveNodeDetails(counterSlave).slaveX) ^ 2 + (masterNodeDetails(counter).Y - slaveNodeDetails(counterSlave).slaveY) ^ 2 + (masterNodeDetails(counter).Z - slaveNodeDetails(counterSlave).slaveZ) ^ 2 < vComp) Then
                                    vComp = (masterNodeDetails(counter).X - slaveNodeDetails(counterSlave).slaveX) ^ 2 + (masterNodeDetails(counter).Y - slaveNodeDetails(counterSlave).slaveY) ^ 2 + (masterNodeDetails(counter).Z - slaveNodeDetails(counterSlave).slaveZ) ^ 2
                                    indexFind = nodeId
                                End If
                            End If
                        Next
                        If (loopTot = 0) Then
                            masterNodeDetails(counter).Slave0 = indexFind
                            minDistance0 = vComp
                        Else
                            masterNodeDetails(counter).Slave1 = indexFind
                            minDistance1 = vComp
                        End If
                    Else
                        ' An on-axis master is paired with itself. Me(0,i) = Me(1,i) is the marker
                        ' that ApplyMpcs and GenerateCyclicSymmetryConstraints test for.
                        masterNodeDetails(counter).Slave0 = masterNodeDetails(counter).OnAxisSlave
                        masterNodeDetails(counter).Slave1 = masterNodeDetails(counter).OnAxisSlave
                    End If

                Next

            Next loopTot

            ' minDistance0 and minDistance1 keep the vComp of the last off-axis master searched in
            ' each pass. The smaller one decides the direction used for every pair, and a tie
            ' selects pass 1.
            If (minDistance0 < minDistance1) Then
                For counter = 1 To nodeCount
                    _CyclicSymmetryNodes(1, counter) = masterNodeDetails(counter).Slave0
                Next
            Else
                For counter = 1 To nodeCount
                    _CyclicSymmetryNodes(1, counter) = masterNodeDetails(counter).Slave1
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Default indexer, so Me(ms, pair) reads the table: MS 0 is the master and 1 is the slave. It
    ''' throws if no pairs have been generated, or if PairNo is above the upper bound.
    ''' </summary>
    Default Public ReadOnly Property CyclicSymmetryNodes(ByVal MS As Integer, ByVal PairNo As Integer) As Integer
        Get
            If _CyclicSymmetryNodes Is Nothing Then
                Throw New Exception("E223423")
            End If
            If PairNo <= UBound(_CyclicSymmetryNodes, 2) Then
                Return _CyclicSymmetryNodes(MS, PairNo)
            Else
                Throw New Exception("E131231")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds coupled DOFs only for Eigen3D; any other analysis gets an empty collection. AxisNodes
    ''' is cleared first, so a repeated call records only the current axis nodes. Each off-axis node
    ''' gets a rotation about Axis by its own angle before its X, Y and Z displacements are coupled
    ''' to its partner's.
    ''' </summary>
    Public Function GenerateCyclicSymmetryConstraints(model As ModelData) As CoupledDofCollection
        GenerateCyclicSymmetryConstraints = New CoupledDofCollection
        If model.AnalysisType = AnalysisTypeType.Eigen3D Then
            'If this pair is set to follow a slave nodeID then assign the index number for this element pair
            'Note: only the axis nodes will be assigned for an eigen analysis
            AxisNodes.Clear()
            For CtA = 1 To NumPairs()
                If (Me(0, CtA) = Me(1, CtA)) Then
                    'These nodes are on the axis, so set them to follow specific constraints
                    AxisNodes.Item(Me(0, CtA)) = 0
                Else
                    For ctB = 0 To 1
                        Dim nodeID = Me(ctB, CtA)
                        GenerateCyclicSymmetryConstraints.AddRotation(nodeID, Axis, NodeAngle(model, Axis, nodeID, False))
                    Next
                    GenerateCyclicSymmetryConstraints.Add(Me(0, CtA), Me(1, CtA), PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplX)
                    GenerateCyclicSymmetryConstraints.Add(Me(0, CtA), Me(1, CtA), PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplY)
                    GenerateCyclicSymmetryConstraints.Add(Me(0, CtA), Me(1, CtA), PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.DisplZ)

                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Gives the node's angle in the plane of the axis, using the same plane as ApplyMpcs. When
    ''' plusMinus180 is False, negative angles are shifted into 0..2π; for Axis Z, a node at (0,−1)
    ''' gives Atan2 = −π/2, which becomes 3π/2.
    ''' </summary>
    Private Function NodeAngle(model As ModelData, rotationAxis As AxisType, nodeId As Integer, plusMinus180 As Boolean) As Double
        Select Case rotationAxis
            Case AxisType.X
                NodeAngle = Math.Atan2(model.Mesh.Z(nodeId), model.Mesh.Y(nodeId))
            Case AxisType.Y
                NodeAngle = Math.Atan2(model.Mesh.X(nodeId), model.Mesh.Z(nodeId))
            Case AxisType.Z
                NodeAngle = Math.Atan2(model.Mesh.Y(nodeId), model.Mesh.X(nodeId))
        End Select
        If plusMinus180 = False And NodeAngle < 0 Then
            NodeAngle += 2 * Math.PI
        End If
    End Function

    ''' <summary>
    ''' Both the master and slave selections may contain nodes or faces.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces
    End Function

    ''' <summary>
    ''' The internal solver and CCX both accept Static3D, Eigen3D and ThermalSteady3D, and CCX also
    ''' accepts Nonlinear3D. Any other solver returns False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.ThermalSteady3D Or (analysisType = AnalysisTypeType.Nonlinear3D And solver = SolverType.CCX)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Deletes from the collection only those selections that report IsDirect. The fields
    ''' themselves are left as they are.
    ''' </summary>
    Public Overrides Sub BeingDeleted(namedSelections As NamedSelectionCollection)
        If _MasterNamedSelection IsNot Nothing Then
            If _MasterNamedSelection.IsDirect Then
                namedSelections.Delete(_MasterNamedSelection)
            End If
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            If _SlaveNamedSelection.IsDirect Then
                namedSelections.Delete(_SlaveNamedSelection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the keys of AxisNodes, so GenerateCyclicSymmetryConstraints must have run. With
    ''' NodalDiameters 0, it fixes the two transverse translations and rotations along global unit
    ''' vectors. With 1, it fixes only the axial translation. With any other value, it fixes all
    ''' three translations. Every constraint is given a value of 0.
    ''' </summary>
    Public Overrides Sub ApplyRotatedConstraint(model As ModelData, target As RotatedConstraintCombiner, displacements As GlobalVector, reactions As GlobalVector, poses As List(Of ElementPose), timeTableIndex As Integer)
        If ValidityAnalysisType(model.AnalysisType, model.Solver) Then
            For Each nodeId In Me.AxisNodes.Keys
                Select Case Me.NodalDiameters
                    Case 0
                        Select Case Me.Axis
                            Case AxisType.X
                                target.AddTranslation(nodeId, New VectorDouble(0, 1, 0), 0, timeTableIndex)
                                target.AddTranslation(nodeId, New VectorDouble(0, 0, 1), 0, timeTableIndex)
                                target.AddRotation(nodeId, New VectorDouble(0, 1, 0), 0, timeTableIndex)
                                target.AddRotation(nodeId, New VectorDouble(0, 0, 1), 0, timeTableIndex)
                            Case AxisType.Y
                                target.AddTranslation(nodeId, New VectorDouble(0, 0, 1), 0, timeTableIndex)
                                target.AddTranslation(nodeId, New VectorDouble(1, 0, 0), 0, timeTableIndex)
                                target.AddRotation(nodeId, New VectorDouble(0, 0, 1), 0, timeTableIndex)
                                target.AddRotation(nodeId, New VectorDouble(1, 0, 0), 0, timeTableIndex)
                            Case AxisType.Z
                                target.AddTranslation(nodeId, New VectorDouble(1, 0, 0), 0, timeTableIndex)
                                target.AddTranslation(nodeId, New VectorDouble(0, 1, 0), 0, timeTableIndex)
                                target.AddRotation(nodeId, New VectorDouble(1, 0, 0), 0, timeTableIndex)
                                target.AddRotation(nodeId, New VectorDouble(0, 1, 0), 0, timeTableIndex)
                        End Select
                    Case 1
                        Select Case Me.Axis
                            Case AxisType.X
                                target.AddTranslation(nodeId, New VectorDouble(1, 0, 0), 0, timeTableIndex)
                            Case AxisType.Y
                                target.AddTranslation(nodeId, New VectorDouble(0, 1, 0), 0, timeTableIndex)
                            Case AxisType.Z
                                target.AddTranslation(nodeId, New VectorDouble(0, 0, 1), 0, timeTableIndex)
                        End Select
                    Case Else
                        target.AddTranslation(nodeId, New VectorDouble(1, 0, 0), 0, timeTableIndex)
                        target.AddTranslation(nodeId, New VectorDouble(0, 1, 0), 0, timeTableIndex)
                        target.AddTranslation(nodeId, New VectorDouble(0, 0, 1), 0, timeTableIndex)
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike NamedSelectionWasDeleted, this deletes each selection flagged ToBeDeleted from the
    ''' collection and then clears the field.
    ''' </summary>
    Public Overrides Sub NodesOrElementsWereDeleted(namedSelections As NamedSelectionCollection)
        If _MasterNamedSelection IsNot Nothing Then
            If _MasterNamedSelection.ToBeDeleted Then
                namedSelections.Delete(_MasterNamedSelection)
                _MasterNamedSelection = Nothing
            End If
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            If _SlaveNamedSelection.ToBeDeleted Then
                namedSelections.Delete(_SlaveNamedSelection)
                _SlaveNamedSelection = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' The stored values are counts and an axis, none of which carries units, so nothing is
    ''' converted.
    ''' </summary>
    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
    End Sub

    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
    End Sub

    ''' <summary>
    ''' Resolves the "all" marker; for example, 12 segments with NumOutputSegments 0 gives 12.
    ''' </summary>
    Public ReadOnly Property ActualNumOutputSegments() As Integer
        Get
            If NumOutputSegments = 0 Then
                Return NumSegments
            Else
                Return NumOutputSegments
            End If
        End Get
    End Property

    ''' <summary>
    ''' Integer half of NumSegments, rounded down: 12 segments give 6, and 13 give (13−1)\2 = 6.
    ''' </summary>
    Public Function MaxNodalDiameter() As Integer
        'Returns the maximum nodal diameter from the segment number
        If (NumSegments \ 2) * 2 = NumSegments Then
            Return NumSegments \ 2
        Else
            Return (NumSegments - 1) \ 2
        End If
    End Function

    ''' <summary>
    ''' Returns a new list holding whichever of the two selections are set, so it has 0, 1 or 2
    ''' entries.
    ''' </summary>
    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        NamedSelections = New List(Of INamedSelection)
        If _MasterNamedSelection IsNot Nothing Then
            NamedSelections.Add(_MasterNamedSelection)
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            NamedSelections.Add(_SlaveNamedSelection)
        End If
    End Function

    ''' <summary>
    ''' There are no values to initialise.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()

    End Sub

    ''' <summary>
    ''' There are no load components, so an empty collection is returned.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName
    End Function

End Class
