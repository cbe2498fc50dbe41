' Turns an angular velocity, read from XML, into centrifugal loading on the whole model: nodal
' forces for static and nonlinear runs, and spin-softening matrices for eigen and buckling runs.
' ApplyLoads, ApplyLoadsAtTime and BeamLoadCorrection first cache the evaluated angular velocity
' in QuickAngVel, plus the other centrifugal load's velocity for an "outer" load.
' LinearAcceleration and the beam per-length closure read those cached fields, so the caching must
' come first. Apply loops over elements and picks membrane, volume, shell or beam integration,
' then adds forces from every lumped nodal mass. ManagerTreeNode checks how many centrifugal loads
' exist and that exactly one of a pair is outer.
Imports Bridador.Common

Class spCentrifugal
    Inherits SelectionPropertyBase0
    Implements IBeamLoadable

    ''' <summary>
    ''' Only one component is meant to carry a value; Axis picks the first component that is nonzero
    ''' or not constant, checking X before Y before Z.
    ''' </summary>
    Private AngularVelocity As LoadVector
    ''' <summary>
    ''' When set, LinearAcceleration adds a coupling term built from this load's velocity and the
    ''' other centrifugal load's velocity.
    ''' </summary>
    Private IsOuter As Boolean

    ''' <summary>
    ''' Used by DeepCopyDerivedOnce with Nothing, since the copy takes its values straight from the
    ''' original.
    ''' </summary>
    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' WriteLimlFile writes this attribute only when the flag is true.
        IsOuter = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("outer", ""))
        ' The navigator steps into the child element for parsing and then returns to the parent,
        ' so the caller's iterator is left where it was.
        If xpiter.Current.MoveToChild("angularvelocity", "") Then
            AngularVelocity = New LoadVector(QuantityType.AngularVelocity, xpiter, 0, 0, 0)
            xpiter.Current.MoveToParent()
        End If
    End Sub


    ''' <summary>
    ''' The vector is deep-copied so later edits to the copy leave the original's formulas
    ''' unchanged.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim x As New spCentrifugal(Nothing)
        x.AngularVelocity = AngularVelocity.DeepCopy()
        x.IsOuter = IsOuter
        Return x
    End Function

    ''' <summary>
    ''' Both constants go to ComponentErrorCheck: time-dependent formulas pass if the caller allows
    ''' them, and position-dependent ones are always flagged.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = False


    ''' <summary>
    ''' Collects the lumped nodal masses from all selection properties and builds a 3x3 diagonal
    ''' matrix for each node that carries solver dofs. It turns each one into spin softening, then
    ''' adds it as stiffness for Eigen3D or, negated, as the mass matrix for Buckling3D.
    ''' </summary>
    Public Sub AddSpinSofteningMatrixPointMass(ByVal model As ModelData, ByVal matrices As ILoadable, ByVal numNodes As Integer, ByVal poses As List(Of ElementPose))
        Dim mass = New LoadableVector(New GeneralDofKnower(numNodes, PointLoad.PointLoadType.DisplX), model.IsAxisymmetric(), True)
        ' Only the mass slot is filled; the DisplX entry of each node then holds that node's
        ' lumped mass.
        model.SelectionProperties.ApplyMatrices(model, Nothing, mass, Nothing, poses)
        Dim m As ElementMatrix
        'Find nodes with a mass
        Dim hasMass(numNodes) As Boolean
        For Each node In model.DofsForSolver(poses)
            ' Solver dofs whose node id lies beyond numNodes are ignored, so the array index stays
            ' in range.
            If node.NodeId <= numNodes Then hasMass(node.NodeId) = True
        Next
        For i = 1 To numNodes
            If hasMass(i) Then
                m = New ElementMatrix(3, i, {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ})
                For Each k In m.Dofs
                    ' The same nodal mass goes on the X, Y and Z diagonal, giving an isotropic
                    ' point mass before conversion.
                    m.Value(1, k, 1, k) = mass.Vector(i, PointLoad.PointLoadType.DisplX)
                Next
                ConvertMassToSpinSoftening(m)
                ' For any other analysis type the converted matrix is built but applied nowhere.
                If model.AnalysisType = AnalysisTypeType.Eigen3D Then
                    matrices.ApplyStiffnessMatrix(m)
                ElseIf model.AnalysisType = AnalysisTypeType.Buckling3D Then
                    m.InternalMatrix.MultiplyByScalar(-1)
                    matrices.ApplyMassMatrix(m)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Chooses a mass matrix by element kind and converts it to spin softening. The result is added
    ''' into the element's stress-stiffness matrix.
    ''' </summary>
    Public Sub AddSpinSofteningElement(ByVal model As ModelData, ByVal thisElement As ElementWrapper, ByVal stressStiffnessMatrix As ElementMatrix, ByVal pose As ElementPose)
        Dim mm As ElementMatrix
        Dim material = thisElement.MaterialNeverNone()
        If thisElement.Shape = ShapeType.LINE2 Then
            If thisElement.Truss Or material.IsSpring6DofSpringDamperGap Then
                ' Truss or spring elements with other mechanical types leave mm as Nothing, so
                ' they add nothing below.
                If material.MechanicalType = MaterialTypeType.Isotropic Or material.MechanicalType = MaterialTypeType.TensionOnly Then
                    mm = ElementMatrices.MassMatrix3dTruss(thisElement, material)
                End If
            Else
                mm = ElementMatrices.MassMatrix3dBeam(thisElement, material, pose)
            End If
        ElseIf thisElement.IsFlat Then
            ' The shell helper is disposed as soon as its 6-dof mass matrix has been read.
            Using ds = CurvedShell.Create(thisElement, pose, Nothing)
                mm = ds.MassMatrix6Dof()
            End Using
        Else
            ' Density is taken as constant over the element, because the lambda ignores its
            ' position arguments.
            mm = ElementMatrices.MassConsistentSolid(thisElement, Function(a, b, c) material.Prop(MaterialProp.FirstDensity), 3)
        End If

        If mm IsNot Nothing Then
            ConvertMassToSpinSoftening(mm)
            stressStiffnessMatrix.AddMatrix(mm)
        End If
    End Sub

    ''' <summary>
    ''' Scales each same-direction translational entry between nodes i and k by w = -|omega|^2 and
    ''' zeroes the direction along the axis. For example, omega = 10 rad/s about Z gives w = -100,
    ''' so an XX entry of 2 becomes -200 and the ZZ entry becomes 0. Entries coupling different
    ''' directions stay as they are.
    ''' </summary>
    Private Sub ConvertMassToSpinSoftening(ByVal spinSofteningMatrix As ElementMatrix)
        ' In VB exponentiation binds tighter than unary minus, so w is the negated square, always
        ' zero or negative.
        Dim w = -AngularVelocity.NativeTimeless.Magnitude() ^ 2
        Dim innerIndexMin As Integer
        For i = 1 To spinSofteningMatrix.NumberOfNodes
            ' With symmetry enforced only the upper triangle, k >= i, is written, which keeps each
            ' stored pair from being scaled twice.
            If spinSofteningMatrix.EnforcingSymmetry Then
                innerIndexMin = i
            Else
                innerIndexMin = 1
            End If

            For k = innerIndexMin To spinSofteningMatrix.NumberOfNodes
                Select Case Axis
                    Case AxisType.X
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplX, k, PointLoad.PointLoadType.DisplX) = 0
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplY, k, PointLoad.PointLoadType.DisplY) *= w
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplZ, k, PointLoad.PointLoadType.DisplZ) *= w
                    Case AxisType.Y
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplX, k, PointLoad.PointLoadType.DisplX) *= w
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplY, k, PointLoad.PointLoadType.DisplY) = 0
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplZ, k, PointLoad.PointLoadType.DisplZ) *= w
                    Case AxisType.Z
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplX, k, PointLoad.PointLoadType.DisplX) *= w
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplY, k, PointLoad.PointLoadType.DisplY) *= w
                        spinSofteningMatrix.Value(i, PointLoad.PointLoadType.DisplZ, k, PointLoad.PointLoadType.DisplZ) = 0
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Pass one adds element body loads over all elements; pass two adds forces from lumped nodal
    ''' masses. Both read QuickAngVel, so a public entry point must have cached it first.
    ''' </summary>
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures As Double(), ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' 60 slots, 1 to 60, hold three forces for up to 20 nodes.
        Dim loadVector(60) As Double
        For elementIndex = 1 To model.NumElements
            Dim thisElement = model.Element(elementIndex)
            Dim material = thisElement.MaterialNeverNone
            ' Reallocating gives each element a zeroed buffer; the membrane routine adds into it
            ' with +=, so stale values would otherwise carry over.
            ReDim loadVector(60)

            Dim loadVectorOneElement As Double() = Nothing
            ' In 2D and axisymmetric models only flat and beam elements get an element load;
            ' others keep a zero buffer and apply zero forces.
            If model.Is2D Or model.IsAxisymmetric Then
                If thisElement.IsFlat Then
                    CentrifugalLoadVectorMembrane(thisElement, loadVector, material, model.IsAxisymmetric, Axis, QuickAngVel.Magnitude)
                ElseIf thisElement.Shape = ShapeType.LINE2 And Not material.IsSpring6DofSpringDamperGap Then
                    loadVectorOneElement = CentrifugalLoadVectorBeam3d(model, thisElement, material, thisElement.GetAllCoordinatesNonDeformed(Nothing), poses(elementIndex))
                End If
            Else
                ' 3D loads use deformed coordinates, so under nonlinear analysis the load follows
                ' the current shape.
                Dim xyz = thisElement.DeformedCoordinates(displacements)
                If thisElement.IsVolume Then
                    ' The integrated force comes back as a column, copied into the
                    ' three-forces-per-node layout.
                    Dim F = thisElement.IntegrateMatrix(New IntegrandCentrifugalForce(thisElement, xyz, material.Prop(MaterialProp.FirstDensity), AddressOf LinearAcceleration), False, xyz, False)
                    For i = 1 To thisElement.Etype * 3
                        loadVector(i) = F(i, 1)
                    Next
                ElseIf thisElement.IsFlat Then
                    Using ds = CurvedShell.Create(thisElement, poses(elementIndex), Nothing)
                        ' LinearAcceleration points toward the axis, so negating it gives the
                        ' outward centrifugal body force.
                        loadVectorOneElement = ds.BodyForceLoadVector(Nothing, Function(position) LinearAcceleration(position).Times(-1))
                    End Using
                ElseIf thisElement.Shape = ShapeType.LINE2 And Not material.IsSpring6DofSpringDamperGap Then
                    loadVectorOneElement = CentrifugalLoadVectorBeam3d(model, thisElement, material, xyz, poses(elementIndex))
                End If
            End If

            ' Beam and shell results are 6-dof vectors and go through the 6-dof helper; otherwise
            ' node i takes entries i*3-2 to i*3, so node 2 reads entries 4, 5 and 6.
            If loadVectorOneElement IsNot Nothing Then
                ElementMatrices.ApplyLoadVector6Dof(thisElement, AddressOf equations.ApplyLoad, loadVectorOneElement)
            Else
                For i = 1 To thisElement.Etype
                    equations.ApplyLoad(thisElement(i), PointLoad.PointLoadType.ForceX, loadVector(i * 3 - 2))
                    equations.ApplyLoad(thisElement(i), PointLoad.PointLoadType.ForceY, loadVector(i * 3 - 1))
                    equations.ApplyLoad(thisElement(i), PointLoad.PointLoadType.ForceZ, loadVector(i * 3))
                Next
            End If
        Next

        ' Same mass gathering as AddSpinSofteningMatrixPointMass; each node's lumped mass m gets
        ' the force m*omega^2*r.
        Dim mass = New LoadableVector(New GeneralDofKnower(model.NumNodes, PointLoad.PointLoadType.DisplX), model.IsAxisymmetric(), True)
        model.SelectionProperties.ApplyMatrices(model, Nothing, mass, Nothing, poses)
        For i = 1 To model.NumNodes
            Dim m = mass.Vector(i, PointLoad.PointLoadType.DisplX)

            ' In 2D the force uses the in-plane coordinate at right angles to the axis; for
            ' example, about Z with m = 2, omega = 3 and x = 0.5, ForceX = 2*9*0.5 = 9.
            If model.Is2D Then
                Select Case Axis
                    Case AxisType.X
                        equations.ApplyLoad(i, PointLoad.PointLoadType.ForceY, m * QuickAngVel.Magnitude ^ 2 * model.Mesh.Y(i))
                    Case AxisType.Y
                        equations.ApplyLoad(i, PointLoad.PointLoadType.ForceX, m * QuickAngVel.Magnitude ^ 2 * model.Mesh.X(i))
                    Case AxisType.Z
                        equations.ApplyLoad(i, PointLoad.PointLoadType.ForceX, m * QuickAngVel.Magnitude ^ 2 * model.Mesh.X(i))
                        equations.ApplyLoad(i, PointLoad.PointLoadType.ForceY, m * QuickAngVel.Magnitude ^ 2 * model.Mesh.Y(i))
                End Select
            ElseIf model.IsAxisymmetric Then
                ' Axisymmetric models only load for a Y axis, giving a radial X force; other axes
                ' add nothing.
                Select Case Axis
                    Case AxisType.Y
                        equations.ApplyLoad(i, PointLoad.PointLoadType.ForceX, m * QuickAngVel.Magnitude ^ 2 * model.Mesh.X(i))
                End Select
            Else
                ' Given displacements, the 3D position is moved to the current deformed location
                ' before the acceleration is found.
                Dim positionNow = model.Mesh.Coordinates(i)
                If displacements IsNot Nothing Then
                    positionNow.X += displacements(i, PointLoad.PointLoadType.DisplX)
                    positionNow.Y += displacements(i, PointLoad.PointLoadType.DisplY)
                    positionNow.Z += displacements(i, PointLoad.PointLoadType.DisplZ)
                End If

                Dim linAccel = LinearAcceleration(positionNow)
                ' Force is -m times the inward acceleration, so it points away from the axis.
                Dim forceVector = linAccel.Times(-m)
                equations.ApplyLoad(i, PointLoad.PointLoadType.ForceX, forceVector.X)
                equations.ApplyLoad(i, PointLoad.PointLoadType.ForceY, forceVector.Y)
                equations.ApplyLoad(i, PointLoad.PointLoadType.ForceZ, forceVector.Z)
            End If
        Next
    End Sub

    Private QuickAngVel As VectorDouble
    Private QuickAngVelOther As VectorDouble
    ''' <summary>
    ''' Returns omega x (omega x r), the acceleration toward the axis. For omega = (0,0,2) and r =
    ''' (1,0,0), omega x r = (0,2,0) and the result is (-4,0,0), which is -omega^2 times r. An outer
    ''' load also adds 2*omega x (omegaOther x r).
    ''' </summary>
    Public Function LinearAcceleration(ByVal position As VectorDouble) As VectorDouble
        Dim innerTerm = QuickAngVel.Cross(position)
        Dim linAccel = QuickAngVel.Cross(innerTerm)
        If IsOuter Then
            linAccel = linAccel.Plus(QuickAngVel.Cross(QuickAngVelOther.Cross(position)).Times(2))
        End If
        Return linAccel
    End Function

    ''' <summary>
    ''' Returns the first unsuppressed centrifugal load other than this one, or Nothing when none
    ''' exists.
    ''' </summary>
    Public Function OtherCentrifugal(ByVal selectionproperties As SelectionPropertyCollection) As spCentrifugal
        For Each sp In selectionproperties.UnsuppressedItems(Of spCentrifugal)()
            If sp IsNot Me Then
                Return sp
            End If
        Next
        Return Nothing
    End Function

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures As Double(), ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' Nothing for time makes SetQuickAngularVelocities use the timeless values.
        SetQuickAngularVelocities(model, Nothing)
        Apply(model, equations, nodalTemperatures, displacements, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures As Double(), ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        SetQuickAngularVelocities(model, time)
        Apply(model, equations, nodalTemperatures, displacements, poses)
    End Sub
    ''' <summary>
    ''' Evaluates the formulas once and stores the vectors, so per-point acceleration calls read
    ''' fixed values. QuickAngVelOther is cleared on each call, so a value from an earlier call
    ''' cannot carry over.
    ''' </summary>
    Private Sub SetQuickAngularVelocities(ByVal model As ModelData, ByVal time As Double?)
        QuickAngVel = If(time.HasValue, AngularVelocity.NativeAtTime(time.Value), AngularVelocity.NativeTimeless())
        QuickAngVelOther = Nothing
        If IsOuter Then
            Dim other = OtherCentrifugal(model.SelectionProperties)
            If other IsNot Nothing Then
                ' The other load is evaluated at the same time as this one, so both rotations
                ' match in transient runs.
                QuickAngVelOther = If(time.HasValue, other.AngularVelocity.NativeAtTime(time.Value), other.AngularVelocity.NativeTimeless())
            End If
        End If
    End Sub


    ''' <summary>
    ''' AddOffset shifts the passed coordinate array by the beam offset before integration, so the
    ''' caller's array is changed too.
    ''' </summary>
    Private Function CentrifugalLoadVectorBeam3d(ByVal model As ModelData, ByVal thisElement As ElementWrapper, ByVal material As MaterialProperties, ByVal deformedCoordinates() As VectorDouble, ByVal pose As ElementPose) As Double()
        thisElement.AddOffset(deformedCoordinates, pose)
        Dim loadVectorBeamElement = ElementMatrices.LoadVectorForcePerLengthLine(model, thisElement.ElemId, BeamForcePerLength(material), pose, deformedCoordinates, True)

        If IsOuter And thisElement.IsBeam Then
            QuickAngVel.Cross(QuickAngVelOther)
            ' The same condition is reported as a fatal error in ManagerTreeNode; here it stops
            ' the solve.
            If material.Prop(MaterialProp.FirstDensity) <> 0 Then
                Throw New Exception("Beam elements with non-zero density are not allowed with two " & DefaultNameShared & " loads.")
            End If
        End If

        Return loadVectorBeamElement
    End Function

    ''' <summary>
    ''' Mass per length is density times section area, and the closure captures it. For example,
    ''' density 7850 and area 0.001 give 7.85, and an acceleration of (-4,0,0) gives a force of
    ''' (31.4,0,0) per length.
    ''' </summary>
    Private Function BeamForcePerLength(ByVal material As MaterialProperties) As DelegateVectorToVector
        Dim density = material.Prop(MaterialProp.FirstDensity)
        Dim massPerLength = density * material.CalcProp(MaterialProp.Area)
        Return Function(position) LinearAcceleration(position).Times(-massPerLength)
    End Function


    ''' <summary>
    ''' Integrates rho*omega^2*r*N over the element with its Gauss points, scaled by thickness, jdet
    ''' and weight. Results go into the X and Y slots of loadVector, which the caller has zeroed.
    ''' </summary>
    Private Sub CentrifugalLoadVectorMembrane(ByVal thisElement As ElementWrapper, ByRef loadVector As Double(), ByVal material As MaterialProperties, ByVal isAxi As Boolean, ByVal rotationAxis As AxisType, ByVal angularSpeed As Double)
        Dim accelerationX As Double
        Dim accelerationY As Double
        Dim factor As Double
        Dim thickness As Double
        Dim jdet, its, Etas As Double
        Dim N(9), dNr(9), dNs(9) As Double
        Dim ReferenceCoordinates = thisElement.GetAllCoordinatesNonDeformed(Nothing)
        Dim inverseJacobianMatrix As LittleMatrix

        For GaussPoint As Integer = 1 To thisElement.IntegrationPoints(False, False).NumPoints

            its = thisElement.IntegrationPoints(False, False).R(GaussPoint)
            Etas = thisElement.IntegrationPoints(False, False).S(GaussPoint)

            thisElement.ShapeFunctions(its, Etas, 0, N)
            thisElement.ShapeFunctionDerivatives(its, Etas, 0, dNr, dNs, Nothing)
            ' For inverted elements the shape function values and derivatives are reordered to
            ' match the node order.
            If (thisElement.Inverted(Nothing)) Then
                thisElement.InvertNodeValues(N, ShapeType.None)
                thisElement.InvertNodeValues(dNr, ShapeType.None)
                thisElement.InvertNodeValues(dNs, ShapeType.None)

            End If

            ' This fills jdet and the inverse Jacobian from the undeformed coordinates, so the
            ' load does not follow deformation.
            ElementMatrices.Jacobian2D(dNr, dNs, jdet, ReferenceCoordinates, thisElement.Etype, inverseJacobianMatrix, thisElement.ElemId, Nothing)
            ElementMatrices.StrainDisplacementMatrixMembrane(thisElement, inverseJacobianMatrix, dNr, dNs, isAxi, N, thickness)

            ' For plane elements thickness is set from the material shell thickness at each Gauss
            ' point.
            If Not isAxi Then
                thickness = material.CalcProp(MaterialProp.shellthick1)
            End If

            accelerationX = 0
            accelerationY = 0

            ' An X force comes from rotation about Y, or about Z in a plane model; axisymmetric Z
            ' rotation gives none.
            If rotationAxis = AxisType.Y Or (rotationAxis = AxisType.Z And Not isAxi) Then
                accelerationX = 0
                For i = 1 To thisElement.Etype
                    accelerationX += N(i) * ReferenceCoordinates(i).X
                Next
                ' The interpolated x coordinate at the Gauss point becomes rho*omega^2*x.
                accelerationX = material.Prop(MaterialProp.FirstDensity) * angularSpeed ^ 2 * accelerationX
            End If


            ' And binds tighter than Or: this is (X and not axisymmetric) or (Z and not
            ' axisymmetric).
            If rotationAxis = AxisType.X And Not isAxi Or rotationAxis = AxisType.Z And Not isAxi Then
                accelerationY = 0
                For i = 1 To thisElement.Etype
                    accelerationY = accelerationY + N(i) * ReferenceCoordinates(i).Y
                Next
                accelerationY = material.Prop(MaterialProp.FirstDensity) * angularSpeed ^ 2 * accelerationY
            End If
            factor = thisElement.IntegrationPoints(False, False).Weight(GaussPoint)
            For i As Integer = 1 To thisElement.Etype

                ' Z slots (i*3) are never written, so membrane loads stay in-plane.
                loadVector(i * 3 - 2) += N(i) * factor * thickness * jdet * accelerationX
                loadVector(i * 3 - 1) += N(i) * factor * thickness * jdet * accelerationY
            Next
        Next GaussPoint
        ' Axisymmetric loads are scaled by 2*pi for a full revolution; (i-1)*3+1 and +2 are the
        ' same X and Y slots as above.
        If isAxi Then
            For i As Integer = 1 To thisElement.Etype
                loadVector((i - 1) * 3 + 1) *= 2 * Math.PI
                loadVector((i - 1) * 3 + 2) *= 2 * Math.PI
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    ''' <summary>
    ''' Shared so the beam-density exception can name the load without an instance.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "centrifugal force"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "centrifugal"
        End Get
    End Property

    ''' <summary>
    ''' Shows only the component for the current axis and lets the user pick X, Y or Z and the outer
    ''' flag. On OK all three components are reset and the edited value goes to the chosen axis.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And True
        Dim ui = New frmSelectionPropertyEditor
        ui.Text = DefaultName
        ui.Label4.Visible = False
        ui.cboNS.Visible = False
        Dim comps As New List(Of ILoadComponentEditor)
        comps.AddRange(AngularVelocity.UiEditControls(allowTimeDependence, False, False))
        ' Indexes are removed high first, so the lower index still points at the intended item;
        ' for Y, removing 2 and then 0 leaves only the Y editor.
        Select Case Axis
            Case AxisType.X
                comps.RemoveAt(2)
                comps.RemoveAt(1)
            Case AxisType.Y
                comps.RemoveAt(2)
                comps.RemoveAt(0)
            Case AxisType.Z
                comps.RemoveAt(1)
                comps.RemoveAt(0)
        End Select
        CType(comps(0), LoadComponentEditor).grpComponent.Text = "Angular velocity"
        ui.SetLoadComponents(New List(Of ILoadComponentEditor)(comps), False, Nothing)
        ui.pnlCheckboxes.SendToBack()
        ui.chk2.Text = "Outer (for static 3D with two rotations)"
        ui.chk2.Checked = IsOuter
        ui.pnlCheckboxes.Visible = True
        ui.chk1.Visible = False
        ui.chk2.Visible = True
        ui.chk3.Visible = False
        ui.Chk4.Visible = False
        ui.Chk5.Visible = False
        ui.Chk6.Visible = False

        ui.rdoSubType1.Text = "X"
        ui.rdoSubType2.Text = "Y"
        ui.rdoSubType3.Text = "Z"
        ui.rdoSubType1.Visible = True
        ui.rdoSubType2.Visible = True
        ui.rdoSubType3.Visible = True
        Select Case Axis
            Case AxisType.X
                ui.rdoSubType1.Checked = True
            Case AxisType.Y
                ui.rdoSubType2.Checked = True
            Case AxisType.Z
                ui.rdoSubType3.Checked = True
        End Select

        If CommonCode.UIState.ShowForm(ui, True, Nothing) = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            Dim axisNew As AxisType
            If ui.rdoSubType1.Checked Then
                axisNew = AxisType.X
            End If
            If ui.rdoSubType2.Checked Then
                axisNew = AxisType.Y
            End If
            If ui.rdoSubType3.Checked Then
                axisNew = AxisType.Z
            End If

            ' Resetting every component keeps only the chosen axis carrying a value, so Axis then
            ' reports the new choice.
            AngularVelocity(AxisType.X) = New LoadComponentFormula(QuantityType.AngularVelocity)
            AngularVelocity(AxisType.Y) = New LoadComponentFormula(QuantityType.AngularVelocity)
            AngularVelocity(AxisType.Z) = New LoadComponentFormula(QuantityType.AngularVelocity)
            ' The single remaining editor's value is stored under the chosen axis, even if that
            ' differs from the axis it was shown for.
            AngularVelocity(axisNew) = LoadVector.ComponentFromUI(QuantityType.AngularVelocity, ui.LoadControls(0), Nothing)
            IsOuter = ui.chk2.Checked
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Falls back to Z when neither X nor Y has a nonzero or varying component, including when all
    ''' components are zero.
    ''' </summary>
    Public ReadOnly Property Axis() As AxisType
        Get
            If CommonUtilities.NonZero(AngularVelocity.NativeXtimeless()) Or Not AngularVelocity(AxisType.X).IsConstantUniform() Then
                Return AxisType.X
            End If

            If CommonUtilities.NonZero(AngularVelocity.NativeYtimeless()) Or Not AngularVelocity(AxisType.Y).IsConstantUniform() Then
                Return AxisType.Y
            End If

            Return AxisType.Z
        End Get
    End Property

    ''' <summary>
    ''' Several instances may exist; how many are allowed is checked in ManagerTreeNode instead.
    ''' </summary>
    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As Windows.Forms.TreeNode
        Dim outerText As String
        If IsOuter Then outerText = "<outer>" Else outerText = ""
        Dim nodeSp As New ManagerCustomTreeNode(DisplayName & AngularVelocity.SummaryForManager(False) & outerText, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), "")
        SelectionPropertyHelper.ShowSuppressState(nodeSp, SuppressedSomehow(container))

        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, nodeSp, SelectionType.None, Nothing, spCentrifugal.ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(nodeSp, allowTimeDependence And CanAllowTimeDependence, AllowPositionDependence, spCentrifugal.ValidityAnalysisType(model.AnalysisType, model.Solver), AngularVelocity, Nothing, Nothing, Nothing)

            ' The count includes this load itself.
            Dim howMany = model.SelectionProperties.UnsuppressedItems(Of spCentrifugal)().Count
            ' Only the internal Static3D solver accepts two loads; every other combination accepts
            ' one.
            If model.AnalysisType = AnalysisTypeType.Static3D And model.Solver = SolverType.Internal Then
                If howMany > 2 Then
                    nodeSp.ReportError("More than two " & DefaultName & " loads are present. A maximum of two is allowed in this analysis type.", ErrorSeverity.Fatal)
                End If
            Else
                If howMany > 1 Then
                    nodeSp.ReportError("More than one " & DefaultName & " load is present. Only one is allowed with this analysis type and solver.", ErrorSeverity.Fatal)
                End If
            End If

            If howMany = 2 Then
                Dim other = OtherCentrifugal(model.SelectionProperties)
                If other IsNot Nothing Then
                    ' Xor is true only when exactly one of the two is outer; two outer or two
                    ' inner loads give the error.
                    If Not (IsOuter Xor other.IsOuter) Then
                        nodeSp.ReportError("Incorrect number of ""outer"" " & DefaultName & " loads. Exactly one of the two must be defined as ""outer"".", ErrorSeverity.Fatal)
                    End If
                End If
                ' One beam with density is enough for the error, so the loop stops at the first.
                For i = 1 To model.NumElements
                    If model.Element(i).IsBeam AndAlso model.Element(i).MaterialNeverNone.Prop(MaterialProp.FirstDensity) <> 0 Then
                        nodeSp.ReportError("Beam elements with non-zero density are not allowed with two " & DefaultNameShared & " loads.", ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next
            End If
        End If
        ' Resets the flag set when edits or unit changes happen, after the tree node has been
        ' rebuilt.
        ViewChanges.Manager = False
        Return nodeSp
    End Function

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement("centrifugal")

        ' A false flag is left out, so only outer loads carry the attribute.
        If IsOuter Then Writer.WriteAttributeString("outer", "", CommonUtilities.BoolToWord(IsOuter))
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' And binds tighter than Or, so Buckling3D counts only for the internal solver while CCX
    ''' accepts the other listed types; Mystran accepts Static3D only.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D And solver = SolverType.Internal Or analysisType = AnalysisTypeType.Nonlinear3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' A new converted vector replaces the old one, and the manager view is flagged for refresh.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        AngularVelocity = New LoadVector(AngularVelocity, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        AngularVelocity.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Returns the component on the current Axis, the one carrying the rotation speed.
    ''' </summary>
    Public ReadOnly Property AngularVelocityMagnitude() As ILoadComponent
        Get
            Return AngularVelocity(Axis)
        End Get
    End Property

    ''' <summary>
    ''' An empty list, because the load covers the whole model rather than a selection.
    ''' </summary>
    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function

    Protected Overrides Sub InstantiateValues()
        AngularVelocity = New LoadVector()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim out As New LoadComponentsByName
        out.AddVector(AngularVelocity, QuantityType.AngularVelocity, LoadComponentsByName.CoordinateType.XYZ)
        Return out
    End Function

    Public Overrides Sub ShowGraph()
        AngularVelocity.ShowGraph(Me, "Angular velocity", 0, Double.PositiveInfinity, False)
    End Sub

    ''' <summary>
    ''' Caches the velocities for the requested time, then adds a per-length correction to each beam
    ''' element. It uses the same closure as the element loads, on undeformed coordinates with the
    ''' beam's pose.
    ''' </summary>
    Public Sub BeamLoadCorrection(ByVal model As ModelData, ByVal time As Double?, ByVal poses As List(Of ElementPose), ByVal elementLoads As Dictionary(Of Int32, Double())) Implements IBeamLoadable.BeamLoadCorrection
        SetQuickAngularVelocities(model, time)
        For elementIndex = 1 To model.NumElements
            Dim thisElement = model.Element(elementIndex)
            If thisElement.IsBeam() Then
                ElementMatrices.AddBeamLoadCorrectionForcePerLength(model, elementIndex, BeamForcePerLength(thisElement.MaterialNeverNone), poses(elementIndex), thisElement.GetAllCoordinatesNonDeformed(poses(elementIndex)), elementLoads)
            End If
        Next
    End Sub

End Class
