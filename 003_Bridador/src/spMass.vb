''' <summary>
''' Adds a lumped point mass to each node of a named node selection. The total mass in ScalarValue
''' is split evenly across those nodes and written as a diagonal 3×3 block on each node's
''' translational degrees of freedom in the mass matrix. NodesToApplyTo feeds both MassPerNode and
''' ApplyMatrices, so the node count used for the split matches the nodes that receive mass. The
''' class also supplies the editing dialog, the manager tree entry and its checks, XML save and load
''' keyed on the "selection" attribute, unit changes, and a blue line symbol drawn at each visible
''' node. Time dependence is switched off through a constant, so the mass is only read as a timeless
''' value.
''' </summary>
Class spMass
    Inherits SelectionPropertyBaseWithNamedSelection
#Region "basic methods"
    ''' <summary>
    ''' Builds the property directly from a selection; this constructor does not set the mass value.
    ''' </summary>
    Sub New(namedSelection As INamedSelection, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Restores the property from a saved element by looking up the name that WriteLimlFile stored
    ''' in the "selection" attribute.
    ''' </summary>
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection)
        MyBase.New(configurations)

        Dim ns As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(ns)
    End Sub
#End Region

#Region "perform operations"
    ''' <summary>
    ''' Total mass for the whole selection. EditUI and ChangeUnits replace it with a new object,
    ''' while UpdateUnitSystem updates it in place.
    ''' </summary>
    Private ScalarValue As LoadScalar
    ''' <summary>
    ''' Fixed at False, so the editor and the manager check both treat time dependence as
    ''' disallowed, whatever the caller passes.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = False, AllowPositionDependence As Boolean = False
    ''' <summary>
    ''' Only the mass matrix is touched; stiffness, damping and poses are ignored. A missing mass
    ''' matrix means nothing is added.
    ''' </summary>
    Public Overrides Sub ApplyMatrices(model As ModelData,
            stiffnessMatrix As ILoadable, massMatrix As ILoadable, dampingMatrix As ILoadable, poses As List(Of ElementPose))
        If massMatrix Is Nothing Then Return
        ' Computed once before the loop because every node gets the same share.
        Dim mass As Double = MassPerNode()
        For Each nd In NodesToApplyTo()
            ' One 3×3 block per node, indexed from 1, with rows and columns for the node's X, Y
            ' and Z displacements. Only the diagonal is set, so there is no coupling between
            ' directions and no rotational inertia.
            Dim m As New ElementMatrix(3, nd, {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ})
                m.ValueByIndex(1, 1) = mass
                m.ValueByIndex(2, 2) = mass
                m.ValueByIndex(3, 3) = mass
            ' Example: a total of 12 over 4 nodes puts 3 on each of the three diagonal entries of
            ' all four blocks.
            massMatrix.ApplyMassMatrix(m)
        Next
    End Sub
#End Region

