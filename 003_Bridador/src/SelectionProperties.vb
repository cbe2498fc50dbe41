' Defines three selection properties for a finite element model, each able to load from and save
' to an XML file, build its manager tree node with validity checks, and report which solver and
' analysis combinations accept it. spNodeTemperature holds a temperature for each node and passes
' those values to the solver both as constraints and as point loads, and draws them in the 3D
' view. spCCXCustomElementType gives a new element type name and shape to a named selection of
' elements, for the CCX solver only. spPinnedSupport couples the X, Y and Z displacements of a
' node or face selection through multi-point constraints, and draws lines from each node to the
' selection's centroid with three arrow heads.
#Region " Imports "

Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Math
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports CodersLab.Windows.Controls

#End Region

#Region " Node Temperature "

''' <summary>
''' Holds one temperature value for each node. The node values are read, written and copied by the
''' base class through WriteNodeValueList, DeepCopyHelper and the default indexer.
''' </summary>
Class spNodeTemperature
	Inherits SelectionPropertyNodeValuesBase

	Public Sub New(ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
	End Sub

	''' <summary>
	''' Sets the unit to temperature and starts every listed node at zero. The other constructors
	''' leave Unit as the base class sets it.
	''' </summary>
	Public Sub New(ByVal configurations As IConfigurationCollection, ByVal initialNodes As IList(Of Integer))
		MyBase.New(configurations)
		Me.Unit = New UnitClass(QuantityType.Temperature)
		For Each n In initialNodes
			Me(n) = 0
		Next
	End Sub

	Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
		MyBase.New(xpiter, namedSelections, configurations)
	End Sub

	Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
		' Builds an empty instance with no configurations, then lets DeepCopyHelper copy this
		' instance's state into it.
		Dim n As New spNodeTemperature(Nothing)
		DeepCopyHelper(n)
		Return n
	End Function

#Region " Write limlfile "

	Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
		Writer.WriteStartElement(TypeName)
		WriteLimlFileCommon(Writer)
		WriteNodeValueList(Writer)
		Writer.WriteEndElement()
	End Sub

#End Region

	Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
		' The label shows the node count, for example "node temperature <12 nodes>".
		Dim tn As New ManagerCustomTreeNode(Me.DisplayName & " <" & Count() & " nodes>", New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.NodeTemperature, "")
		SelectionPropertyHelper.ShowSuppressState(tn, SuppressedSomehow(container))
		If SuppressedSomehow(container) = False Then
			SelectionPropertyHelper.ErrorCheck(model, tn, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType, model.Solver, container.ContainsInitialConditions), Nothing)
			ErrorCheck(tn, model.NumNodes)
			' Temperatures only cause thermal loading through a thermal stress property. So when
			' the current analysis could accept one but the model has none, a warning is added
			' instead of an error.
			If spThermalStress.ValidityAnalysisType(model.AnalysisType, model.Solver) Then
				If Not model.SelectionProperties.HasType(Of spThermalStress)() Then
					tn.ReportError("Temperatures will not cause thermal loading without also having a thermal stress load.", ErrorSeverity.Warning)
				End If
			End If
		End If
		' Clears the flag that asks for the manager tree to be rebuilt, now that this node
		' reflects the current state.
		ViewChanges.Manager = False
		Return tn
	End Function

#Region " Application of MPCs and loads "

	Public Overrides Sub ApplyMpcs(ByVal model As ModelData, target As MpcCombiner, poses As List(Of ElementPose))
		' Each node that NodeListExisting keeps for the current node count gets a temperature
		' constraint fixed to its value, converted to native units.
		For Each n In NodeListExisting(model.NumNodes)
			target.AddMpc(New MpcLowLevel(n, PointLoad.PointLoadType.Temperature, Me.NativeValue(n)))
		Next
	End Sub

	Public Overrides Sub ApplyMpcsAtTime(ByVal model As ModelData, target As MpcCombiner, ByVal time As Double, poses As List(Of ElementPose))
		' Temperatures do not vary with time, so the time argument is ignored and the same
		' constraints as ApplyMpcs are added.
		ApplyMpcs(model, target, poses)
	End Sub

	Public Overrides Sub ApplyLoads(ByVal model As ModelData, equations As ILoadable, ByVal nodalTemperatures As Double(), displacements As IGlobalVector, poses As List(Of ElementPose))
		' Passes the same native values as ApplyMpcs to the equations, this time as temperature
		' point loads.
		For Each n In NodeListExisting(model.NumNodes)
			equations.ApplyLoad(n, PointLoad.PointLoadType.Temperature, Me.NativeValue(n))
		Next
	End Sub

	Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures As Double(), displacements As IGlobalVector, poses As List(Of ElementPose))
		ApplyLoads(model, equations, nodalTemperatures, displacements, poses)
	End Sub

