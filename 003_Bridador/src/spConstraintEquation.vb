' Holds one linear constraint equation on nodal degrees of freedom: a list of terms, each a
' coefficient on one DOF of one node, plus a constant. Terms are read from and written to "term"
' child elements, replaced as a whole through frmConstraintEquation, and checked in
' ManagerTreeNode against the model, analysis type and solver. ApplyMpcs hands the equation on as
' an MpcLowLevel whose condensed term is taken from the list, and RotatableVertexBuffer draws
' lines anchored on the first term's node, so the order of _Terms matters. RemoveNode,
' ChangeNodeId and ShiftAllNodeIds apply node removal, renumbering and offsets to the term node
' IDs.
Imports SlimDX.Direct3D9
Imports SlimDXCommon.Direct3D

Friend Class spConstraintEquation
	Inherits SelectionPropertyBase0

	''' <summary>
	''' One term of the equation; the coefficient's quantity is the inverse of the DOF's quantity,
	''' so coefficient times DOF value carries no unit, like the plain-number constant.
	''' </summary>
	Private Class CETerm
		Public NodeId As Integer
		Public Dof As PointLoad.PointLoadType
		Public Coefficient As ValueWithUnit

		Public Sub New(ByVal copyFrom As CETerm)
			NodeId = copyFrom.NodeId
			Dof = copyFrom.Dof
			' The coefficient is deep-copied, so editing the copy leaves the source term
			' unchanged.
			Coefficient = copyFrom.Coefficient.DeepCopy()
		End Sub

		Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
			' An unrecognised dof attribute leaves Dof Undefined and NodeId 0, and the outer XML
			' constructor then drops the term.
			Dof = PointLoad.DOFType(xpiter.Current.GetAttribute("dof", ""))
			If Dof <> PointLoad.PointLoadType.Undefined Then
				Dim q As QuantityType = UnitClass.InverseQuantity(PointLoad.Quantity(Dof))
				' A DOF whose inverse quantity is Multiple has no single unit, so Coefficient
				' stays Nothing while the node ID is still read.
				If q <> QuantityType.Multiple Then
					Me.Coefficient = New ValueWithUnit(q)
					Dim s As String = xpiter.Current.GetAttribute("coefficient", "")
					Me.Coefficient.FromLimlFileString(s)
				End If
				Me.NodeId = ValInt(xpiter.Current.GetAttribute("nid", ""))
			End If
		End Sub

		Public Sub New(ByVal coefficient As Double, ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType)
			Me.NodeId = nodeId
			Me.Dof = dof
			Dim q As QuantityType = UnitClass.InverseQuantity(PointLoad.Quantity(dof))
			' Unlike the XML path, this path refuses a DOF with no single coefficient unit by
			' throwing.
			If q = QuantityType.Multiple Then
				Throw New Exception("E235433")
			End If
			Me.Coefficient = New ValueWithUnit(q)
			' The number is taken in native units.
			Me.Coefficient.NativeValue = coefficient
		End Sub

		Public Sub New(ByVal coefficient As ValueWithUnit, ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType)
			Me.NodeId = nodeId
			Me.Dof = dof
			Me.Coefficient = coefficient
		End Sub

		''' <summary>
		''' The coefficient is converted to its native value for use by the solver, drawing and
		''' checks.
		''' </summary>
		Public Function ToNative() As NodeDofValue
			Return New NodeDofValue(NodeId, Dof, Coefficient.NativeValue)
		End Function

		Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
			Writer.WriteStartElement("term")
			' Coefficient can be Nothing for a term read from XML with a Multiple quantity; the
			' attribute is then left out.
			If Coefficient IsNot Nothing Then
				Writer.WriteAttributeString("coefficient", "", Coefficient.ToString())
			End If
			Writer.WriteAttributeString("nid", "", NodeId)
			' An Undefined DOF writes no dof attribute, so that term is dropped when the file is
			' read back.
			If Dof <> PointLoad.PointLoadType.Undefined Then
				Writer.WriteAttributeString("dof", PointLoad.TypeToShortTypeName(Dof))
			End If
			Writer.WriteEndElement()
		End Sub
	End Class

	''' <summary>
	''' List order matters: the first term becomes the condensed term in ApplyMpcs and the anchor
	''' for drawing.
	''' </summary>
	Private _Terms As New List(Of CETerm)
	''' <summary>
	''' Right-hand side of the equation; written to XML only when nonzero.
	''' </summary>
	Private Constant As Double

	Public Sub New(ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
	End Sub

	''' <summary>
	''' Builds slave minus master equals 0 (coefficients +1 and −1), so the slave DOF follows the
	''' master; the slave goes first and so becomes the condensed term in ApplyMpcs.
	''' </summary>
	Public Sub New(ByVal masterNodeId As Integer, ByVal masterDof As PointLoad.PointLoadType, ByVal slaveNodeId As Integer, ByVal slavedof As PointLoad.PointLoadType, ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
		Dim t As New CETerm(1, slaveNodeId, slavedof)
		_Terms.Add(t)
		t = New CETerm(-1, masterNodeId, masterDof)
		_Terms.Add(t)
	End Sub

	Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
		If xpiter.Current.MoveToFirstChild() Then
			Do
				If xpiter.Current.Name = "term" Then
					Dim t As New CETerm(xpiter)
					' Only terms with a known DOF and a positive node ID are kept.
					If t.Dof <> PointLoad.PointLoadType.Undefined And t.NodeId > 0 Then
						_Terms.Add(t)
					End If
				End If
			Loop While xpiter.Current.MoveToNext(System.Xml.XPath.XPathNodeType.Element)
			' Returns to the equation element so that the constant is read from it and not from
			' the last child.
			xpiter.Current.MoveToParent()
		End If
		Constant = ValDbl(xpiter.Current.GetAttribute("constant", ""))
	End Sub

	''' <summary>
	''' The form is filled with the current terms, and only on OK are the constant and the whole
	''' term list replaced; on cancel nothing changes and False is returned.
	''' </summary>
	Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
		Dim p As New frmConstraintEquation
		p.Constant = Constant
		p.MaxNodeId = maxNodeId
		For Each t As CETerm In _Terms
			p.AddTerm(t.Coefficient, t.ToNative().NodeId, t.Dof)
		Next
		p.UpdateDisplay()
		If UIState.ShowForm(p, True, Nothing) = DialogResult.OK Then
			ViewChanges.Manager = True
			Constant = p.Constant
			' The form's terms replace the old ones wholesale, in the form's order, which sets the
			' new condensed term.
			_Terms.Clear()
			For Each t As ConstraintEquationEditorTerm In p.Terms
				_Terms.Add(New CETerm(t.Coefficient, t.NodeId, t.Dof))
			Next
			Return True
		Else
			Return False
		End If
	End Function

	Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
		' Each term is copied through the CETerm copy constructor, so the coefficients are
		' independent of this instance.
		Dim p As New spConstraintEquation(Nothing)
		p.Constant = Constant
		For Each t As CETerm In _Terms
			p._Terms.Add(New CETerm(t))
		Next
		Return p
	End Function

	Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
		Writer.WriteStartElement(TypeName)
		If Constant <> 0 Then
			Writer.WriteAttributeString("constant", "", Constant)
		End If
		WriteLimlFileCommon(Writer)
		' Terms are written in list order, so the first term is still first after reloading.
		For Each t As CETerm In _Terms
			t.WriteLimlFile(Writer)
		Next
		Writer.WriteEndElement()
	End Sub

	Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
		Dim t As New ManagerCustomTreeNode(Me.DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 64, "")
		SelectionPropertyHelper.ShowSuppressState(t, SuppressedSomehow(container))
		' The checks run only when the property is not suppressed.
		If Not SuppressedSomehow(container) Then
			SelectionPropertyHelper.ErrorCheck(model, t, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
			'Check for more than one term with the same node and dof
			Dim d As New Dictionary(Of NodeAndDof, Integer)() 'Int is a dummy
			Dim HasDupe As Boolean = False
			For Each ndv As NodeDofValue In TermsNative()
				Dim ndod As NodeAndDof = ndv.NodeDof()
				If d.ContainsKey(ndod) Then
					HasDupe = True
				Else
					d(ndod) = 0
				End If
			Next
			If HasDupe Then
				t.ReportError("More than one term refers to the same node and DOF.", ErrorSeverity.Fatal)
			End If
			'Check that constant term isn't set if not allowed
			If Constant <> 0 Then
				' A nonzero constant is fatal for these analysis types and for any analysis with
				' the CCX solver.
				If model.AnalysisType = AnalysisTypeType.Nonlinear3D OrElse model.AnalysisType = AnalysisTypeType.Buckling3D OrElse model.AnalysisType = AnalysisTypeType.Eigen3D OrElse model.AnalysisType = AnalysisTypeType.DynResp2D OrElse model.AnalysisType = AnalysisTypeType.DynResp3D OrElse model.AnalysisType = AnalysisTypeType.DynRespAxi OrElse model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D OrElse model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D OrElse (model.Solver = SolverType.CCX) Then
					t.ReportError("The constant is " & Constant & " but it must be zero with this analysis type and solver.", ErrorSeverity.Fatal)
				End If
			End If
			If model.Solver = SolverType.CCX Then
				For Each ndof As NodeDofValue In TermsNative()
					If ndof.Dof = PointLoad.PointLoadType.RotX Or ndof.Dof = PointLoad.PointLoadType.RotY Or ndof.Dof = PointLoad.PointLoadType.RotZ Then
						t.ReportError("Rotational DOFs may not apply to beam or shell elements with the CCX solver.", ErrorSeverity.Warning)
						' Stops after the first rotational DOF, so the warning appears once.
						Exit For
					End If
				Next
			End If
			If _Terms.Count = 0 Then
				t.ReportError("Constraint equation contains no terms. It will have no effect.", ErrorSeverity.Warning)
			End If
			If model.IsComplexAcoustic() Then
				t.ReportError(Capitalize(DefaultName) & " can not be used with " & spImpedance.DefaultNameShared & ".", ErrorSeverity.Fatal)
			End If
			If model.Solver = SolverType.CCX Then
				For Each term As NodeDofValue In TermsNative()
					For Each eid As Integer In model.ElementsConnectedToNode(term.NodeId)
						If model.Element(eid).IsBeam() Then
							t.ReportError("Constraint equations on beam elements with the CCX solver may cause unrelated constraints to be released. Check that they are enforced in the solution.", ErrorSeverity.Warning)
							' Exit For leaves only the inner element loop, so this warning can be
							' reported once for each term whose node touches a beam.
							Exit For
						End If
					Next
				Next
			End If
		End If
		If ManagerNodeExpanded Then
			t.Expand()
		End If
		ViewChanges.Manager = False
		Return t
	End Function

	Public Overrides ReadOnly Property DefaultName() As String
		Get
			Return DefaultNameShared
		End Get
	End Property

	Public Shared ReadOnly Property DefaultNameShared() As String
		Get
			Return "constraint equation"
		End Get
	End Property

	Public Shared ReadOnly Property TypeName() As String
		Get
			Return "constraintequation"
		End Get
	End Property

	Public Overrides Function IsUnique() As Boolean
		Return False
	End Function

	''' <summary>
	''' While CondensedTerm's node ID is still 0, the next term is taken as condensed; every later
	''' term is added as retained. With the master/slave constructor, the slave is condensed and the
	''' master retained.
	''' </summary>
	Public Overrides Sub ApplyMpcs(ByVal model As ModelData, ByVal target As MpcCombiner, ByVal poses As List(Of ElementPose))
		Dim m As New MpcLowLevel(False)
		m.Constant = Constant
		For Each t As NodeDofValue In TermsNative()
			If m.CondensedTerm.NodeId = 0 Then
				m.CondensedTerm = t
			Else
				m.AddRetainedTerm(t)
			End If
		Next
		' An empty equation adds no MPC, which matches the warning in ManagerTreeNode.
		If _Terms.Count > 0 Then
			target.AddMpc(m)
		End If
	End Sub

	Public Shared Function AllowedSelectionTypes() As SelectionType
		Return SelectionType.Nodes
	End Function

	Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)
		Dim term1NodeId As Integer
		Dim verts As New List(Of SlimDXCommon.VertexPositionColor2)
		Dim first As Boolean = True
		' Produces a line list with one segment from the first term's node to each later term's
		' node. For example, three terms give four vertices and two segments, and one or zero
		' terms give no vertices.
		For Each t As NodeDofValue In TermsNative()
			If first Then
				term1NodeId = t.NodeId
				first = False
			Else
				Dim v As SlimDXCommon.VertexPositionColor2
				v = New SlimDXCommon.VertexPositionColor2
				v.Position = model.NodeCoordinatesDisplay(term1NodeId).ToVector3()
				v.Color = System.Drawing.Color.SkyBlue.ToArgb()
				verts.Add(v)
				Dim v2 As SlimDXCommon.VertexPositionColor2
				v2 = New SlimDXCommon.VertexPositionColor2
				v2.Position = model.NodeCoordinatesDisplay(t.NodeId).ToVector3()
				v2.Color = System.Drawing.Color.SkyBlue.ToArgb()
				verts.Add(v2)
			End If
		Next
		Return New VertexBufferWrapper() {New VertexBufferWrapper(slimDXDevice, PrimitiveType.LineList, verts.ToArray(), False)}
	End Function

	''' <summary>
	''' Tells ErrorCheck which solver and analysis combinations accept constraint equations.
	''' Internal and CCX share one list, Mystran allows three types, CodeAster allows only
	''' Nonlinear3D, and any other solver allows none.
	''' </summary>
	Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
		Dim rval As Boolean
		Select Case solver
			Case SolverType.Internal, SolverType.CCX
				rval = (analysisType = AnalysisTypeType.MinCode) Or _
				   (analysisType = AnalysisTypeType.StaticAxi) Or _
				   (analysisType = AnalysisTypeType.Static3D) Or _
				   (analysisType = AnalysisTypeType.ThermalSteady3D) Or _
				   (analysisType = AnalysisTypeType.DCCurrent3D) Or _
				   (analysisType = AnalysisTypeType.HelmholtzAcoustic2D) Or _
				   (analysisType = AnalysisTypeType.HelmholtzAcoustic3D) Or _
				   (analysisType = AnalysisTypeType.Eigen3D) Or _
				   (analysisType = AnalysisTypeType.DynResp2D) Or _
				   (analysisType = AnalysisTypeType.DynRespAxi) Or _
				   (analysisType = AnalysisTypeType.DynResp3D) Or _
				   (analysisType = AnalysisTypeType.Buckling3D) Or _
				   (analysisType = AnalysisTypeType.Nonlinear3D)
			Case SolverType.Mystran
				rval = (analysisType = AnalysisTypeType.Static3D) Or _
				   (analysisType = AnalysisTypeType.Eigen3D) Or _
				   (analysisType = AnalysisTypeType.Buckling3D)
			Case SolverType.CodeAster
				rval = (analysisType = AnalysisTypeType.Nonlinear3D)
			Case Else
				rval = False
		End Select
		Return rval
	End Function

	Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
	End Sub

	Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
	End Sub

	''' <summary>
	''' Builds a new list on every call, so changes to the result do not reach _Terms;
	''' ManagerTreeNode calls it several times.
	''' </summary>
	Public ReadOnly Property TermsNative() As List(Of NodeDofValue)
		Get
			Dim rval As New List(Of NodeDofValue)()
			For Each t As CETerm In _Terms
				rval.Add(t.ToNative())
			Next
			Return rval
		End Get
	End Property

	Public Sub AddTerm(ByVal coefficient As Double, ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType)
		' Throws through the CETerm constructor when the DOF's coefficient quantity is Multiple.
		_Terms.Add(New CETerm(coefficient, nodeId, dof))
	End Sub

	Public Sub RemoveNode(ByVal nodeId As Integer)
		' Matches are collected first and removed afterwards, because removing from _Terms inside
		' its own For Each would make the enumerator throw.
		Dim ltr As New List(Of CETerm)
		For Each t As CETerm In _Terms
			If t.ToNative().NodeId = nodeId Then
				ltr.Add(t)
			End If
		Next
		For Each t As CETerm In ltr
			_Terms.Remove(t)
		Next
	End Sub

	''' <summary>
	''' Only terms on OrigNID change; for example, OrigNID 12 and NewNID 30 move every term on node
	''' 12 to node 30.
	''' </summary>
	Public Sub ChangeNodeId(ByVal OrigNID As Integer, ByVal NewNID As Integer)
		For Each t As CETerm In _Terms
			If t.ToNative().NodeId = OrigNID Then
				t.NodeId = NewNID
			End If
		Next
	End Sub

	''' <summary>
	''' Every term moves by the offset; for example, an offset of 100 turns node 4 into node 104.
	''' </summary>
	Public Sub ShiftAllNodeIds(ByVal nodeOffset As Integer)
		For Each t As CETerm In _Terms
			t.NodeId += nodeOffset
		Next
	End Sub

	Public Overrides Function NamedSelections() As List(Of INamedSelection)
		Return New List(Of INamedSelection)()
	End Function

	'Returns the node ID only for nodes with those IDs in the model
	Public Function NodeListExisting(ByVal numNodes As Integer) As List(Of Integer)
		' For example, with numNodes 10 and term nodes 3, 0 and 12, the result is [3]; duplicate
		' node IDs are kept.
		Dim lix As New List(Of Integer)()
		For Each t As CETerm In _Terms
			Dim nid As Integer = t.ToNative().NodeId
			If nid <= numNodes AndAlso nid >= 1 Then
				lix.Add(nid)
			End If
		Next
		Return lix
	End Function

	Public Overrides Sub Activate(ByVal namedSelections As NamedSelectionCollection, ByVal numNodes As Integer)
		' The current selection is switched to nodes and cleared, then only the in-range term
		' nodes are marked, so the indexer never receives an out-of-range ID.
		namedSelections.CurrentType = SelectionType.Nodes
		namedSelections.Current.Clear()
		For Each nid As Integer In NodeListExisting(numNodes)
			namedSelections(nid) = True
		Next
	End Sub

	Public Function ConstantValue() As Double
		Return Constant
	End Function

	Protected Overrides Sub InstantiateValues()
		'Do nothing for now (all values occur below here)
	End Sub

	Public Overrides Function ComponentsByName() As LoadComponentsByName
		Return New LoadComponentsByName()
	End Function
End Class