#Region "public interfaces"
    ''' <summary>
    ''' Returns a new list on each call. It holds the selection's node numbers when the selection
    ''' exists and is a node selection, and is empty otherwise, so face or element selections
    ''' receive no mass.
    ''' </summary>
    Public Function NodesToApplyTo() As List(Of Integer)
        NodesToApplyTo = If(Me.NamedSelection IsNot Nothing AndAlso Me.NamedSelection.MatchesType(SelectionType.Nodes),
            New List(Of Integer)(Me.NamedSelection), New List(Of Integer))
    End Function
    Public Function MassPerNode() As Double
        Dim n As Integer = NodesToApplyTo.Count
        ' Avoids dividing by zero. A total of 10 over 4 nodes gives 2.5 per node; over 0 nodes it
        ' gives 0.
        MassPerNode = If(n > 0, ScalarValue.NativeValueTimeless / n, 0)
    End Function
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' The copy starts with no selection or configurations, shares the same ViewChanges object,
        ' and takes a deep copy of the mass value.
        Return (New spMass(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, .ScalarValue = Me.ScalarValue.DeepCopy})
    End Function
    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "mass"
        End Get
    End Property
    ''' <summary>
    ''' Element name used when saving; it differs from DefaultNameShared, which is the display name.
    ''' </summary>
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "mass2"
        End Get
    End Property

    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection,
            maxNodeId As Integer,
            solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        ' CanAllowTimeDependence is False, so this yields False and the editor offers only a
        ' constant value.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence 'should not allow time dependence
        Dim res As Boolean
        Dim editor As New frmSelectionPropertyEditor
        With editor
            .Text = Me.DefaultName
            ' Only node selections are listed, matching AllowedSelectionTypes.
            namedSelections.PopulateComboBox(.cboNS, Me.NamedSelection, spMass.AllowedSelectionTypes, Me.DefaultName)
            .SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, ""), allowTimeDependence)

            ' Nothing changes unless the dialog ends with OK; cancelling returns False.
            If CommonCode.UIState.ShowForm(editor) = DialogResult.OK Then
                ' Flags the manager tree for rebuilding; ManagerTreeNode clears the flag again.
                Me.ViewChanges.Manager = True

                SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, .cboNS)
                ' Control 0 is the only editor added above, so it holds the new total mass.
                Me.ScalarValue = New LoadScalar(QuantityType.Mass, .LoadControls(0))
                res = True
            End If
        End With
        Return res
    End Function

    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean,
            namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
        Dim mtext As String = Me.DisplayName & Me.ScalarValue.SummaryForManager
        Dim t As New ManagerCustomTreeNode(mtext, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 51)
        SelectionPropertyHelper.ShowSuppressState(t, Me.SuppressedSomehow(container))
        ' Hidden selections are not listed under the mass entry.
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then t.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections))
        ' Suppressed entries skip every check, so they report no errors for the analysis type or
        ' the value.
        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, t, spMass.AllowedSelectionTypes, Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            SelectionPropertyHelper.ComponentErrorCheck(t, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, Me.ScalarValue)
        End If
        If Me.ManagerNodeExpanded Then t.Expand()
        ' Cleared once the node has been rebuilt, pairing with the flag set in EditUI and
        ' ChangeUnits.
        Me.ViewChanges.Manager = False
        Return t
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        ' Writes the element that the XML constructor reads back; the selection is stored by name
        ' and resolved again with GetByName.
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", Me.NsName)
        Me.WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes
    End Function

    Public Overrides Sub Render(ByRef Display As ViewSettings, model As ModelData,
        slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean)
        ' The symbol buffer is rebuilt on every call; time and isActive do not affect the drawing.
        CreateSymbols(Display, model, slimDXDevice).Render(True, False)
    End Sub
    ''' <summary>
    ''' Each symbol is built in screen space around the projected world origin, which keeps it a
    ''' fixed size on screen. It is then unprojected into world space and moved to its node.
    ''' </summary>
    Private Function CreateSymbols(ByRef displayInfo As ViewSettings, ByRef Model As ModelData,
        slimDXDevice As SlimDX.Direct3D9.Device) As VertexBufferWrapper
        ' With no selection an empty buffer is returned, so Render still gets a buffer.
        If Me.NamedSelection Is Nothing Then Return New VertexBufferWrapper(slimDXDevice)
        Dim vertices As SlimDXCommon.VertexPositionColor2()
        If Me.NamedSelection.MatchesType(SelectionType.Nodes) Then
            'find number of vertices
            Dim nVertices As Integer = 0
            For Each nd As Integer In NamedSelection
                ' Each visible node needs 18 vertices, the nine segments that MakePointMass
                ' writes; with no visible nodes the array is empty.
                If Model.NodeVisible(nd) Then nVertices = nVertices + 18
            Next
            ReDim vertices(nVertices - 1)

            'create point masses
            Dim VertexIndex As Integer = 0
            Dim VerticesThisPointMass As Integer
            Dim AllVerticesBeforeThisPointMass As SlimDX.Vector3
            ' The projected origin supplies the screen X and Y offset and the depth shared by all
            ' symbol vertices.
            AllVerticesBeforeThisPointMass = displayInfo.ProjectPoint(SlimDX.Vector3.Zero)

            For Each nd As Integer In NamedSelection
                If Model.NodeVisible(nd) Then
                    'point mass
                    VerticesThisPointMass = MakePointMass(vertices, VertexIndex)
                    ' MakePointMass has already advanced VertexIndex by 18, so this range covers
                    ' just the block it wrote. Each vertex is scaled by the view's size factors,
                    ' shifted on screen and unprojected.
                    For i As Integer = VertexIndex - VerticesThisPointMass To VertexIndex - 1
                        'create point mass in its own units
                        vertices(i).Position *= displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor
                        'placement of point mass
                        vertices(i).Position.X += AllVerticesBeforeThisPointMass.X
                        vertices(i).Position.Y += AllVerticesBeforeThisPointMass.Y
                        ' Depth is assigned rather than added, so every vertex sits at the
                        ' projected origin's depth before unprojection.
                        vertices(i).Position.Z = AllVerticesBeforeThisPointMass.Z
                        vertices(i).Position = displayInfo.UnProjectPoint(vertices(i).Position)
                    Next

                    'move point mass to node
                    For i As Integer = VertexIndex - VerticesThisPointMass To VertexIndex - 1
                        ' Adding the node's display coordinates moves the symbol, built at the
                        ' origin, onto the node.
                        vertices(i).Position += Model.NodeCoordinatesDisplay(nd).ToVector3
                        vertices(i).Color = Color.Blue.ToArgb
                    Next
                End If
            Next
        End If
        'create vertex buffer
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, vertices, False)
    End Function
    ''' <summary>
    ''' Writes one symbol as 18 line-list vertices starting at VertexIndex, advances VertexIndex,
    ''' and returns the count so the caller can find the block it filled.
    ''' </summary>
    Private Function MakePointMass(ByRef Vertices() As SlimDXCommon.VertexPositionColor2,
        ByRef VertexIndex As Integer) As Integer
        'define mandatory points in .05x.05" rectangle
        Dim MassVertices(10) As SlimDXCommon.VertexPositionColor2, i As Integer
        ' Index 0 is unused. Points 1 to 4 outline a trapezoid that is wider at the top, and
        ' points 5 to 10 an open loop below its bottom edge.
        MassVertices(1).Position.X = -0.08F
        MassVertices(1).Position.Y = 0.06F
        MassVertices(2).Position.X = 0.08F
        MassVertices(2).Position.Y = 0.06F
        MassVertices(3).Position.X = 0.05F
        MassVertices(3).Position.Y = -0.05F
        MassVertices(4).Position.X = -0.05F
        MassVertices(4).Position.Y = -0.05F
        MassVertices(5).Position.X = -0.015F
        MassVertices(5).Position.Y = -0.05F
        MassVertices(6).Position.X = -0.028F
        MassVertices(6).Position.Y = -0.075F
        MassVertices(7).Position.X = -0.015F
        MassVertices(7).Position.Y = -0.1F
        MassVertices(8).Position.X = 0.015F
        MassVertices(8).Position.Y = -0.1F
        MassVertices(9).Position.X = 0.028F
        MassVertices(9).Position.Y = -0.075F
        MassVertices(10).Position.X = 0.015F
        MassVertices(10).Position.Y = -0.05F
        ' Example: point 1 at (-0.08, 0.06) becomes (-8, 6) before CreateSymbols applies the
        ' screen scaling.
        For i = 1 To 10
            MassVertices(i).Position.X *= 100.0F
            MassVertices(i).Position.Y *= 100.0F
        Next
        'make the 9 line segments
        Vertices(VertexIndex + 0) = MassVertices(1)
        Vertices(VertexIndex + 1) = MassVertices(2)
        Vertices(VertexIndex + 2) = MassVertices(2)
        Vertices(VertexIndex + 3) = MassVertices(3)
        Vertices(VertexIndex + 4) = MassVertices(3)
        Vertices(VertexIndex + 5) = MassVertices(4)
        Vertices(VertexIndex + 6) = MassVertices(4)
        Vertices(VertexIndex + 7) = MassVertices(1)
        Vertices(VertexIndex + 8) = MassVertices(5)
        Vertices(VertexIndex + 9) = MassVertices(6)
        Vertices(VertexIndex + 10) = MassVertices(6)
        Vertices(VertexIndex + 11) = MassVertices(7)
        Vertices(VertexIndex + 12) = MassVertices(7)
        Vertices(VertexIndex + 13) = MassVertices(8)
        Vertices(VertexIndex + 14) = MassVertices(8)
        Vertices(VertexIndex + 15) = MassVertices(9)
        Vertices(VertexIndex + 16) = MassVertices(9)
        Vertices(VertexIndex + 17) = MassVertices(10)
        VertexIndex += 18
        ' Must match the per-node count that CreateSymbols uses to size its array.
        Return 18
    End Function
    ''' <summary>
    ''' Lists, per solver, the analysis types in which a mass may be used; any other solver gives
    ''' False. For example, StaticAxi gives True with the internal solver or CCX and False with
    ''' Mystran.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return (analysisType = AnalysisTypeType.MinCode) Or
                    (analysisType = AnalysisTypeType.Static3D) Or
                    (analysisType = AnalysisTypeType.StaticAxi) Or
                    (analysisType = AnalysisTypeType.Eigen3D) Or
                    (analysisType = AnalysisTypeType.DynResp2D) Or
                    (analysisType = AnalysisTypeType.DynResp3D) Or
                    (analysisType = AnalysisTypeType.DynRespAxi) Or
                    (analysisType = AnalysisTypeType.Buckling3D) Or
                    (analysisType = AnalysisTypeType.Nonlinear3D) Or
                    (analysisType = AnalysisTypeType.NonlinearDynResp3D)
            Case SolverType.Mystran
                Return (analysisType = AnalysisTypeType.Static3D) Or
                    (analysisType = AnalysisTypeType.Eigen3D) Or
                    (analysisType = AnalysisTypeType.Buckling3D)
            Case SolverType.CodeAster
                Return (analysisType = AnalysisTypeType.Nonlinear3D)
            Case SolverType.Radioss
                Return (analysisType = AnalysisTypeType.NonlinearDynResp3D)
            Case Else
                Return False
        End Select
    End Function
    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ' Builds a new value in the new unit system; convertValues is passed on to decide whether
        ' the number is converted.
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' Unlike ChangeUnits, this updates the existing value in place and does not flag the
        ' manager.
        ScalarValue.UpdateUnitSystem(system)
    End Sub
    Protected Overrides Sub InstantiateValues()
        Me.ScalarValue = New LoadScalar
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim b As New LoadComponentsByName
        ' Exposes the total mass under the name "value".
        b.AddScalar(Me.ScalarValue, QuantityType.Mass, "value")
        Return b
    End Function
#End Region
End Class
