''' <summary>
''' Holds a surface pressure on the faces of a named selection and hands all work to one of two
''' private IPressure forms. PressureNormal is a scalar acting along each face normal; PressureXYZ
''' is a traction given in global components. The reading constructor picks the form from the
''' element's child (normal, or x), and the other constructors pick it by their arguments, either
''' time-step dictionaries or constants. Writing, copying, unit changes and ApplyLoads all pass
''' through to the held form. That form turns each face into nodal forces, plus nodal moments on
''' flat elements in 3D models, and adds them for the load case.
''' </summary>
Friend Class spPressure
	Inherits SelectionPropertyBase

#Region "State Variables"
	Private Pressure As IPressure
	Private ManagerNodeExpanded As Boolean
#End Region

#Region "Construction"
	Public Sub New(ByVal selection As INamedSelection)
		Pressure = New PressureNormal
		NamedSelection = selection
	End Sub
	Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
		Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
		NamedSelection = namedSelections.GetByName(selectionName)

		' On success MoveToChild moves the navigator into the child, so MoveToParent steps back
		' before the nested constructor reads the property element. If there is neither a normal
		' nor an x child, Pressure stays Nothing.
		If xpiter.Current.MoveToChild("normal", "") Then 'If (pressure.net is in this spPressure)
			xpiter.Current.MoveToParent()

			Pressure = New PressureNormal(xpiter)
		ElseIf xpiter.Current.MoveToChild("x", "") Then 'If (pressure.cpt is in this spPressure)
			xpiter.Current.MoveToParent()
			Pressure = New PressureXYZ(xpiter)
		End If

	End Sub

	Sub New(ByVal timeStepList As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal selection As INamedSelection)
		NamedSelection = selection
		Pressure = New PressureNormal(timeStepList, timeStepSize)
	End Sub

	Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), _
			ByVal timeStepListY As Dictionary(Of Integer, Double), _
			ByVal timeStepListZ As Dictionary(Of Integer, Double), _
			ByVal timeStepSize As Double, _
			ByVal selection As INamedSelection)
		NamedSelection = selection
		Pressure = New PressureXYZ(timeStepListX, timeStepListY, timeStepListZ, timeStepSize)
	End Sub

	Public Sub New(ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double, ByVal selection As INamedSelection)
		NamedSelection = selection
		Pressure = New PressureXYZ(pressureX, pressureY, pressureZ)
	End Sub

  Public Sub New(ByVal pressureValue As Double, ByVal selection As INamedSelection)
    NamedSelection = selection
    Pressure = New PressureNormal(pressureValue)
  End Sub
#End Region

#Region "Copy"
	''' <summary>
	''' The copy is built with Nothing as its selection, then takes a deep copy of the held form
	''' through IPressure.DeepCopy.
	''' </summary>
	Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
		Dim copy As New spPressure(Nothing)
		copy.ViewChanges = Me.ViewChanges
		copy.Pressure = Pressure.DeepCopy
		copy.ManagerNodeExpanded = Me.ManagerNodeExpanded
		Return copy
	End Function
#End Region

#Region "Write Model"
	''' <summary>
	''' Only v8 is written. Inside the surfacepressure element the held form writes either the
	''' normal value or the vector components.
	''' </summary>
	Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
		If fileFormatVersion = LimlFormatVersion.v8 Then
			Writer.WriteStartElement(TypeName)
			If Suppressed Then Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
			Writer.WriteAttributeString("selection", "", NsName)
			Pressure.WriteLimlFile(Writer)
			Writer.WriteEndElement()
		End If
	End Sub

	''' <summary>
	''' The selection is passed down because the forms hold only values and have no selection of
	''' their own.
	''' </summary>
	Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
		Pressure.ApplyLoads(model, equations, loadCaseId, nodalTemperatures, Me.NamedSelection)
	End Sub

	Public Overrides ReadOnly Property DefaultName() As String
		Get
			Return DefaultNameShared
		End Get
	End Property
	Public Shared ReadOnly Property DefaultNameShared() As String
		Get
			Return "pressure"
		End Get
	End Property

	Public Shared ReadOnly Property TypeName() As String
		Get
			Return "surfacepressure"
		End Get
	End Property
#End Region

#Region "Apply Loads"
	Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
		Get
			Return True
		End Get
	End Property
#End Region

	''' <summary>
	''' Hands the conversion to the held form, then flags the manager view as changed.
	''' UpdateUnitSystem below sets no flag.
	''' </summary>
	Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
		Pressure.ChangeUnits(newSystem, convertValues)
		ViewChanges.Manager = True
	End Sub

	''' <summary>
	''' Returns True only for a component-form pressure in a 3D model where some face in the
	''' selection lies on a flat element and has face ID 5 or 6. A normal pressure always gives
	''' False.
	''' </summary>
	Public Function LookForForcesOnShellFaces(ByVal model As ModelData) As Boolean

		If TypeOf (Pressure) Is PressureXYZ Then
			For Each face In model.NamedSelections.FacesInSelection(Me.NamedSelection)
				If model.Is3D And model.Element(face.ElemID).IsFlat Then
					If face.FaceID = 5 Or face.FaceID = 6 Then Return True
				End If
			Next
		End If
		Return False
	End Function

	Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
		Pressure.UpdateUnitSystem(system)
	End Sub

