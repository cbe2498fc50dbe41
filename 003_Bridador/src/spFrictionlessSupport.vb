' Defines a frictionless support: a boundary condition on a face selection that fixes motion along
' the face normal, optionally to a prescribed distance, and blocks chosen rotations. The XML
' constructor and WriteLimlFile read and write it, EditUI edits the Displacement load, and
' ManagerTreeNode builds the tree node and runs the validity checks. At solve and draw time,
' FindConstraintDirections fills one NodeNormal per node from face normals, FindTangents and
' FindNormalsOnLineEdges. Apply turns those into translation and rotation constraints, and
' RotatableVertexBufferShared turns them into arrow and rotation symbols. ViewChanges.Manager is
' set whenever the tree node must be rebuilt and is cleared once ManagerTreeNode has built it.
Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Collections.Generic
Imports Bridador.VectorDoubleWrapper.Commons
Imports Bridador.VectorDoubleWrapper
Imports Bridador.VectorDoubleWrapper.Commons.AxisType
Imports System.Xml
Imports System.Xml.XPath

Friend Class spFrictionlessSupport
Inherits SelectionPropertyBaseWithNamedSelection
   ''' <summary>
   ''' Normal displacement of the support, checked in the tree node, edited in EditUI, read by Apply
   ''' and written through the base class; a timeless value of zero means a plain fixed-normal
   ''' support.
   ''' </summary>
   Private Displacement As LoadScalar

   Private Const CanAllowTimeDependence As Boolean = True
   Const AllowPositionDependence As Boolean = False
   ''' <summary>
   ''' Builds a support on an existing named selection, as used by DeepCopyDerived with Nothing for
   ''' both arguments.
   ''' </summary>
   Public Sub New(ByVal namedSelection As INamedSelection, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub


   Public Sub New( _
    ByVal xpiter As XPathNodeIterator, _
    ByVal namedSelections As NamedSelectionCollection, _
    configurations As IConfigurationCollection, _
    fileFormatVersion As Integer, _
    model As ModelData _
)
      ' Reads one support element from a saved model; the "selection" attribute is the name
      ' WriteLimlFile writes, and it is looked up in the model's named selections.
      MyBase.New(configurations)
      Dim NSName As String = xpiter.Current.GetAttribute("selection", "")
      NamedSelection = namedSelections.GetByName(NSName)
      ' A freshly read support needs its tree node built.
      Me.ViewChanges.Manager = True


      ' In file format 18 and earlier, the loop reports a read error for a support on a flat
      ' element face with FaceID 5 or above, because such a support no longer constrains
      ' rotations; the first match stops the loop.
      If fileFormatVersion <= 18 Then
         For Each AFace As AFace In namedSelections.FacesInSelection(NamedSelection)
            If model.Element(AFace.ElemID).IsFlat AndAlso AFace.FaceID >= 5 Then
               CommonCode.FileReadError(Capitalize(DefaultName) & " on the 2D faces of shells no longer constrains rotational DOFs.")
               Return
            End If
         Next
      End If
   End Sub

   Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
      ' The copy starts from the Nothing constructor and then receives a deep copy of
      ' Displacement, so editing the copy's load does not change this one.
      Dim ReturnValue As New spFrictionlessSupport(Nothing, Nothing)
      ReturnValue.ViewChanges = Me.ViewChanges
      ReturnValue.Displacement = Me.Displacement.DeepCopy

      Return ReturnValue
   End Function

   '************************************************ Build the manager tree node for this support
   Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode

      Dim allowDisplacementTimeDependence As Boolean = allowTimeDependence

      Dim ReturnNode As ManagerCustomTreeNode


		' The label gets a load summary only for a non-zero timeless displacement; a zero value
		' shows just the display name.
		Dim value As String
		If (Me.Displacement.NativeValueTimeless()= 0.0D) Then
			value = ""
		Else
			value = Me.Displacement.SummaryForManager()
		End If

		ReturnNode = New ManagerCustomTreeNode(Me.DisplayName & value, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 39, "")


      '*********************************************** Suppress ??
      SelectionPropertyHelper.ShowSuppressState(ReturnNode, Me.SuppressedSomehow(container))


      '****************************************** Add node showing selection if a face is selected
      If Not Me.NamedSelection Is Nothing AndAlso Not Me.NamedSelection.Hidden Then
         ReturnNode.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
      End If

      ' All checks below run only for a support that is not suppressed, so a suppressed support
      ' never shows these errors.
      If Not Me.SuppressedSomehow(container) Then
         '********************************************** Add error flags if necessary
         SelectionPropertyHelper.ErrorCheck( _
            model, _
            ReturnNode, _
            Me.AllowedSelectionTypes, _
            Me.NamedSelection, _
            Me.ValidityAnalysisType(model.AnalysisType, model.Solver), _
            Nothing _
         )

         ' Time dependence is reported as allowed only if the caller allows it and the solver is
         ' CCX, Radioss or CodeAster.
         Dim allowTimeDependenceInSolver As Boolean = allowDisplacementTimeDependence And True And spFrictionlessSupport.SolverAllowsTimeDependence(model.Solver)

         SelectionPropertyHelper.ComponentErrorCheck( _
            ReturnNode, _
            allowTimeDependenceInSolver, _
            False, _
            Me.ValidityAnalysisType(model.AnalysisType, model.Solver), _
            Nothing, Nothing, _
            Me.Displacement, _
            Nothing _
         )


         'Load lines must have zero displacements
         For Each AFace As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            ' Checks run face by face, and each fatal error except the offset-beam one stops the
            ' loop, so at most one such error is reported per support.
            If model.Element(AFace.ElemID).IsGap Then
               ReturnNode.ReportError("This " & DefaultNameShared & " is applied to a face of a gap element. It can't be used on gap elements.", ErrorSeverity.Fatal)
               Exit For
            End If
            ' On line elements, FaceID 1 is treated as the edge face along the element and other
            ' IDs as end faces; end faces are only accepted on beams.
            If model.Element(AFace.ElemID).IsLine Then
               If (Not model.Element(AFace.ElemID).IsBeam()) AndAlso AFace.FaceID <> 1 Then
                  ReturnNode.ReportError("This " & DefaultNameShared & " is applied to the end face of a line element which is not a beam. It can only be used on other types of faces.", ErrorSeverity.Fatal)
                  Exit For
               End If
               If AFace.FaceID = 1 AndAlso Me.Displacement.NativeValueTimeless <> 0 Then
                  ReturnNode.ReportError("Displacement must be zero for a " & DefaultNameShared & " on the edge face of a line element.", ErrorSeverity.Fatal)
                  Exit For
               End If
               If AFace.FaceID = 1 Then
                  ' An error is raised if either pose vector 1 or 2 of the element is non-zero, so
                  ' the support is only accepted on the edge face of an element whose display pose
                  ' has both of those vectors zero.
                  If Not (model.DisplayCache.Pose(AFace.ElemID)(1).IsZero And model.DisplayCache.Pose(AFace.ElemID)(2).IsZero) Then
                     ReturnNode.ReportError("This " & DefaultNameShared & " is applied to the edge face of an offset beam element.", ErrorSeverity.Fatal)
                  End If
               End If
            End If
         Next

         'Load displacements must be zero in non-transient analyses
         If Me.Displacement.NativeValueTimeless <> 0 AndAlso _
            Not container.ContainsInitialConditions AndAlso _
            Not spDisplacement.ValidityNonZero(model.AnalysisType, model.Solver) Then
            ' A non-zero displacement is fatal unless the container holds initial conditions or
            ' spDisplacement accepts non-zero values for this analysis and solver.
            ReturnNode.ReportError("Displacement must be zero in this analysis type.", ErrorSeverity.Fatal)
         End If

         ' For Radioss nonlinear dynamic response, a non-zero value at time 0 only gives a
         ' warning, since the initial displacement is zero anyway.
         If model.Solver = SolverType.Radioss AndAlso model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D Then
            If Me.Displacement.NativeValueAtTime(0) <> 0 Then
               ReturnNode.ReportError("Normal displacement is not zero at time = 0. The initial condition for displacement will be zero regardless.", ErrorSeverity.Warning)
            End If
         End If

         '************************************** Check for old, invalid load components
         SelectionPropertyHelper.NonRampedErrorCheck(ReturnNode, model, Me.Displacement.Component, Me.FromV4or5, False)

			spDisplacement.CheckCcxBeamDisplacement(ReturnNode, Me.NamedSelection, Me.Displacement, model)

         spMoment.NonAxisAlignedBeamBCBugCheck(model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection), model, ReturnNode)
      End If

      ' Keeps the node expanded if it was expanded before the rebuild.
      If Me.ManagerNodeExpanded Then
         ReturnNode.Expand()
      End If
      ' The tree node is now current, so no rebuild is pending.
      Me.ViewChanges.Manager = False

      Return ReturnNode
   End Function

	''' <summary>
	''' Name used in the editor title, in messages and in read errors.
	''' </summary>
	Public Overrides ReadOnly Property DefaultName() As String
		Get
			Return spFrictionlessSupport.DefaultNameShared
		End Get
	End Property

	Public Shared ReadOnly Property DefaultNameShared() As [String]
		Get
			Return "frictionless support"
		End Get
	End Property

   ''' <summary>
   ''' XML element name written by WriteLimlFile.
   ''' </summary>
   Public Shared ReadOnly Property TypeName() As String
      Get
         Return "frictionless"
      End Get
   End Property

   '************************************************************ Call the UI and get user input. Return true unless the user clicks Cancel
   '   Return True if user clicked OK
   Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
      ' The editor only offers time-dependent input when the caller allows it and the solver
      ' supports it, matching the check in ManagerTreeNode.
      allowTimeDependence = allowTimeDependence And True And spFrictionlessSupport.SolverAllowsTimeDependence(solver)

      Dim frmSelectionPropertyEditor As New frmSelectionPropertyEditor
      frmSelectionPropertyEditor.Text = Me.DefaultName

   '***************************************************************** Set initial state of form from passed object
      namedSelections.PopulateComboBox( _
         frmSelectionPropertyEditor.cboNS, _
         Me.NamedSelection, AllowedSelectionTypes(), _
         Me.DefaultName, _
         True, _
         False)


      ' Builds the editor controls for the single load component, labelled as normal displacement.
      Dim UiDisplacementLoadControls As List(Of ILoadComponentEditor) = Me.Displacement.UiEditControls(allowTimeDependence, "Normal displacement", False)
      frmSelectionPropertyEditor.SetLoadComponents(UiDisplacementLoadControls, allowTimeDependence, Nothing)

      ' When spDisplacement says the input must be hidden for this analysis, solver and
      ' initial-condition state, the first control is disabled rather than removed, so
      ' LoadControls(0) still exists when the form is read back.
      If spDisplacement.HideInputField(ic, analysisType, solver, Me.Displacement.Component()) Then
      	CType(CObj(UiDisplacementLoadControls(0)), System.Windows.Forms.Control).Enabled = False
      End If

      If CommonCode.UIState.ShowForm(frmSelectionPropertyEditor, True, Nothing) = System.Windows.Forms.DialogResult.OK Then
         Me.ViewChanges.Manager = True

			'************************************************** Store results in object from form

			SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frmSelectionPropertyEditor.cboNS)

         ' On OK the load is rebuilt from the first control with QuantityType.First, the same
         ' quantity ComponentsByName registers; on Cancel neither the load nor the selection is
         ' touched.
         Me.Displacement = New LoadScalar( _
            QuantityType.First, _
            frmSelectionPropertyEditor.LoadControls(0), _
            Nothing _
         )

        Return True
      Else
         Return False
      End If
   End Function

	''' <summary>
	''' Writes an element named by TypeName with the "selection" attribute that the XML constructor
	''' reads back, then the shared content from the base class.
	''' </summary>
	Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
		Writer.WriteStartElement(TypeName)
		Writer.WriteAttributeString("selection", "", NsName)


		WriteLimlFileCommon(Writer)

		Writer.WriteEndElement()
	End Sub

	Public Overrides Sub ApplyRotatedConstraint(ByVal model As ModelData, ByVal target As RotatedConstraintCombiner, ByVal displacements As GlobalVector, reactions As GlobalVector, poses As List(Of ElementPose), ByVal timeTableIndex As integer)
		Dim distance As Double
		' For a time-dependent load a distance of 1 is passed along with timeTableIndex instead of
		' a current value; otherwise the timeless value is used directly.
		If Me.Displacement.Component.DependsOnTime Then
			distance = 1
		Else
			distance = Me.Displacement.NativeValueTimeless()
		End If

		Apply(model, target, displacements, distance, poses, timeTableIndex)
	End Sub
	''' <summary>
	''' Uses the load value at the given time with table index 0 and no displacement vector.
	''' </summary>
	Public Overrides Sub ApplyRotatedConstraintsAtTime(model As ModelData, target As RotatedConstraintCombiner, time As Double, poses As List(Of ElementPose))
      'Don't rotate because the constraint applies the same at all times
      Apply(model, target, Nothing, Me.Displacement.NativeValueAtTime(time), poses, 0)
   End Sub
   ''' <summary>
   ''' Every direction found for a node becomes one constraint: slot 0, the face normal, gets the
   ''' prescribed distance with its sign reversed, and normal slots 1 to 3 and rotation slots 1 to 5
   ''' are held at zero. For example, a distance of 0.2 adds a translation of -0.2 along the face
   ''' normal.
   ''' </summary>
   Private Sub Apply(model As ModelData, target As RotatedConstraintCombiner, displacements As GlobalVector, distance As Double, poses As List(Of ElementPose), timeTableIndex As Integer)
      Dim nodeNormals As Dictionary(Of Integer, NodeNormal) = Me.FindConstraintDirections(model, displacements, poses)

      For Each idto In nodeNormals.Keys
         If nodeNormals(idto).HasNormal(0) Then _
            target.AddTranslation(idto, nodeNormals(idto).Normal, -distance, timeTableIndex)
         If nodeNormals(idto).HasNormal(1) Then _
            target.AddTranslation(idto, nodeNormals(idto).NormalByIndex(1), 0, timeTableIndex)
         If nodeNormals(idto).HasNormal(2) Then _
            target.AddTranslation(idto, nodeNormals(idto).NormalByIndex(2), 0, timeTableIndex)
         If nodeNormals(idto).HasNormal(3) Then _
            target.AddTranslation(idto, nodeNormals(idto).NormalByIndex(3), 0, timeTableIndex)

         ' Rotation slot 0 is never filled by this class, so the loop starts at 1.
         For rotInd = 1 To 5
            If nodeNormals(idto).HasRotationAxis(rotInd) Then _
               target.AddRotation(idto, nodeNormals(idto).RotationAxisByIndex(rotInd), 0, timeTableIndex)
         Next
      Next
   End Sub

	Public Shared Function AllowedSelectionTypes() As SelectionType
		Return SelectionType.Faces
	End Function
	''' <summary>
	''' Builds the per-node directions in a fixed order: face normals into slot 0, then shell-edge
	''' and beam-end rotation axes into slots 1 and 2, then line-edge translation directions into
	''' normal slots 1 to 3, then beam-edge rotation axes into slots 3 to 5.
	''' </summary>
	Private Function FindConstraintDirections(ByVal model As ModelData, ByVal displacements As IGlobalVector, poses As List(Of ElementPose)) As Dictionary(Of Integer, NodeNormal)

      ' Nodes with no face normal get no entry here; FindNormalsOnLineEdges may still add them
      ' later with an empty NodeNormal.
      Dim nodeNormals As Dictionary(Of Integer, VectorDouble) = ElementMatrices.FindNormals(model, Me.NamedSelection, poses, displacements)
      Dim nodeConstraintDirections As New Dictionary(Of Integer, NodeNormal)
      For Each idto In nodeNormals.Keys
         Dim cd As New NodeNormal
         cd.Normal = nodeNormals(idto)

         nodeConstraintDirections(idto) = cd
      Next

      '****************************************************************************************** Rotations
      spFrictionlessSupport.FindTangents(model, NamedSelection, nodeConstraintDirections, True, poses)

      FindNormalsOnLineEdges(model, NamedSelection, nodeConstraintDirections, False, poses, displacements)
      FindNormalsOnLineEdges(model, NamedSelection, nodeConstraintDirections, True, poses, displacements)

      Return nodeConstraintDirections
   End Function


   ''' <summary>
   ''' Uses the display cache poses and no displacements, so the symbols follow the displayed
   ''' geometry.
   ''' </summary>
   Public Overrides Function RotatableVertexBuffer( _
      ByRef Display As ViewSettings, ByVal model As ModelData, _
      ByVal slimDXDevice As SlimDX.Direct3D9.Device, _
      ByVal time As Double, _
      ByVal isActive As Boolean _
      ) As IList(Of VertexBufferWrapper)

      Dim nodeConstraintDirections As Dictionary(Of Integer, NodeNormal) = Me.FindConstraintDirections(model, Nothing, model.DisplayCache.Poses)

      Return RotatableVertexBufferShared(Display, model, slimDXDevice, Me.NamedSelection, nodeConstraintDirections)
   End Function


   Public Shared Function RotatableVertexBufferShared( _
        ByRef Display As ViewSettings, _
        ByVal model As ModelData, _
        ByVal slimDXDevice As SlimDX.Direct3D9.Device, _
        ByVal namedSelection As INamedSelection, _
        ByVal nodeConstraintDirections As Dictionary(Of Integer, NodeNormal) _
   ) As IList(Of VertexBufferWrapper)

      '************************************************ If no nodes are present, don't attempt to create a vertex buffer
      If namedSelection Is Nothing OrElse Not namedSelection.MatchesType(AllowedSelectionTypes()) Then _
         Return Nothing '***************************Just return a list of nothing results so the element can be displayed
      ' Nothing here means there is nothing to draw, the same as an unmatched selection.
      If nodeConstraintDirections Is Nothing Then Return Nothing

      Dim ClampMatrix As Matrix
      '****************************************************************************************** Translations
      Dim ConstrainedZeroArrow() As SlimDXCommon.VertexPositionNormalColor2 = SlimDXCommon.MakeArrowHead(False)
      Dim Count As Integer
      ' The arrow template is scaled once in place to a fixed screen size of 2 and then copied for
      ' every direction.
      Dim NumberOfPoints As Integer = ConstrainedZeroArrow.Length
      For Count = 0 To NumberOfPoints - 1
         Display.ScaleSymbolToScreen(ConstrainedZeroArrow(Count).position, 2.0F)
      Next

      ' The first pass only counts vertices so the array can be sized once. For example, with a
      ' 12-vertex arrow and three visible nodes that each have only a normal in slot 0, it is
      ' sized for 36 vertices. With no visible direction, the count is 0 and the array is declared
      ' empty.
      Dim numVertices As Integer = 0
      For Each nodeIndex In nodeConstraintDirections.Keys
         'Don't draw symbols at 2D nodes
         If Not model.NodeVisible(nodeIndex) Then Continue For

         Dim nodeNormal As NodeNormal = nodeConstraintDirections(nodeIndex)
         If nodeNormal.HasNormal(0) Then numVertices += NumberOfPoints
         If nodeNormal.HasNormal(1) Then numVertices += NumberOfPoints
         If nodeNormal.HasNormal(2) Then numVertices += NumberOfPoints
         If nodeNormal.HasNormal(3) Then numVertices += NumberOfPoints
      Next

      Dim VertexArray(numVertices - 1) As SlimDXCommon.VertexPositionNormalColor2
      numVertices = 0
      For Each nodeIndex In nodeConstraintDirections.Keys
         'Don't draw symbols at 2D nodes
         If Not model.NodeVisible(nodeIndex) Then Continue For

         Dim nodeNormal As NodeNormal = nodeConstraintDirections(nodeIndex)
         For index = 0 To 3
            If Not nodeNormal.HasNormal(index) Then Continue For
            ' Each copy is first rotated about the origin to point along its direction and only
            ' then moved to the node's display position; doing it the other way round would also
            ' rotate the offset.
            Array.Copy(ConstrainedZeroArrow, 0, VertexArray, numVertices, NumberOfPoints)
            numVertices += NumberOfPoints
            Dim RotationAxis As VectorDouble = nodeNormal.NormalByIndex(index)
            ClampMatrix = SlimDXCommon.RotationMatrix(RotationAxis.ToVector3)
            For Count = numVertices - NumberOfPoints To numVertices - 1
               VertexArray(Count).position = Vector3.TransformCoordinate(VertexArray(Count).position, ClampMatrix)
               VertexArray(Count).normal = Vector3.TransformNormal(VertexArray(Count).normal, ClampMatrix)
            Next
            For Count = numVertices - NumberOfPoints To numVertices - 1
               VertexArray(Count).position += model.NodeCoordinatesDisplay(nodeIndex).ToVector3()
            Next
         Next
      Next
      '****************************************************************************************** Rotations
      Dim ConstrainedZeroRot() As SlimDXCommon.VertexPositionNormalColor2 = SlimDXCommon.MakeRotationConstraintSymbol
      NumberOfPoints = ConstrainedZeroRot.Length
      For Count = 0 To NumberOfPoints - 1
         Display.ScaleSymbolToScreen(ConstrainedZeroRot(Count).position, 2.0F)
      Next

      ' Rotation symbols are appended after the translation arrows; ReDim Preserve keeps the
      ' arrows already written, and numVertices restarts at their end.
      Dim translationVertices As Integer = numVertices
      For Each idto In nodeConstraintDirections.Keys
         'Don't draw symbols at 2D ndoes
         If Not model.NodeVisible(idto) Then Continue For
         Dim CNX As NodeNormal = nodeConstraintDirections(idto)
         If CNX.HasRotationAxis(1) Then numVertices += NumberOfPoints
         If CNX.HasRotationAxis(2) Then numVertices += NumberOfPoints
         If CNX.HasRotationAxis(3) Then numVertices += NumberOfPoints
         If CNX.HasRotationAxis(4) Then numVertices += NumberOfPoints
         If CNX.HasRotationAxis(5) Then numVertices += NumberOfPoints
      Next
      ReDim Preserve VertexArray(numVertices - 1)
      numVertices = translationVertices
      For Each NodeId In nodeConstraintDirections.Keys
         'Don't draw symbols at 2D nodes
         If Not model.NodeVisible(NodeId) Then Continue For

         Dim CNX As NodeNormal = nodeConstraintDirections(NodeId)

         ' Rotation slots 1 to 5 are drawn, matching the slots Apply constrains.
         For index = 1 To 5
            If Not CNX.HasRotationAxis(index) Then Continue For
            Array.Copy(ConstrainedZeroRot, 0, VertexArray, numVertices, NumberOfPoints)
            numVertices += NumberOfPoints
            Dim RotationAxis As VectorDouble = CNX.RotationAxisByIndex(index)
            ClampMatrix = SlimDXCommon.RotationMatrix(RotationAxis.ToVector3)
            For Count = numVertices - NumberOfPoints To numVertices - 1
               VertexArray(Count).position = Vector3.TransformCoordinate(VertexArray(Count).position, ClampMatrix)
               VertexArray(Count).normal = Vector3.TransformNormal(VertexArray(Count).normal, ClampMatrix)
            Next
            For Count = numVertices - NumberOfPoints To numVertices - 1
               VertexArray(Count).position += model.NodeCoordinatesDisplay(NodeId).ToVector3()
            Next
         Next
      Next

      ' Returns a single triangle-list buffer holding both symbol kinds.
      Return New VertexBufferWrapper() {New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, VertexArray, False)}

   End Function

	''' <summary>
	''' Gives rotation axes to nodes on the 1D edge faces of flat (shell) elements and on the point
	''' faces of beams. bothShellTangents = True requests two axes for shell-edge nodes instead of
	''' one, and beam-end nodes always get two.
	''' </summary>
	Public Shared Sub FindTangents(model as ModelData, faceSelection As INamedSelection, nodeNormals As Dictionary(Of Integer, NodeNormal), bothShellTangents As Boolean, poses As List(Of ElementPose))
      '****************************************************************************************** Rotations

      ' on each line or point in the face selection, add its nodes to the rotational constraint
      ' direct of line loads. This will find the direction perpendicular to the shell normal that
      ' is also perpendicular to the line.

		'***** Find 1D faces and the nodes on them; also find nodes on line elements.
      'tangentWithNodeId(nodeId) greater than 1 if a special rotational constraint is needed for
      ' the node in a corner off the model, and the value of tangentWithNodeId(nodeId) indicates
      ' how its rotational constraint should be applied.
      Dim tangentWithNodeId As New Dictionary(Of Integer, Integer)
      Dim bothShells As Integer
      If bothShellTangents Then
         bothShells = 2
      Else
         bothShells = 1
      End If
      ' Shell-edge nodes keep the first arity recorded, while a beam-end node always overwrites it
      ' with 2.
      For Each SelectedFace In model.NamedSelections.FacesInSelection(faceSelection)
         Dim E As ElementWrapper = model.Element(SelectedFace.ElemID)
         Dim F As FaceWrapper = E.Face(SelectedFace.FaceID)

         If E.IsFlat And F.Is1d() Then
            '******************************************* This branch writes rotational constraints at the edges of shells
            For f_i = 1 To E.NumFaceNodes(SelectedFace.FaceID)
               Dim nodeId As Integer = F.NodeId(f_i)

            If Not tangentWithNodeId.ContainsKey(nodeId) Then _
               tangentWithNodeId(nodeId) = bothShells
            Next
         ElseIf E.IsBeam() And F.Shape = FaceShapeType.Point Then
            '******************************************* This branch writes rotational constraints at ends of line elements
            For f_i = 1 To E.NumFaceNodes(SelectedFace.FaceID)
               Dim nodeId As Integer = F.NodeId(f_i)
               tangentWithNodeId(nodeId) = 2
            Next
         End If
      Next

      ' Averaged shell normals at the collected nodes act as tangent references; only nodes that
      ' already have a NodeNormal entry are updated.
      Dim tangents As Dictionary(Of Integer, VectorDouble) = ElementMatrices.AverageShellNormals(tangentWithNodeId.Keys, model, poses)
      For Each idto In nodeNormals.Keys
         Dim CNX As NodeNormal = nodeNormals(idto)

         Dim arity As Integer
         If tangentWithNodeId.TryGetValue(idto, arity) Then
            Dim tangentDeflector As VectorDouble
            If tangents.TryGetValue(idto, tangentDeflector) Then
               ' Axis 1 is perpendicular to both the shell normal and the face normal, so on a
               ' shell edge it runs along the edge.
               CNX.RotationAxisByIndex(1) = tangentDeflector.Cross(CNX.Normal).Normalized()
            End If

            ' If no usable axis came from the shell normal, any vector orthogonal to the face
            ' normal is used so the node is still constrained.
            If Not CNX.HasRotationAxis(1) Then
               CNX.RotationAxisByIndex(1) = ArbitraryOrthogonalVector(CNX.Normal)
            End If

            ' The second axis completes a right-handed set with the face normal and axis 1.
            If arity = 2 AndAlso CNX.HasRotationAxis(1) Then
               CNX.RotationAxisByIndex(2) = CNX.Normal.Cross(CNX.RotationAxisByIndex(1))
            End If
         End If
      Next
   End Sub


   ''' <summary>
   ''' Finds directions at nodes on Line2 or Line3 faces of line elements. With rot = False it fills
   ''' normal slots 1 to 3 for any line element, and with rot = True it fills rotation slots 3 to 5
   ''' for beams only. A node is created in the dictionary if it has no entry yet.
   ''' </summary>
   Private Shared Sub FindNormalsOnLineEdges( _
      model As ModelData, _
      faceSelection As INamedSelection, _
      normals As Dictionary(Of Integer, NodeNormal), _
      rot As Boolean, _
      poses As List(Of ElementPose), _
      displacements As IGlobalVector _
      )
      Dim E As ElementWrapper
      Dim tangentAverage As New Dictionary(Of Integer, VectorDouble)
      Dim nodeWithChangingTangent As New Dictionary(Of Integer, Integer)
      Dim nodeWithCornerTangent As New Dictionary(Of Integer, Integer)

      For Each SelectedFace In model.NamedSelections.FacesInSelection(faceSelection)
      	E = model.Element(SelectedFace.ElemID)
         Dim F As FaceWrapper = E.Face(SelectedFace.FaceID)

			Dim p As ElementPose = poses(SelectedFace.ElemID)

         If E.IsLine AndAlso (F.Shape = FaceShapeType.Line2 Or F.Shape = FaceShapeType.Line3) AndAlso _
           ((rot And E.IsBeam) Or (Not rot)) Then
				'**************************************************************************************** Line of edge elements

			Dim wv As VectorDouble = p(1)
				' Tangents are gathered only when both pose vectors 1 and 2 of the element are
				' zero; otherwise the element adds nothing here.
				If wv.IsZero Then
              wv = p(2)
              If wv.IsZero Then
              'only nodes on edges of elems along line should be constrainted, but not nodes on link
              'elems along the line, since rotations about the line axis should be inhibited
              Dim disp = E.DeformedCoordinates(displacements)
              For f_i = 1 To E.NumFaceNodes(F.FaceId)
                  Dim faceLocal As Integer = E.FaceAnyNode(f_i, F.FaceId) 'First, or only, visible node
                  Dim nodeId As Integer = E(faceLocal)
                  Dim tangentOnNode As VectorDouble = F.TangentAtPoint(F.Node_R(f_i), disp)

                  ' The first tangent at a node is stored; a second one is subtracted from it and
                  ' the node is marked as changing; a third or later one marks the node as a
                  ' corner. For example, tangents (1,0,0) and then (-1,0,0) give a stored vector
                  ' of (2,0,0).
                  If Not tangentAverage.ContainsKey(nodeId) Then
                     tangentAverage(nodeId) = tangentOnNode
                  Else
                     If Not nodeWithChangingTangent.ContainsKey(nodeId) Then
                        tangentAverage(nodeId) = tangentAverage(nodeId).Plus(tangentOnNode.Times(-1))
                        nodeWithChangingTangent(nodeId) = Nothing
                     Else
                         'Already had two distinctive tangents at this node so far. The node is at a corner
                         nodeWithCornerTangent(nodeId) = Nothing
                      End If
                   End If
              Next
              End If
				End If
         End If
      Next

      '************************************************************* Write constraints for loads on edges of elements
      Dim V0, V1, V2 As VectorDouble  'Real

      For Each nodeId In tangentAverage.Keys
      	V0 = New VectorDouble
      	V1 = New VectorDouble
      	V2 = New VectorDouble
         ' At a corner no single line direction exists, so the three global axes are used.
         ' Otherwise V1 and V2 are perpendicular to the stored tangent, and V0 keeps its newly
         ' constructed value.
         If nodeWithCornerTangent.ContainsKey(nodeId) Then
         	V1 = VectorDouble.UnitAxis(AxisType.X)
         	V2 = VectorDouble.UnitAxis(AxisType.Y)
         	V0 = VectorDouble.UnitAxis(AxisType.Z)
         Else
            V1 = ArbitraryOrthogonalVector(tangentAverage(nodeId))
            V2 = tangentAverage(nodeId).Cross(V1)
         End If

         ' Nodes with no face normal get a new NodeNormal here, so Apply and the drawing code also
         ' see them.
         If Not normals.ContainsKey(nodeId) Then normals(nodeId) = New NodeNormal

         If rot Then
            normals(nodeId).RotationAxisByIndex(3) = V1
            normals(nodeId).RotationAxisByIndex(4) = V2
            normals(nodeId).RotationAxisByIndex(5) = V0
         Else
            normals(nodeId).NormalByIndex(1) = V1
            normals(nodeId).NormalByIndex(2) = V2
            normals(nodeId).NormalByIndex(3) = V0
         End If
      Next
   End Sub

   ''' <summary>
   ''' Support is valid for Internal and CCX in the six listed 3D analyses, for Radioss only in
   ''' nonlinear dynamic response, for Mystran in static, eigen and buckling, for CodeAster only in
   ''' nonlinear analysis, and never for any other solver.
   ''' </summary>
   Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
      Select Case solver
         Case SolverType.Internal, SolverType.CCX
            Return analysisType = AnalysisTypeType.Static3D Or _
               analysisType = AnalysisTypeType.Eigen3D Or _
               analysisType = AnalysisTypeType.DynResp3D Or _
               analysisType = AnalysisTypeType.NonlinearDynResp3D Or _
               analysisType = AnalysisTypeType.Buckling3D Or _
               analysisType = AnalysisTypeType.Nonlinear3D
         Case SolverType.Radioss
            Return analysisType = AnalysisTypeType.NonlinearDynResp3D
         Case SolverType.Mystran
            Return analysisType = AnalysisTypeType.Static3D Or _
               analysisType = AnalysisTypeType.Eigen3D Or _
               analysisType = AnalysisTypeType.Buckling3D
         Case SolverType.CodeAster
            Return analysisType = AnalysisTypeType.Nonlinear3D
         Case Else
            Return False
      End Select
   End Function

   ''' <summary>
   ''' Internal and Mystran solvers get time-independent input only.
   ''' </summary>
   Private Shared Function SolverAllowsTimeDependence(ByVal solver As SolverType) As Boolean
      Return solver = SolverType.CCX Or solver = SolverType.Radioss Or solver = SolverType.CodeAster
   End Function

   Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
      ' Replaces the load with one in the new unit system, converting values when asked, and marks
      ' the tree node for a rebuild because its label shows the value.
      Me.Displacement = New LoadScalar(Me.Displacement, newSystem, convertValues)
      Me.ViewChanges.Manager = True
   End Sub

   Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
      Me.Displacement.UpdateUnitSystem(system)
   End Sub

   Public Overrides Sub ShowGraph()
      ' Graphs the load from time 0 without an upper bound.
      Me.Displacement.ShowGraph(Me, Me.DefaultName, 0, Double.PositiveInfinity)
   End Sub

   Public ReadOnly Property DistanceLoadScalar() As LoadScalar
   	Get
   		Return Me.Displacement
   	End Get
   End Property

   ''' <summary>
   ''' Gives a new support an empty displacement load before any editing or reading.
   ''' </summary>
   Protected Overrides Sub InstantiateValues()
      Me.Displacement = New LoadScalar
   End Sub

   Public Overrides Function ComponentsByName() As LoadComponentsByName
      Dim Retval As New LoadComponentsByName

      ' Registers the single scalar under the name "displacement" with QuantityType.First, the
      ' quantity EditUI also uses.
      Retval.AddScalar(Me.Displacement, QuantityType.First, "displacement")

      Return Retval
   End Function

   ''' <summary>
   ''' Direction slots for one node. Normal slot 0 is the face normal and slots 1 to 3 are line-edge
   ''' directions. Rotation slots 1 and 2 come from FindTangents and slots 3 to 5 from beam edges;
   ''' rotation slot 0 is not filled by the outer class.
   ''' </summary>
   Public Class NodeNormal
      Private Normals(0 To 3) As VectorDouble
      Private RotationAxes(0 TO 5) As VectorDouble

      ''' <summary>
      ''' As the default property, node(i) reads as HasRotationAxis(i); a slot counts as present
      ''' only when its vector has a non-zero magnitude.
      ''' </summary>
      Default Public ReadOnly Property HasRotationAxis(ByVal index As Integer) As Boolean
         Get
            Return RotationAxes(index).Magnitude <> 0
         End Get
      End Property

      Public Property RotationAxisByIndex(ByVal index As Integer) As VectorDouble
         Get
            Return RotationAxes(index)
         End Get
         Set (value As VectorDouble)
            RotationAxes(index) = value
         End Set
      End Property

      ''' <summary>
      ''' A slot is treated as absent when its vector has zero magnitude, which is how Apply and the
      ''' drawing code skip unused directions.
      ''' </summary>
      Public ReadOnly Property HasNormal(index As Integer) As Boolean
      Get
         Return Normals(index).Magnitude <> 0
      End Get
      End Property

      Public Property NormalByIndex(index As Integer) As VectorDouble
      Get
         Return Normals(index)
      End Get
      Set
      	Normals(index) = value
      End Set
      End Property

      ''' <summary>
      ''' Shorthand for slot 0, the face normal, which takes the prescribed distance in Apply.
      ''' </summary>
      Public Property Normal() As VectorDouble
      Get
         Return Normals(0)
      End Get
      Set
      	Normals(0) = value
      End Set
      End Property
   End Class
End Class
