''' <summary>
''' Defines two model loads: a gravity body load that turns an acceleration vector into nodal
''' forces, and a hydrostatic pressure load on a named face selection whose pressure depends on
''' depth below a free-surface point. spGravity builds element load vectors by element kind. It then
''' assembles a one-DOF-per-node matrix from all selection properties and adds each diagonal entry
''' times the acceleration as nodal forces. spHydrostaticPressure must rebuild its GravityVector
''' from the unsuppressed spGravity items before it evaluates any pressure, and its load and drawing
''' paths do this first. Both classes edit through the same form, validate in the manager tree and
''' rebuild their load values when units change.
''' </summary>
Friend Class spGravity
    Inherits SelectionPropertyBase0
    Implements IBeamLoadable
    ''' <summary>
    ''' Acceleration vector, read either timeless or at a given time. EditUI and ChangeUnits replace
    ''' it with a new object rather than changing it.
    ''' </summary>
    Private ForcePerMass As LoadVector

    ''' <summary>
    ''' ANDed with the caller's flag in EditUI and ManagerTreeNode, so True leaves the caller's
    ''' choice unchanged.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = False

    Public Sub New(configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

#Region "CopyPaste"
    ''' <summary>
    ''' The copy gets its own deep copy of the acceleration, so editing the copy cannot change this
    ''' item's vector.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Return New spGravity(Nothing) With {
            .ForcePerMass = ForcePerMass.DeepCopy()
        }
    End Function
#End Region