#Region "Classes to handle NORMAL and CPX/CPY/CPZ"

	''' <summary>
	''' The contract shared by both forms; the outer class holds one instance and forwards its calls
	''' to it.
	''' </summary>
	Private Interface IPressure
		Function DeepCopy() As IPressure
		Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter)
		Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, ByVal namedSelection As INamedSelection)
		Sub ShowGraph(ByVal label As String)
		Function SummaryForManager() As String
		Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
		Sub UpdateUnitSystem(system As UnitSystem)
	End Interface

	''' <summary>
	''' A scalar pressure, stored as a Pressure quantity and written under the name normal.
	''' ApplyToFaces negates the value in both of its branches.
	''' </summary>
	Private Class PressureNormal
		Implements IPressure


		Public Sub New()
			ScalarValue = New LoadScalar(QuantityType.Pressure)
		End Sub

		Public Sub New(timeStepList As Dictionary(Of Integer, Double), timeStepSize As Double)
			ScalarValue = New LoadScalar(QuantityType.Pressure, timeStepList, timeStepSize, False)
		End Sub

		Public Sub New(xpiter As Xml.XPath.XPathNodeIterator)
			ScalarValue = New LoadScalar(QuantityType.Pressure, xpiter, "normal")
		End Sub

    Public Sub New(pressureValue As Double)
      ScalarValue = New LoadScalar(QuantityType.Pressure, pressureValue)
    End Sub

#Region "Copy"
		Function DeepCopy() As IPressure Implements IPressure.DeepCopy
			Dim copy As New PressureNormal
			copy.ScalarValue = Me.ScalarValue.DeepCopy
			Return copy
		End Function
#End Region

#Region "Write Model"
		Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter) Implements IPressure.WriteLimlFile
			ScalarValue.WriteLimlFile(Writer, "normal")
		End Sub
#End Region

