' Defines the line pressure load (force per unit length) on a named selection of line elements,
' line-shaped element faces, or shell edges. The outer class holds one private strategy object
' behind ILinePressure: LinePressureXYZ keeps the vector in global coordinates, and
' LinePressureUVW keeps it in each beam element's own axes and rotates it per element. Loading,
' graphing, drawing, unit changes, error checks and beam load corrections are all forwarded to
' that object together with the outer NamedSelection. The edit dialog and the XML reader pick the
' variant, and EditUI swaps in a fresh object whenever the user confirms.
Imports SlimDX.Direct3D9

Class spLinePressure
    Inherits SelectionPropertyBaseWithNamedSelection
    Implements IBeamLoadable

    ''' <summary>
    ''' Contract shared by the two coordinate variants, so the outer class can forward every
    ''' operation without knowing which one is active.
    ''' </summary>
    Private Interface ILinePressure
        Function DeepCopy() As ILinePressure
        Overloads Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal namedSelection As INamedSelection, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        Overloads Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal namedSelection As INamedSelection, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose), forCcx As Boolean)
        Sub ShowGraph(owner As ISelectionProperty, label As String)
        Function UiEditControls(allowTimeDependence As Boolean) As List(Of ILoadComponentEditor)
        Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, time As Double, ByVal namedSelection As INamedSelection) As VertexBufferWrapper
        Function SummaryForManager() As String
        Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Overloads Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData)
        Function ComponentsByName() As LoadComponentsByName
        Function LinePressureVector() As LoadVector
        Overloads Sub BeamLoadCorrection(model As ModelData, time As Double?, namedSelection As INamedSelection, poses As List(Of ElementPose), elementLoads As Dictionary(Of Integer, Double()))
    End Interface

    ''' <summary>
    ''' Active variant. The XML constructor sets it, EditUI and DeepCopyDerived replace it, and
    ''' InstantiateValues sets the global-coordinate variant if it is still Nothing. Most members
    ''' dereference it without a null check.
    ''' </summary>
    Dim LinePressure As ILinePressure
    ''' <summary>
    ''' Reported by ManagerTreeNode when an element-coordinate pressure under SolverType.CCX has a
    ''' first (AxisType.X) component that might be non-zero.
    ''' </summary>
    Public ReadOnly Property UComponentErrorMessage As String
        Get
            Return "U component of " & DefaultName & " is not supported with CCX solver."
        End Get
    End Property

    ''' <summary>
    ''' ANDed with the caller's flag in EditUI, so time-dependent editing depends on both.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = False

    ''' <summary>
    ''' Global-coordinate variant: one force-per-length vector applied unchanged to every selected
    ''' line face, line element or shell edge.
    ''' </summary>
    Private Class LinePressureXYZ
        Implements ILinePressure
        Private VectorValue As LoadVector
        ''' <summary>
        ''' Builds an empty vector, then asks a component map built around it to create its
        ''' components, so a default instance has components ready to edit.
        ''' </summary>
        Public Sub New()
            VectorValue = New LoadVector
            Me.ComponentsByName.CreateComponents()
        End Sub
        ''' <summary>
        ''' Builds the vector from the editor controls confirmed in the dialog, typed as force per
        ''' unit length.
        ''' </summary>
        Public Sub New(ByVal UiEditData As List(Of ILoadComponentEditor))
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, UiEditData)
        End Sub
        ''' <summary>
        ''' Starts from a default instance and then overwrites its vector with a deep copy, so the
        ''' default components built by New() are discarded.
        ''' </summary>
        Public Function DeepCopy() As ILinePressure Implements ILinePressure.DeepCopy
            Return New LinePressureXYZ() With
            {
                .VectorValue = Me.VectorValue.DeepCopy
            }
        End Function
        ''' <summary>
        ''' Uses the timeless value of the vector and always takes the non-CCX path.
        ''' </summary>
        Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal namedselection As INamedSelection, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose)) Implements ILinePressure.ApplyLoads
            Me.ApplyToFaces(model, equations, Me.VectorValue.NativeTimeless, namedselection, displacements, False, poses)
        End Sub
        Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal namedSelection As INamedSelection, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose), forCcx As Boolean) Implements ILinePressure.ApplyLoadsAtTime
            Me.ApplyToFaces(model, equations, VectorValue.NativeAtTime(time), namedSelection, displacements, forCcx, poses)
        End Sub
        ''' <summary>
        ''' Gathers targets two ways: faces from the selection whose shape is Line2 or Line3, and
        ''' every selected whole line element, which is recorded as face 1. Nothing removes
        ''' duplicates, so a line element reached both ways appears twice.
        ''' </summary>
        Public Function FacesToUse(ByVal model As ModelData, ByVal namedSelection As INamedSelection) As List(Of AFace)
            Dim applyToTheseFaces As New List(Of AFace)
            For Each face In model.NamedSelections.FacesInSelection(namedSelection)
                Dim elem = model.Element(face.ElemID)
                If elem.FaceShape(face.FaceID) = FaceShapeType.Line2 Or elem.FaceShape(face.FaceID) = FaceShapeType.Line3 Then applyToTheseFaces.Add(face)
            Next
            For Each elemID In model.NamedSelections.ElementsInSelection(model, False, namedSelection)
                If model.Element(elemID).IsLine Then applyToTheseFaces.Add(New AFace(elemID, 1))
            Next
            Return applyToTheseFaces
        End Function
        ''' <summary>
        ''' Loads only shell elements, and uses undeformed geometry because displacements are
        ''' Nothing.
        ''' </summary>
        Public Sub ApplyToShellEdges(ByVal model As ModelData, ByVal equations As ILoadable, ByVal forcePerLength As VectorDouble, ByVal namedSelection As INamedSelection, ByVal poses As List(Of ElementPose))
            Me.ApplyToFaces(model, equations, forcePerLength, namedSelection, Nothing, False, poses, True)
        End Sub
        ''' <summary>
        ''' Builds an element load vector for each target face and passes it to
        ''' ElementMatrices.ApplyLoadVector6Dof, which routes each entry through
        ''' equations.ApplyLoad. If shellsOnly is True, non-shell elements are skipped.
        ''' </summary>
        Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ILoadable, ByVal forcePerLength As VectorDouble, ByVal namedSelection As INamedSelection, ByVal displacements As IGlobalVector, forCcx As Boolean, ByVal poses As List(Of ElementPose), Optional shellsOnly As Boolean = False)
            For Each face In FacesToUse(model, namedSelection)
                Dim elem = model.Element(face.ElemID)
                If Not shellsOnly OrElse elem.IsShell Then
                    ' poses is indexed by element ID, so it must have an entry for every element
                    ' reached here.
                    Dim pose = poses(face.ElemID)
                    ' Coordinates come from the displacements passed in and are then shifted by
                    ' the pose offset. The integrals below therefore see the current geometry, not
                    ' necessarily the original one.
                    Dim X = elem.DeformedCoordinates(displacements)
                    elem.AddOffset(X, pose)
                    Dim f = elem.Face(face.FaceID)
                    Dim feLoadVector() As Double
                    If f.Is1D Then
                        If elem.IsShell Then
                            ' A shell edge is integrated as a traction, so the force per length is
                            ' divided by the edge thickness. For example, (0, 10, 0) on an edge of
                            ' thickness 2 gives an intensity of (0, 5, 0).
                            Dim Intensity = forcePerLength.Times(1 / elem.ThicknessOfEdge1Dor2D(face.FaceID))
                            ' Column 1 of the face integral result is used as the load vector. The
                            ' flag passed next to the pose is the inverse of forCcx.
                            feLoadVector = ElementMatrices _
                                .FaceIntegral(f, ElementMatrices.IntegralMode.TractionLoadVector, X,
                                    False, Nothing, Nothing, Function(position) Intensity, Nothing, Nothing,
                                    Not forCcx, False, pose).Column(1)
                        ElseIf elem.IsLine Then
                            ' Line elements get their own force-per-length routine, fed a constant
                            ' vector and the deformed, offset coordinates.
                            feLoadVector = ElementMatrices.LoadVectorForcePerLengthLine(model, face.ElemID,
                                                                                        Function(position) forcePerLength,
                                                                                        pose, X, Not forCcx)
                        Else
                            ' For other 1D faces, an edge integral of the constant 1 gives one
                            ' scaling weight per face node in column 1. Each weight is multiplied
                            ' by the global force components.
                            Dim jacobians = ElementMatrices.EdgeIntegral(f, ElementMatrices.IntegralMode.LoadScalingTerms, Nothing, Function(position) 1.0, Nothing, False, X)
                            ' Sized to six slots per node with 1-based indexing. Only the three
                            ' translational slots of each face node are written, so the rotational
                            ' slots stay zero.
                            feLoadVector = New Double(6 * elem.Etype) {}
                            For i = 1 To f.NumFaceNodes
                                ' Maps the face-local node number to the element-local node
                                ' number. For example, k = 2 with weight 0.5 and force (0, 10, 0)
                                ' puts 5 into index 8 (the Y slot of node 2).
                                Dim k = f.LocalNode(i)
                                feLoadVector((k - 1) * 6 + 1) = jacobians(i, 1) * forcePerLength.X
                                feLoadVector((k - 1) * 6 + 2) = jacobians(i, 1) * forcePerLength.Y
                                feLoadVector((k - 1) * 6 + 3) = jacobians(i, 1) * forcePerLength.Z
                            Next
                        End If
                    End If
                    ElementMatrices.ApplyLoadVector6Dof(elem, AddressOf equations.ApplyLoad, feLoadVector)
                End If
            Next
        End Sub
        ''' <summary>
        ''' A Nothing time means the timeless value. Only line elements contribute; their
        ''' corrections are added into elementLoads, which is keyed by element ID, using undeformed
        ''' coordinates.
        ''' </summary>
        Public Sub BeamLoadCorrection(ByVal model As ModelData, time As Double?, ByVal namedSelection As INamedSelection, ByVal poses As List(Of ElementPose), ByVal elementLoads As Dictionary(Of Integer, Double())) Implements ILinePressure.BeamLoadCorrection
            Dim load = If(time Is Nothing, VectorValue.NativeTimeless(), VectorValue.NativeAtTime(time.Value))
            For Each face In FacesToUse(model, namedSelection)
                Dim elem = model.Element(face.ElemID)
                If elem.IsLine Then ElementMatrices.AddBeamLoadCorrectionForcePerLength(model, face.ElemID, Function(position) load, poses(face.ElemID), elem.GetAllCoordinatesNonDeformed(poses(face.ElemID)), elementLoads)
            Next
        End Sub
        Public Sub ShowGraph(owner As ISelectionProperty, label As String) Implements ILinePressure.ShowGraph
            ' The last argument is False here and True in the element-coordinate variant. The same
            ' flag difference appears in UiEditControls and SummaryForManager.
            Me.VectorValue.ShowGraph(owner, label, 0, Double.PositiveInfinity, False)
        End Sub
        Public Function UiEditControls(allowTimeDependence As Boolean) As List(Of ILoadComponentEditor) Implements ILinePressure.UiEditControls
            Return Me.VectorValue.UiEditControls(allowTimeDependence, False, False)
        End Function
        ''' <summary>
        ''' Draws one arrow set with the same global vector at every target face. The vector is also
        ''' passed as the final argument, which the element-coordinate variant leaves Nothing.
        ''' Returns Nothing when there are no targets.
        ''' </summary>
        Public Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal namedSelection As INamedSelection) As VertexBufferWrapper Implements ILinePressure.RotatableVertexBuffer
            Dim applyToTheseFaces As New List(Of AFace)
            Dim forceValues As New List(Of SlimDX.Vector3)

            ' The vector is evaluated at the display time, component by component, and narrowed to
            ' Single for SlimDX.
            Dim v = New SlimDX.Vector3(CType(Me.VectorValue.NativeXatTime(time), Single), CType(Me.VectorValue.NativeYatTime(time), Single), CType(Me.VectorValue.NativeZatTime(time), Single))
            For Each face In Me.FacesToUse(model, namedSelection)
                applyToTheseFaces.Add(face)
                forceValues.Add(v)
            Next
            If applyToTheseFaces.Count > 0 Then
                Return SlimDXCommon.CreateWireframeArrows(Display, model, slimDXDevice, applyToTheseFaces, Nothing, forceValues, False, v)
            Else
                Return Nothing
            End If
        End Function
        Public Function SummaryForManager() As String Implements ILinePressure.SummaryForManager
            Return VectorValue.SummaryForManager(False)
        End Function
        Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean) Implements ILinePressure.ChangeUnits
            ' Replaces the vector with one built from the old one in the new unit system.
            ' convertValues decides whether the numbers are converted. UpdateUnitSystem, by
            ' contrast, updates the existing vector in place.
            Me.VectorValue = New LoadVector(Me.VectorValue, newSystem, convertValues)
        End Sub
        Public Sub UpdateUnitSystem(ByVal system As UnitSystem) Implements ILinePressure.UpdateUnitSystem
            Me.VectorValue.UpdateUnitSystem(system)
        End Sub
        Public Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData) Implements ILinePressure.ErrorCheck
            ' Always True, so time dependence is checked exactly when the model has time.
            Dim timeDependenceAllowed As Boolean = True
            SelectionPropertyHelper.ComponentErrorCheck(outlineNode, model.HasTime And timeDependenceAllowed, False, spLinePressure.ValidityAnalysisType(model.AnalysisType, model.Solver), Me.VectorValue, Nothing, Nothing, Nothing)
        End Sub
        Public Function ComponentsByName() As LoadComponentsByName Implements ILinePressure.ComponentsByName
            Dim out As New LoadComponentsByName
            out.AddVector(Me.VectorValue, QuantityType.ForcePerUnitLength, LoadComponentsByName.CoordinateType.Xyz)
            Return out
        End Function
        Public Function LinePressureVector() As LoadVector Implements ILinePressure.LinePressureVector
            Return Me.VectorValue
        End Function
    End Class

    ''' <summary>
    ''' Element-coordinate variant: the vector is stored in each beam's local axes and rotated into
    ''' global coordinates per element. Only line elements are loaded.
    ''' </summary>
    Private Class LinePressureUVW
        Implements ILinePressure
        Private VectorValue As LoadVector
        Public Sub New()
            VectorValue = New LoadVector
            ' Same setup as the global variant: empty vector, then components created through the
            ' component map.
            Me.ComponentsByName.CreateComponents()
        End Sub
        Public Sub New(ByVal UiEditData As List(Of ILoadComponentEditor))
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, UiEditData)
        End Sub
        Public Function DeepCopy() As ILinePressure Implements ILinePressure.DeepCopy
            Return New LinePressureUVW() With
            {
                .VectorValue = Me.VectorValue.DeepCopy
            }
        End Function
        Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal namedselection As INamedSelection, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose)) Implements ILinePressure.ApplyLoads
            Me.Apply(model, equations, Me.VectorValue.NativeTimeless, namedselection, poses)
        End Sub
        Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal namedselection As INamedSelection, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose), forCcx As Boolean) Implements ILinePressure.ApplyLoadsAtTime
            ' The element-coordinate variant has no CCX path and throws instead. ManagerTreeNode
            ' and EditUI report or restrict these combinations ahead of time.
            If forCcx Then
                Throw New Exception("E202511")
            Else
                Me.Apply(model, equations, Me.VectorValue.NativeAtTime(time), namedselection, poses)
            End If
        End Sub
        ''' <summary>
        ''' Collects element IDs from selected faces that are face 1 of a line element, and from
        ''' selected whole line elements. Duplicates are not removed.
        ''' </summary>
        Public Function LineElementsToUse(ByVal model As ModelData, ByVal namedSelection As INamedSelection) As List(Of Integer)
            Dim elements As New List(Of Integer)
            For Each face In model.NamedSelections.FacesInSelection(namedSelection)
                If face.FaceID = 1 AndAlso model.Element(face.ElemID).IsLine Then elements.Add(face.ElemID)
            Next
            For Each ID In model.NamedSelections.ElementsInSelection(model, False, namedSelection)
                If model.Element(ID).IsLine Then elements.Add(ID)
            Next
            Return elements
        End Function
        ''' <summary>
        ''' For each element, the orientation matrix from its pose is transposed and applied to the
        ''' local vector, which yields the global force per length. That constant is integrated on
        ''' undeformed coordinates with the flag fixed to True, whatever displacements the caller
        ''' holds.
        ''' </summary>
        Private Sub Apply(ByVal model As ModelData, ByVal equations As ILoadable, ByVal localForcePerLength As VectorDouble, ByVal namedSelection As INamedSelection, ByVal poses As List(Of ElementPose))
            For Each ID In LineElementsToUse(model, namedSelection)
                Dim localForcePerLengthCopy = localForcePerLength
                Dim pose = poses(ID)
                Dim elem = model.Element(ID)
                Dim R = ElementMatrices.OrientationTransformMatrixLine(elem, model.Is3D, pose)
                ' The transpose of the orientation matrix turns element-axis components into
                ' global ones.
                Dim forcePerLengthGlobal = R.TransposeTimes(localForcePerLengthCopy)
                Dim feLoadVector() As Double = ElementMatrices.LoadVectorForcePerLengthLine(model, ID, Function(position) forcePerLengthGlobal, pose, elem.GetAllCoordinatesNonDeformed(pose), True)
                ElementMatrices.ApplyLoadVector6Dof(elem, AddressOf equations.ApplyLoad, feLoadVector)
            Next
        End Sub
        ''' <summary>
        ''' Performs the same rotation as Apply, but adds correction terms into elementLoads instead
        ''' of assembling a load. A Nothing time selects the timeless value.
        ''' </summary>
        Public Sub BeamLoadCorrection(ByVal model As ModelData, time As Double?, ByVal namedSelection As INamedSelection, ByVal poses As List(Of ElementPose), ByVal elementLoads As Dictionary(Of Integer, Double())) Implements ILinePressure.BeamLoadCorrection
            Dim localForcePerLength = If(time Is Nothing, VectorValue.NativeTimeless(), VectorValue.NativeAtTime(time.Value))
            For Each ID In LineElementsToUse(model, namedSelection)
                Dim pose = poses(ID)
                Dim elem = model.Element(ID)
                Dim R = ElementMatrices.OrientationTransformMatrixLine(elem, model.Is3D, pose)
                Dim forcePerLengthGlobal = R.TransposeTimes(localForcePerLength)
                ElementMatrices.AddBeamLoadCorrectionForcePerLength(model, ID, Function(position) forcePerLengthGlobal, pose, elem.GetAllCoordinatesNonDeformed(pose), elementLoads)
            Next
        End Sub
        Public Sub ShowGraph(owner As ISelectionProperty, label As String) Implements ILinePressure.ShowGraph
            Me.VectorValue.ShowGraph(owner, label, 0, Double.PositiveInfinity, True)
        End Sub
        Public Function UiEditControls(allowTimeDependence As Boolean) As List(Of ILoadComponentEditor) Implements ILinePressure.UiEditControls
            Return Me.VectorValue.UiEditControls(allowTimeDependence, False, True)
        End Function
        ''' <summary>
        ''' Each arrow is rotated per element. The pose comes from model.DisplayCache rather than
        ''' from a poses list, so arrows follow the displayed orientation.
        ''' </summary>
        Public Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal namedSelection As INamedSelection) As VertexBufferWrapper Implements ILinePressure.RotatableVertexBuffer
            Dim applyToTheseFaces As New List(Of AFace)
            Dim forceValues As New List(Of SlimDX.Vector3)
            For Each pt In Me.LineElementsToUse(model, namedSelection)
                applyToTheseFaces.Add(New AFace(pt, 1))
                Dim R = ElementMatrices.OrientationTransformMatrixLine(model.Element(pt), model.Is3D, model.DisplayCache.Pose(pt))
                ' The vector is evaluated at time and rotated for every element, so elements with
                ' different orientations get differently directed arrows.
                Dim forceGlobal = R.TransposeTimes(Me.VectorValue.NativeAtTime(time))
                forceValues.Add(forceGlobal.ToVector3)
            Next
            If applyToTheseFaces.Count > 0 Then
                Return SlimDXCommon.CreateWireframeArrows(Display, model, slimDXDevice, applyToTheseFaces, Nothing, forceValues, False, Nothing)
            Else
                Return Nothing
            End If
        End Function
        Public Function SummaryForManager() As String Implements ILinePressure.SummaryForManager
            Return VectorValue.SummaryForManager(True)
        End Function
        Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean) Implements ILinePressure.ChangeUnits
            Me.VectorValue = New LoadVector(Me.VectorValue, newSystem, convertValues)
        End Sub
        Public Sub UpdateUnitSystem(ByVal system As UnitSystem) Implements ILinePressure.UpdateUnitSystem
            Me.VectorValue.UpdateUnitSystem(system)
        End Sub
        Public Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData) Implements ILinePressure.ErrorCheck
            Dim timeDependenceAllowed As Boolean = True
            ' Same check as the global variant: the flag is always True, so time dependence
            ' follows model.HasTime.
            SelectionPropertyHelper.ComponentErrorCheck(outlineNode, model.HasTime And timeDependenceAllowed, False, spLinePressure.ValidityAnalysisType(model.AnalysisType, model.Solver), Me.VectorValue, Nothing, Nothing, Nothing)
        End Sub
        Public Function ComponentsByName() As LoadComponentsByName Implements ILinePressure.ComponentsByName
            Dim out As New LoadComponentsByName
            ' Registers the components under UVW naming, where the global variant uses XYZ.
            out.AddVector(Me.VectorValue, QuantityType.ForcePerUnitLength, LoadComponentsByName.CoordinateType.Uvw)
            Return out
        End Function
        Public Function LinePressureVector() As LoadVector Implements ILinePressure.LinePressureVector
            Return Me.VectorValue
        End Function
    End Class

    ''' <summary>
    ''' Leaves LinePressure unset. Callers either assign it (as DeepCopyDerived does) or rely on
    ''' InstantiateValues.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Reads a saved load. The selection name attribute is looked up in namedSelections. A "u"
    ''' child selects element coordinates; otherwise an "x" child selects global coordinates.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim namedSelectionName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(namedSelectionName)
        ' MoveToChild moves the shared navigator, so MoveToParent puts it back on the load element
        ' before InitializeValues reads from it.
        If xpiter.Current.MoveToChild("u", "") Then
            xpiter.Current.MoveToParent()
            LinePressure = New LinePressureUVW
            Me.InitializeValues()
        ElseIf xpiter.Current.MoveToChild("x", "") Then
            xpiter.Current.MoveToParent()
            LinePressure = New LinePressureXYZ
            ' If neither child exists, no variant is created here and LinePressure stays Nothing.
            Me.InitializeValues()
        End If
    End Sub
    ''' <summary>
    ''' Copies view flags and deep-copies the variant. The selection and configurations passed to
    ''' the constructor are Nothing.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Return New spLinePressure(Nothing, Nothing) With
        {
            .ViewChanges = Me.ViewChanges,
            .LinePressure = Me.LinePressure.DeepCopy
        }
    End Function

    ''' <summary>
    ''' Builds the manager tree node. The label is the display name followed by the variant's
    ''' summary. The selection is shown as a child node unless it is hidden. Fatal errors are added
    ''' only when the load is not suppressed.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode
        Dim outlineNode = New ManagerCustomTreeNode(Me.DisplayName & Me.LinePressure.SummaryForManager, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 58, "")
        SelectionPropertyHelper.ShowSuppressState(outlineNode, Me.SuppressedSomehow(container))
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then
            outlineNode.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, outlineNode, spLinePressure.AllowedSelectionTypes, Me.NamedSelection, spLinePressure.ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            Me.LinePressure.ErrorCheck(outlineNode, model)
            If Me.NamedSelection IsNot Nothing Then
                ' Reports once if any selected whole element is not a line element; Exit For stops
                ' after the first hit.
                For Each element In model.NamedSelections.ElementsInSelection(model, False, Me.NamedSelection)
                    If Not model.Element(element).IsLine() Then
                        outlineNode.ReportError("Line pressure cannot be applied to elements which are not line2 or line3. For shells, apply it to edge faces instead.", ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next
                ' Every selected face must be 1D. The first face that is not ends the loop with a
                ' single error.
                For Each face In Me.NamedSelection.FacesOrdered()
                    If Not model.Element(face.ElemID).Face(face.FaceID).Is1D Then
                        outlineNode.ReportError("Line pressure cannot be applied to faces which are not locally 1D.", ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next
                ' Checks both selected elements and the elements owning selected faces; one gap
                ' anywhere gives one error.
                Dim gap As Boolean = False
                For Each element In model.NamedSelections.ElementsInSelection(model, False, Me.NamedSelection)
                    If model.Element(element).IsGap Then gap = True
                Next
                For Each face In Me.NamedSelection.FacesOrdered()
                    If model.Element(face.ElemID).IsGap Then gap = True
                Next
                If gap Then outlineNode.ReportError("Line pressure cannot be applied to gap elements or their faces.", ErrorSeverity.Fatal)
            End If
            ' Only the global variant gets the large-displacement warning, matching its use of
            ' deformed coordinates in ApplyToFaces.
            If TypeOf Me.LinePressure Is LinePressureXYZ Then SelectionPropertyHelper.LargeDisplacementWarning(outlineNode, model, True, False)
            If TypeOf Me.LinePressure Is LinePressureUVW Then
                ' Uses the non-short-circuit And; both sides are plain enum comparisons, so the
                ' result is the same.
                If model.Solver = SolverType.Internal And model.AnalysisType = AnalysisTypeType.Nonlinear3D Then
                    outlineNode.ReportError("Line pressure cannot be specified in element coordinates for nonlinear analysis. Use the global coordinates option instead.", ErrorSeverity.Fatal)
                End If
                ' MightBeNonZero lets this fail for possibly non-zero values, such as
                ' time-dependent ones, not just values known to be non-zero.
                If model.Solver = SolverType.CCX And Me.LinePressureVector()(AxisType.X).MightBeNonZero Then outlineNode.ReportError(Me.UComponentErrorMessage, ErrorSeverity.Fatal)
                If model.Solver = SolverType.CodeAster Then outlineNode.ReportError("Line pressure cannot be specified in element coordinates with the code_aster solver. Use the global coordinates option instead.", ErrorSeverity.Fatal)
            End If
        End If
        If Me.ManagerNodeExpanded Then outlineNode.Expand()
        Me.ViewChanges.Manager = False
        Return outlineNode
    End Function

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared()
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "line pressure"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName As String
        Get
            Return "linepressure"
        End Get
    End Property

    ''' <summary>
    ''' Shows the shared editor with two radio buttons for the variants. On OK it builds a brand-new
    ''' variant from the edited controls, so an edit always replaces the previous object, even when
    ''' the type is unchanged.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim ui = New frmSelectionPropertyEditor
        ui.Text = Me.DefaultName
        namedSelections.PopulateComboBox(ui.cboNS, Me.NamedSelection, spLinePressure.AllowedSelectionTypes, Me.DefaultName, True, False)

        ui.rdoSubType1.Text = "Global coordinates"
        ui.rdoSubType2.Text = "Element coordinates (beams)"
        ' Places the second radio button 20% of the first button's width past its left edge,
        ' leaving a gap between them.
        ui.rdoSubType2.Left = CInt(ui.rdoSubType1.Left + ui.rdoSubType1.Width * 1.2)
        ui.rdoSubType1.Visible = True
        ui.rdoSubType2.Visible = True
        If TypeOf Me.LinePressure Is LinePressureXYZ Then
            ui.rdoSubType1.Checked = True
        ElseIf TypeOf Me.LinePressure Is LinePressureUVW Then
            ui.rdoSubType2.Checked = True
        End If
        AddHandler ui.rdoSubType1.CheckedChanged, AddressOf rdoXYZ_CheckedChanged
        AddHandler ui.rdoSubType2.CheckedChanged, AddressOf rdoUVW_CheckedChanged
        ' With the CodeAster solver, the element-coordinate button is disabled unless the load
        ' already uses it. An existing element-coordinate load can still be opened, but a new one
        ' cannot be chosen.
        If solver = SolverType.CodeAster AndAlso Not (TypeOf Me.LinePressure Is LinePressureUVW) Then ui.rdoSubType2.Enabled = False

        ' Loads the current variant's controls. If the user then switches radio buttons, the
        ' handlers below replace these controls with defaults.
        ui.SetLoadComponents(Me.LinePressure.UiEditControls(allowTimeDependence), allowTimeDependence, Nothing)
        If UIState.ShowForm(ui, True, Nothing) = DialogResult.OK Then
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, ui.cboNS)
            ' Exactly one radio button is expected to be checked. If neither were, LinePressure
            ' would keep its old object.
            If ui.rdoSubType1.Checked Then Me.LinePressure = New LinePressureXYZ(ui.LoadControls)
            If ui.rdoSubType2.Checked Then Me.LinePressure = New LinePressureUVW(ui.LoadControls)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' When this button becomes checked, the editor controls are replaced by those of a new default
    ''' global vector. Values typed for the other variant are not carried over.
    ''' </summary>
    Private Sub rdoXYZ_CheckedChanged(sender As Object, e As EventArgs)
        If DirectCast(sender, RadioButton).Checked Then
            Dim lp As New spLinePressure.LinePressureXYZ
            ' Assumes the radio button sits directly on the editor form; DirectCast throws
            ' otherwise.
            Dim ui = DirectCast(DirectCast(sender, RadioButton).Parent, frmSelectionPropertyEditor)
            ui.SetLoadComponents(lp.UiEditControls(ui.AllowTimeDependence), ui.AllowTimeDependence, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the global handler: switches the editor to default element-coordinate components.
    ''' </summary>
    Private Sub rdoUVW_CheckedChanged(sender As Object, e As EventArgs)
        If DirectCast(sender, RadioButton).Checked Then
            Dim lp As New spLinePressure.LinePressureUVW
            Dim ui = DirectCast(DirectCast(sender, RadioButton).Parent, frmSelectionPropertyEditor)
            ui.SetLoadComponents(lp.UiEditControls(ui.AllowTimeDependence), ui.AllowTimeDependence, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Writes the element with its selection name. Component data goes through WriteLimlFileCommon;
    ''' the XML constructor expects a "u" or "x" child to choose the variant.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter)
        Writer.WriteStartElement(spLinePressure.TypeName)
        Writer.WriteAttributeString("selection", "", Me.NsName)
        Me.WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        Me.LinePressure.ApplyLoads(model, equations, nodalTemperatures, Me.NamedSelection, displacements, poses)
    End Sub
    ''' <summary>
    ''' Non-CCX path: passes the solver's displacements and False for forCcx.
    ''' </summary>
    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        Me.LinePressure.ApplyLoadsAtTime(model, equations, time, Me.NamedSelection, displacements, poses, False)
    End Sub
    ''' <summary>
    ''' CCX path: displacements are Nothing, so the global variant uses undeformed geometry, and the
    ''' element-coordinate variant throws.
    ''' </summary>
    Public Sub ApplyLoadsAtTimeForCcx(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal poses As List(Of ElementPose))
        Me.LinePressure.ApplyLoadsAtTime(model, equations, time, Me.NamedSelection, Nothing, poses, True)
    End Sub

    Public Overrides Sub ShowGraph()
        Me.LinePressure.ShowGraph(Me, Me.DefaultName)
    End Sub

    ''' <summary>
    ''' Flags combined with Or, so both face and element selections are accepted.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces Or SelectionType.Elements
    End Function

    ''' <summary>
    ''' Returns a one-item array, and that item is Nothing when the variant finds nothing to draw.
    ''' The whole result is Nothing only when there is no selection.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)
        If Me.NamedSelection IsNot Nothing Then
            Return {Me.LinePressure.RotatableVertexBuffer(Display, model, slimDXDevice, time, Me.NamedSelection)}
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Lookup table of which analysis types each solver supports for this load. For example,
    ''' SolverType.Mystran with Nonlinear3D returns False, and any solver not listed returns False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.Nonlinear3D
            Case SolverType.CCX
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Marks the manager view for refresh, because the summary text shows values in the new units.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Me.LinePressure.ChangeUnits(newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.LinePressure.UpdateUnitSystem(system)
    End Sub
    ''' <summary>
    ''' Fills in the global variant only when no variant has been set yet.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        If Me.LinePressure Is Nothing Then Me.LinePressure = New LinePressureXYZ
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return Me.LinePressure.ComponentsByName
    End Function
    ''' <summary>
    ''' Returns an empty list for the global variant. A caller can query this and
    ''' FacesForGlobalCoordinates together, and each selection entity shows up under at most one of
    ''' them.
    ''' </summary>
    Public Function ElementsForUvw(ByVal model As ModelData) As List(Of Integer)
        If TypeOf Me.LinePressure Is LinePressureUVW Then
            Return DirectCast(Me.LinePressure, LinePressureUVW).LineElementsToUse(model, Me.NamedSelection)
        Else
            Return New List(Of Integer)
        End If
    End Function
    ''' <summary>
    ''' Counterpart of ElementsForUvw: non-empty only for the global variant.
    ''' </summary>
    Public Function FacesForGlobalCoordinates(ByVal model As ModelData) As List(Of AFace)
        If TypeOf Me.LinePressure Is LinePressureXYZ Then
            Return DirectCast(Me.LinePressure, LinePressureXYZ).FacesToUse(model, Me.NamedSelection)
        Else
            Return New List(Of AFace)
        End If
    End Function

    Public Function LinePressureVector() As LoadVector
        Return Me.LinePressure.LinePressureVector
    End Function

    ''' <summary>
    ''' Applies a caller-supplied vector, not the stored one, to shell edges only. Does nothing
    ''' without a selection and throws for the element-coordinate variant.
    ''' </summary>
    Public Sub ApplyToShellEdges(ByVal model As ModelData, equations As ILoadable, forcePerLength As VectorDouble, poses As List(Of ElementPose))
        If Me.NamedSelection IsNot Nothing Then
            If TypeOf Me.LinePressure Is LinePressureXYZ Then
                DirectCast(LinePressure, LinePressureXYZ).ApplyToShellEdges(model, equations, forcePerLength, NamedSelection, poses)
            Else
                Throw New InvalidOperationException("E683017")
            End If
        End If
    End Sub

    Public ReadOnly Property InElementCoordinates As Boolean
        Get
            Return TypeOf LinePressure Is LinePressureUVW
        End Get
    End Property
    ''' <summary>
    ''' Forwards to the active variant only when a selection exists; otherwise elementLoads is left
    ''' untouched.
    ''' </summary>
    Public Sub BeamLoadCorrection(model As ModelData, time As Double?, poses As List(Of ElementPose), elementLoads As Dictionary(Of Integer, Double())) Implements IBeamLoadable.BeamLoadCorrection
        If NamedSelection IsNot Nothing Then LinePressure.BeamLoadCorrection(model, time, NamedSelection, poses, elementLoads)
    End Sub

End Class