#End Region

	Public Overrides ReadOnly Property DefaultName As String
		Get
			Return DefaultNameShared
		End Get
	End Property

	Public Shared ReadOnly Property DefaultNameShared As String
		Get
			Return "node temperature"
		End Get
	End Property

	Public Shared ReadOnly Property TypeName As String
		Get
			Return "temperature3"
		End Get
	End Property

	Public Overrides ReadOnly Property NodeTagName As String
		Get
			Return "nodetemperature"
		End Get
	End Property

	Public Overrides ReadOnly Property Quantity As QuantityType
		Get
			Return QuantityType.Temperature
		End Get
	End Property

	''' <summary>
	''' Returns False, so the model may hold more than one node temperature property.
	''' </summary>
	Public Overrides Function IsUnique() As Boolean
		Return False
	End Function

	Public Shared Function AllowedSelectionTypes() As SelectionType
		Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
	End Function

	Public Overrides Sub Render(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean)
		' Draws nothing when loads are hidden or this property is not the active one.
		If Display.ShowLoads = False Then Return 'not showing loads - don't render.
		If isActive = False Then Exit Sub
		Dim vertices As New List(Of Vector3)
		Dim values As New List(Of Double)
		' Collects the display position and the stored value of each node, in matching order, so
		' the two lists line up index by index for the temperature vertex buffer.
		For Each node In NodeListExisting(model.NumNodes)
			vertices.Add(model.NodeCoordinatesDisplay(node).ToVector3)
			values.Add(Me(node))
		Next
		SlimDXCommon.VertexBufferTemperatures(Display, slimDXDevice, vertices, values, Me.Unit.ToString) _
			.RenderWithTexture(SlimDXResources.GetInstance.Texture_Font, True)
	End Sub

	''' <summary>
	''' As initial conditions the property is valid only for a 3D thermal transient run on the
	''' Internal or CCX solver. For example, Static3D on Internal gives False with initialConditions
	''' True, but True without it.
	''' </summary>
	Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType, ByVal initialConditions As Boolean) As Boolean
		If initialConditions Then
			Select Case solver
				Case SolverType.Internal
					Return analysisType = AnalysisTypeType.ThermalTransient3D
				Case SolverType.CCX
					Return analysisType = AnalysisTypeType.ThermalTransient3D
				Case Else
					Return False
			End Select
		End If
		Select Case solver
			Case SolverType.Internal
				Return analysisType = AnalysisTypeType.MinCode Or _
					analysisType = AnalysisTypeType.Static3D Or _
					analysisType = AnalysisTypeType.StaticAxi Or _
					analysisType = AnalysisTypeType.Eigen3D Or _
					analysisType = AnalysisTypeType.ThermalSteady3D Or _
					analysisType = AnalysisTypeType.ThermalTransient3D Or _
					analysisType = AnalysisTypeType.Buckling3D Or _
					analysisType = AnalysisTypeType.DCCurrent3D
			Case SolverType.CCX
				Return (analysisType = AnalysisTypeType.MinCode Or _
					analysisType = AnalysisTypeType.Static3D Or _
					analysisType = AnalysisTypeType.StaticAxi Or _
					analysisType = AnalysisTypeType.Nonlinear3D Or _
					analysisType = AnalysisTypeType.Eigen3D Or _
					analysisType = AnalysisTypeType.ThermalSteady3D Or _
					analysisType = AnalysisTypeType.ThermalTransient3D)
			Case SolverType.Mystran
				Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Buckling3D
			Case SolverType.CodeAster
				Return analysisType = AnalysisTypeType.Nonlinear3D
			Case Else
				Return False
		End Select
	End Function

End Class

#End Region

#Region " CCX Custom element type "