#Region "Apply Loads"

		''' <summary>
		''' Uses the time-independent native value and passes no displacements, so the optional
		''' argument stays Nothing.
		''' </summary>
		Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, ByVal namedSelection As INamedSelection) Implements IPressure.ApplyLoads
			Me.ApplyToFaces(model, equations, loadCaseId, Me.ScalarValue.NativeValueTimeless, namedSelection)
		End Sub

		''' <summary>
		''' For each face it gets the element's node coordinates and builds faceLoad, a 1-based
		''' nodal force array with three entries per node (node i uses indices (i-1)*3+1 to
		''' (i-1)*3+3). It derives moments for flat elements in 3D models, then adds forces and
		''' moments node by node to the load case.
		''' </summary>
		Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal pressureValue As Double, ByVal namedSelection As INamedSelection, Optional ByVal displacements As IGlobalVector = Nothing)
			Dim faceLoad() As Double
			' Indices 1 to 60 cover up to 20 nodes at three components each; index 0 is never
			' read.
			Dim elmtMoment(0 To 60) As Double
			For Each face In model.NamedSelections.FacesInSelection(namedSelection)
				Dim elem = model.Element(face.ElemID)
				Dim nodeX As Double(), nodeY As Double(), nodeZ As Double()
				elem.DeformedCoordiantes(displacements, nodeX, nodeY, nodeZ)
				' Point and line faces get an explicit traction. The face normal is normalised and
				' scaled by -pressureValue, so a normal of (0, 0, 2) with a pressure of 5 gives
				' (0, 0, -5). LoadVectorForcePerArea then integrates that traction.
				If elem.FaceShape(face.FaceID) = FaceShapeType.Point Or elem.FaceShape(face.FaceID) = FaceShapeType.Line2 Or elem.FaceShape(face.FaceID) = FaceShapeType.Line3 Then
					Dim normalX As Double
					Dim normalY As Double
					Dim normalZ As Double

					model.FaceNormal(face.ElemID, face.FaceID, normalX, normalY, normalZ, False, nodeX, nodeY, nodeZ)

					Dim normalLength As Double = Math.Sqrt(normalX ^ 2 + normalY ^ 2 + normalZ ^ 2)
					normalX = normalX / normalLength * -pressureValue
					normalY = normalY / normalLength * -pressureValue
					normalZ = normalZ / normalLength * -pressureValue
					faceLoad = ElementMatrices.LoadVectorForcePerArea(elem, face.FaceID, normalX, normalY, normalZ, model.Is2D, model.IsAxisymmetric, nodeX, nodeY, nodeZ)
				Else
					' Other face shapes use SurfaceLoad with the negated pressure, which fills
					' this array. It is sized 0 to 3*EType so the 1-based per-node indexing fits;
					' for example, 8 nodes use indices 1 to 24.
					ReDim faceLoad(0 To 3 * elem.EType)
					ElementMatrices.SurfaceLoad(elem, face.FaceID, faceLoad, 0, -pressureValue, model.Is2D, 0, True, Nothing, nodeX, nodeY, nodeZ)
				End If
				' The array is shared across faces, so it is cleared each time. Without this, a
				' non-flat element would receive the previous face's moments.
				Array.Clear(elmtMoment, 0, elmtMoment.Length)

				' Moments are computed only for flat elements in a 3D model. Otherwise the zeros
				' in elmtMoment are still applied to every node below.
				If model.Is3D And elem.IsFlat Then
					ElementMatrices.MomentsFromShellForces(elem, faceLoad, elmtMoment, 0)
				End If

				' elem(iNode) is passed as the node to load. All three force components are
				' applied even when they are zero.
				For iNode As Integer = 1 To elem.EType
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.ForceX, faceLoad((iNode - 1) * 3 + 1), loadCaseId)
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.ForceY, faceLoad((iNode - 1) * 3 + 2), loadCaseId)
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.ForceZ, faceLoad((iNode - 1) * 3 + 3), loadCaseId)
				Next
				For iNode As Integer = 1 To elem.EType
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.MomX, elmtMoment((iNode - 1) * 3 + 1), loadCaseId)
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.MomY, elmtMoment((iNode - 1) * 3 + 2), loadCaseId)
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.MomZ, elmtMoment((iNode - 1) * 3 + 3), loadCaseId)
				Next

			Next
		End Sub

		Sub ShowGraph(ByVal label As String) Implements IPressure.ShowGraph
			' The bounds 0 and positive infinity are passed straight to LoadScalar.ShowGraph.
			ScalarValue.ShowGraph(label, 0, Double.PositiveInfinity)
		End Sub

		Function SummaryForManager() As String Implements IPressure.SummaryForManager
			Return ScalarValue.SummaryForManager
		End Function

		Private ScalarValue As LoadScalar

		Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements IPressure.ChangeUnits
			ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
		End Sub

		Public Sub UpdateUnitSystem(system As UnitSystem) Implements IPressure.UpdateUnitSystem
			ScalarValue.UpdateUnitSystem(system)
		End Sub

