' Imposes a symmetry-plane constraint on the nodes of a face selection by fixing translation along
' the plane normal and rotation about in-plane axes. The normal comes from one of two sources: it
' is fitted through all the selected nodes when AutomaticOrientation is set, or otherwise taken
' from a user vector. PlaneNormal and FacesToUse feed FindConstraintDirections. That result is
' used both by Apply, which adds rotated constraints to the solver combiner, and by
' RotatableVertexBuffer for drawing. ManagerTreeNode reuses PlaneNormal to report unsupported
' faces or a zero normal as fatal errors. ViewChanges.Manager is set True after loading or editing
' and cleared once the tree node is rebuilt.
Option Strict On
Option Explicit On
Imports SlimDX
Imports System.Collections.Generic
Class spSymmetry
    Inherits SelectionPropertyBaseWithNamedSelection
    ''' <summary>
    ''' Holds the user plane normal as a dimensionless vector. It is used only when
    ''' AutomaticOrientation is False.
    ''' </summary>
    Private VectorValue As LoadVector
    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False

    ''' <summary>
    ''' When True, the plane normal is computed from the selected node positions and VectorValue is
    ''' ignored.
    ''' </summary>
    Private AutomaticOrientation As Boolean = True
    Public Shared ReadOnly AutomaticText As String = "Symmetry plane defined by nodes"

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' The default manual normal points along X.
        VectorValue = New LoadVector(QuantityType.Dimensionless, 1.0, 0, 0)
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection, ByVal model As ModelData)
        MyBase.New(configurations)
        Dim selName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selName)
        ' The nodeplane attribute selects automatic or manual orientation on load.
        AutomaticOrientation = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("nodeplane", ""))
        ViewChanges.Manager = True
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim res As New spSymmetry(Nothing, Nothing)
        res.ViewChanges = ViewChanges
        res.AutomaticOrientation = AutomaticOrientation
        res.VectorValue = VectorValue.DeepCopy
        Return res
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim axisText As String = Nothing
        ' The axis suffix is shown only for a manual normal that lines up with a coordinate axis,
        ' so automatic planes and skewed vectors show the plain name.
        If Not AutomaticOrientation AndAlso VectorValue.EffectiveAxis <> AxisType.None Then
            axisText = " <" & CommonCode.AxisName(VectorValue.EffectiveAxis) & ">"
        End If

        Dim res As New ManagerCustomTreeNode(DisplayName & axisText, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 86, "")
        SelectionPropertyHelper.ShowSuppressState(res, SuppressedSomehow(container))
        If Not NamedSelection Is Nothing AndAlso Not NamedSelection.Hidden Then
            res.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, res, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(res, allowTimeDependence, AllowPositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver), VectorValue, Nothing, Nothing, Nothing)
            Dim centerError As String = Nothing
            ' PlaneNormal returns Nothing only for an unsupported face or a zero manual normal,
            ' and it fills centerError in both cases.
            If PlaneNormal(model, centerError) Is Nothing Then
                res.ReportError(centerError, ErrorSeverity.Fatal)
            End If

            spMoment.NonAxisAlignedBeamBCBugCheck(model.NamedSelections.NodesInSelection(model, True, NamedSelection), model, res)
        End If
        If Me.ManagerNodeExpanded Then
            res.Expand()
        End If

        ViewChanges.Manager = False
        Return res
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "symmetry"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "symmetry"
        End Get
    End Property

    Public Overrides Function EditUI(allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        ' Symmetry is never time dependent, so the constant False forces this off whatever the
        ' caller passes.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim editor As New frmSelectionPropertyEditor
        editor.Text = DefaultName
        namedSelections.PopulateComboBox(editor.cboNS, NamedSelection, AllowedSelectionTypes(), DefaultName, True, False)
        Dim controls As New List(Of ILoadComponentEditor)
        controls.AddRange(VectorValue.UiEditControls(False, False, False))
        editor.SetLoadComponents(controls, allowTimeDependence, Nothing)
        editor.pnlCheckboxes.SendToBack()
        editor.chk2.Text = AutomaticText
        editor.chk2.Checked = AutomaticOrientation
        editor.pnlCheckboxes.Visible = True
        ' Only the automatic-orientation checkbox is offered; the other five are hidden.
        editor.chk1.Visible = False
        editor.chk2.Visible = True
        editor.chk3.Visible = False
        editor.Chk4.Visible = False
        editor.Chk5.Visible = False
        editor.Chk6.Visible = False
        editor.SetVectorAxesOptions(VectorValue.EffectiveAxis, "Plane normal")
        If CommonCode.UIState.ShowForm(editor, True, Nothing) = DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, editor.cboNS)
            AutomaticOrientation = editor.chk2.Checked
            ' The vector is rebuilt from the editor's controls rather than edited in place.
            VectorValue = New LoadVector(QuantityType.Dimensionless, editor.LoadControls)
            EditUI = True
        Else
            EditUI = False
        End If
    End Function

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        ' The nodeplane attribute is written only when orientation is automatic.
        If AutomaticOrientation Then
            Writer.WriteAttributeString("nodeplane", "", CommonUtilities.BoolToWord(AutomaticOrientation))
        End If
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Returns Nothing with errorMessage set for failures. For an empty or missing selection it
    ''' returns a default VectorDouble instead of Nothing, so no error is raised.
    ''' </summary>
    Private Function PlaneNormal(ByVal model As ModelData, ByRef errorMessage As String) As VectorDouble?
        Dim faces = FacesToUse(model)
        If faces Is Nothing Then
            errorMessage = "This " & DefaultName & " is applied to an unsupported type of face. It can only be used on solid element faces, shell edges, and beam/truss/spring/damper/gap end faces."
            Return Nothing
        End If
        If faces.Count = 0 Then
            Return New VectorDouble
        End If
        If AutomaticOrientation Then
            ' The dictionary keys collect each node id once, even when faces share nodes. Two
            ' adjacent quad faces with 8 node slots therefore give 6 distinct ids to the plane
            ' fit.
            Dim nodeNumbers As New Dictionary(Of Integer, Integer)
            For Each face In faces
                For Each nodeId In face.NodeIds0
                    nodeNumbers(nodeId) = 0
                Next
            Next
            Return CommonUtilities.PlaneNormal(model, nodeNumbers.Keys, errorMessage, 0.001)
        Else
            Dim normal = VectorValue.NativeTimeless
            Dim normalAsUnit = normal.Normalized
            ' A successfully normalized vector has magnitude 1. A result below 0.5 is treated as
            ' the zero vector, matching the error text.
            If normalAsUnit.Magnitude < 0.5 Then
                errorMessage = "Plane normal vector is zero."
                Return Nothing
            End If
            Return normalAsUnit
        End If

    End Function

    ''' <summary>
    ''' Both entry points share Apply. Because the constraint does not vary over time, the
    ''' time-based overload uses table index 0.
    ''' </summary>
    Public Overrides Sub ApplyRotatedConstraint(ByVal model As ModelData, ByVal target As RotatedConstraintCombiner, ByVal displacements As GlobalVector, ByVal reactions As GlobalVector, ByVal poses As List(Of ElementPose), timeTableIndex As Integer)
        Apply(model, target, timeTableIndex, poses)
    End Sub

    Public Overrides Sub ApplyRotatedConstraintsAtTime(ByVal model As ModelData, ByVal target As RotatedConstraintCombiner, ByVal time As Double, poses As List(Of ElementPose))
        Apply(model, target, 0, poses)
    End Sub

    Private Sub Apply(ByVal model As ModelData, ByVal target As RotatedConstraintCombiner, ByVal timeTableIndex As Integer, ByVal poses As List(Of ElementPose))
        ' Nothing here means PlaneNormal or FacesToUse failed. This is turned into a
        ' SolverException so the solve stops rather than running unconstrained.
        Dim dirs = FindConstraintDirections(model, poses)
        If dirs Is Nothing Then
            Throw New SolverException(CommonUtilities.Capitalize(DefaultName) & " constraint failed")
        End If
        For Each nid In dirs.Keys
            ' Each node gets one translation constraint along the plane normal and up to two
            ' rotation constraints, about the in-plane axes 1 and 2 that FindTangents supplied.
            If dirs(nid).HasNormal(0) Then
                target.AddTranslation(nid, dirs(nid).Normal, 0, timeTableIndex)
            End If

            For axis = 1 To 2
                If dirs(nid).HasRotationAxis(axis) Then
                    target.AddRotation(nid, dirs(nid).RotationAxisByIndex(axis), 0, timeTableIndex)
                End If
            Next
        Next


    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    ''' <summary>
    ''' Accepts any face of a volume element, faces 1 to 4 of a flat element (shell edges), and
    ''' faces above 1 of a line element (end faces). A single face outside these rules makes the
    ''' whole result Nothing, not just a skipped entry. With no selection, the result is an empty
    ''' list.
    ''' </summary>
    Private Function FacesToUse(ByVal model As ModelData) As IList(Of FaceWrapper)
        Dim res As New List(Of FaceWrapper)
        If Not NamedSelection Is Nothing Then
            For Each af In NamedSelection.Faces
                Dim ele = model.Element(af.ElemID)
                If (ele.IsVolume Or (ele.IsFlat AndAlso af.FaceID <= 4) Or (ele.IsLine AndAlso af.FaceID > 1)) Then
                    res.Add(ele.Face(af.FaceID))
                Else
                    Return Nothing
                End If
            Next
        End If
        Return res
    End Function

    Private Function FindConstraintDirections(ByVal model As ModelData, ByVal poses As List(Of ElementPose)) As Dictionary(Of Integer, spFrictionlessSupport.NodeNormal)
        Dim res As Dictionary(Of Integer, spFrictionlessSupport.NodeNormal) = Nothing
        Dim pn = PlaneNormal(model, Nothing)

        If pn IsNot Nothing Then
            ' The DirectCast holds because FacesToUse returns either a List(Of FaceWrapper) or
            ' Nothing.
            Dim includedFaces = DirectCast(FacesToUse(model), List(Of FaceWrapper))
            If includedFaces IsNot Nothing Then
                res = New Dictionary(Of Integer, spFrictionlessSupport.NodeNormal)
                For Each face In includedFaces
                    ' Every node of every included face gets the same plane normal. A node shared
                    ' between faces is simply overwritten with an equal entry.
                    For i = 1 To face.NumFaceNodes
                        Dim nodeNum = face.NodeId(i)
                        Dim ddir = New spFrictionlessSupport.NodeNormal()
                        ddir.Normal = pn.Value
                        res(nodeNum) = ddir
                    Next
                Next
                ' FindTangents completes each NodeNormal with its rotation axes, using the element
                ' poses.
                spFrictionlessSupport.FindTangents(model, NamedSelection, res, False, poses)
            End If

        End If
        Return res
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Direct3D9.Device, time As Double, isActive As Boolean) As System.Collections.Generic.IList(Of VertexBufferWrapper)
        ' The display uses the same constraint directions as the solver, computed from the cached
        ' display poses.
        Return spFrictionlessSupport.RotatableVertexBufferShared(Display, model, slimDXDevice, NamedSelection, FindConstraintDirections(model, model.DisplayCache.Poses))
    End Function

    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' Each solver has its own list of supported analysis types. Internal and CCX share the
        ' broadest list, and any solver not listed is invalid.
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return (analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.Eigen3D) Or (analysisType = AnalysisTypeType.DynResp3D) Or (analysisType = AnalysisTypeType.NonlinearDynResp3D) Or (analysisType = AnalysisTypeType.Buckling3D) Or (analysisType = AnalysisTypeType.Nonlinear3D)
            Case SolverType.Radioss
                Return (analysisType = AnalysisTypeType.NonlinearDynResp3D)
            Case SolverType.Mystran
                Return (analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.Eigen3D) Or (analysisType = AnalysisTypeType.Buckling3D)
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function

    Protected Overrides Sub InstantiateValues()
        ' Resets the vector to an empty LoadVector rather than the X-axis default set by the first
        ' constructor.
        VectorValue = New LoadVector()
    End Sub

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim res As New LoadComponentsByName
        ' Exposes the normal as named dimensionless X/Y/Z components.
        res.AddVector(VectorValue, QuantityType.Dimensionless, LoadComponentsByName.CoordinateType.Xyz)
        Return res
    End Function


End Class