''' <summary>
''' Property to change named selection of elements to a different element type.
''' </summary>
Class spCCXCustomElementType
	Inherits SelectionPropertyBaseWithNamedSelection
	''' <summary>
	''' The element shape written to the file and shown in the edit form. The form offers one option
	''' per shape case, and its last option maps to MaxShape.
	''' </summary>
	Public Shape As ShapeType = ShapeType.LINE2
	''' <summary>
	''' The element type name that replaces the default type for the selected elements; it is also
	''' shown in the tree label.
	''' </summary>
	Public NewType As String

	Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
		Me.NamedSelection = namedSelection
	End Sub

	''' <summary>
	''' Reads the same three attributes that WriteLimlFile writes, so a saved property loads back
	''' with the same selection name, shape and type. A selection name that is not found is passed
	''' on to GetByName as it stands.
	''' </summary>
	Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
		Dim name As String = xpiter.Current.GetAttribute("selection", "")
		Me.NamedSelection = namedSelections.GetByName(name)
		Me.Shape = ElementWrapper.ShapeByName(xpiter.Current.GetAttribute("shape", ""))
		Me.NewType = xpiter.Current.GetAttribute("type", "")
		ViewChanges.Manager = True
	End Sub

	''' <summary>
	''' Copies only the view flags, shape and type name here; the named selection is left to
	''' whatever the base class copy does.
	''' </summary>
	Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
		Dim n As spCCXCustomElementType = New spCCXCustomElementType(Nothing, Nothing)
		n.ViewChanges = Me.ViewChanges
		n.Shape = Me.Shape
		n.NewType = Me.NewType
		Return n
	End Function

	Public Overrides Function ManagerTreeNode( _
			ByVal container As SelectionPropertyCollection, _
			ByVal allowTimeDependence As Boolean, _
			ByVal namedSelections As NamedSelectionCollection, _
			ByVal model As ModelData) As System.Windows.Forms.TreeNode
		Dim rv As ManagerCustomTreeNode = New ManagerCustomTreeNode(Me.DisplayName & " <" & Me.NewType & ">", _
			New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), "")
		SelectionPropertyHelper.ShowSuppressState(rv, SuppressedSomehow(container))
		' Nests the selection's own tree node under this one unless that selection is hidden.
		If Me.NamedSelection IsNot Nothing AndAlso Me.NamedSelection.Hidden = False Then
			rv.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
		End If
		If SuppressedSomehow(container) = False Then
			SelectionPropertyHelper.ErrorCheck(model, rv, AllowedSelectionTypes(), Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
		End If
		If ManagerNodeExpanded Then rv.Expand()
		ViewChanges.Manager = False
		Return rv
	End Function

	Public Overrides ReadOnly Property DefaultName As String
		Get
			Return DefaultNameShared
		End Get
	End Property

	Public Shared ReadOnly Property DefaultNameShared As String
		Get
			Return "custom element type"
		End Get
	End Property

	Public Shared ReadOnly Property TypeName As String
		Get
			Return "elementtype"
		End Get
	End Property

	'''<summary>
	''' Returns true if property should be updated
	'''</summary>
	Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, _
			ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ic As Boolean) As Boolean
		Dim frm As New frmCustomElementType
		frm.Text = Me.DefaultName
		namedSelections.PopulateComboBox(frm.cboNS, Me.NamedSelection, AllowedSelectionTypes, Me.DefaultName, True, False)
		' Checks the form option that matches the stored shape. A shape with no case leaves every
		' option unchecked.
		Select Case Me.Shape
			Case ShapeType.LINE2 : frm.optLine2.Checked = True
			Case ShapeType.LINE3 : frm.optLine3.Checked = True
			Case ShapeType.TRI3 : frm.optTri3.Checked = True
			Case ShapeType.TRI6 : frm.optTri6.Checked = True
			Case ShapeType.QUAD4 : frm.optQuad4.Checked = True
			Case ShapeType.QUAD8 : frm.optQuad8.Checked = True
			Case ShapeType.TET4 : frm.optTet4.Checked = True
			Case ShapeType.TET10 : frm.optTet10.Checked = True
			Case ShapeType.PYR5 : frm.optPyr5.Checked = True
			Case ShapeType.PYR13 : frm.optPyr13.Checked = True
			Case ShapeType.WEDGE6 : frm.optWedge6.Checked = True
			Case ShapeType.WEDGE15 : frm.optWedge15.Checked = True
			Case ShapeType.HEX8 : frm.optHex8.Checked = True
			Case ShapeType.MaxShape : frm.optHex20.Checked = True
		End Select
		frm.txtTypeName.Text = Me.NewType

		If CommonCode.UIState.ShowForm(frm) = System.Windows.Forms.DialogResult.OK Then
			ViewChanges.Manager = True
			SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frm.cboNS)
			' Reads the shape back from the options in order. If more than one were checked, the
			' last one tested would win.
			If frm.optLine2.Checked Then Me.Shape = ShapeType.LINE2
			If frm.optLine3.Checked Then Me.Shape = ShapeType.LINE3
			If frm.optTri3.Checked Then Me.Shape = ShapeType.TRI3
			If frm.optTri6.Checked Then Me.Shape = ShapeType.TRI6
			If frm.optQuad4.Checked Then Me.Shape = ShapeType.QUAD4
			If frm.optQuad8.Checked Then Me.Shape = ShapeType.QUAD8
			If frm.optTet4.Checked Then Me.Shape = ShapeType.TET4
			If frm.optTet10.Checked Then Me.Shape = ShapeType.TET10
			If frm.optPyr5.Checked Then Me.Shape = ShapeType.PYR5
			If frm.optPyr13.Checked Then Me.Shape = ShapeType.PYR13
			If frm.optWedge6.Checked Then Me.Shape = ShapeType.WEDGE6
			If frm.optWedge15.Checked Then Me.Shape = ShapeType.WEDGE15
			If frm.optHex8.Checked Then Me.Shape = ShapeType.HEX8
			If frm.optHex20.Checked Then Me.Shape = ShapeType.MaxShape
			Me.NewType = frm.txtTypeName.Text
			Return True
		End If
		Return False
	End Function

	Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
		Writer.WriteStartElement(TypeName)
		' Writes the selection, shape and type attributes that the XML constructor reads back.
		Writer.WriteAttributeString("selection", NsName)
		Writer.WriteAttributeString("shape", ElementWrapper.ShapeName(Me.Shape))
		Writer.WriteAttributeString("type", Me.NewType)
		WriteLimlFileCommon(Writer)
		Writer.WriteEndElement()
	End Sub

	Public Shared Function AllowedSelectionTypes() As SelectionType
		Return SelectionType.Elements Or SelectionType.WholeModel
	End Function

	Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
		' Valid for every analysis type as long as the solver is CCX.
		Return solver = SolverType.CCX
	End Function

	''' <summary>
	''' Left empty because shape and type name carry no units.
	''' </summary>
	Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
	End Sub

	Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
	End Sub

	''' <summary>
	''' Returns the element ids to retype. With no named selection every element from 1 to
	''' NumElements is used. For example, a model with 3 elements gives {1, 2, 3}.
	''' </summary>
	Public Function ElementsToUse(ByVal model As ModelData) As List(Of Integer)
		Dim elemids As New List(Of Integer)
		If Me.NamedSelection Is Nothing Then
			For i As Integer = 1 To model.NumElements
				elemids.Add(i)
			Next
		Else
			For Each e As Integer In Me.NamedSelection.ToElementSelection(model)
				elemids.Add(e)
			Next
		End If
		Return elemids
	End Function

	Protected Overrides Sub InstantiateValues()
	End Sub

	''' <summary>
	''' Returns an empty set, as this property has no load components.
	''' </summary>
	Public Overrides Function ComponentsByName() As LoadComponentsByName
		Return New LoadComponentsByName
	End Function

End Class

#End Region

#Region " Pinned Support "

''' <summary>
''' Pins a node or face selection so that the selected nodes share their X, Y and Z displacements.
''' GenerateMpcs builds the constraints, and HasWrongFaceTypes blocks faces that do not belong to
''' volume elements.
''' </summary>
Class spPinnedSupport
	Inherits SelectionPropertyBaseWithNamedSelection

	Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
		Me.NamedSelection = namedSelection
	End Sub

	''' <summary>
	''' Only the selection name is stored in the file; a pinned support has no other values to read.
	''' </summary>
	Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
		Dim name As String = xpiter.Current.GetAttribute("selection", "")
		Me.NamedSelection = namedSelections.GetByName(name)
		ViewChanges.Manager = True
	End Sub

	Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
		Dim n As spPinnedSupport = New spPinnedSupport(Nothing, Nothing)
		n.ViewChanges = Me.ViewChanges
		Return n
	End Function

	Public Overrides Function ManagerTreeNode( _
			ByVal container As SelectionPropertyCollection, _
			ByVal allowTimeDependence As Boolean, _
			ByVal namedSelections As NamedSelectionCollection, _
			ByVal model As ModelData) As System.Windows.Forms.TreeNode
		Dim rv As ManagerCustomTreeNode = New ManagerCustomTreeNode(DisplayName, _
			New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.PinnedSupport, "")
		SelectionPropertyHelper.ShowSuppressState(rv, SuppressedSomehow(container))
		If Me.NamedSelection IsNot Nothing AndAlso Me.NamedSelection.Hidden = False Then
			rv.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
		End If
		If SuppressedSomehow(container) = False Then
			SelectionPropertyHelper.ErrorCheck(model, rv, AllowedSelectionTypes(), Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
			' Faces of shell or beam elements are rejected as fatal, matching the check that stops
			' GenerateMpcs and the rendering from producing output.
			If HasWrongFaceTypes(model) Then
				rv.ReportError("Incorrect element shape. " & CommonUtilities.Capitalize(DefaultName) & " can only be applied to " & _
					 "faces of solid elements or nodes of any element shape.", ErrorSeverity.Fatal)
			End If
		End If
		If ManagerNodeExpanded Then rv.Expand()
		ViewChanges.Manager = False
		Return rv
	End Function

	Public Overrides ReadOnly Property DefaultName As String
		Get
			Return DefaultNameShared
		End Get
	End Property

	Public Shared ReadOnly Property DefaultNameShared As String
		Get
			Return "pinned support"
		End Get
	End Property

	Public Shared ReadOnly Property TypeName As String
		Get
			Return "pinnedsupport"
		End Get
	End Property

	Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ic As Boolean) As Boolean
		Dim p As New frmSelectionPropertyEditor
		p.Text = DefaultName
		namedSelections.PopulateComboBox(p.cboNS, Me.NamedSelection, AllowedSelectionTypes, DefaultName, True, False)
		' Passes no load components, so the form only lets the user change the named selection.
		p.SetLoadComponents(Nothing, allowTimeDependence, Nothing)
		If CommonCode.UIState.ShowForm(p) = System.Windows.Forms.DialogResult.OK Then
			ViewChanges.Manager = True
			SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, p.cboNS)
			Return True
		End If
		Return False
	End Function

	Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
		Writer.WriteStartElement(TypeName)
		' Uses the overload that takes a local name, a namespace and a value, here with an empty
		' namespace.
		Writer.WriteAttributeString("selection", "", NsName)
		Me.WriteLimlFileCommon(Writer)
		Writer.WriteEndElement()
	End Sub

	Public Overrides Sub ApplyMpcsAtTime(ByVal model As ModelData, target As MpcCombiner, ByVal time As Double, poses As List(Of ElementPose))
		' A pinned support does not change with time, so the constraints are the same at every
		' time.
		ApplyMpcs(model, target, poses)
	End Sub

	Public Overrides Sub ApplyMpcs(ByVal model As ModelData, target As MpcCombiner, poses As List(Of ElementPose))
		For Each m As MpcLowLevel In GenerateMpcs(model, poses)
			target.AddMpc(m)
		Next
	End Sub

	''' <summary>
	''' Builds three constraints, one each for X, Y and Z displacement. It returns an empty list
	''' when there is no selection, when a face lies on a non-volume element, or when the selection
	''' is neither nodes nor faces.
	''' </summary>
	Public Function GenerateMpcs(ByVal model As ModelData, poses As List(Of ElementPose)) As IEnumerable(Of MpcLowLevel)
		Dim rv As New List(Of MpcLowLevel)
		If NamedSelection IsNot Nothing AndAlso HasWrongFaceTypes(model) = False Then
			If NamedSelection.MatchesType(SelectionType.Nodes) Then
				' For a node selection every node enters with coefficient 1. The first node in
				' iteration order is the condensed term and the rest are retained terms, so the
				' result depends on the selection's order.
				For Each lc In New PointLoad.PointLoadType() {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
					Dim mpc As New MpcLowLevel(False)
					Dim isfirst As Boolean = True
					For Each n In NamedSelection
						Dim term As New NodeDofValue(n, lc, 1)
						If isfirst Then
							mpc.CondensedTerm = term
						Else
							mpc.AddRetainedTerm(term)
						End If
						isfirst = False
					Next
					rv.Add(mpc)
				Next
			ElseIf NamedSelection.MatchesType(SelectionType.Faces) Then
				'find central node
				Dim weight As New Dictionary(Of Integer, Double)
				' Each face's integral with a unit function gives one area share per face node,
				' taken from column 1 of the matrix. The shares add up across faces, so a node
				' shared by two faces, each giving it 0.25, ends with weight 0.5.
				For Each f2 In NamedSelection
					Dim f As AFace = DirectCast(f2, AFace)
					Dim face As FaceWrapper = model.Element(f.ElemId).Face(f.FaceId)
					Dim area As LittleMatrix = ElementMatrices.FaceIntegral(face, _
						ElementMatrices.IntegralMode.Fs_X_Fs, Nothing, False, Nothing, Function(position) 1, _
						Nothing, Nothing, model.AnalysisType, True, False, poses(f.ElemId))
					For i As Integer = 1 To face.NumFaceNodes
						Dim n As Integer = face.NodeId(i)
						Dim prev As Double = 0
						' TryGetValue leaves prev at 0 for a node not yet seen, so the first share
						' starts a new sum.
						weight.TryGetValue(n, prev)
						weight.Item(n) = prev + area(i, 1)
					Next
				Next
				Dim largestNode As Integer = 0
				Dim largestNodeWeight As Double = 0
				' Picks the node with the largest absolute weight to condense. Because the test is
				' strictly greater, the first key seen wins a tie. If every weight is zero,
				' largestNode stays 0, and all terms become retained terms.
				For Each n In weight.Keys
					Dim w As Double = Abs(weight(n))
					If w > largestNodeWeight Then
						largestNodeWeight = w
						largestNode = n
					End If
				Next
				For Each lc In New PointLoad.PointLoadType() {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
					Dim mpc As New MpcLowLevel(False)
					For Each n In weight.Keys
						' Each term uses the node's summed area as its coefficient, so nodes with
						' more area count more in the constraint.
						Dim term As New NodeDofValue(n, lc, weight(n))
						If n = largestNode Then
							mpc.CondensedTerm = term
						Else
							mpc.AddRetainedTerm(term)
						End If
					Next
					rv.Add(mpc)
				Next
			End If
		End If
		Return rv
	End Function

	Public Shared Function AllowedSelectionTypes() As SelectionType
		Return SelectionType.Nodes Or SelectionType.Faces
	End Function

	''' <summary>
	''' Returns True if any face in the selection belongs to an element that is not a volume. A
	''' missing selection, or one with no faces, gives False.
	''' </summary>
	Private Function HasWrongFaceTypes(ByVal model As ModelData) As Boolean
		Dim ok As Boolean = True
		If NamedSelection IsNot Nothing Then
			For Each f In NamedSelection.FacesOrdered
				If model.Element(f.ElemId).IsVolume = False Then ok = False
			Next
		End If
		Return Not ok
	End Function

	Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean) As IList(Of VertexBufferWrapper)
		' Draws nothing for a missing selection, a selection of the wrong type, or faces on
		' non-volume elements.
		If NamedSelection Is Nothing Then Return Nothing
		If NamedSelection.MatchesType(AllowedSelectionTypes) = False Then Return Nothing
		If HasWrongFaceTypes(model) Then Return Nothing
		Dim rv As New List(Of VertexBufferWrapper)
		Dim centroid As Vector3
		' The node centroid is the plain average of mesh coordinates. For example, nodes at
		' (0,0,0) and (2,0,0) give (1,0,0).
		If NamedSelection.MatchesType(SelectionType.Nodes) Then
			Dim ave As New VectorDouble
			Dim numInSelection As Integer = 0
			For Each n In NamedSelection
				ave = ave.Plus(model.Mesh.Coordinates(n))
				numInSelection += 1
			Next
			Dim com As VectorDouble = ave.Times(1 / numInSelection)
			centroid = com.ToVector3
		ElseIf NamedSelection.MatchesType(SelectionType.Faces) Then
			' For faces the centroid comes from FaceCentroid over the ordered faces, using the
			' display cache poses.
			Dim com As VectorDouble = ElementMatrices.FaceCentroid(NamedSelection.FacesOrdered, model, False, model.DisplayCache.Poses())
			centroid = com.ToVector3
		End If

		Dim vertices As New List(Of SlimDXCommon.VertexPositionColor2)
		Dim v As SlimDXCommon.VertexPositionColor2 = New SlimDXCommon.VertexPositionColor2
		v.Color = Color.SkyBlue.ToArgb
		Dim anyNodeVisible As Boolean = False
		' Each visible node adds a pair of vertices, its display position and then the centroid.
		' In a LineList each pair draws one sky blue line from the node to the centre.
		For Each n In model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection)
			If model.NodeVisible(n) Then
				anyNodeVisible = True
				Dim x As VectorDouble = model.NodeCoordinatesDisplay(n)
				v.Position = x.ToVector3
				vertices.Add(v)
				v.Position = centroid
				vertices.Add(v)
			End If
		Next
		rv.Add(New VertexBufferWrapper(slimDXDevice, PrimitiveType.LineList, vertices.ToArray))

		' The arrow heads are only built when at least one line was drawn.
		If anyNodeVisible Then
			Dim head As New List(Of SlimDXCommon.VertexPositionNormalColor2)
			Dim pyramids(3)() As SlimDXCommon.VertexPositionNormalColor2
			' Builds three copies of the arrow head, scales each to screen size with factor 1.5,
			' and rotates it about Y by PI, about Z by -PI/2 and about Y by PI/2, so each copy
			' faces a different direction.
			For iPyramid As Integer = 1 To 3
				pyramids(iPyramid - 1) = SlimDXCommon.MakeArrowHead(False)
				Dim nv As Integer = pyramids(iPyramid - 1).Length
				For iv As Integer = 0 To nv - 1
					Display.ScaleSymbolToScreen(pyramids(iPyramid - 1)(iv).position, 1.5)
				Next
				Dim ax As Vector3
				Dim angle As Double
				Select Case iPyramid
					Case 1
						ax = New Vector3(0, 1, 0)
						angle = PI
					Case 2
						ax = New Vector3(0, 0, 1)
						angle = -PI / 2
					Case 3
						ax = New Vector3(0, 1, 0)
						angle = PI / 2
				End Select
				Dim m As Matrix = Matrix.RotationAxis(ax, angle)
				For iv As Integer = 0 To nv - 1
					' Positions use TransformCoordinate and normals use TransformNormal, so the
					' normals turn with the mesh and are not moved by any translation.
					pyramids(iPyramid - 1)(iv).position = Vector3.TransformCoordinate(pyramids(iPyramid - 1)(iv).position, m)
					pyramids(iPyramid - 1)(iv).normal = Vector3.TransformNormal(pyramids(iPyramid - 1)(iv).normal, m)
				Next
				' Moves each rotated vertex to the centroid before adding it, so all three heads
				' meet at the selection's centre.
				For Each e As SlimDXCommon.VertexPositionNormalColor2 In pyramids(iPyramid - 1)
					e.position += centroid
					head.Add(e)
				Next
			Next

			rv.Add(New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, head.ToArray()))
		End If

		Return rv
	End Function

	''' <summary>
	''' Internal and CCX accept static, eigen, dynamic response, nonlinear dynamic response,
	''' buckling and nonlinear 3D runs. Mystran accepts a smaller set, and CodeAster only nonlinear.
	''' </summary>
	Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
		Select Case solver
			Case SolverType.Internal, SolverType.CCX
				Return analysisType = AnalysisTypeType.Static3D Or
					analysisType = AnalysisTypeType.Eigen3D Or
					analysisType = AnalysisTypeType.DynResp3D Or
					analysisType = AnalysisTypeType.NonlinearDynResp3D Or
					analysisType = AnalysisTypeType.Buckling3D Or
					analysisType = AnalysisTypeType.Nonlinear3D
			Case SolverType.Mystran
				Return analysisType = AnalysisTypeType.Static3D Or
				analysisType = AnalysisTypeType.Eigen3D Or
				analysisType = AnalysisTypeType.Buckling3D
			Case SolverType.CodeAster
				Return analysisType = AnalysisTypeType.Nonlinear3D
			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Left empty because a pinned support stores no values with units.
	''' </summary>
	Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
	End Sub

	Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
	End Sub

	Protected Overrides Sub InstantiateValues()
	End Sub

	Public Overrides Function ComponentsByName() As LoadComponentsByName
		Return New LoadComponentsByName
	End Function

End Class

#End Region