#End Region
	End Class

	''' <summary>
	''' A pressure given as global X, Y and Z traction components. No normal is computed, so every
	''' face receives the same vector whatever its orientation.
	''' </summary>
	Private Class PressureXYZ
		Implements IPressure


		Public Sub New()
			VectorValue = New LoadVector(QuantityType.Pressure, False)
		End Sub

		Public Sub New(timeStepListX As Dictionary(Of Integer, Double), _
										timeStepListY As Dictionary(Of Integer, Double), _
										timeStepListZ As Dictionary(Of Integer, Double), _
										timeStepSize As Double)
			VectorValue = New LoadVector(QuantityType.Pressure, timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, False)
		End Sub

		Public Sub New(pressureX As Double, pressureY As Double, pressureZ As Double)
			VectorValue = New LoadVector(QuantityType.Pressure, pressureX, pressureY, pressureZ, False)
		End Sub

		Public Sub New(xpiter As Xml.XPath.XPathNodeIterator)
			VectorValue = New LoadVector(QuantityType.Pressure, xpiter, False)
		End Sub

#Region "Copy"
		Function DeepCopy() As IPressure Implements IPressure.DeepCopy
			Dim copy As New PressureXYZ
			copy.VectorValue = Me.VectorValue.DeepCopy
			Return copy
		End Function
#End Region

#Region "Write Model"
		Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter) Implements IPressure.WriteLimlFile
			VectorValue.WriteLimlFile(Writer)
		End Sub
#End Region

#Region "Apply Loads"
		Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, ByVal namedSelection As INamedSelection) Implements IPressure.ApplyLoads
			Me.ApplyToFaces(model, equations, loadCaseId, Me.VectorValue.nativeXtimeless, Me.VectorValue.nativeYtimeless, Me.VectorValue.nativeZtimeless, namedSelection)
		End Sub

		Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, _
		 ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double, _
		 ByVal namedSelection As INamedSelection, _
		 Optional ByVal displacements As IGlobalVector = Nothing)

			Dim faceLoad() As Double
			Dim elmtMoment(0 To 60) As Double
			For Each face In model.NamedSelections.FacesInSelection(namedSelection)
				Dim elem = model.Element(face.ElemID)
				Dim nodeX As Double(), nodeY As Double(), nodeZ As Double()
				elem.DeformedCoordiantes(displacements, nodeX, nodeY, nodeZ)
				' Unlike the normal form, every face shape goes through LoadVectorForcePerArea
				' with the components unchanged, and face.FaceID is passed to
				' MomentsFromShellForces where the normal form passes 0.
				faceLoad = ElementMatrices.LoadVectorForcePerArea(elem, face.FaceID, pressureX, pressureY, pressureZ, model.Is2D, model.IsAxisymmetric, nodeX, nodeY, nodeZ)
				Array.Clear(elmtMoment, 0, elmtMoment.Length)
				If model.Is3D And elem.IsFlat Then
					ElementMatrices.MomentsFromShellForces(elem, faceLoad, elmtMoment, face.FaceID)
				End If
				For iNode As Integer = 1 To elem.EType
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.ForceX, faceLoad((iNode - 1) * 3 + 1), loadCaseId)
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.ForceY, faceLoad((iNode - 1) * 3 + 2), loadCaseId)
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.ForceZ, faceLoad((iNode - 1) * 3 + 3), loadCaseId)
				Next
				For iNode As Integer = 1 To elem.EType
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.MomX, elmtMoment((iNode - 1) * 3 + 1), loadCaseId)
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.MomY, elmtMoment((iNode - 1) * 3 + 2), loadCaseId)
					equations.ApplyLoad(elem(iNode), PointLoad.PointLoadType.MomZ, elmtMoment((iNode - 1) * 3 + 3), loadCaseId)
				Next

			Next
		End Sub
#End Region

#Region "Show Graph"
		''' <summary>
		''' Component pressures have no graph, so the call returns at once.
		''' </summary>
		Sub ShowGraph(ByVal label As String) Implements IPressure.ShowGraph
			Return
		End Sub
#End Region

		Function SummaryForManager() As String Implements IPressure.SummaryForManager
			Return VectorValue.SummaryForManager
		End Function
		Private VectorValue As LoadVector

		''' <summary>
		''' ChangeUnits rebuilds the vector for the new system, while UpdateUnitSystem updates the
		''' existing one in place.
		''' </summary>
		Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements IPressure.ChangeUnits
			VectorValue = New LoadVector(VectorValue, newSystem, convertValues)
		End Sub

		Public Sub UpdateUnitSystem(system As UnitSystem) Implements IPressure.UpdateUnitSystem
			VectorValue.UpdateUnitSystem(system)
		End Sub

	End Class
#End Region

End Class
