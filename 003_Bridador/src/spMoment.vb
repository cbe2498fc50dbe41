' Represents a moment load on a named selection of either one node or a set of faces, and handles
' its editing, validation, file output, load application and on-screen symbol. A single-node
' moment goes straight to that node's three rotational load components. A face moment is spread as
' tractions about the face centroid, scaled by the inverse of the faces' second-moment tensor so
' that the tractions add up to the requested moment. ManagerTreeNode runs the validity checks
' shown in the model tree, ApplyToSelection does the load work for the three apply entry points,
' and VertexBufferTriangles builds the curved-arrow symbol with MakeCurvedArrow. Every path reads
' the shared _Moment LoadVector.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml
Imports System.Drawing
Imports System.Windows.Forms
Imports SlimDX

Friend Class spMoment
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Holds the three moment components with their units and any time dependence. EditUI,
    ''' ChangeUnits and InstantiateValues replace it, and every load, display and check method reads
    ''' it.
    ''' </summary>
    Private _Moment As LoadVector

    ''' <summary>
    ''' ANDed into the caller's flag in EditUI, so the editor offers time-dependent input whenever
    ''' the caller allows it.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = False
    ''' <summary>
    ''' When False, ApplyToSelection passes the negated flag to ApplyTractionToFaces.
    ''' ApplyToSelection then resets it to True, so a False setting lasts for one application only.
    ''' </summary>
    Public IncludeOffset As Boolean = True
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Rebuilds the link to a named selection from the "selection" attribute that WriteLimlFile
    ''' writes, looked up by name in the given collection.
    ''' </summary>
    Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim selStr = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selStr)
    End Sub
    ''' <summary>
    ''' Builds the LoadVector from a plain vector, typed as a moment quantity.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal momentVector As VectorDouble, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        _Moment = New LoadVector(QuantityType.Moment, momentVector.X, momentVector.Y, momentVector.Z)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Creates an empty instance and copies over ViewChanges and a deep copy of the LoadVector, so
    ''' later edits to the copy's moment do not touch this one.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim res As New spMoment(Nothing, Nothing)
        res.ViewChanges = Me.ViewChanges
        res._Moment = Me._Moment.DeepCopy()
        Return res
    End Function


    ''' <summary>
    ''' Builds this load's tree node, with its name, suppress state and selection child, and
    ''' attaches fatal errors and warnings from the checks below. It clears the Manager view-change
    ''' flag before returning, so the node is not rebuilt until something sets the flag again.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode
        Dim okByDefault = True
        Dim name As String = Me.DisplayName & _Moment.SummaryForManager(False)

        Dim ourNode As ManagerCustomTreeNode = New ManagerCustomTreeNode(name, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.Moment, "")
        SelectionPropertyHelper.ShowSuppressState(ourNode, Me.SuppressedSomehow(container))

        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then
            ourNode.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not Me.SuppressedSomehow(container) Then
            ' Check components for various problems.
            SelectionPropertyHelper.ErrorCheck(model, ourNode, spMoment.AllowedSelectionTypes, Me.NamedSelection, spMoment.ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)

            ' okByDefault is True throughout this method, so this equals allowTimeDependence.
            Dim okToCheckTimenessError = allowTimeDependence And okByDefault
            SelectionPropertyHelper.ComponentErrorCheck(ourNode, okToCheckTimenessError, False, spMoment.ValidityAnalysisType(model.AnalysisType, model.Solver), Me._Moment, Nothing, Nothing, Nothing)

            ' A node moment needs exactly one node, and that node needs rotational degrees of
            ' freedom. Only the first node id is kept, because more than one node is reported as
            ' fatal anyway.
            If TypeOf Me.NamedSelection Is NodeSelection Then
                Dim nodeId As Integer
                For Each n In Me.NamedSelection
                    nodeId = n
                    Exit For
                Next
                Dim nodeCount = Me.NamedSelection.Count
                ' Example: a selection of 3 nodes gets the "more than one node" error and skips
                ' the rotational-DOF test. A selection of 1 node gets the DOF test instead.
                If nodeCount > 1 Then
                    ourNode.ReportError("This moment is applied to more than one node. A moment can only be applied to either a single node or any number of faces.", ErrorSeverity.Fatal)
                ElseIf nodeCount > 0 AndAlso Not CommonUtilities.HasRotationalDof(model, nodeId) Then
                    ourNode.ReportError("No rotational DOFs. Every node that " & Me.DefaultName & " is applied to must be part of a beam or shell element or otherwise have rotational DOFs.", ErrorSeverity.Fatal)
                End If
                spMoment.NonAxisAlignedBeamBCBugCheck(New Integer() {nodeId}, model, ourNode)

                ' Each axis component is checked separately for ramping.
                SelectionPropertyHelper.NonRampedErrorCheck(ourNode, model, Me._Moment(AxisType.X), FromV4or5, False)
                SelectionPropertyHelper.NonRampedErrorCheck(ourNode, model, Me._Moment(AxisType.Y), FromV4or5, False)
                SelectionPropertyHelper.NonRampedErrorCheck(ourNode, model, Me._Moment(AxisType.Z), FromV4or5, False)
            ElseIf TypeOf Me.NamedSelection Is FaceSelection Then

                If model.Is2D Then
                    ourNode.ReportError("Moment load on faces is not allowed for 2D analysis types. It can only be applied to a single node of a beam element.", ErrorSeverity.Fatal)
                End If

                SelectionPropertyHelper.LargeDisplacementWarning(ourNode, model, True, False)

                For Each af In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                    Dim fw = model.Element(af.ElemID).Face(af.FaceID)
                    If Not fw.Is2D Then
                        ourNode.ReportError("This " + Me.DefaultName + " is applied to a beam or the edge of a shell. Moment can only be applied to faces which are locally 2D or to a single node of a beam or shell element.", ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next

                ' Check if a moment is applied to a pyramid face.
                SelectionPropertyHelper.PyramidFaceErrorCheck(ourNode, model, Me.NamedSelection, Me.DefaultName)
            End If
        End If

        If Me.ManagerNodeExpanded Then
            ourNode.Expand()
        End If

        Me.ViewChanges.Manager = False
        Return ourNode
    End Function

    ''' <summary>
    ''' Warns, for the Ccx solver outside its dynamic-response analysis types, about nodes that
    ''' carry rotational constraints or moments and sit on beams that are not aligned with a global
    ''' axis. It is public and takes a list of node ids, so it also serves callers other than
    ''' ManagerTreeNode.
    ''' </summary>
    Public Shared Sub NonAxisAlignedBeamBCBugCheck(ByVal nodeIds As IEnumerable(Of Integer), ByVal model As ModelData, ByVal outlineNode As ManagerCustomTreeNode)
        If model.Solver = SolverType.Ccx And Not model.AnalysisType = AnalysisTypeType.DynResp2D And Not model.AnalysisType = AnalysisTypeType.DynResp3D And _
            Not model.AnalysisType = AnalysisTypeType.DynRespAxi And Not model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D Then
            Dim bads As New List(Of Integer)
            ' A node is flagged only if every element met before an exit is a Line2 or Line3 beam
            ' and at least one of them is off-axis. The first non-line or non-beam element clears
            ' the flag and ends the scan for that node.
            For Each nodeId In nodeIds
                Dim hasNonAxialBeam As Boolean = False
                For Each em In model.mesh.ElementsConnectedToNode(nodeId)
                    If model.mesh.Element(em).Shape = ShapeType.Line2 OrElse model.mesh.Element(em).Shape = ShapeType.Line3 Then
                        Dim ew = model.Element(em)
                        If ew.IsBeam Then
                            ' The beam's direction runs from its first node to its end node. Line2
                            ' ends at node 2, and Line3 at node 3.
                            Dim c1 = model.mesh.Coordinates(ew(1))
                            Dim c2 As VectorDouble
                            If ew.Shape = ShapeType.Line2 Then
                                c2 = model.mesh.Coordinates(ew(2))
                            ElseIf ew.Shape = ShapeType.Line3 Then
                                c2 = model.mesh.Coordinates(ew(3))
                            End If
                            Dim unitVec = c2.Minus(c1).NormalizedReally

                            Dim threshold = 0.996 '5 degrees.
                            ' A beam counts as off-axis when no component of its unit direction
                            ' exceeds the threshold. Example: direction (1,1,0)/√2 gives about
                            ' 0.707 on X and Y, both at or below 0.996, so it is flagged.
                            ' Direction (1,0.01,0), normalised, gives about 0.99995 on X, so it is
                            ' treated as aligned.
                            If System.Math.Abs(unitVec.X) <= threshold AndAlso System.Math.Abs(unitVec.Y) <= threshold AndAlso System.Math.Abs(unitVec.Z) <= threshold Then
                                ' Element is not axis-aligned.
                                hasNonAxialBeam = True
                            End If
                        Else
                            hasNonAxialBeam = False
                            Exit For
                        End If
                    Else
                        hasNonAxialBeam = False
                        Exit For
                    End If
                Next
                If hasNonAxialBeam Then
                    bads.Add(nodeId)
                End If
            Next
            If bads.Count > 0 Then
                ' GenerateCompactList receives the bad node ids with the argument 10.
                outlineNode.ReportError("Rotational DOF constraint or moment load is on a beam that is not aligned with one of the global axes and might not have a knot. This can cause incorrect behaviour with the " & ModelData.SolverName(SolverType.Ccx) & " solver in some cases." & vbCrLf & _
                                        "Nodes are: " & CommonUtilities.GenerateCompactList(bads, 10), ErrorSeverity.Warning)
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return spMoment.DefaultNameShared
        End Get
    End Property

    ''' <summary>
    ''' Shared so that static checks can use the name without an instance. The instance DefaultName
    ''' returns this same value.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "moment"
        End Get
    End Property

    ''' <summary>
    ''' The XML element name used by WriteLimlFile.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "moment"
        End Get
    End Property

    ''' <summary>
    ''' Shows the editor with the current selection and moment. Returns True and applies the changes
    ''' only when the user confirms with OK. On cancel, nothing is changed and the method returns
    ''' False.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim form As New frmSelectionPropertyEditor()
        form.Text = Me.DefaultName
        namedSelections.PopulateComboBox(form.cboNS, Me.NamedSelection, spMoment.AllowedSelectionTypes, Me.DefaultName, True, False)

        form.SetLoadComponents(Me._Moment.UiEditControls(allowTimeDependence, False, False), allowTimeDependence, Nothing)

        If CommonCode.UIState.ShowForm(form, True, Nothing) = DialogResult.OK Then
            ' Marks the tree node for rebuilding, so the new summary and error checks appear.
            Me.ViewChanges.Manager = True

            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, form.cboNS)

            ' Replaces the moment with a new LoadVector built from the form's load controls, not
            ' by editing the old one.
            Me._Moment = New LoadVector(QuantityType.Moment, form.LoadControls)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes an element named by TypeName with the selection name as an attribute, followed by the
    ''' base class's shared content. This is the counterpart of the XPath constructor.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(spMoment.TypeName)
        Writer.WriteAttributeString("selection", "", Me.NsName)

        Me.WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' True when the selection matches the Faces type, which sends the load through the traction
    ''' path. With no selection it returns False.
    ''' </summary>
    Public Function DistributedType() As Boolean
        If Me.NamedSelection IsNot Nothing Then
            Return Me.NamedSelection.MatchesType(SelectionType.Faces)
        End If
        Return False
    End Function

    ' Returns GCS origin about which moment of inertia must be calculated (for a distributed moment)
    ' or the location of the node (for point moments).
    Private Function AxisOrigin(ByVal model As ModelData, ByVal displacements As IGlobalVector, ByVal forDisplay As Boolean, ByVal poses As List(Of ElementPose)) As VectorDouble
        ' For faces, the origin is the face centroid, computed from the given displacements and
        ' poses. For a single node, it is that node's display or mesh coordinates, chosen by
        ' forDisplay.
        If DistributedType() Then
            Return ElementMatrices.FaceCentroid(Me.NamedSelection.FacesOrdered, model, forDisplay, poses, displacements)
        ElseIf Me.NamedSelection.Count = 1 Then
            Dim nodeId = GetFirst(Me.NamedSelection.ToNodeSelection(model))
            If forDisplay Then
                Return model.NodeCoordinatesDisplay(nodeId)
            Else
                Return model.Mesh.Coordinates(nodeId)
            End If
        End If
    End Function

    ' Gives the traction at point, given the axis for rotation and the point for
    ' which the moment load vector suppled.
    ' origin should be gotten from AxisOrigin
    Private Function Traction(ByVal point As VectorDouble, ByVal origin As VectorDouble, ByVal scaledMoment As VectorDouble) As VectorDouble
        Dim rVec = point.Minus(origin)
        Dim rHat As New LittleMatrix(3, 3)
        rHat(1, 1) = 0
        rHat(1, 2) = rVec.Z
        rHat(1, 3) = -rVec.Y
        rHat(2, 1) = -rVec.Z
        rHat(2, 2) = 0
        rHat(2, 3) = rVec.X
        rHat(3, 1) = rVec.Y
        rHat(3, 2) = -rVec.X
        rHat(3, 3) = 0
        Return rHat.Times(scaledMoment)
    End Function

    ''' <summary>
    ''' Returns r rᵀ − |r|² I, built from the upper triangle and mirrored. Example: r = (1,2,0)
    ''' gives diagonal (−4, −1, −5), (1,2) = 2, and 0 for the entries that involve Z.
    ''' </summary>
    Private Function RHatSquared(ByVal point As VectorDouble, ByVal origin As VectorDouble) As LittleMatrix
        Dim rVec = point.Minus(origin)
        Dim rrMat As New LittleMatrix(3, 3)
        rrMat(1, 1) = -(rVec.Z ^ 2 + rVec.Y ^ 2)
        rrMat(1, 2) = rVec.Y * rVec.X
        rrMat(1, 3) = rVec.Z * rVec.X
        rrMat(2, 2) = -(rVec.Z ^ 2 + rVec.X ^ 2)
        rrMat(2, 3) = rVec.Z * rVec.Y
        rrMat(3, 3) = -(rVec.Y ^ 2 + rVec.X ^ 2)
        rrMat.EnforceSymmetryFromUpperTriangle()
        Return rrMat
    End Function

    ''' <summary>
    ''' Adds up, face by face, the integral of RHatSquared over each face in its deformed shape,
    ''' using that element's pose. For the traction t = a × r, the moment ∫ r × t dA equals ∫(|r|² I
    ''' − r rᵀ) dA · a. That is the negative of the integral of RHatSquared, and ApplyToSelection
    ''' inverts this sum to find a.
    ''' </summary>
    Private Function MomentOfInertia(ByVal origin As VectorDouble, ByVal model As ModelData, ByVal faces As IEnumerable(Of AFace), ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose)) As LittleMatrix
        Dim res As New LittleMatrix(3, 3)
        For Each af In faces
            Dim fw = model.Element(af.ElemID).Face(af.FaceID)
            Dim deformedCoords = model.Element(af.ElemID).DeformedCoordinates(displacements)
            ' Each face contributes to the single 3×3 accumulator about the common origin, so the
            ' faces together act as one area.
            Dim mm = ElementMatrices.FaceIntegral(fw, ElementMatrices.IntegralMode.RhatSquared, deformedCoords, False, Nothing, Function(position As VectorDouble) -1, Nothing, Function(position As VectorDouble) RHatSquared(position, origin), model.AnalysisType, True, False, poses(af.ElemID))
            res.Add(mm, 0)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Shared worker for ApplyLoads, ApplyLoadsAtTime and ApplyToShellFaces. Face selections
    ''' receive tractions. Node selections receive direct moment components, and only when
    ''' shellsOnly is False.
    ''' </summary>
    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal momentX As Double, ByVal momentY As Double, ByVal momentZ As Double, ByVal applyLoad As DelegateApplyLoad, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose), Optional ByVal shellsOnly As Boolean = False)
        If Me.NamedSelection IsNot Nothing Then
            If Me.DistributedType Then
                Dim origin = AxisOrigin(model, displacements, False, poses)
                Dim momentVector As New VectorDouble(momentX, momentY, momentZ)
                ' Inverse returns Nothing for a singular inertia sum, for example when the loaded
                ' area gives no second moment in some direction. That case is raised as a
                ' SolverException, not applied.
                Dim momentInertiaInverse = MomentOfInertia(origin, model, Me.NamedSelection.FacesOrdered, displacements, poses).Inverse(False, False)
                If momentInertiaInverse Is Nothing Then
                    Throw New SolverException("Moment load is applied to an incorrectly shaped face.")
                End If
                ' Scaling by the inverse inertia makes the integrated moment of the tractions
                ' equal the requested moment vector.
                Dim scaledMoment = momentInertiaInverse.Times(momentVector)
                CommonCode.ApplyTractionToFaces(model, applyLoad, Function(position) Traction(position, origin, scaledMoment),
                                                Me.NamedSelection, displacements, Not Me.IncludeOffset, poses, shellsOnly)
            ElseIf Not shellsOnly Then
                Dim lastNode As Integer
                Dim nCount As Integer = 0
                ' Counts the nodes in the selection while keeping the last one. The three
                ' rotational components are applied only when exactly one node is found, so larger
                ' or empty selections add no point load here.
                For Each n In model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection)
                    nCount += 1
                    lastNode = n
                Next
                If nCount = 1 Then
                    applyLoad(lastNode, PointLoad.PointLoadType.MomX, momentX)
                    applyLoad(lastNode, PointLoad.PointLoadType.MomY, momentY)
                    applyLoad(lastNode, PointLoad.PointLoadType.MomZ, momentZ)
                End If
            End If
        End If
        ' Runs on every call, whatever the branch, so IncludeOffset returns to its default after
        ' each application.
        Me.IncludeOffset = True
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures As Double(), displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' Uses the time-independent native components of the moment.
        Me.ApplyToSelection(model, Me._Moment.NativeXtimeless, Me._Moment.NativeYtimeless, Me._Moment.NativeZtimeless, AddressOf equations.ApplyLoad, displacements, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures As Double(), displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' Evaluates each component at the given time, so time-dependent moments are applied with
        ' their current value.
        Me.ApplyToSelection(model, Me._Moment.NativeXatTime(time), Me._Moment.NativeYatTime(time), Me._Moment.NativeZatTime(time), AddressOf equations.ApplyLoad, displacements, poses)
    End Sub

    ''' <summary>
    ''' Applies an explicit moment vector to face selections only, with no displacements. shellsOnly
    ''' skips the node branch.
    ''' </summary>
    Public Sub ApplyToShellFaces(model As ModelData, equations As ILoadable, ByVal moment As VectorDouble, ByVal poses As List(Of ElementPose))
        Me.ApplyToSelection(model, moment.X, moment.Y, moment.Z, AddressOf equations.ApplyLoad, Nothing, poses, True)
    End Sub


    Public Overrides Sub ShowGraph()
        Me._Moment.ShowGraph(Me, Me.DefaultName, 0, Double.PositiveInfinity, False)
    End Sub

    ''' <summary>
    ''' A bit-flag union: the editor and the error check accept node and face selections.
    ''' </summary>
    Public Overloads Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces
    End Function

    ''' <summary>
    ''' Returns a one-element list holding the curved-arrow buffer. That element can be Nothing when
    ''' no symbol is drawn.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As System.Collections.Generic.IList(Of VertexBufferWrapper)
        Return {Me.VertexBufferTriangles(Display, model, slimDXDevice, time)}
    End Function

    Private Function VertexBufferTriangles(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As Direct3D9.Device, ByVal time As Double) As VertexBufferWrapper
        If Me.NamedSelection Is Nothing Then
            Return Nothing
        Else
            ' Normalising the moment keeps the symbol the same size whatever the magnitude. The
            ' direction is negated before the symbol is rotated onto it.
            Dim momentVector = Me._Moment.NativeAtTime(time)
            ' normalizing so we don't get a really big symbol while view is zoomed away
            momentVector = momentVector.Normalized
            Dim momentDirection = (-momentVector.ToVector3)
            Dim vcount, vertexIndexMC, c, curvedVertexCount As Integer
            Dim vertices() As SlimDXCommon.VertexPositionNormalColor2

            Dim allVisible As Boolean = True
            ' Any hidden node in the selection suppresses the whole symbol. A zero moment also
            ' gives no symbol, because its direction has zero length.
            For Each rn In Model.NamedSelections.NodesInSelection(Model, True, Me.NamedSelection)
                If Not Model.NodeVisible(rn) Then allVisible = False : Exit For
            Next

            If allVisible And momentDirection.Length <> 0.0 Then
                ReDim vertices(200)
                vcount = 0
                ' The first call builds into a scratch array only to learn the vertex count. The
                ' array is then sized exactly and the arrow is rebuilt, so the vertex buffer gets
                ' no unused slots.
                curvedVertexCount = MakeCurvedArrow(vertices, vcount)

                ReDim vertices(curvedVertexCount - 1)  ' re-dimension to correct size
                vertexIndexMC = 0
                MakeCurvedArrow(vertices, vertexIndexMC)

                ' The index range from vertexIndexMC − curvedVertexCount to vertexIndexMC − 1
                ' covers every vertex of the second build.
                For c = vertexIndexMC - curvedVertexCount To vertexIndexMC - 1
                    Display.ScaleSymbolToScreen(vertices(c).position, 1)
                Next
                ' need to rotate curved part to moment's direction
                Dim symbolRotation = SlimDXCommon.RotationMatrix(momentDirection)

                ' The rotation happens after screen scaling and before translation, so the symbol
                ' turns about its own centre and not about the model origin.
                For c = vertexIndexMC - curvedVertexCount To vertexIndexMC - 1
                    vertices(c).position = SlimDX.Vector3.TransformCoordinate(vertices(c).position, symbolRotation)
                    vertices(c).normal = SlimDX.Vector3.TransformNormal(vertices(c).normal, symbolRotation)
                Next

                ' The symbol is placed at the display origin: the display face centroid for faces,
                ' or the node's display coordinates.
                Dim origin = Me.AxisOrigin(Model, Nothing, True, Model.DisplayCache.Poses)
                For c = vertexIndexMC - curvedVertexCount To vertexIndexMC - 1
                    vertices(c).position += origin.ToVector3
                Next
                ' Finally
                Return New VertexBufferWrapper(slimDXDevice, Direct3D9.PrimitiveType.TriangleList, vertices, False)
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills Vertices from VertexIndex onward with 34 flat-shaded triangles taken from the fixed
    ''' positions in c, and advances VertexIndex. Slot 0 of c is not used.
    ''' </summary>
    Private Function MakeCurvedArrow(ByRef Vertices() As SlimDXCommon.VertexPositionNormalColor2, ByRef VertexIndex As Integer) As Integer
        Dim tri0, v21, v31 As Vector3, i, count As Integer
        Dim c(23) As SlimDXCommon.VertexPositionNormalColor2

        '0f, 22.9f, 0.1f
        c(1).position.Z = 6.992169E-02
        c(1).position.Y = 22.716913
        c(1).position.X = 0.000117492695

        '      -4.4f, 20.05f, 18.0f
        c(2).position.Z = 18.01401
        c(2).position.Y = 20.04676
        c(2).position.X = -4.3998823

        '-4.4f, 11.95f, 14.6f
        c(3).position.Z = 14.646355
        c(3).position.Y = 11.916561
        c(3).position.X = -4.3998823

        '4.4f, 11.95f, 14.6f
        c(4).position.Z = 14.646355
        c(4).position.Y = 11.916561
        c(4).position.X = 4.4001174

        '4.4f, 20.05f, 18.0f
        c(5).position.Z = 18.01401
        c(5).position.Y = 20.04676
        c(5).position.X = 4.4001174

        '-1.9f, 14.97f, 16.0f
        c(6).position.Z = 15.909222
        c(6).position.Y = 14.96536
        c(6).position.X = -1.9050825

        '1.9f, 14.97f, 16.0f
        c(7).position.Z = 15.909222
        c(7).position.Y = 14.96536
        c(7).position.X = 1.9053175

        '0f, 17.97f, 17.2f
        c(8).position.Z = 17.172108
        c(8).position.Y = 18.014225
        c(8).position.X = 0.000117492695

        '-1.9f, 0.45f, -21.07f
        c(9).position.Z = -21.089382
        c(9).position.Y = 0.45766976
        c(9).position.X = -1.9050825

        '1.9f, 0.45f, -21.07f
        c(10).position.Z = -21.089382
        c(10).position.Y = 0.45766976
        c(10).position.X = 1.9053175

        '0f, -0.8f, -24.1f
        c(11).position.Z = -24.138542
        c(11).position.Y = -0.80523646
        c(11).position.X = 0.000117492695

        '-1.9f, -14.9f, -15.2f
        c(12).position.Z = -15.24293
        c(12).position.Y = -14.923183
        c(12).position.X = -1.9050825

        '       1.9f, -14.9f, -15.2f
        c(13).position.Z = -15.24293
        c(13).position.Y = -14.923183
        c(13).position.X = 1.9053175

        '       0f, -17.9f, -16.4f
        c(14).position.Z = -16.505928
        c(14).position.Y = -17.972229
        c(14).position.X = 0.000117492695

        '       -1.9f, -21.55f, -0.04f
        c(15).position.Z = -3.770758E-02
        c(15).position.Y = -21.577364
        c(15).position.X = -1.9050825

        '       1.9f, -21.55f, -0.04f
        c(16).position.Z = -3.770758E-02
        c(16).position.Y = -21.577364
        c(16).position.X = 1.9053175

        '0f, -24.6f, 0.8f
        c(17).position.Z = 1.2251989
        c(17).position.Y = -24.626373
        c(17).position.X = 0.000117492695

        '      -1.9f, -15.5f, 15.8f
        c(18).position.Z = 15.493626
        c(18).position.Y = -15.518843
        c(18).position.X = -1.9050825

        '1.9f, -15.5f, 15.8f
        c(19).position.Z = 15.493626
        c(19).position.Y = -15.518843
        c(19).position.X = 1.9053175

        '0f, -16.75f, 18.8f
        c(20).position.Z = 18.542547
        c(20).position.Y = -16.781775
        c(20).position.X = 0.000117492695

        '        -1.9f, -0.7f, 22.05f
        c(21).position.Z = 22.04902
        c(21).position.Y = -0.6996461
        c(21).position.X = -1.9050825

        '1.9f, -0.7f, 22.05f
        c(22).position.Z = 22.04902
        c(22).position.Y = -0.6996461
        c(22).position.X = 1.9053175

        '0f, 0.6f, 25.1f
        c(23).position.Z = 25.097895
        c(23).position.Y = 0.5632229
        c(23).position.X = 0.000117492695

        Dim va, vb, vc As SlimDXCommon.VertexPositionNormalColor2
        'Group the vertices appropriately to get the right outward normals.
        For i = 1 To 34
            Select Case i
                Case 1
                    va = c(1) : vb = c(4) : vc = c(5)
                Case 2
                    va = c(1) : vb = c(5) : vc = c(2)
                Case 3
                    va = c(1) : vb = c(2) : vc = c(3)
                Case 4
                    va = c(1) : vb = c(3) : vc = c(4)
                Case 5
                    va = c(11) : vb = c(14) : vc = c(10)
                Case 6
                    va = c(14) : vb = c(13) : vc = c(10)
                Case 7
                    va = c(13) : vb = c(9) : vc = c(10)
                Case 8
                    va = c(13) : vb = c(12) : vc = c(9)
                Case 9
                    va = c(12) : vb = c(11) : vc = c(9)
                Case 10
                    va = c(14) : vb = c(11) : vc = c(12)
                Case 11
                    va = c(14) : vb = c(15) : vc = c(17)
                Case 12
                    va = c(14) : vb = c(12) : vc = c(15)
                Case 13
                    va = c(13) : vb = c(14) : vc = c(17)
                Case 14
                    va = c(17) : vb = c(16) : vc = c(13)
                Case 15
                    va = c(15) : vb = c(12) : vc = c(13)
                Case 16
                    va = c(15) : vb = c(13) : vc = c(16)
                Case 17
                    va = c(16) : vb = c(17) : vc = c(20)
                Case 18
                    va = c(16) : vb = c(20) : vc = c(19)
                Case 19
                    va = c(15) : vb = c(16) : vc = c(19)
                Case 20
                    va = c(15) : vb = c(19) : vc = c(18)
                Case 21
                    va = c(15) : vb = c(18) : vc = c(20)
                Case 22
                    va = c(17) : vb = c(15) : vc = c(20)
                Case 23
                    va = c(19) : vb = c(20) : vc = c(23)
                Case 24
                    va = c(19) : vb = c(23) : vc = c(22)
                Case 25
                    va = c(18) : vb = c(19) : vc = c(22)
                Case 26
                    va = c(18) : vb = c(22) : vc = c(21)
                Case 27
                    va = c(20) : vb = c(18) : vc = c(21)
                Case 28
                    va = c(20) : vb = c(21) : vc = c(23)
                Case 29
                    va = c(22) : vb = c(23) : vc = c(8)
                Case 30
                    va = c(8) : vb = c(7) : vc = c(22)
                Case 31
                    va = c(23) : vb = c(6) : vc = c(8)
                Case 32
                    va = c(23) : vb = c(21) : vc = c(6)
                Case 33
                    va = c(21) : vb = c(7) : vc = c(6)
                Case 34
                    va = c(21) : vb = c(22) : vc = c(7)
            End Select
            v21 = Vector3.Subtract(va.position, vb.position)
            v31 = Vector3.Subtract(va.position, vc.position)
            ' The normal is (a−b)×(a−c), normalised and shared by all three corners, which gives
            ' flat shading. Reversing the corner order would flip it inward.
            tri0 = Vector3.Normalize(Vector3.Cross(v21, v31))
            va.normal = tri0
            vb.normal = tri0
            vc.normal = tri0
            va.color = Color.Aqua.ToArgb
            vb.color = Color.Aqua.ToArgb
            vc.color = Color.Aqua.ToArgb
            ' The positions are shrunk by 0.8 after the normal is found. A uniform scale leaves
            ' the normal's direction unchanged.
            va.position = Vector3.Multiply(va.position, 0.8F)
            vb.position = Vector3.Multiply(vb.position, 0.8F)
            vc.position = Vector3.Multiply(vc.position, 0.8F)
            SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, va, vb, vc)
        Next i
        ' The fixed count 102 equals 34 triangles times three corners. The caller uses it to size
        ' the exact array.
        count = 102
        Return count
    End Function

    ''' <summary>
    ''' Lists, for each solver, the analysis types in which a moment load is accepted. Any solver
    ''' not listed returns False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            ' CCX and Internal share one list, which includes the 2D and 3D dynamic-response types
            ' along with the static, nonlinear, eigen and buckling types.
            Case SolverType.CCX, SolverType.Internal
                Return (analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or _
                        analysisType = AnalysisTypeType.Nonlinear3D Or _
                        analysisType = AnalysisTypeType.DynResp2D Or _
                        analysisType = AnalysisTypeType.DynResp3D Or _
                        analysisType = AnalysisTypeType.Eigen3D Or _
                        analysisType = AnalysisTypeType.NonlinearDynResp3D Or _
                        analysisType = AnalysisTypeType.Buckling3D _
                         )
            Case SolverType.Radioss
                Return (analysisType = AnalysisTypeType.NonlinearDynResp3D)
            Case SolverType.Mystran
                Return (analysisType = AnalysisTypeType.Static3D Or _
                        analysisType = AnalysisTypeType.Buckling3D)
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Builds a new LoadVector in the new unit system, converting values when asked, and marks the
    ''' tree node for rebuilding so the summary shows the new units.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Me._Moment = New LoadVector(Me._Moment, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Changes the unit system on the existing LoadVector in place, without marking the tree node.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        Me._Moment.UpdateUnitSystem(system)
    End Sub
    ReadOnly Property MomentTimeless() As VectorDouble
        Get
            Return Me._Moment.NativeTimeless
        End Get
    End Property

    ''' <summary>
    ''' Returns the internal LoadVector itself, so changes made through it reach this load.
    ''' </summary>
    ReadOnly Property MomentLoadVector() As LoadVector
        Get
            Return Me._Moment
        End Get
    End Property

    ''' <summary>
    ''' Starts a new load with a default, empty LoadVector.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        Me._Moment = New LoadVector()
    End Sub

    ''' <summary>
    ''' Exposes the moment as one vector of X, Y and Z components.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim res As New LoadComponentsByName
        res.AddVector(Me._Moment, QuantityType.Moment, LoadComponentsByName.CoordinateType.Xyz)
        Return res
    End Function
End Class