#Region "Runtime"
    ''' <summary>
    ''' Uses the timeless acceleration. ApplyLoadsAtTime below is the same except that it evaluates
    ''' the vector at the given time.
    ''' </summary>
    Public Overrides Sub ApplyLoads(model As ModelData, equations As ILoadable, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))
        ApplyIt(model, equations, ForcePerMass.NativeTimeless, displacements, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(model As ModelData, equations As ILoadable, time As Double, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))
        ApplyIt(model, equations, ForcePerMass.NativeAtTime(time), displacements, poses)
    End Sub

    ''' <summary>
    ''' Two passes. The first gives each element an equivalent nodal load for its own density. The
    ''' second adds force equal to the acceleration times the DisplX diagonal of a matrix assembled
    ''' from all selection properties.
    ''' </summary>
    Private Sub ApplyIt(model As ModelData, equations As ILoadable, grav As VectorDouble, displacements As IGlobalVector, poses As List(Of ElementPose))
        Dim elemWeight As Double

        For ee = 1 To model.NumElements
            Dim elem As ElementWrapper = model.[Element](ee)

            Dim m As MaterialProperties = elem.MaterialNeverNone()

            ' Deformed coordinates, so element loads follow the current displacements.
            Dim eq = elem.DeformedCoordinates(displacements)

            Dim directComponentsSolid() As Double = Nothing
            Dim offsetLoads6DofElement() As Double = Nothing

            ' Acceleration times first density, for example (0, -9.81, 0) times 7850 gives (0,
            ' -77008.5, 0) per unit volume.
            Dim forcePerVolume = grav.Times(m.Prop(MaterialProp.FirstDensity))
            ' Tested before the model-type branches, so line elements other than 6-DOF
            ' spring/damper/gap get a per-length load in 2D, axisymmetric and 3D models alike.
            If elem.IsLine() And Not m.IsSpring6DofSpringDamperGap Then
                Dim gforce = forcePerVolume.Times(m.CalcProp(MaterialProp.BeamDensity, False))
                ' Shifts eq by the pose offset before integrating, so the line load acts along the
                ' offset axis.
                elem.AddOffset(eq, poses(ee))
                offsetLoads6DofElement = ElementMatrices.LoadVectorForcePerLengthLine(model, ee, Function(position As VectorDouble) gforce, poses(ee), eq, True)
            ElseIf model.Is2D() Then
                ' In 2D only flat elements get a membrane load, scaled by thickness; any other
                ' element kind adds nothing in this pass.
                If elem.IsFlat Then
                    directComponentsSolid = ElementMatrices.LoadVectorUniformBodyForceMembrane(elem, forcePerVolume.X, forcePerVolume.Y, m.CalcProp(MaterialProp.Thickness, False), False)
                End If
            ElseIf model.IsAxisymmetric() Then
                ' Only the Y component is used, with X and thickness passed as zero and the
                ' axisymmetric flag set.
                directComponentsSolid = ElementMatrices.LoadVectorUniformBodyForceMembrane(elem, 0.0, forcePerVolume.Y, 0.0, True)
            ElseIf elem.IsVolume Then
                ' Volume elements get the acceleration and density separately rather than
                ' forcePerVolume. Column 1 of the integrated result is the load vector.
                directComponentsSolid = elem.IntegrateMatrix(New IntegrandGravity(elem, eq, m.Prop(MaterialProp.FirstDensity), grav), False, eq, False).Column(1)
            ElseIf elem.IsFlat() Then
                ' Reached only in 3D models, for flat elements that are not lines: these are
                ' loaded as shells with 6-DOF results.
                Using cs = CurvedShell.Create(elem, poses(ee), Nothing)
                    ' Shells in 3D receive the raw acceleration, not forcePerVolume. The shell object is
                    ' disposed once its 6-DOF load vector is built.
                    offsetLoads6DofElement = cs.BodyForceLoadVector(Nothing, Function(position As VectorDouble) grav)
                End Using
            End If
            ' Three translational components per node, 1-based: node 2 reads entries 4, 5 and 6.
            If directComponentsSolid IsNot Nothing Then
                For ni = 1 To elem.Etype
                    equations.ApplyLoad(elem(ni), PointLoad.PointLoadType.ForceX, directComponentsSolid((ni - 1) * 3 + 1))
                    equations.ApplyLoad(elem(ni), PointLoad.PointLoadType.ForceY, directComponentsSolid((ni - 1) * 3 + 2))
                    equations.ApplyLoad(elem(ni), PointLoad.PointLoadType.ForceZ, directComponentsSolid((ni - 1) * 3 + 3))
                Next
            End If
            ' Passes equations.ApplyLoad as a delegate, so the 6-DOF vector is spread to node DOFs
            ' by the shared helper.
            If offsetLoads6DofElement IsNot Nothing Then ElementMatrices.ApplyLoadVector6Dof(elem, AddressOf equations.ApplyLoad, offsetLoads6DofElement)
        Next
        ' Second pass: a scratch system, independent of equations, used only to read diagonal
        ' values.
        Dim k1 = New LoadableKuEqualsF(model.NumNodes, model.IsAxisymmetric)
        k1.AddElements(model.ElementListForSolver(0))
        Dim dofP As New List(Of NodeAndDof)
        ' One DisplX DOF per node. Every DOF must be registered before AllocateMatrix sizes the
        ' matrix.
        For ni = 1 To model.NumNodes
            dofP.Add(New NodeAndDof(ni, PointLoad.PointLoadType.DisplX))
        Next
        For Each nd In dofP
            k1.DofKnower.AddDof(nd.NodeId, nd.Dof)
        Next
        k1.AllocateMatrix(Nothing, Nothing)
        ' Every selection property may add terms here; only the DisplX diagonal is read back
        ' below.
        model.SelectionProperties.ApplyMatrices(model, Nothing, k1, Nothing, poses)
        For mm = 1 To model.NumNodes
            ' The diagonal value scales the acceleration: 2.0 with (0, -9.81, 0) in 3D adds ForceY
            ' -19.62 and zero X and Z.
            elemWeight = k1.Value(mm, PointLoad.PointLoadType.DisplX, mm, PointLoad.PointLoadType.DisplX)
            ' The number of components matches the model type: X and Y in 2D, Y only when
            ' axisymmetric, all three in 3D.
            If model.Is2D Then
                equations.ApplyLoad(mm, PointLoad.PointLoadType.ForceX, elemWeight * grav.X)
                equations.ApplyLoad(mm, PointLoad.PointLoadType.ForceY, elemWeight * grav.Y)
            ElseIf model.IsAxisymmetric Then
                equations.ApplyLoad(mm, PointLoad.PointLoadType.ForceY, elemWeight * grav.Y)
            Else
                equations.ApplyLoad(mm, PointLoad.PointLoadType.ForceX, elemWeight * grav.X)
                equations.ApplyLoad(mm, PointLoad.PointLoadType.ForceY, elemWeight * grav.Y)
                equations.ApplyLoad(mm, PointLoad.PointLoadType.ForceZ, elemWeight * grav.Z)
            End If
        Next

    End Sub
#End Region

#Region "Output"
    ''' <summary>
    ''' Read by spHydrostaticPressure.SetGravityVector to sum gravity across items.
    ''' </summary>
    Public Function GetVectorTimeless() As VectorDouble
        Return ForcePerMass.NativeTimeless()
    End Function

    Public Function GetVectorAtTime(ByVal time As Double) As VectorDouble
        Return ForcePerMass.NativeAtTime(time)
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "gravity"
        End Get
    End Property

    ''' <summary>
    ''' Same text as DefaultNameShared, but used as the XML element name in WriteLimlFile.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "gravity"
        End Get
    End Property

    ''' <summary>
    ''' Time dependence is offered only if both the caller and this class allow it. On OK the
    ''' acceleration is rebuilt from the form and True is returned; on cancel nothing changes and
    ''' False is returned.
    ''' </summary>
    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As Bridador.SolverType, analysisType As Bridador.AnalysisTypeType, ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim frm As New frmSelectionPropertyEditor
        ' Gravity has no named selection, so the selection label and combo box are hidden.
        frm.Label4.Visible = False
        frm.cboNS.Visible = False
        frm.Text = DefaultName
        frm.lblComment.Text = "Gravitational acceleration"
        frm.lblComment.Visible = True
        frm.SetLoadComponents(ForcePerMass.UiEditControls(allowTimeDependence, False, False), allowTimeDependence, Nothing)
        Dim result = CommonCode.UIState.ShowForm(frm, True, Nothing)
        If result = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            ForcePerMass = New LoadVector(QuantityType.Acceleration, frm.LoadControls)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Several gravity items may coexist, but ManagerTreeNode reports a fatal error for more than
    ''' one unsuppressed item under CCX.
    ''' </summary>
    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The label shows the name plus a summary of the vector. Error checks run only when the item
    ''' is not suppressed.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As Windows.Forms.TreeNode
        Dim result As New ManagerCustomTreeNode(DisplayName & ForcePerMass.SummaryForManager(False), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 23, "")
        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, result, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(result, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), ForcePerMass, Nothing, Nothing, Nothing)
            ' Each axis component is checked on its own.
            SelectionPropertyHelper.NonRampedErrorCheck(result, model, ForcePerMass(AxisType.X), FromV4or5, False)
            SelectionPropertyHelper.NonRampedErrorCheck(result, model, ForcePerMass(AxisType.Y), FromV4or5, False)
            SelectionPropertyHelper.NonRampedErrorCheck(result, model, ForcePerMass(AxisType.Z), FromV4or5, False)
            If model.Solver = SolverType.CCX Then
                If container.UnsuppressedItems(Of spGravity)().Count > 1 Then
                    result.ReportError("Only one gravity load is allowed with this solver.", ErrorSeverity.Fatal)
                End If
            End If
        End If
        ' Clears the flag that EditUI and ChangeUnits set, once the tree node reflects the current
        ' values.
        ViewChanges.Manager = False
        Return result
    End Function

    ''' <summary>
    ''' Only the element name is written here; the load values are written by the shared base
    ''' writer.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)

        WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' True when this solver and analysis type support gravity. Any solver not listed returns
    ''' False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return analysisType = AnalysisTypeType.MinCode _
                    Or analysisType = AnalysisTypeType.Static3D _
                    Or analysisType = AnalysisTypeType.StaticAxi _
                    Or analysisType = AnalysisTypeType.Eigen3D _
                    Or analysisType = AnalysisTypeType.DynResp2D _
                    Or analysisType = AnalysisTypeType.DynResp3D _
                    Or analysisType = AnalysisTypeType.DynRespAxi _
                    Or analysisType = AnalysisTypeType.NonlinearDynResp3D _
                    Or analysisType = AnalysisTypeType.Buckling3D _
                    Or analysisType = AnalysisTypeType.Nonlinear3D
            Case SolverType.Radioss
                Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D _
                    Or analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Replaces the vector with one built for the new unit system; convertValues is passed on to
    ''' decide whether values are converted.
    ''' </summary>
    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ForcePerMass = New LoadVector(ForcePerMass, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Unlike ChangeUnits, this updates the existing vector in place and does not flag the manager
    ''' for redraw.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        ForcePerMass.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Graphs the vector from time 0 without an upper limit.
    ''' </summary>
    Public Overrides Sub ShowGraph()
        ForcePerMass.ShowGraph(Me, Me.DefaultName, 0.0, Double.PositiveInfinity, False)
    End Sub

#End Region
    Public ReadOnly Property ForcePerMassLoadVector() As LoadVector
        Get
            Return ForcePerMass
        End Get
    End Property

    ''' <summary>
    ''' Empty because gravity acts on the whole model rather than on a selection.
    ''' </summary>
    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function

    ''' <summary>
    ''' Starts with a default, empty acceleration vector.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        ForcePerMass = New LoadVector()
    End Sub

    ''' <summary>
    ''' Exposes the acceleration as XYZ components under the acceleration quantity.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim result As New LoadComponentsByName
        result.AddVector(ForcePerMass, QuantityType.Acceleration, LoadComponentsByName.CoordinateType.XYZ)
        Return result
    End Function

    ''' <summary>
    ''' Uses the time-dependent vector only when a time is given. It adds per-length beam
    ''' corrections into elementLoads, keyed by element index.
    ''' </summary>
    Public Sub BeamLoadCorrection(ByVal model As ModelData, time As Double?, ByVal poses As List(Of ElementPose), ByVal elementLoads As Dictionary(Of Integer, Double())) Implements IBeamLoadable.BeamLoadCorrection
        Dim grav = If(time.HasValue, ForcePerMass.NativeAtTime(time.Value), ForcePerMass.NativeTimeless())
        For i = 1 To model.NumElements
            Dim elem As ElementWrapper = model.Element(i)
            ' Only beams are handled here, whereas ApplyIt loads all line elements except 6-DOF
            ' springs.
            If elem.IsBeam Then
                Dim mat = elem.MaterialNeverNone()
                ' The same load as the beam branch in ApplyIt, with density and BeamDensity
                ' combined into one factor.
                Dim gforce = grav.Times(mat.Prop(MaterialProp.FirstDensity) * mat.CalcProp(MaterialProp.BeamDensity, False))
                ' Uses the undeformed coordinates at each element's pose, unlike ApplyIt.
                ElementMatrices.AddBeamLoadCorrectionForcePerLength(model, i, Function(position As VectorDouble) gforce, poses(i), elem.GetAllCoordinatesNonDeformed(poses(i)), elementLoads)
            End If
        Next
    End Sub
End Class

''' <summary>
''' Hydrostatic load on a face selection. Pressure is fluid density times the depth component along
''' the summed gravity vector, measured from the free-surface point and clamped at zero.
''' </summary>
Friend Class spHydrostaticPressure
    Inherits SelectionPropertyBaseWithNamedSelection
    ''' <summary>
    ''' Fluid density, read timeless only.
    ''' </summary>
    Private FluidDensity As LoadScalar
    ''' <summary>
    ''' Any point on the free surface; pressure is zero there and above it.
    ''' </summary>
    Private FreeSurfacePoint As LoadVector
    ''' <summary>
    ''' Sum of all unsuppressed gravity accelerations. It is not stored or copied, and
    ''' SetGravityVector rebuilds it before every use.
    ''' </summary>
    Private GravityVector As VectorDouble

    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False
    ''' <summary>
    ''' Set when the item is loaded from an older file; it only controls the shell-offset warning in
    ''' ManagerTreeNode.
    ''' </summary>
    Private FromV1to6 As Boolean = False

#Region "Construction"
    Public Sub New(namedSelection As INamedSelection, configurations As IConfigurationCollection)
        MyBase.New(configurations)

        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Finds the named selection by the "selection" attribute. If a "freesurface" child exists, it
    ''' reads the point with zero defaults.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection, fromv1to6 As Boolean)
        MyBase.New(configurations)
        Me.FromV1to6 = fromv1to6
        Dim nsName As String
        nsName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(nsName)

        If xpiter.Current.MoveToChild("freesurface", "") Then
            FreeSurfacePoint = New LoadVector(QuantityType.First, xpiter, 0, 0, 0)
            ' Returns the navigator to the parent element so the caller's position is kept.
            xpiter.Current.MoveToParent()
        End If
    End Sub
