' Defines a support that only resists compression on a face selection, in either a rigid "Hard"
' form or a spring-like "Elastic" form. It reads and writes itself as a "compressiononly" XML
' element and builds a manager tree node that validates settings against the chosen solver. It
' provides an editor dialog with a live force–overclosure graph and per-node stiffness,
' tensile-force and mass values scaled by face area. For the Hard form it keeps a per-node
' closed/open state: InitializeContactStates must run before UpdateContactStates,
' ApplyRotatedConstraint or ClosedContactNodes index that state. Open nodes are drawn in a
' different colour when the arrows are rendered.
Imports SlimDX
Imports ZedGraph

Friend Class spCompressionOnlySupport
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Hard is the enum's zero value, so a ContactType that is never assigned, as in the first
    ''' constructor, stays Hard.
    ''' </summary>
    Private Enum bondType
        Hard
        Elastic
    End Enum

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
        ' Default stiffness and tensile stress for a new support; ArealDensity is not given a
        ' value here.
        NormalStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, 1.0E+13)
        TensileStressAtInfinity = New LoadScalar(QuantityType.Pressure, 0.001)
    End Sub

    ''' <summary>
    ''' Rebuilds a support from its XML element; WriteLimlFile writes this element and this
    ''' constructor reads it back.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)

        Dim name As String = xpiter.Current.GetAttribute("selection", "")

        Me.NamedSelection = namedSelections.GetByName(name)

        ' Hard is the fallback: anything that WordToBool does not read as true, including an
        ' absent attribute, leaves the support Hard.
        Me.ContactType = bondType.Hard
        If CommonUtilities.WordToBool(xpiter.Current.GetAttribute("elastic", "")) Then
            Me.ContactType = bondType.Elastic
        End If

        Me.ViewChanges.Manager = True
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' The copy is built with Nothing for both constructor arguments and then filled in; the
        ' three scalars are deep-copied, while ViewChanges is assigned as the same reference.
        Dim Result As spCompressionOnlySupport = New spCompressionOnlySupport(Nothing, Nothing) With {
            .ViewChanges = Me.ViewChanges,
            .ContactType = Me.ContactType,
            .NormalStiffness = Me.NormalStiffness.DeepCopy(),
            .TensileStressAtInfinity = Me.TensileStressAtInfinity.DeepCopy(),
            .ArealDensity = Me.ArealDensity.DeepCopy()
        }
        Return Result
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode
        Dim Result As ManagerCustomTreeNode
        Const AllowPositionDependence As Boolean = False

        ' The stiffness summary is added to the node label only for Elastic supports, because Hard
        ' supports do not use it.
        Dim KValueMessage As String = Nothing
        If Me.ContactType = bondType.Elastic Then
            KValueMessage = NormalStiffness.SummaryForManager()
        End If

        Result = New ManagerCustomTreeNode(Me.DisplayName() & KValueMessage, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 47, "")
        SelectionPropertyHelper.ShowSuppressState(Result, Me.SuppressedSomehow(container))

        ' Hidden named selections get no child node, but their faces are still checked below.
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then
            Result.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If

        ' Suppressed supports skip every validity check, so they never report errors.
        If Not Me.SuppressedSomehow(container) Then

            SelectionPropertyHelper.ErrorCheck(model, Result, Me.AllowedSelectionTypes(), Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)

            If Me.ContactType = bondType.Elastic Then

                ' Both position- and time-dependence are disallowed here, because the local
                ' constant is False and it is And-ed in.
                SelectionPropertyHelper.ComponentErrorCheck(Result, allowTimeDependence And AllowPositionDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, NormalStiffness, TensileStressAtInfinity)
                SelectionPropertyHelper.ComponentErrorCheck(Result, allowTimeDependence And AllowPositionDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, ArealDensity, Nothing)
            End If

            ' Areal density must be nonzero with SolverType.Radioss and exactly zero with every
            ' other solver, so each solver gets exactly one of these two fatal checks.
            If model.Solver <> SolverType.Radioss Then
                If ArealDensity.Component.NativeValue() <> 0# Then
                    Result.ReportError("Areal density is not allowed with the " + ModelData.SolverName(model.Solver) + " solver.", ErrorSeverity.Fatal)
                End If
            Else
                If ArealDensity.Component.NativeValue() = 0# Then
                    Result.ReportError("Areal density is zero. It must be nonzero with the " + ModelData.SolverName(model.Solver) + " solver.", ErrorSeverity.Fatal)
                End If
            End If

            If Me.ContactType = bondType.Elastic AndAlso NormalStiffness.NativeValueTimeless() <= 0# Then
                Result.ReportError("Stiffness per unit area is zero or negative. It must be strictly positive.", ErrorSeverity.Fatal)
            End If

            ' Maximum tensile stress may be zero with SolverType.Radioss but must be strictly
            ' positive with the other solvers.
            If Me.ContactType = bondType.Elastic Then
                If model.Solver = SolverType.Radioss Then
                    If TensileStressAtInfinity.NativeValueTimeless() < 0# Then
                        Result.ReportError("Maximum tensile stress is negative. It must be zero or positive.", ErrorSeverity.Fatal)
                    End If
                Else
                    If TensileStressAtInfinity.NativeValueTimeless() <= 0# Then
                        Result.ReportError("Maximum tensile stress is zero or negative. It must be strictly positive.", ErrorSeverity.Fatal)
                    End If
                End If
            End If

            ' Each solver allows one form: Internal takes only Hard, while CCX and Radioss take
            ' only Elastic.
            If model.Solver = SolverType.Internal And Me.ContactType = bondType.Elastic Then
                Result.ReportError("The Elastic option is not allowed with this solver.", ErrorSeverity.Fatal)
            End If

            If (model.Solver = SolverType.CCX Or model.Solver = SolverType.Radioss) And Me.ContactType = bondType.Hard Then
                Result.ReportError("The Hard option is not allowed with this solver.", ErrorSeverity.Fatal)
            End If

            ' Faces must be linear or quadratic triangles or quads; the GoTo leaves after the
            ' first bad face, so at most one face error is reported.
            For Each ThisFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                Dim ElemID As Integer = ThisFace.ElemID
                Dim FaceID As Integer = ThisFace.FaceID
                Select Case model.Element(ElemID).FaceShape(FaceID)
                    Case FaceShapeType.Quad4, FaceShapeType.Quad8, FaceShapeType.Tri3, FaceShapeType.Tri6
                        'Do nothing
                    Case Else
                        Result.ReportError("This compression only support is applied to a face which is not 2D on element " & CStr(ElemID) & ".", ErrorSeverity.Fatal)
                        GoTo DoneChecking
                End Select
            Next
DoneChecking:

            SelectionPropertyHelper.PyramidFaceErrorCheck(Result, model, Me.NamedSelection, Me.DefaultName)

        End If

        If Me.ManagerNodeExpanded Then
            Result.Expand()
        End If

        ' Clears the flag that asked for the manager node to be rebuilt, now that it has been
        ' rebuilt.
        Me.ViewChanges.Manager = False

        Return Result
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "compression only support"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "compressiononly"
        End Get
    End Property

    ''' <summary>
    ''' Stiffness per unit area; multiplied by a node's area in NodeStiffnesses.
    ''' </summary>
    Private NormalStiffness As LoadScalar

    ''' <summary>
    ''' Tensile stress limit per unit area; used for the graph curve and, times area, for each
    ''' node's tensile force.
    ''' </summary>
    Private TensileStressAtInfinity As LoadScalar

    ''' <summary>
    ''' Mass per unit area; only solver Radioss accepts a nonzero value.
    ''' </summary>
    Private ArealDensity As LoadScalar

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        Const AllowPositionDependence As Boolean = False
        ' The constant is False, so after this line time dependence is always off for the editors
        ' built below.
        allowTimeDependence = allowTimeDependence And AllowPositionDependence
        Dim EditorForm As frmSelectionPropertyEditor
        EditorForm = New frmSelectionPropertyEditor()

        EditorForm.Text() = Me.DefaultName

        namedSelections.PopulateComboBox(EditorForm.cboNS, Me.NamedSelection, AllowedSelectionTypes, Me.DefaultName, True, False)

        Dim LoadControlEditors As List(Of ILoadComponentEditor)
        LoadControlEditors = New List(Of ILoadComponentEditor)
        LoadControlEditors.AddRange(NormalStiffness.UiEditControls(allowTimeDependence, "Stiffness per unit area", False))
        LoadControlEditors.AddRange(TensileStressAtInfinity.UiEditControls(allowTimeDependence, "Maximum tensile stress", False))
        LoadControlEditors.Add(New LoadComponentGraph())
        ' The graph sits at index 2, so the areal density editor ends up at index 3;
        ' EditorForm.LoadControls uses the same indices when the values are read back.
        LoadControlEditors.AddRange(ArealDensity.UiEditControls(allowTimeDependence, "Areal density (OpenRadioss)", False))

        EditorForm.SetLoadComponents(LoadControlEditors, allowTimeDependence, Nothing)

        ' Any change in the first three editors redraws the graph from the current stiffness and
        ' tensile stress; the call below draws it once before the form is shown.
        AddHandler LoadControlEditors(0).InputChanged, Sub() UpdateGraph(LoadControlEditors(0), LoadControlEditors(1), LoadControlEditors(2))
        AddHandler LoadControlEditors(1).InputChanged, Sub() UpdateGraph(LoadControlEditors(0), LoadControlEditors(1), LoadControlEditors(2))
        AddHandler LoadControlEditors(2).InputChanged, Sub() UpdateGraph(LoadControlEditors(0), LoadControlEditors(1), LoadControlEditors(2))
        UpdateGraph(LoadControlEditors(0), LoadControlEditors(1), LoadControlEditors(2))

        EditorForm.rdoSubType1.Text = "Hard (internal solver)"
        EditorForm.rdoSubType2.Text = "Elastic (CCX, OpenRadioss)"
        ' Puts the second radio button 1.2 widths of the first to the right of the first one's
        ' left edge, leaving a gap of 20% of that width.
        EditorForm.rdoSubType2.Left = EditorForm.rdoSubType1.Left + EditorForm.rdoSubType1.Width * 1.2
        EditorForm.rdoSubType1.Visible = True
        EditorForm.rdoSubType2.Visible = True
        AddHandler EditorForm.rdoSubType1.CheckedChanged, AddressOf rdoType_CheckedChanged
        AddHandler EditorForm.rdoSubType2.CheckedChanged, AddressOf rdoType_CheckedChanged

        ' Setting Checked raises CheckedChanged, which enables or disables the value editors to
        ' match the stored type.
        EditorForm.rdoSubType1.Checked = (Me.ContactType = bondType.Hard)
        EditorForm.rdoSubType2.Checked = (Me.ContactType = bondType.Elastic)

        Dim EditOK As Boolean = (CommonCode.UIState.ShowForm(EditorForm, True, Nothing) = Windows.Forms.DialogResult.OK)

        If EditOK Then
            Me.ViewChanges.Manager = True

            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, EditorForm.cboNS)

            ' Values are rebuilt from the form's controls only when the user confirms; on cancel
            ' the old scalars stay.
            Me.NormalStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, EditorForm.LoadControls(0), Nothing)
            Me.TensileStressAtInfinity = New LoadScalar(QuantityType.Pressure, EditorForm.LoadControls(1), Nothing)
            ' Index 3, not 2, because index 2 is the graph control.
            Me.ArealDensity = New LoadScalar(QuantityType.ArealDensity, EditorForm.LoadControls(3), Nothing)

            If EditorForm.rdoSubType1.Checked Then
                Me.ContactType = bondType.Hard
            End If

            If EditorForm.rdoSubType2.Checked Then
                Me.ContactType = bondType.Elastic
            End If

        End If

        Return EditOK

    End Function

    ''' <summary>
    ''' Value editors are enabled only while the Elastic button is checked, because Hard supports
    ''' ignore them.
    ''' </summary>
    Private Sub rdoType_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim Rdo As RadioButton = sender
        Dim This As frmSelectionPropertyEditor
        ' Relies on the radio buttons being placed directly on the editor form, so their Parent
        ' can be cast to it.
        This = Rdo.Parent

        This.LoadControls(0).Enabled = This.rdoSubType2.Checked
        This.LoadControls(1).Enabled = This.rdoSubType2.Checked
        This.LoadControls(2).Enabled = This.rdoSubType2.Checked
        This.LoadControls(3).Enabled = This.rdoSubType2.Checked

    End Sub

    ''' <summary>
    ''' Draws 41 points of stress against overclosure across a span set by the graph's ScaleLevel.
    ''' For example, ScaleLevel -3 gives Limit 0.001 in native length, shown in mm, with points
    ''' every 0.00005 from -0.001 to 0.001.
    ''' </summary>
    Public Shared Sub UpdateGraphSmoothedLinearGap(ByVal k As Double, ByVal stressAtInfinity As Double, ByVal stressUnit As UnitClass, ByVal graphControl As LoadComponentGraph)
        With graphControl
            Dim ScaleLevel As Integer = .ScaleLevel
            Dim Limit As Double = 1 * 10 ^ ScaleLevel
            Dim DefaultLengthUnit As UnitClass
            DefaultLengthUnit = New UnitClass(QuantityType.First)
            ' Picks the display length unit from the order of magnitude, so axis numbers stay
            ' readable.
            Select Case ScaleLevel
                Case -12 To -7
                    DefaultLengthUnit.SetFromFileString("nm")
                Case -6 To -4
                    DefaultLengthUnit.SetFromFileString("μm")
                Case -3 To -1
                    DefaultLengthUnit.SetFromFileString("mm")
                Case Else
                    DefaultLengthUnit.SetFromFileString("m")
            End Select

            Dim Points As PointPairList = New PointPairList

            ' Zero stiffness yields no points, and the fallback Y range below is used instead.
            If k <> 0# Then

                For i As Integer = -20 To 20
                    Dim len As Double = Limit * i / 20
                    ' The stress at each point is the overclosure times the modulus that
                    ' CommonUtilities.LinearGapModulus returns for that overclosure.
                    Dim y As Double = len * CommonUtilities.LinearGapModulus(len, k, stressAtInfinity)
                    Dim lenUser As Double = DefaultLengthUnit.ConvertToUser(len) 'm->mm
                    Dim yUser As Double = stressUnit.ConvertToUser(y) 'Pa->Pa
                    Points.Add(New PointPair(lenUser, yUser))
                Next
            End If

            Dim RangeMax As Double = Double.MinValue
            Dim RangeMin As Double = Double.MaxValue

            For Each Pnt As PointPair In Points
                RangeMax = Math.Max(RangeMax, Pnt.Y)
                RangeMin = Math.Min(RangeMin, Pnt.Y)
            Next

            ' With no points, the Y axis spans zero to the converted value of 1e9 native stress
            ' units.
            If Points.Count = 0 Then
                RangeMax = stressUnit.ConvertToUser(1000000000)
                RangeMin = 0#
            End If

            ' The top is capped at 1e9 native units, and the bottom reaches at least a fifth of
            ' the top below zero; for example, a maximum of 5e8 and a minimum of 0 gives a range
            ' from -1e8 to 5e8.
            RangeMax = Math.Min(RangeMax, stressUnit.ConvertToUser(1000000000)) 'Avoid silly scaling of the Y axis
            RangeMin = Math.Min(RangeMin, -RangeMax / 5)

            Dim YAxisLabel As String
            Select Case stressUnit.Quantity
                Case QuantityType.Pressure
                    YAxisLabel = "Pressure"
                Case QuantityType.Force
                    YAxisLabel = "Force"
            End Select

            .SetPoints(Points, "Overclosure /" + DefaultLengthUnit.ToString(), YAxisLabel + " / " + stressUnit.ToString(), DefaultLengthUnit.ConvertToUser(-Limit), DefaultLengthUnit.ConvertToUser(Limit), RangeMin, RangeMax)
        End With

    End Sub


    ''' <summary>
    ''' Reads the current constant values from the editors, so the graph follows unsaved edits.
    ''' </summary>
    Public Shared Sub UpdateGraph(ByVal stiffnessControl As LoadComponentEditor, ByVal tensileStressControl As LoadComponentEditor, ByVal graphControl As LoadComponentGraph)
        UpdateGraphSmoothedLinearGap(stiffnessControl.NativeValueConstant(), tensileStressControl.NativeValueConstant(), tensileStressControl.UnitControl.GetUnit(), graphControl)
    End Sub

    ''' <summary>
    ''' The elastic attribute is written only for Elastic supports; the reading constructor treats
    ''' its absence as Hard.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", Me.NsName)
        If ContactType = bondType.Elastic Then
            Writer.WriteAttributeString("elastic", "", CommonUtilities.BoolToWord(True))
        End If
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Sub NodeStiffnesses(ByVal model As ModelData, ByVal poses As List(Of ElementPose), ByRef nodeIds As List(Of Integer),
                                    ByRef normalStiffnesses As List(Of Double), ByRef tensileForces As List(Of Double),
                                    ByRef normals As List(Of VectorDouble), Optional ByRef masses As List(Of Double) = Nothing)

        Dim Areas As List(Of Double)
        ' Per-node areas, node IDs and normals come from spElasticSupport.NodeStiffnesses; this
        ' method only scales each area by the per-area quantities.
        spElasticSupport.NodeStiffnesses(model, Me.NamedSelection, poses, nodeIds, Areas, normals, Nothing)

        normalStiffnesses = New List(Of Double)
        tensileForces = New List(Of Double)
        masses = New List(Of Double)

        ' Output lists follow the order of Areas. For example, an area of 0.01 with the default
        ' stiffness of 1e13 gives a nodal stiffness of 1e11.
        For Each Area As Double In Areas
            normalStiffnesses.Add(Area * Me.NormalStiffness.NativeValueTimeless())
            tensileForces.Add(Area * Me.TensileStressAtInfinity.NativeValueTimeless())
            masses.Add(Area * Me.ArealDensity.NativeValueTimeless())
        Next

    End Sub

    'Set every state as closed (+ve reaction).
    Public Sub InitializeContactStates(ByVal model As ModelData, ByVal poses As List(Of ElementPose))
        ' Every node that has a normal on the selection starts closed, which replaces any earlier
        ' states.
        Dim Normals As Dictionary(Of Integer, VectorDouble) = ElementMatrices.FindNormals(model, NamedSelection, poses, Nothing)

        Me.NodeContactStates = New Dictionary(Of Integer, Boolean)

        For Each NodeID As Integer In Normals.Keys
            NodeContactStates(NodeID) = True
        Next

    End Sub

    ''' <summary>
    ''' Hard supports only. This is one step of the contact iteration: it reads the node's reaction
    ''' and displacement along its unit normal and changes each node's state from that. It needs
    ''' InitializeContactStates to have created an entry for every node with a normal.
    ''' </summary>
    Public Sub UpdateContactStates(ByVal model As ModelData, ByVal displacements As GlobalVector, ByVal reactions As GlobalVector, ByVal poses As List(Of ElementPose))
        Select Case Me.ContactType
            Case bondType.Elastic
                Throw New SolverException(CommonUtilities.Capitalize(Me.DefaultName) & " failed.")
            Case bondType.Hard
                Dim Normals As Dictionary(Of Integer, VectorDouble) = ElementMatrices.FindNormals(model, NamedSelection, poses, Nothing)
                For Each NodeID In Normals.Keys
                    Dim Normal As VectorDouble = Normals(NodeID).Normalized

                    Dim FTotal As VectorDouble = New VectorDouble(reactions.Value(NodeID, PointLoad.PointLoadType.DisplX), reactions.Value(NodeID, PointLoad.PointLoadType.DisplY), reactions.Value(NodeID, PointLoad.PointLoadType.DisplZ))

                    Dim Reaction As Double
                    'Positive
                    Reaction = FTotal.Dot(Normal)
                    Dim DTotal As VectorDouble = New VectorDouble(displacements.Value(NodeID, PointLoad.PointLoadType.DisplX), displacements.Value(NodeID, PointLoad.PointLoadType.DisplY), displacements.Value(NodeID, PointLoad.PointLoadType.DisplZ))

                    Dim Displacement As Double
                    'Positive
                    Displacement = DTotal.Dot(Normal)

                    ' A closed node stays closed while its normal reaction is zero or negative and
                    ' opens when it turns positive. An open node closes once its normal
                    ' displacement is zero or positive.
                    If Me.NodeContactStates(NodeID) Then
                        'If we were previously closed and we are now tending to open
                        'mark us as open.
                        Me.NodeContactStates(NodeID) = (Reaction <= 0.0#)
                    Else
                        'If we were previously open we will become open again when we open further.
                        Me.NodeContactStates(NodeID) = (Displacement >= 0.0#)
                    End If

                Next
            Case Else
                Throw New Exception("Unknown support stiffness type.")
        End Select

    End Sub

    Public Overrides Sub ApplyRotatedConstraint(ByVal model As ModelData, ByVal target As RotatedConstraintCombiner, ByVal displacements As GlobalVector, ByVal reactions As GlobalVector, ByVal poses As List(Of ElementPose), ByVal timeTableIndex As Integer)

        'Open condition: Normal force must be tensile. 
        'Closed condition: U must be compressive.

        If displacements IsNot Nothing Then
            Select Case Me.ContactType
                Case bondType.Elastic
                    Throw New SolverException(CommonUtilities.Capitalize(Me.DefaultName) & " failed.")
                Case bondType.Hard

                    Dim Normals As Dictionary(Of Integer, VectorDouble) = ElementMatrices.FindNormals(model, NamedSelection, poses, Nothing)
                    For Each NodeID In Normals.Keys
                        Dim Normal As VectorDouble = Normals(NodeID).Normalized
                        ' Only closed nodes get a constraint: zero values with the node's unit
                        ' normal, so open nodes move freely.
                        If Me.NodeContactStates(NodeID) Then
                            target.AddTranslation(NodeID, Normal, 0.0#, 0)
                        End If
                    Next
                Case Else
                    Throw New SolverException(CommonUtilities.Capitalize(Me.DefaultName) & " failed.")
            End Select
        End If

    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As Collections.Generic.IList(Of VertexBufferWrapper)

        Dim Result As IList(Of VertexBufferWrapper)
        ' Nothing is drawn unless the selection exists and is a face selection.
        If Me.NamedSelection Is Nothing OrElse Not Me.NamedSelection.MatchesType(Me.AllowedSelectionTypes) Then
            Result = Nothing
            Return Result
        End If

        'Find visible nodes
        Dim Normals As Dictionary(Of Integer, VectorDouble) = ElementMatrices.FindNormals(model, Me.NamedSelection, model.DisplayCache.Poses, Nothing)

        'Arrow shape base.
        Dim Points As SlimDXCommon.VertexPositionNormalColor2() = SlimDXCommon.MakeArrowHead(False)
        Dim NumVertices As Integer = Points.Length
        Dim i As Integer
        ' Scales the arrow template once to screen size; each node then gets a copy of it.
        For i = 0 To NumVertices - 1
            Display.ScaleSymbolToScreen(Points(i).position, 2.0F)
        Next

        'Allocate array of results. 
        Dim TotalArraySize As Integer = 0

        ' The first pass counts visible nodes so the vertex array is sized exactly; with none
        ' visible the array is empty.
        For Each nodeId In Normals.Keys
            If model.NodeVisible(nodeId) Then
                TotalArraySize += NumVertices
            End If
        Next

        Dim Triangles(TotalArraySize - 1) As SlimDXCommon.VertexPositionNormalColor2

        Dim CurrentWriteIndex As Integer = 0

        Dim RotateVertices As Matrix

        For Each nodeId In Normals.Keys
            If model.NodeVisible(nodeId) Then

                'Copy arrow shape into Triangles
                Array.Copy(Points, 0, Triangles, CurrentWriteIndex, NumVertices)

                'Then transform them
                CurrentWriteIndex += NumVertices
                ' Each copy is rotated to the node's normal and then moved to the node's display
                ' position; the order matters because the rotation acts about the origin.
                RotateVertices = SlimDXCommon.RotationMatrix(Normals.Item(nodeId).ToVector3)
                For i = CurrentWriteIndex - NumVertices To CurrentWriteIndex - 1
                    Triangles(i).position = Vector3.TransformCoordinate(Triangles(i).position, RotateVertices)
                    Triangles(i).normal = Vector3.TransformNormal(Triangles(i).normal, RotateVertices)
                Next

                For i = CurrentWriteIndex - NumVertices To CurrentWriteIndex - 1
                    Triangles(i).position += model.NodeCoordinatesDisplay(nodeId).ToVector3
                Next

                ' Open nodes get a separate colour; before any solve NodeContactStates is Nothing,
                ' so every arrow keeps the template colour.
                If Me.NodeContactStates IsNot Nothing AndAlso Me.NodeContactStates(nodeId) = False Then
                    For i = CurrentWriteIndex - NumVertices To CurrentWriteIndex - 1
                        Triangles(i).color = -5592406
                    Next
                End If

            End If
        Next

        Result = New VertexBufferWrapper() {New VertexBufferWrapper(slimDXDevice, Direct3D9.PrimitiveType.TriangleList, Triangles, False)}

        Return Result
    End Function

    ''' <summary>
    ''' Only three solver and analysis pairs are valid, one for each of the Internal, CCX and
    ''' Radioss solvers.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return ((solver = SolverType.Internal And analysisType = AnalysisTypeType.Static3D) Or
                (solver = SolverType.CCX And analysisType = AnalysisTypeType.Nonlinear3D) Or
                (solver = SolverType.Radioss And analysisType = AnalysisTypeType.NonlinearDynResp3D))
    End Function

    ''' <summary>
    ''' Each scalar is rebuilt in the new system, converting its values when convertValues is set,
    ''' and the manager node is marked for rebuild.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

        NormalStiffness = New LoadScalar(NormalStiffness, newSystem, convertValues)
        TensileStressAtInfinity = New LoadScalar(TensileStressAtInfinity, newSystem, convertValues)
        ArealDensity = New LoadScalar(ArealDensity, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        NormalStiffness.UpdateUnitSystem(system)
        TensileStressAtInfinity.UpdateUnitSystem(system)
        ArealDensity.UpdateUnitSystem(system)
    End Sub

    'Return all node IDs which were in closed contact state at the most recent timestep.
    Public Function ClosedContactNodes() As IEnumerable(Of Integer)
        ' Requires NodeContactStates to have been filled by InitializeContactStates; True means
        ' closed.
        Dim Result As New List(Of Integer)
        For Each NodeID In Me.NodeContactStates.Keys
            If Me.NodeContactStates(NodeID) Then
                Result.Add(NodeID)
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Selected form of support; it decides which checks, editor fields and solver paths apply.
    ''' </summary>
    Private ContactType As bondType
    ''' <summary>
    ''' Maps node ID to contact state, with True meaning closed; it stays Nothing until
    ''' InitializeContactStates runs.
    ''' </summary>
    Private NodeContactStates As Dictionary(Of Integer, Boolean)

    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False

    Protected Overrides Sub InstantiateValues()
        NormalStiffness = New LoadScalar
        TensileStressAtInfinity = New LoadScalar
        ArealDensity = New LoadScalar
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        ComponentsByName = New LoadComponentsByName

        ' The names given here are the keys under which the three scalars are looked up by name.
        ComponentsByName.AddScalar(NormalStiffness, QuantityType.ForcePerLengthCubed, "stiffness")
        ComponentsByName.AddScalar(TensileStressAtInfinity, QuantityType.Pressure, "tensilestress")
        ComponentsByName.AddScalar(ArealDensity, QuantityType.ArealDensity, "arealdensity")

    End Function

    ''' <summary>
    ''' Lets callers test for the Elastic form without seeing the private enum.
    ''' </summary>
    Public ReadOnly Property Elastic As Boolean
        Get
            Elastic = (Me.ContactType = bondType.Elastic)
        End Get
    End Property

End Class
