' Integrates solution fields over element faces and volumes, interpolates a field at a point, and
' computes element volumes and face areas for the model. It also builds display coordinates for
' nodes, by moving them for open cracks, an exploded view, cluster expansion and scaled
' deformation, and caches them in double and single precision arrays. The solver helpers collect
' rotated constraints, MPCs and the node DOFs that the current analysis type allows. The
' integration routines report failure by returning Nothing and setting the ByRef errorMessage.
Option Strict On

Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' Converted with CStr and returned as the error text when a CCX face fails the face check in
    ''' SurfaceIntegralScalar.
    ''' </summary>
    Public Shared ErrorMessage2DCCXFaces As Object

    ''' <summary>
    ''' Element poses are computed once and looked up per face by element id. The first face whose
    ''' integral fails stops the loop and returns Nothing, keeping the errorMessage set by that
    ''' face. A partial sum is never returned.
    ''' </summary>
    Public Function SurfaceIntegral(ByVal domainFaces As IEnumerable(Of AFace), ByVal fieldVariables As SolutionVariableCollection, ByVal fieldVariableId As FieldVariableType, ByVal normal As Boolean, Optional ByRef errorMessage As String = Nothing) As Double?
        Dim poses = ElementPoses(Nothing, Nothing)

        Dim sum As Double = 0

        For Each theFace In domainFaces

            Dim pose As ElementPose = poses(theFace.ElemID)

            Dim value = SurfaceIntegralOneFace(theFace, fieldVariables, fieldVariableId, normal, pose, errorMessage)
            If value IsNot Nothing Then
                sum += CDbl(value)
            Else
                Return Nothing
            End If
        Next

        Return sum
    End Function

    Public Function SurfaceIntegralOneFace(ByVal theFace As AFace, ByVal fieldVariables As SolutionVariableCollection, ByVal fieldVariableId As FieldVariableType, ByVal normal As Boolean, ByVal pose As ElementPose, Optional ByRef errorMessage As String = Nothing) As Double?

        ' With normal set, the result is a flux: each x, y and z component of the vector field is
        ' integrated against the matching normal component, and the three are added. For example,
        ' component integrals of 2, -1 and 0.5 give 1.5. Any failing component returns Nothing.
        If normal = True Then
            Dim sum As Double = 0
            For Each fieldVarId In {FieldMacroVector.VectorXComponent(fieldVariableId), FieldMacroVector.VectorYComponent(fieldVariableId), FieldMacroVector.VectorZComponent(fieldVariableId)}
                Dim value = SurfaceIntegralScalar(theFace, fieldVariables, fieldVarId, normal, pose, errorMessage)
                If value IsNot Nothing Then
                    sum += CDbl(value)
                Else
                    Return Nothing
                End If
            Next
            Return sum
        Else
            Return SurfaceIntegralScalar(theFace, fieldVariables, fieldVariableId, normal, pose, errorMessage)
        End If

    End Function

    Private Function SurfaceIntegralScalar(ByVal theFace As AFace, ByVal fieldVariables As SolutionVariableCollection, ByVal fieldVariableId As FieldVariableType, ByVal normal As Boolean, ByVal pose As ElementPose, ByRef errorMessage As String) As Double?

        Dim thisElement As ElementWrapper = Element(theFace.ElemID)
        Dim theFaceWrapper As FaceWrapper = thisElement.Face(theFace.FaceID)

        ' With the CCX solver, a face whose Is2D is False is rejected before any values are read.
        If Solver = SolverType.CCX And theFaceWrapper.Is2D = False Then
            errorMessage = CStr(ErrorMessage2DCCXFaces)
            Return Nothing
        End If

        If normal Then
            ' Normal flux needs a defined face normal, so only faces of volume elements, or 1D
            ' faces (edges) of shell elements, are accepted.
            If Not (thisElement.IsVolume() Or (thisElement.IsShell() AndAlso theFaceWrapper.Is1D())) Then
                errorMessage = "Some faces are not on 3D volume elements or shell edges."
                Return Nothing
            End If
        End If

        ' Indices 1 to 8 hold one value per face node, so a face may have at most eight nodes.
        ' Index 0 is unused.
        Dim faceFunction(8) As Double
        With theFaceWrapper

            For i = 1 To .NumFaceNodes

                faceFunction(i) = fieldVariables.NodeOrElementValue(Me, fieldVariableId, SolutionVariableCollection.FieldVariableThingType.ElementValues, theFace.ElemID, .LocalNode(i))

                ' A node value equal to this constant is reported as having no value, and the
                ' whole face fails.
                If faceFunction(i) = 1.0633823966279327E+37 Then
                    errorMessage = "Element " & CStr(theFace.ElemID) & " face " & CStr(theFace.FaceID) & " has no value on at least one of its nodes."
                    Return Nothing
                End If

                ' The component's axis is looked up for every node. A non-vector field id fails
                ' here on the first node.
                If normal Then
                    Dim iDirection = FieldMacroVector.VectorAxis(fieldVariableId)
                    If iDirection = AxisType.None Then
                        errorMessage = "Not a vector field variable."
                        Return Nothing
                    End If
                    ' The normal is evaluated at the node's own local (R, S) position. Row
                    ' iDirection of the returned column gives the component along this field
                    ' component's axis. The nodal value is weighted by it before integration.
                    Dim m = .NormalAtPoint(.Node_R(i), .Node_S(i), Nothing)(iDirection, 0)
                    faceFunction(i) *= m
                End If
            Next


            ' Integration uses undeformed coordinates with the given pose. The delegate passes the
            ' weighted nodal values to FaceIntegral, which reduces them to a single scalar in
            ' entry (1, 1).
            Dim coordinates As VectorDouble() = thisElement.GetAllCoordinatesNonDeformed(pose)

            Dim m2 = ElementMatrices.FaceIntegral(theFaceWrapper, ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar,
                            coordinates,
                            False, Function(index) faceFunction(index), Nothing, Nothing, Nothing, AnalysisType, True, False, pose)

            Return m2(1, 1)
        End With

    End Function

    Public Function VolumeIntegral(ByVal domainElements As IEnumerable(Of Integer), ByVal fieldVariables As SolutionVariableCollection, ByVal fieldVariableId As FieldVariableType, ByVal divideByVolume As Boolean, Optional ByRef errorMessage As String = Nothing) As Double?

        ' Every element is checked before any integration, so a single invalid element fails the
        ' whole call and no partial result is produced.
        For Each ElemID In domainElements
            If Not (Element(ElemID).IsVolume() Or (Is2D() And Element(ElemID).IsFlat())) Then
                errorMessage = "Some elements are not solid or plane continuum elements. Only tet, wedge, pyr and hex elements are allowed in 3D and tri and quad in 2D."
                Return Nothing
            End If
        Next

        ' Indices 1 to 20 hold one value per element node, which covers elements of up to 20
        ' nodes.
        Dim elementFunction(20) As Double

        Dim answer As Double = 0
        Dim totalVolume As Double = 0

        For Each ElemID In domainElements

            Dim thisElement As ElementWrapper = Element(ElemID)

            With thisElement
                Dim hasMax As Boolean = False
                ' Etype is used as the node count, and node values are read in local node order.
                For i = 1 To .Etype
                    elementFunction(i) = fieldVariables.NodeOrElementValue(Me, fieldVariableId, SolutionVariableCollection.FieldVariableThingType.ElementValues, ElemID, i)
                    If elementFunction(i) = 1.0633823966279327E+37 Then hasMax = True

                Next
                ' An element with a missing value on any node is skipped silently. It adds neither
                ' to the integral nor to totalVolume, so the mean is taken only over elements that
                ' have values.
                If Not hasMax Then
                    Dim integral As Double = thisElement.IntegrateMatrix(New IntegrandValuesAtNodes(thisElement, elementFunction), False,
                           thisElement.GetAllCoordinatesNonDeformed(Nothing), False)(1, 1)
                    ' In 2D the area integral is multiplied by the material thickness to make it a
                    ' volume integral.
                    If Is2D() Then integral *= thisElement.MaterialNeverNone.CalcProp(MaterialProp.Thickness, False)
                    answer += integral
                    If divideByVolume Then totalVolume += ElementVolume(ElemID, New ElementPose(), False)
                End If
            End With
        Next

        ' Mean example: integrals 4 and 9 over volumes 2 and 3 give 13 / 5 = 2.6. If every element
        ' was skipped, or the list was empty, totalVolume stays 0 and an error is returned instead
        ' of dividing.
        If divideByVolume Then
            If totalVolume = 0 Then
                errorMessage = "No elements for mean."
                Return Nothing
            End If
            Return answer / totalVolume
        Else
            Return answer
        End If

    End Function

    Public Function Interpolate(ByVal fieldVariableId As FieldVariableType, ByVal point As VectorDouble, ByVal fieldVariables As SolutionVariableCollection) As Double?

        ' The point is located in the mesh using the element bounding boxes. The result stays
        ' Nothing if no element contains the point.
        Dim findElement As New GlobalToElementCoordinates(Mesh, AABBs())
        Interpolate = Nothing
        If findElement.Find(point) Then
            Dim e = Element(findElement.ElemId)
            Dim lpt = findElement.ElementCoordinates

            ' N is filled with shape function values at the local coordinates. Entries 1 to Etype
            ' line up with the element's local nodes.
            Dim N(e.Etype) As Double

            e.ShapeFunctions(lpt.X, lpt.Y, lpt.Z, N)

            ' The result is the sum of nodal values times shape functions. For example, on a
            ' 2-node line at its midpoint, N = 0.5 and 0.5, so nodal values 10 and 20 give 15. A
            ' missing value on any node returns Nothing.
            Interpolate = 0
            For i = 1 To e.Etype

                Dim val As Double = fieldVariables.NodeOrElementValue(Me, fieldVariableId, SolutionVariableCollection.FieldVariableThingType.NodeValues, e.ElemId, i)
                If val = 1.0633823966279327E+37 Then
                    Return Nothing
                End If
                Dim value2 As Double = val * N(i)
                Interpolate += value2
            Next


        End If

    End Function

    Public Function ElementVolume(ByVal ElemID As Integer, ByVal pose As ElementPose, Optional ByVal deformed As Boolean = False) As Double

        Dim thisElement = Element(ElemID)
        Dim prop = thisElement.MaterialNeverNone

        ' When no pose is given, poses are computed for all elements and only this element's is
        ' used, which costs more than passing one in.
        If pose Is Nothing Then pose = ElementPoses(Nothing, Nothing)(ElemID)

        Dim coordinates As VectorDouble() = DeformedElementCoordinates(thisElement, deformed, pose)

        With thisElement

            If .IsFlat() Then

                ' For flat elements, axisymmetric models integrate the circumference term, 2D
                ' models integrate area (times thickness except in 2D Helmholtz acoustics), and 3D
                ' models treat the element as a curved shell.
                If IsAxisymmetric() Then
                    Return .IntegrateMatrix(New IntegrandMatrixCircumference(thisElement, coordinates), False,
                        coordinates, False)(1, 1)
                ElseIf Is2D() Then
                    If AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Then
                        Return .IntegrateMatrix(New IntegrandMatrixOne(), False, coordinates, False)(1, 1)
                    Else
                        Return .IntegrateMatrix(New IntegrandMatrixOne(), False, coordinates, False)(1, 1) * prop.CalcProp(MaterialProp.Thickness, False)
                    End If

                ElseIf Is3D() Then
                    Using shell As CurvedShell = CurvedShell.Create(thisElement, pose, coordinates)
                        Return shell.Volume()
                    End Using
                End If

            ElseIf .IsLine Then
                ' Line elements give length times the area returned for face 2.
                Return .Length(coordinates) * .AreaOfFace(2, pose, Nothing)

            ElseIf .IsVolume Then
                Return .IntegrateMatrix(New IntegrandMatrixOne(), False, coordinates, False)(1, 1)

            Else
                ' Any element kind not handled above throws.
                Throw New Exception("E121412")
            End If

        End With

    End Function

    ''' <summary>
    ''' Convenience overload that computes all poses just to get this element's pose, with
    ''' undeformed coordinates.
    ''' </summary>
    Public Function ElementVolumeSlow(ByVal ElemID As Integer) As Double
        Return ElementVolume(ElemID, ElementPoses(Nothing, Nothing)(ElemID), False)
    End Function

    Public Function FaceArea(ByVal faceId As AFace, ByVal deformed As Boolean, ByVal pose As ElementPose) As Double

        ' Coordinates are deformed or undeformed according to the flag, and the face's area comes
        ' from the owning element.
        Dim thisElement = Element(faceId.ElemID)
        Dim coordinates As VectorDouble() = DeformedElementCoordinates(thisElement, deformed, pose)
        Return thisElement.AreaOfFace(faceId.FaceID, pose, coordinates)

    End Function

    Public ReadOnly Property FieldVariableGroup As IFieldVariableGroup
        Get
            ' The group is picked once and cached: time steps if there are any, otherwise modes,
            ' otherwise a simple wrapper over FieldVariables. InstallSimpleFieldVariables clears
            ' the cache.
            If _FieldVariableGroup Is Nothing Then
                If TimeSteps.Count > 0 Then
                    _FieldVariableGroup = TimeSteps
                ElseIf Modes.Count > 0 Then
                    _FieldVariableGroup = Modes
                Else
                    _FieldVariableGroup = New SolutionVariableGroupSimple(FieldVariables)
                End If
            End If
            Return _FieldVariableGroup

        End Get

    End Property

    Public Sub InstallSimpleFieldVariables(ByVal fieldVariables As SolutionVariableCollection)

        ' The collection's precision must match this solution's precision, otherwise the call
        ' throws before anything is changed.
        If fieldVariables.DoublePrecision <> ThisSolutionDoublePrecision Then
            Throw New Exception("E978296")
        End If

        ' Clearing the cache and replacing Modes and TimeSteps with empty collections makes the
        ' next FieldVariableGroup read pick the simple wrapper over the new FieldVariables.
        _FieldVariableGroup = Nothing
        Me.FieldVariables = fieldVariables
        Modes = New ModeCollection(ThisSolutionDoublePrecision)
        TimeSteps = New TimeStepCollection(ThisSolutionDoublePrecision)

    End Sub

    ''' <summary>
    ''' Returns the ordinate plus the scaled real displacement plus the scaled imaginary
    ''' displacement. Missing values count as zero. Example: ordinate 10, real 0.2 with factor 5,
    ''' imaginary 0.1 with factorImaginary 2 gives 10 + 1 + 0.2 = 11.2.
    ''' </summary>
    Private Function Deform(ByVal nodeId As Integer, ByVal fieldVariable As FieldVariableType, ByVal fieldVariableImaginary As FieldVariableType, ByVal ordinate As Double, ByVal factor As Double, ByVal factorImaginary As Double) As Double
        Dim displacement As Double = FieldVariableGroup.ActiveFieldVariables.NodeValue(fieldVariable, nodeId)
        If displacement <> 1.0633823966279327E+37 Then
            displacement *= factor
        Else
            displacement = 0
        End If
        Dim displacementImaginary As Double = FieldVariableGroup.ActiveFieldVariables.NodeValue(fieldVariableImaginary, nodeId)
        If displacementImaginary <> 1.0633823966279327E+37 Then displacement += displacementImaginary * factorImaginary
        Return ordinate + displacement
    End Function

    Private Function SuperDeformOneNode(ByVal nodeId As Integer) As VectorDouble

        ' Starts from the mesh position. Open cracks and exploded view exclude each other, and
        ' open cracks take precedence. Cluster expansion and deformation are then added on top of
        ' either.
        SuperDeformOneNode = Mesh.Coordinates(nodeId)

        If CommonCode.UIState.OpenCracks Then
            Dim displacement As VectorDouble
            Dim displacementNo As Integer
            ' Each connected element contributes half the vector from the node to that element's
            ' node centroid, and the contributions are averaged. Example: node at the origin with
            ' centroids (2,0,0) and (0,2,0) moves to (0.5,0.5,0).
            For Each ElemID In Mesh.ElementsConnectedToNode(nodeId)
                Dim etype = Mesh.Element(ElemID).EType
                'Don't open up a crack for spring pairs.
                If etype <> 2 OrElse (Not Element(ElemID).IsSixDofSpring AndAlso Not Element(ElemID).IsGap()) Then
                    Dim coordinates As VectorDouble = Nothing
                    For i = 1 To etype
                        coordinates.X += Mesh.X(ElementNode(ElemID, i)) / etype
                        coordinates.Y += Mesh.Y(ElementNode(ElemID, i)) / etype
                        coordinates.Z += Mesh.Z(ElementNode(ElemID, i)) / etype
                    Next
                    displacement = displacement.Plus((coordinates.Minus(SuperDeformOneNode)).Times(0.5))
                    displacementNo += 1
                End If
            Next
            If displacementNo > 0 Then
                SuperDeformOneNode = SuperDeformOneNode.Plus(displacement.Times(1 / displacementNo))
            End If
        ElseIf CommonCode.UIState.ExplodedView Then
            ' The exploder is created on first use and reused afterwards. ExplodedViewFactor is a
            ' percentage of each node's explode vector.
            If Exploder Is Nothing Then
                Exploder = New ExplodedView(Mesh, Me)
            End If
            Dim explodeDistance = Exploder.NodeVector(nodeId)
            SuperDeformOneNode = Mesh.Coordinates(nodeId).Plus(explodeDistance.Times(CommonCode.UIState.ExplodedViewFactor / 100))
        End If

        If ClusterExpander.Has() Then
            SuperDeformOneNode = SuperDeformOneNode.Plus(ClusterExpander.Delta(nodeId))
        End If

        'deformed view.
        If DeformXFieldVariable > FieldVariableType.Nothing Then
            ' Each axis is deformed independently, using the active field variables and the global
            ' deform factors.
            SuperDeformOneNode.X = Deform(nodeId, _DeformXFieldVal, _DeformXImaginaryFieldVal, SuperDeformOneNode.X, DeformFactor, DeformFactorImaginary)
        End If
        If DeformYFieldVariable > FieldVariableType.Nothing Then
            SuperDeformOneNode.Y = Deform(nodeId, _DeformYFieldVal, _DeformYImaginaryFieldVal, SuperDeformOneNode.Y, DeformFactor, DeformFactorImaginary)
        End If
        If DeformZFieldVariable > FieldVariableType.Nothing Then
            SuperDeformOneNode.Z = Deform(nodeId, _DeformZFieldVal, _DeformZImaginaryFieldVal, SuperDeformOneNode.Z, DeformFactor, DeformFactorImaginary)
        End If


    End Function

    Private Function GetDeformedCoordinates(ByVal nodeId As Integer) As VectorDouble
        ' On first call every node's display position is computed and stored. Later calls return
        ' the stored array until it is cleared. Arrays are 1-based, so index 0 is unused.
        If DeformedCoordinates Is Nothing Then
            ReDim DeformedCoordinates(NumNodes)
            For i = 1 To NumNodes
                DeformedCoordinates(i) = SuperDeformOneNode(i)
            Next
        End If
        Return DeformedCoordinates(nodeId)

    End Function

    Public Function OffsetBeamDeltaDueToRotation(ByVal thisElement As ElementWrapper, ByVal useDeformFactor As Boolean, ByRef rotations As VectorDouble()) As VectorDouble()
        'Returns deformed rotations and offsetDeltas.
        rotations = FieldVariableGroup.ActiveFieldVariables.NodeRotations(thisElement, 0)


        ' Rotations are returned through the ByRef argument. With useDeformFactor they are scaled
        ' by DeformFactor for display before the offset deltas are computed.
        If useDeformFactor Then
            For i = 1 To thisElement.Etype
                rotations(i) = rotations(i).Times(DeformFactor)
            Next
        End If

        Dim offsetDeltas(3) As VectorDouble

        ' The element's pose is taken from the display cache.
        Return ElementMatrices.BeamOffsetCouplingApply(offsetDeltas, rotations, DisplayCache.Pose(thisElement.ElemId))


    End Function

    Public ReadOnly Property NodeCoordinatesDisplayAreDeformed As Boolean
        Get
            ' Deformed display coordinates are used only when deformation is enabled and at least
            ' one of the moving effects is active.
            Return DeformEnabled AndAlso (ClusterExpander.Has() OrElse IsDeformed OrElse CommonCode.UIState.OpenCracks OrElse CommonCode.UIState.ExplodedView)
        End Get
    End Property

    'When panning, zooming and rotating.
    Public ReadOnly Property NodeCoordinatesDisplay(ByVal nodeId As Integer) As VectorDouble
        Get
            ' Panning and zooming read the same cached deformed positions that rendering converts
            ' to single precision.
            If NodeCoordinatesDisplayAreDeformed Then
                Return GetDeformedCoordinates(nodeId)
            Else
                Return Mesh.Coordinates(nodeId)
            End If
        End Get
    End Property

    'When rendering in D3D.
    Public ReadOnly Property NodeCoordinatesSingle(ByVal nodeId As Integer) As SlimDX.Vector3
        Get
            Return AllNodeCoordinatesSingle()(nodeId)
        End Get
    End Property

    Public Function AllNodeCoordinatesSingle() As SlimDX.Vector3()
        ' Same condition as NodeCoordinatesDisplayAreDeformed. Separate lazily built caches are
        ' kept for deformed and undeformed positions, so switching between them does not rebuild
        ' an array that already exists.
        If DeformEnabled AndAlso (ClusterExpander.Has() OrElse IsDeformed OrElse CommonCode.UIState.OpenCracks OrElse CommonCode.UIState.ExplodedView) Then
            If DeformedCoordinatesSingle Is Nothing Then
                ReDim DeformedCoordinatesSingle(NumNodes)
                For i = 1 To NumNodes
                    ' Built from GetDeformedCoordinates, so the double precision cache is filled
                    ' first if needed.
                    DeformedCoordinatesSingle(i) = GetDeformedCoordinates(i).ToVector3
                Next
            End If
            Return DeformedCoordinatesSingle
        Else
            If UnDeformedCoordinatesSingle Is Nothing Then
                ReDim UnDeformedCoordinatesSingle(NumNodes)
                For i = 1 To NumNodes
                    UnDeformedCoordinatesSingle(i) = Mesh.Coordinates(i).ToVector3
                Next
            End If
            Return UnDeformedCoordinatesSingle
        End If
    End Function

    Public Function RotatedConstraintsInitialConditions(ByVal poses As List(Of ElementPose)) As RotatedConstraintCombiner


        Dim combine As New RotatedConstraintCombiner

        ' Initial-condition items are applied first, then the regular items at time 0, all into
        ' one combiner.
        For Each item In InitialConditions.SelectionProperties.UnsuppressedItems()
            item.ApplyRotatedConstraint(Me, combine, Nothing, Nothing, poses, 0)
        Next
        For Each item In SelectionProperties.UnsuppressedItems()
            item.ApplyRotatedConstraintsAtTime(Me, combine, 0, poses)
        Next

        Return combine

    End Function


    Public Function ApplyMpcs() As MpcCombiner

        Dim mpcs As New MpcCombiner

        SelectionProperties.ApplyMpcs(Me, mpcs)
        Return mpcs

    End Function

    Public Function ApplyMpcsAtTime(ByVal time As Double) As MpcCombiner

        Dim mpcs As New MpcCombiner

        ' Initial-condition MPCs are added only when time is exactly 0. Regular MPCs are always
        ' added for the given time.
        If time = 0 Then InitialConditions.SelectionProperties.ApplyMpcs(Me, mpcs)
        SelectionProperties.ApplyMpcsAtTime(Me, mpcs, time)
        Return mpcs

    End Function

    Public ReadOnly Property Element(ByVal ElemID As Integer) As ElementWrapper
        Get
            ' A new wrapper is created on every access, so callers that use an element repeatedly
            ' keep it in a local variable.
            Return New ElementWrapper(Me, Mesh.Element(ElemID), ElemID)
        End Get
    End Property

    Public Function DofsForSolver(ByVal poses As List(Of ElementPose)) As IEnumerable(Of NodeAndDof)

        ' The dictionary is used as a set: assigning 0 to a key that is already present leaves a
        ' single entry, so DOFs found by several sources are kept once.
        Dim dofs As New Dictionary(Of NodeAndDof, Integer)

        For ElemID = 1 To NumElements
            Dim thisElement As ElementWrapper = Element(ElemID)
            Dim dofsForEtype As IList(Of PointLoad.PointLoadType) = thisElement.Dofs
            For i = 1 To thisElement.Etype
                For Each Dof In dofsForEtype
                    dofs(New NodeAndDof(thisElement(i), Dof)) = 0
                Next
            Next
        Next


        ' DOFs referenced by constraint equations, masses (translations only) and node-surface
        ' couplings are added even if no element supplies them.
        For Each spc As spConstraintEquation In SelectionProperties.UnsuppressedItems(Of spConstraintEquation)
            Dim comb As New MpcCombiner
            spc.ApplyMpcs(Me, comb, poses)
            For Each nodeDof In comb.GetDofs
                dofs(nodeDof) = 0
            Next
        Next

        For Each mass In SelectionProperties.UnsuppressedItems(Of spMass)
            For Each nodeId As Integer In NamedSelections.NodesInSelection(Me, False, mass.GetNamedSelection)
                For Each Dof In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
                    dofs(New NodeAndDof(nodeId, Dof)) = 0
                Next
            Next
        Next

        For Each coupling In SelectionProperties.UnsuppressedItems(Of spNodeSurfaceCoupling)
            If coupling.Valid(Me) Then    'Can be invalid if the face is not on the current side of the symmetry cutting plane.
                Dim nodeIdN = coupling.TheNodeId
                Dim nodeId As Integer = CInt(nodeIdN)
                For Each mpc In coupling.GenerateMpcs(Me, poses)
                    dofs(mpc.CondensedTerm.NodeDof) = 0
                    For Each retainedTerm In mpc.RetainedTerms
                        dofs(retainedTerm.NodeDof) = 0
                    Next
                Next
            End If
        Next

        'Filter for only active.
        Dim answer As New List(Of NodeAndDof)
        Dim activeDofs = Me.ValidDofs

        ' Only DOFs allowed by the analysis type are returned. For example, in a static
        ' axisymmetric analysis any RotZ entry is dropped.
        For Each Item In dofs.Keys
            If activeDofs.Contains(Item.Dof) Then answer.Add(Item)
        Next

        Return answer

    End Function

    Public Function ValidDofs() As IList(Of PointLoad.PointLoadType)

        Dim answer As New List(Of PointLoad.PointLoadType)
        Select Case AnalysisType
            Case AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.NonlinearDynResp3D
                answer.Add(PointLoad.PointLoadType.DisplX)
                answer.Add(PointLoad.PointLoadType.DisplY)
                answer.Add(PointLoad.PointLoadType.DisplZ)
                answer.Add(PointLoad.PointLoadType.RotX)
                answer.Add(PointLoad.PointLoadType.RotY)
                answer.Add(PointLoad.PointLoadType.RotZ)
            Case AnalysisTypeType.MinCode, AnalysisTypeType.DynResp2D
                answer.Add(PointLoad.PointLoadType.DisplX)
                answer.Add(PointLoad.PointLoadType.DisplY)
                answer.Add(PointLoad.PointLoadType.RotZ)
            Case AnalysisTypeType.StaticAxi, AnalysisTypeType.DynRespAxi
                answer.Add(PointLoad.PointLoadType.DisplX)
                answer.Add(PointLoad.PointLoadType.DisplY)
            Case AnalysisTypeType.Static3D
                answer.Add(PointLoad.PointLoadType.DisplX)
                answer.Add(PointLoad.PointLoadType.DisplY)
                answer.Add(PointLoad.PointLoadType.DisplZ)
                answer.Add(PointLoad.PointLoadType.RotX)
                answer.Add(PointLoad.PointLoadType.RotY)
                answer.Add(PointLoad.PointLoadType.RotZ)
                answer.Add(PointLoad.PointLoadType.ElectricPotential)
            Case AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D
                answer.Add(PointLoad.PointLoadType.Pressure)
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                answer.Add(PointLoad.PointLoadType.Temperature)
            Case AnalysisTypeType.DCCurrent3D
                answer.Add(PointLoad.PointLoadType.ElectricPotential)
            Case AnalysisTypeType.Nonlinear3D
                answer.Add(PointLoad.PointLoadType.DisplX)
                answer.Add(PointLoad.PointLoadType.DisplY)
                answer.Add(PointLoad.PointLoadType.DisplZ)
            ' This analysis type gives an empty list, so DofsForSolver returns no DOFs. Analysis
            ' types not listed throw.
            Case AnalysisTypeType.MaxCode

            Case Else
                Throw New Exception("E235253")

        End Select

        Return answer

    End Function

    Public Sub RemoveGeometryLinks(ByVal geomIdsToRemove As DelegateIntegerToBoolean)

        ' Iterating from the last index down keeps the indices of components not yet visited valid
        ' while components are deleted.
        For i = Components.Count - 1 To 0 Step -1
            If geomIdsToRemove(Components.LinkedGeomId(i)) Then
                DeleteComponent(i)
            End If
        Next

        ' Named selections tied to the removed geometry ids are deleted after the components.
        NamedSelections.DeleteByGeomId(geomIdsToRemove, Me)

    End Sub

    Public Sub SelectNodesByFormula(ByVal lhsText As String, ByVal rhsText As String, ByVal positionUnit As UnitClass)

        ' The previous selection is cleared and the selection type switched to nodes before
        ' matching.
        ClearSelection()
        NamedSelections.CurrentType(CommonCode.Project.ActiveModel()) = SelectionType.Nodes

        Dim variables = {"x", "y", "z"}
        Dim lhs As New MathExpression(lhsText, variables)
        Dim rhs As New MathExpression(rhsText, variables)

        For n = 1 To NumNodes

            Dim pt As VectorDouble = Mesh.Coordinates(n)
            ' Coordinates are converted to user units first, so the formulas are written in the
            ' units the user sees.
            pt.X = positionUnit.ConvertToUser(pt.X)
            pt.Y = positionUnit.ConvertToUser(pt.Y)
            pt.Z = positionUnit.ConvertToUser(pt.Z)
            ' A node is selected only when lhs is strictly less than rhs. For example, lhs "x" and
            ' rhs "10" selects nodes with x below 10 user units.
            If lhs.Evaluate(New Double() {pt.X, pt.Y, pt.Z}) < rhs.Evaluate(New Double() {pt.X, pt.Y, pt.Z}) Then
                NodeSelected(n) = True
            End If

        Next

    End Sub

End Class
