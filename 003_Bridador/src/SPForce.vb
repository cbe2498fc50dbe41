' Applies one total force to a named selection of nodes, faces or elements, and also draws it,
' edits it, validates it and saves it. For nodes the force is split equally among the nodes. For
' faces it is divided by the total face area to give a traction. For elements it is divided by the
' total element volume and integrated per element. The timeless, timed, CalculiX and shells-only
' entry points all go through ApplyToSelection and differ only in the components they read and the
' forCcx and shellsOnly flags. Every feature reads the shared _Force field, which EditUI,
' ChangeUnits and InstantiateValues replace.
Option Strict On

Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Xml
Imports CodersLab.Windows.Controls
Imports System.Windows.Forms

Class spForce
    Inherits SelectionPropertyBaseWithNamedSelection
    Implements IBeamLoadable

    ''' <summary>
    ''' Holds the X, Y and Z force components as one LoadVector. EditUI, ChangeUnits and
    ''' InstantiateValues assign a new object here, while UpdateUnitSystem changes the existing one
    ''' in place.
    ''' </summary>
    Private _Force As LoadVector
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = False

    Sub New(ByVal namedSelection As INamedSelection, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads only the "selection" attribute and looks the named selection up by that name; this
    ''' constructor body does not set the force values.
    ''' </summary>
    Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim NsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(NsName)
    End Sub

    ''' <summary>
    ''' Copies the X, Y and Z components into a new LoadVector tagged as a Force quantity.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal force As VectorDouble, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        _Force = New LoadVector(QuantityType.Force, force.X, force.Y, force.Z)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Resolves to the two-argument constructor, so the copy starts with no named selection and no
    ''' configurations. Only ViewChanges and a deep copy of _Force are carried over here.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim outObj = New spForce(Nothing, Nothing) With {
            .ViewChanges = Me.ViewChanges,
            ._Force = Me._Force.DeepCopy
        }
        Return outObj
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As Windows.Forms.TreeNode
        ' Always True, so ComponentErrorCheck receives allowTimeDependence unchanged.
        Dim validContext As Boolean = True

        ' The node label is the display name followed by the force summary, so the label changes
        ' whenever _Force is replaced.
        Dim customNode = New ManagerCustomTreeNode(DisplayName & _Force.SummaryForManager(False), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 56, "")
        SelectionPropertyHelper.ShowSuppressState(customNode, Me.SuppressedSomehow(container))

        ' A hidden named selection gets no child node under the load.
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then
            customNode.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        ' Suppressed loads skip all validation, so they show no errors even if their selection or
        ' components are invalid.
        If Me.SuppressedSomehow(container) = False Then
            SelectionPropertyHelper.ErrorCheck(model, customNode, AllowedSelectionTypes(), Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(customNode, allowTimeDependence And validContext, False, ValidityAnalysisType(model.AnalysisType, model.Solver), _Force, Nothing, Nothing, Nothing)
            ' Exit For stops after the first face with no area, so this fatal error is reported at
            ' most once however many faces lack area.
            For Each aface In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                If Not model.Element(aface.ElemID).Face(aface.FaceID).ShouldHaveArea(model.AnalysisType) Then
                    customNode.ReportError("This force is applied to an element face which has no surface area.", ErrorSeverity.Fatal)
                    Exit For
                End If
            Next
            ' Each axis is checked separately, so one ramping problem in, for example, only the Z
            ' component is still reported.
            SelectionPropertyHelper.NonRampedErrorCheck(customNode, model, _Force(AxisType.X), FromV4or5, False)
            SelectionPropertyHelper.NonRampedErrorCheck(customNode, model, _Force(AxisType.Y), FromV4or5, False)
            SelectionPropertyHelper.NonRampedErrorCheck(customNode, model, _Force(AxisType.Z), FromV4or5, False)
            SelectionPropertyHelper.PyramidFaceErrorCheck(customNode, model, NamedSelection, Me.DefaultName)
        End If
        If Me.ManagerNodeExpanded Then
            customNode.Expand()
        End If
        ' Clearing the flag marks the manager view as current; EditUI and ChangeUnits set it again
        ' when the load changes.
        Me.ViewChanges.Manager = False
        Return customNode
    End Function

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "force"
        End Get
    End Property

    ''' <summary>
    ''' Used as the XML element name in WriteLimlFile.
    ''' </summary>
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "force"
        End Get
    End Property

    ''' <summary>
    ''' Shows the shared selection-property editor. On OK it swaps the named selection, rebuilds
    ''' _Force from the dialog controls and returns True. On any other result nothing is changed and
    ''' it returns False.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        ' Always True, so the And leaves allowTimeDependence as passed in.
        Const validContext As Boolean = True
        allowTimeDependence = allowTimeDependence And validContext

        Dim editForm As New frmSelectionPropertyEditor With {
            .Text = Me.DefaultName
        }

        namedSelections.PopulateComboBox(editForm.cboNS, Me.NamedSelection, AllowedSelectionTypes(), Me.DefaultName, True, False)
        editForm.SetLoadComponents(_Force.UiEditControls(allowTimeDependence, False, False), allowTimeDependence, Nothing)

        If CommonCode.UIState.ShowForm(editForm, True, Nothing) = Windows.Forms.DialogResult.OK Then
            ' Flags the manager tree for rebuilding before the new selection and force are stored.
            Me.ViewChanges.Manager = True

            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, editForm.cboNS)
            _Force = New LoadVector(QuantityType.Force, editForm.LoadControls)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes an element named by TypeName with the selection name as an attribute, and leaves the
    ''' remaining content to the shared base writer.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        Me.WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The three force values are totals for the whole selection. Elements are tested first, then
    ''' faces; any other selection type is treated as nodes. shellsOnly restricts elements and faces
    ''' to shells and skips the node branch entirely.
    ''' </summary>
    Private Sub ApplyToSelection(model As ModelData, forceX As Double, forceY As Double, forceZ As Double, displacements As IGlobalVector, poses As List(Of ElementPose), applyLoad As DelegateApplyLoad, forCcx As Boolean, Optional shellsOnly As Boolean = False)
        If Me.NamedSelection Is Nothing Then Return

        If Me.NamedSelection.MatchesType(SelectionType.Elements) Then
            Dim force As VectorDouble = New VectorDouble(forceX, forceY, forceZ)
            ' Example: a total force of (0, 0, -100) on elements with a total volume of 2 gives
            ' (0, 0, -50) per unit volume. TotalVolume throws on zero volume, so this never
            ' divides by zero.
            Dim forceBodyWhole As VectorDouble = force.Times(1 / TotalVolume(model, poses))

            For Each iElem As Integer In Me.NamedSelection
                Dim anElement As ElementWrapper = model.Element(iElem)
                ' The skipped elements still count toward TotalVolume, which sums over the whole
                ' selection.
                If shellsOnly AndAlso Not anElement.IsShell Then
                    Continue For
                End If

                Dim pose As ElementPose = poses(iElem)
                Dim coordinates As VectorDouble() = anElement.GetAllCoordinatesNonDeformed(Nothing)
                Dim loadVector As Double()
                Dim loadVector6Dof As Double() = Nothing
                ' Axisymmetric flat elements get a three-values-per-node membrane vector with the
                ' Z body force passed as 0. Other flat elements get a six-values-per-node vector
                ' from a CurvedShell, which the Using block disposes.
                If anElement.IsFlat Then
                    If model.IsAxisymmetric Then
                        loadVector = ElementMatrices.LoadVectorUniformBodyForceMembrane(anElement, forceBodyWhole.X, forceBodyWhole.Y, 0, True)
                    Else
                        Using surface As CurvedShell = CurvedShell.Create(anElement, pose, Nothing)
                            loadVector6Dof = surface.BodyForceLoadVector(Function(position As VectorDouble) forceBodyWhole, Nothing)
                        End Using
                    End If
                ElseIf anElement.IsVolume Then
                    ' Volume elements integrate the constant body force over the element, and
                    ' column 1 of the integrated matrix is the three-values-per-node load vector.
                    Dim aGrav As IIntegrandMatrix = New IntegrandGravity(anElement, coordinates, 1, forceBodyWhole)
                    loadVector = anElement.IntegrateMatrix(aGrav, False, coordinates, False).Column(1)
                ElseIf Not anElement.MaterialNeverNone.IsSpring6DofSpringDamperGap Then
                    Dim myFace As New FaceWrapper(anElement, 1)

                    Dim physicalCoordinates As VectorDouble() = anElement.GetAllCoordinatesNonDeformed(pose)
                    Dim forcePerLength As VectorDouble = forceBodyWhole.Times(anElement.MaterialNeverNone.CalcProp(MaterialProp.MassDensity, False))
                    loadVector6Dof = ElementMatrices.LoadVectorForcePerLengthLine(model, iElem, Function(position As VectorDouble) forcePerLength, pose, physicalCoordinates, Not forCcx)
                End If

                ' Whichever vector was filled decides the layout. In the three-value layout, node
                ' n uses entries 3(n-1)+1 to 3(n-1)+3, so node 2 uses entries 4, 5 and 6.
                If loadVector6Dof Is Nothing Then
                    For iNode = 1 To anElement.Etype
                        applyLoad(anElement(iNode), PointLoad.PointLoadType.ForceX, loadVector((iNode - 1) * 3 + 1))
                        applyLoad(anElement(iNode), PointLoad.PointLoadType.ForceY, loadVector((iNode - 1) * 3 + 2))
                        applyLoad(anElement(iNode), PointLoad.PointLoadType.ForceZ, loadVector((iNode - 1) * 3 + 3))
                    Next
                Else
                    If forCcx Then
                        'CalculiX rejects all loads but x, y, z on beams.
                        For iNode = 1 To anElement.Etype
                            ' In the six-value layout, node 2 occupies entries 7 to 12, so this
                            ' loop zeroes entries 10, 11 and 12 for it.
                            loadVector6Dof((iNode - 1) * 6 + 4) = 0.0
                            loadVector6Dof((iNode - 1) * 6 + 5) = 0.0
                            loadVector6Dof((iNode - 1) * 6 + 6) = 0.0
                        Next
                    End If
                    ElementMatrices.ApplyLoadVector6Dof(anElement, applyLoad, loadVector6Dof)
                End If
            Next
        ElseIf Me.NamedSelection.MatchesType(SelectionType.Faces) Then
            Dim force As VectorDouble = New VectorDouble(forceX, forceY, forceZ)
            ' Example: a total force of 100 over faces with a combined area of 4 gives a traction
            ' of 25 per unit area. TotalArea throws if any face has zero area.
            Dim forcePerArea As VectorDouble = force.Times(1 / TotalArea(model, displacements, poses))
            Dim forcePerAreaGetter As DelegateVectorToVector = Function(position As VectorDouble) forcePerArea
            CommonCode.ApplyTractionToFaces(model, applyLoad, forcePerAreaGetter, Me.NamedSelection, displacements, forCcx, poses, shellsOnly)
        ElseIf Not shellsOnly Then
            ' The nodes are counted first so each node gets an equal share. For example, 4 nodes
            ' with forceX = 10 get 2.5 each. When the selection has no nodes, the second loop
            ' never runs, so no division by zero happens.
            Dim nNodes As Integer
            For Each iNode As Integer In model.NamedSelections.NodesInSelection(model, False, Me.NamedSelection)
                nNodes += 1
            Next
            For Each iNode As Integer In model.NamedSelections.NodesInSelection(model, False, Me.NamedSelection)
                applyLoad(iNode, PointLoad.PointLoadType.ForceX, forceX / nNodes)
                applyLoad(iNode, PointLoad.PointLoadType.ForceY, forceY / nNodes)
                applyLoad(iNode, PointLoad.PointLoadType.ForceZ, forceZ / nNodes)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sums the posed volume of every element in the selection and throws a SolverException if the
    ''' total is zero. This guard protects both ApplyToSelection and BeamLoadCorrection, which
    ''' divide by the result.
    ''' </summary>
    Private Function TotalVolume(model As ModelData, poses As List(Of ElementPose)) As Double
        Dim vol As Double = 0
        For Each iElem As Integer In Me.NamedSelection
            vol += model.ElementVolume(iElem, poses(iElem), False)
        Next
        If vol = 0 Then
            Throw New SolverException("Elements that " & Me.DefaultName & " is applied to have no volume.")
        End If
        Return vol
    End Function

    ''' <summary>
    ''' Each face area is measured on the element's deformed coordinates with the pose offset added.
    ''' A single zero-area face throws, and the message names the element and its component.
    ''' </summary>
    Private Function TotalArea(model As ModelData, displacements As IGlobalVector, poses As List(Of ElementPose)) As Double
        Dim area As Double = 0
        For Each aFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
            Dim e As ElementWrapper = model.Element(aFace.ElemID)
            Dim pose As ElementPose = poses(aFace.ElemID)
            Dim deformed As VectorDouble() = e.DeformedCoordinates(displacements)
            e.AddOffset(deformed, pose)
            Dim thisArea As Double = model.Element(aFace.ElemID).AreaOfFace(aFace.FaceID, pose, deformed)
            If thisArea = 0 Then Throw New SolverException("No face area for element " & CStr(aFace.ElemID) & " in component " & model.Components(e.ComponentId).Name & ".")
            area += thisArea
        Next
        Return area
    End Function

    Public Overrides Sub ApplyLoads(model As ModelData, equations As ILoadable, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))
        ' Uses the timeless components and passes the current displacements, so face tractions are
        ' based on deformed face areas.
        ApplyToSelection(model, Me._Force.NativeXtimeless, Me._Force.NativeYtimeless, Me._Force.NativeZtimeless, displacements, poses, AddressOf equations.ApplyLoad, False)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(model As ModelData, equations As ILoadable, time As Double, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))
        ' Same as ApplyLoads except the components are evaluated at the given time.
        ApplyToSelection(model, Me._Force.NativeXatTime(time), Me._Force.NativeYatTime(time), Me._Force.NativeZatTime(time), displacements, poses, AddressOf equations.ApplyLoad, False)
    End Sub

    Public Sub ApplyLoadsAtTimeForCcx(ByVal model As ModelData, ByVal poses As List(Of ElementPose), ByVal equations As ILoadable, ByVal time As Double)
        ' Passes forCcx = True and no displacements, so line loads are built for CalculiX and the
        ' last three of each node's six values are zeroed.
        ApplyToSelection(model, Me._Force.NativeXatTime(time), Me._Force.NativeYatTime(time), Me._Force.NativeZatTime(time), Nothing, poses, AddressOf equations.ApplyLoad, True)
    End Sub

    Public Sub ApplyToShells(model As ModelData, equations As ILoadable, force As VectorDouble, poses As List(Of ElementPose))
        ' Uses the caller's force rather than _Force, and only shell elements or shell faces are
        ' loaded.
        ApplyToSelection(model, force.X, force.Y, force.Z, Nothing, poses, AddressOf equations.ApplyLoad, False, True)
    End Sub

    Public Overrides Sub ShowGraph()
        ' The graph covers time from 0 to positive infinity.
        Me._Force.ShowGraph(Me, DefaultName, 0, Double.PositiveInfinity, False)
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        ' Combines the flags so the selection combo box and error checks accept nodes, faces or
        ' elements.
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function

    ''' <summary>
    ''' Node selections get solid arrows at each node. Face and element selections get wireframe
    ''' arrows, all pointing in the current force direction. A missing or unmatched selection
    ''' returns a one-item array holding Nothing.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)
        Dim vbuff As VertexBufferWrapper = Nothing
        If Me.NamedSelection Is Nothing Then
        ElseIf Me.NamedSelection.MatchesType(SelectionType.Nodes) Then
            vbuff = VertexBufferTriangles(Display, model, slimDXDevice, time)
        ElseIf Me.NamedSelection.MatchesType(SelectionType.Faces) Then
            Dim faces = New List(Of AFace)
            Dim faceForceDirections = New List(Of Vector3)
            Dim force = Me._Force.NativeAtTime(time)
            Dim direction As Vector3 = force.ToVector3
            ' Each face gets the same direction, so the two lists stay the same length and match
            ' item by item.
            For Each aFace In Me.NamedSelection.FacesOrdered()
                faces.Add(aFace)
                faceForceDirections.Add(direction)
            Next
            vbuff = SlimDXCommon.CreateWireframeArrows(Display, model, slimDXDevice, faces, Nothing, faceForceDirections, False, direction)
        ElseIf Me.NamedSelection.MatchesType(SelectionType.Elements) Then
            Dim elems = New List(Of Integer)
            Dim elemForceDirections = New List(Of Vector3)
            Dim force = Me._Force.NativeAtTime(time)
            Dim direction As Vector3 = force.ToVector3
            For Each anElem As Integer In Me.NamedSelection
                elems.Add(anElem)
                elemForceDirections.Add(direction)
            Next
            vbuff = SlimDXCommon.CreateWireframeArrows(Display, model, slimDXDevice, Nothing, elems, elemForceDirections, False, direction)
        End If
        Return {vbuff}
    End Function

    ''' <summary>
    ''' Returns a triangle list with one arrow per visible node, drawn along the reversed and
    ''' normalised force direction.
    ''' </summary>
    Private Function VertexBufferTriangles(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double) As VertexBufferWrapper
        Dim result As VertexBufferWrapper
        If Me.NamedSelection Is Nothing Then
            result = Nothing
        Else
            Dim linedirection As VectorDouble
            linedirection.X = -Me._Force.NativeXatTime(time)
            linedirection.Y = -Me._Force.NativeYatTime(time)
            linedirection.Z = -Me._Force.NativeZatTime(time)
            ' A zero force is not normalised, and the magnitude checks below then skip every node,
            ' so a zero force gives an empty vertex array.
            If linedirection.Magnitude <> 0 Then
                linedirection.Normalize()
            End If
            ' The first pass counts vertices so the array is sized exactly. The second pass fills
            ' it, so both passes must use the same visibility and magnitude test.
            Dim numVerticesNeeded As Integer
            For Each iNode As Integer In Model.NamedSelections.NodesInSelection(Model, False, Me.NamedSelection)
                If Model.NodeVisible(iNode) And linedirection.Magnitude <> 0 Then
                    numVerticesNeeded += ForceArrow.NumVertices
                End If
            Next
            Dim vertices(numVerticesNeeded - 1) As SlimDXCommon.VertexPositionNormalColor2
            Dim iVertexNext As Integer = 0
            For Each iNode As Integer In Model.NamedSelections.NodesInSelection(Model, False, Me.NamedSelection)
                If Model.NodeVisible(iNode) And linedirection.Magnitude <> 0 Then
                    ForceArrow.MakeArrow(vertices, iVertexNext, Display, linedirection, Model.NodeCoordinatesDisplay(iNode), 0.0F)
                End If
            Next
            result = New VertexBufferWrapper(slimDXDevice, Direct3D9.PrimitiveType.TriangleList, vertices, False)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reports whether a force load is valid for a given solver and analysis type. The internal
    ''' solver and CCX accept a broad list, the other named solvers accept one or two types, and any
    ''' unlisted solver gets False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return (analysisType = AnalysisTypeType.MinCode) Or (analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.StaticAxi) Or
                    (analysisType = AnalysisTypeType.Eigen3D) Or
                    (analysisType = AnalysisTypeType.DynResp2D) Or
                    (analysisType = AnalysisTypeType.DynResp3D) Or (analysisType = AnalysisTypeType.DynRespAxi) Or (analysisType = AnalysisTypeType.NonlinearDynResp3D) Or
                    (analysisType = AnalysisTypeType.Buckling3D) Or
                    (analysisType = AnalysisTypeType.Nonlinear3D)
            Case SolverType.Radioss
                Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return (analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.Buckling3D)
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Builds a new LoadVector in the new unit system. convertValues decides whether the stored
        ' numbers are converted or kept as they are.
        _Force = New LoadVector(_Force, newSystem, convertValues)

        'Display changes
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        _Force.UpdateUnitSystem(system)
    End Sub

    Public ReadOnly Property ForceLoadVector As LoadVector
        Get
            Return _Force
        End Get
    End Property

    Protected Overrides Sub InstantiateValues()
        ' Gives the load an empty force vector before any values are assigned.
        _Force = New LoadVector
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim c As New LoadComponentsByName
        ' Exposes the force as a single Force vector with Xyz coordinates.
        c.AddVector(_Force, QuantityType.Force, LoadComponentsByName.CoordinateType.Xyz)
        Return c
    End Function

    ''' <summary>
    ''' Adds beam load corrections to elementLoads for the same loads that ApplyToSelection
    ''' produces. A null time means the timeless components are used. Node selections add nothing.
    ''' </summary>
    Public Sub BeamLoadCorrection(model As ModelData, time As Double?, poses As List(Of ElementPose), elementLoads As Dictionary(Of Integer, Double())) Implements IBeamLoadable.BeamLoadCorrection
        If Me.NamedSelection Is Nothing Then Exit Sub

        Dim forceNative As VectorDouble
        If time.HasValue Then
            forceNative = New VectorDouble(_Force.NativeXatTime(time.Value), _Force.NativeYatTime(time.Value), _Force.NativeZatTime(time.Value))
        Else
            forceNative = New VectorDouble(_Force.NativeXtimeless, _Force.NativeYtimeless, _Force.NativeZtimeless)
        End If

        If Me.NamedSelection.MatchesType(SelectionType.Elements) Then
            ' Divides by the volume of the whole selection, then scales by each beam's mass
            ' density, as the line-load branch of ApplyToSelection does, so the correction matches
            ' the load that was applied.
            Dim forcePerLenNative As VectorDouble = forceNative.Times(1 / TotalVolume(model, poses))
            For Each iElem As Integer In Me.NamedSelection
                Dim anElement As ElementWrapper = model.Element(iElem)
                ' Only beams get corrections; other elements in the selection still count toward
                ' the volume used above.
                If Not anElement.IsBeam Then Continue For
                Dim pose As ElementPose = poses(iElem)
                Dim distLoad As VectorDouble = forcePerLenNative.Times(anElement.MaterialNeverNone.CalcProp(MaterialProp.MassDensity, False))
                Dim get_dist_load As DelegateVectorToVector = Function(position As VectorDouble) distLoad
                ElementMatrices.AddBeamLoadCorrectionForcePerLength(model, iElem, get_dist_load, pose, anElement.GetAllCoordinatesNonDeformed(pose), elementLoads)
            Next
        ElseIf Me.NamedSelection.MatchesType(SelectionType.Faces) Then
            ' The area is taken with no displacements, unlike ApplyLoads, which passes the current
            ' displacements.
            Dim tractionNative As VectorDouble = forceNative.Times(1 / TotalArea(model, Nothing, poses))
            Dim tractionfunction As DelegateVectorToVector = Function(position As VectorDouble) tractionNative
            CommonCode.BeamLoadCorrectionTractionOnFaces(model, tractionfunction, Me.NamedSelection, poses, elementLoads)
        End If
    End Sub

End Class