#End Region

#Region "CopyPaste"
    ''' <summary>
    ''' Copies density and free-surface point deeply. GravityVector is left unset because it is
    ''' recomputed before use.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Return New spHydrostaticPressure(Nothing, Nothing) With {
            .FromV1to6 = Me.FromV1to6,
            .ViewChanges = Me.ViewChanges,
            .FluidDensity = Me.FluidDensity.DeepCopy(),
            .FreeSurfacePoint = Me.FreeSurfacePoint.DeepCopy()
        }
    End Function
#End Region

#Region "Output"
    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "hydrostatic pressure"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "hydrostaticpressure"
        End Get
    End Property

    ''' <summary>
    ''' For example, density 1000, gravity (0, -9.81, 0), surface at y = 0 and a point at y = -2
    ''' give 1000 * 19.62 = 19620. A point at y = +1 gives -9810, which is clamped to 0.
    ''' </summary>
    Private Function PressureAtPoint(position As VectorDouble) As Double
        Return Math.Max(FluidDensity.NativeValueTimeless * GravityVector.Dot(position.Minus(FreeSurfacePoint.NativeTimeless)), 0)
    End Function

#End Region

#Region "Runtime"
    Public Overrides Sub ApplyLoads(model As ModelData, equations As ILoadable, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))
        SetGravityVector(model, 0.0)
        ApplyLoadsToFaces(model, equations, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(model As ModelData, equations As ILoadable, time As Double, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))
        SetGravityVector(model, time)
        ApplyLoadsToFaces(model, equations, poses)
    End Sub

    ''' <summary>
    ''' Requires GravityVector to be set already, as ApplyLoads and ApplyLoadsAtTime do by calling
    ''' SetGravityVector first.
    ''' </summary>
    Public Sub ApplyLoadsToFaces(ByVal model As ModelData, ByVal equations As ILoadable, ByVal poses As List(Of ElementPose))
        Dim elem As ElementWrapper
        For Each face In model.NamedSelections.FacesInSelection(NamedSelection)
            elem = model.Element(face.ElemID)
            ' Point and line faces receive no pressure and are skipped.
            If elem.FaceShape(face.FaceID) = FaceShapeType.Point _
                Or elem.FaceShape(face.FaceID) = FaceShapeType.Line2 _
                Or elem.FaceShape(face.FaceID) = FaceShapeType.Line3 Then
            Else
                Dim applyDirect(elem.Etype) As Double
                ' The pressure is negated for the normal-pressure integral. Column 1 of the result
                ' holds three force components per node.
                Dim meters = ElementMatrices.FaceIntegral(elem.Face(face.FaceID), ElementMatrices.IntegralMode.NormalPressure, Nothing, True, Nothing, Function(position As VectorDouble) (-PressureAtPoint(position)), Nothing, Nothing, model.AnalysisType, True, False, poses(face.ElemID))
                For ni = 1 To elem.Etype
                    equations.ApplyLoad(elem(ni), PointLoad.PointLoadType.ForceX, meters((ni - 1) * 3 + 1, 1))
                    equations.ApplyLoad(elem(ni), PointLoad.PointLoadType.ForceY, meters((ni - 1) * 3 + 2, 1))
                    equations.ApplyLoad(elem(ni), PointLoad.PointLoadType.ForceZ, meters((ni - 1) * 3 + 3, 1))
                Next
            End If
        Next
    End Sub
#End Region

#Region "Editor"
    ''' <summary>
    ''' The free-surface point's controls are added before the density control, and on OK they are
    ''' read back in that order.
    ''' </summary>
    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As Bridador.SolverType, analysisType As Bridador.AnalysisTypeType, ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim frm As New frmSelectionPropertyEditor
        frm.Text = DefaultName
        namedSelections.PopulateComboBox(frm.cboNS, Me.NamedSelection, AllowedSelectionTypes(), Me.DefaultName, True, False)
        frm.lblComment.Text = "A point on the free surface"
        frm.lblComment.Visible = True
        Dim ControlsList = New List(Of ILoadComponentEditor)
        ControlsList.AddRange(FreeSurfacePoint.UiEditControls(allowTimeDependence, False, False))
        ControlsList.Add(FluidDensity.UiEditControls(allowTimeDependence, "fluid density", False)(0))
        frm.SetLoadComponents(ControlsList, allowTimeDependence, Nothing)
        Dim result = CommonCode.UIState.ShowForm(frm, True, Nothing)
        If result = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frm.cboNS)
            Me.FreeSurfacePoint = New LoadVector(QuantityType.First, frm.LoadControls)
            ' Index 3 is the density control, which follows the free-surface point's controls in
            ' ControlsList; changing that order breaks this read.
            Me.FluidDensity = New LoadScalar(QuantityType.Density, frm.LoadControls(3), Nothing)

            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "Manager"
    ''' <summary>
    ''' Adds the named selection as a child node when it is visible. Error checks run only when the
    ''' item is not suppressed.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As Windows.Forms.TreeNode
        Dim result As New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 50, "")
        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
            result.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, result, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(result, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Me.FreeSurfacePoint, Nothing, Me.FluidDensity, Nothing)
            If FluidDensity.NativeValueTimeless <= 0 Then
                result.ReportError("Fluid density must be greater than zero.", ErrorSeverity.Fatal)
            End If
            Dim hasGravity = False
            ' Without any gravity item, SetGravityVector would give no direction for depth, so
            ' this is reported as a fatal error.
            If model.SelectionProperties.HasType(Of spGravity)() Then
                hasGravity = True
            End If
            If Not hasGravity Then
                result.ReportError("A gravity load must also be specified.", ErrorSeverity.Fatal)
            End If

            If model.SelectionProperties.HasType(Of spCentrifugal)() Then
                result.ReportError("Hydrostatic pressure cannot be used with " & spCentrifugal.DefaultNameShared & ".", ErrorSeverity.Fatal)
            End If

            Dim has2D As Boolean = False
            Dim has3D As Boolean = False
            ' A face that is not locally 2D marks a beam or shell edge. 2D shell faces only set
            ' the warning flag when the item came from an older file.
            For Each face In model.NamedSelections.FacesInSelection(NamedSelection)
                If model.Element(face.ElemID).Face(face.FaceID).Is2D Then
                    If FromV1to6 AndAlso model.Element(face.ElemID).IsShell Then
                        has2D = True
                    End If
                Else
                    has3D = True
                End If
            Next

            If has3D Then
                result.ReportError("This " & DefaultName & " is applied to a beam or the edge of a shell. Hydrostatic pressure can only be applied to faces which are locally 2D.", ErrorSeverity.Fatal)
            End If

            If has2D Then
                result.ReportError(DefaultName & " on shell faces now includes the offset between the face and the nodal plane to determine the depth. Bridador version 6 and earlier ignored this distance.", ErrorSeverity.Warning)
            End If

            SelectionPropertyHelper.LargeDisplacementWarning(result, model, True, False)

            ' Checks the selection for pyramid faces and reports any problem.
            SelectionPropertyHelper.PyramidFaceErrorCheck(result, model, NamedSelection, Me.DefaultName)
        End If
        If Me.ManagerNodeExpanded Then
            result.Expand()
        End If
        ViewChanges.Manager = False
        Return result
    End Function

#End Region

    ''' <summary>
    ''' The "selection" attribute written here is what the XML constructor reads back to find the
    ''' named selection.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)

        WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    ''' <summary>
    ''' Sums every unsuppressed gravity vector: for example (0, -9.81, 0) plus (1, 0, 0) gives (1,
    ''' -9.81, 0). The time is used only when the model has time.
    ''' </summary>
    Private Sub SetGravityVector(ByVal model As ModelData, ByVal time As Double)
        GravityVector = New VectorDouble
        For Each grav In model.SelectionProperties.UnsuppressedItems(Of spGravity)
            If model.HasTime Then
                GravityVector = GravityVector.Plus(grav.GetVectorAtTime(time))
            Else
                GravityVector = GravityVector.Plus(grav.GetVectorTimeless())
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws one arrow per face, pointing opposite the approximate face normal and scaled by the
    ''' pressure at the face centre. Returns Nothing when there is no selection or no face has
    ''' positive pressure.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As Bridador.ViewSettings, model As Bridador.ModelData, slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean) As System.Collections.Generic.IList(Of Bridador.VertexBufferWrapper)
        If NamedSelection IsNot Nothing Then
            SetGravityVector(model, time)
            Dim faces As New List(Of AFace)
            Dim vectors As New List(Of SlimDX.Vector3)
            Dim maxPressure As Double
            For Each face In NamedSelection.FacesOrdered
                Dim vector As SlimDX.Vector3
                Dim pressure As Double

                faces.Add(face)
                ' Evaluated at the approximate undeformed face centre, using the display cache
                ' pose.
                pressure = PressureAtPoint(model.Element(face.ElemID).FaceCenterApproxNonDeformed(face.FaceID, model.DisplayCache.Pose(face.ElemID)))
                maxPressure = Math.Max(pressure, maxPressure)
                Dim normal = model.Element(face.ElemID).Face(face.FaceID).NormalApprox(Nothing)
                normal = normal.Times(-1)
                vector = normal.ToVector3
                vector.X *= CSng(pressure)
                vector.Y *= CSng(pressure)
                vector.Z *= CSng(pressure)
                vectors.Add(vector)
            Next

            ' Because maxPressure starts at 0, this is false when every face is at or above the
            ' surface.
            If maxPressure > 0 Then

                'normalize so that the largest arrow is same length as others
                For k = 0 To vectors.Count - 1
                    ' With pressures 19620 and 9810, the arrows are scaled by 1 and 0.5 times
                    ' their normals.
                    vectors(k) = SlimDX.Vector3.Multiply(vectors(k), CSng(1.0 / maxPressure))
                Next

                Dim arr = SlimDXCommon.CreateWireframeArrows(Display, model, slimDXDevice, faces, Nothing, vectors, True, Nothing)
                Return {arr}
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' VB evaluates And before Or, so Nonlinear3D and NonlinearDynResp3D are valid only when the
    ''' solver is CCX, not Internal.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return analysisType = AnalysisTypeType.Static3D _
                    Or analysisType = AnalysisTypeType.Eigen3D _
                    Or analysisType = AnalysisTypeType.DynResp3D _
                    Or analysisType = AnalysisTypeType.Buckling3D _
                    Or analysisType = AnalysisTypeType.Nonlinear3D And solver = SolverType.CCX _
                    Or analysisType = AnalysisTypeType.NonlinearDynResp3D And solver = SolverType.CCX
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D _
                    Or analysisType = AnalysisTypeType.Buckling3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds both values for the new unit system and flags the manager for redraw.
    ''' </summary>
    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        FluidDensity = New LoadScalar(FluidDensity, newSystem, convertValues)
        FreeSurfacePoint = New LoadVector(FreeSurfacePoint, newSystem, convertValues)

        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Updates both values in place, without the redraw flag that ChangeUnits sets.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        FluidDensity.UpdateUnitSystem(system)
        FreeSurfacePoint.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Default, empty density and free-surface point.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        FluidDensity = New LoadScalar
        FreeSurfacePoint = New LoadVector
    End Sub

    ''' <summary>
    ''' Density is exposed under the name "fluiddensity", and the free-surface point as XYZ
    ''' components.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim result As New LoadComponentsByName
        result.AddScalar(FluidDensity, QuantityType.Density, "fluiddensity")
        result.AddVector(FreeSurfacePoint, QuantityType.First, LoadComponentsByName.CoordinateType.XYZ)
        Return result
    End Function

End Class
