''' <summary>
''' Holds a rotation for the nodes of a named selection as an angle (ScalarValue) about a
''' dimensionless axis (VectorValue). It is built from values or from an XML element. It is written
''' either as one v8 element, or by WriteLimlFileV7 as one rotx, roty or rotz element per node when
''' the axis is principal. ConvertFromTransformedNodes runs only when IsV7or80 is set; it rewrites
''' the axis into each node's frame, either in place or by adding new properties grouped by equal
''' node angles. It applies no loads.
''' </summary>
Friend Class spNodeRotation
	Inherits SelectionPropertyBase

#Region "State Variables"
	Private ScalarValue As LoadScalar
	Private VectorValue As LoadVector
	Private ManagerNodeExpanded As Boolean
	''' <summary>
	''' Set only by the constructor whose selection argument comes last. ConvertFromTransformedNodes
	''' does nothing unless it is True.
	''' </summary>
	Private IsV7or80 As Boolean
#End Region
	Sub New(ByVal selection As INamedSelection)
		ScalarValue = New LoadScalar(QuantityType.Angle)
		' The axis defaults to the unit X vector (1, 0, 0).
		VectorValue = New LoadVector(QuantityType.Dimensionless, 1, 0, 0, False)
		NamedSelection = selection
	End Sub

	Sub New(ByVal selection As INamedSelection, ByVal axisX As Double, ByVal axisY As Double, ByVal axisZ As Double, ByVal value As Double)
		ScalarValue = New LoadScalar(QuantityType.Angle, value)
		VectorValue = New LoadVector(QuantityType.Dimensionless, axisX, axisY, axisZ, False)
		NamedSelection = selection
	End Sub

#Region "Read Model"
	Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
		Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
		NamedSelection = namedSelections.GetByName(selectionName)
		ScalarValue = New LoadScalar(QuantityType.Angle, xpiter, "value")
		VectorValue = New LoadVector(QuantityType.Dimensionless, xpiter, False)

		' A non-zero axis attribute only raises a warning box. The rotation is still built from
		' value and vector.
		Dim axis As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("axis", ""))
		If axis <> 0 Then
			MsgBox("Warning. Ignoring alpha 3 style rotational DOF", MsgBoxStyle.OkOnly)
		End If
	End Sub
#End Region
	Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal angleRad As Double, ByVal selection As INamedSelection)
		NamedSelection = selection
		ScalarValue = New LoadScalar(QuantityType.Angle, angleRad)
		VectorValue = New LoadVector(QuantityType.Dimensionless, X, Y, Z, False)
		Me.IsV7or80 = True
	End Sub

#Region "Copy"
	Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
		Dim copy As New spNodeRotation(Nothing)
		copy.ViewChanges = Me.ViewChanges
		copy.ScalarValue = ScalarValue.DeepCopy
		copy.VectorValue = VectorValue.DeepCopy
		copy.ManagerNodeExpanded = Me.ManagerNodeExpanded
		copy.IsV7or80 = Me.IsV7or80
		Return copy
	End Function

#End Region

#Region "Write Model"
	Public Overrides ReadOnly Property DefaultName() As String
		Get
			Return DefaultNameShared
		End Get
	End Property
	Public Shared ReadOnly Property DefaultNameShared() As String
		Get
			Return "node rotation"
		End Get
	End Property

	Public Shared ReadOnly Property TypeName() As String
		Get
			Return "noderotation"
		End Get
	End Property

	''' <summary>
	''' Only v8 is written here and other versions emit nothing. v7 output goes through
	''' WriteLimlFileV7.
	''' </summary>
	Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
		If fileFormatVersion = LimlFormatVersion.v8 Then
			Writer.WriteStartElement(TypeName)
			If Suppressed Then Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
			Writer.WriteAttributeString("selection", "", NsName)
			ScalarValue.WriteLimlFile(Writer, "value")
			VectorValue.WriteLimlFile(Writer)
			Writer.WriteEndElement()
		End If
	End Sub


	''' <summary>
	''' The tests compare exactly with zero, so (0, 2.5, 0) gives 2 and (-1, 0, 0) gives 1, but (1,
	''' 1e-12, 0) gives 0.
	''' </summary>
	Private Function EffectiveAxis() As Integer
		'Determine if the rotation axis is principal axis (1=x, 2=y, 3=z) or non-principal (0)
		If VectorValue.nativeXtimeless <> 0 And VectorValue.nativeYtimeless = 0 And VectorValue.nativeZtimeless = 0 Then Return 1
		If VectorValue.nativeXtimeless = 0 And VectorValue.nativeYtimeless <> 0 And VectorValue.nativeZtimeless = 0 Then Return 2
		If VectorValue.nativeXtimeless = 0 And VectorValue.nativeYtimeless = 0 And VectorValue.nativeZtimeless <> 0 Then Return 3
		Return 0
	End Function

	''' <summary>
	''' Writes one element per node of the selection, with the angle as stored. When EffectiveAxis
	''' returns 0 no case matches, so a non-principal axis writes nothing for any node.
	''' </summary>
	Public Sub WriteLimlFileV7(ByVal Writer As Xml.XmlWriter, ByVal model As ModelData)
		If Me.NamedSelection IsNot Nothing Then
			For Each nid As Integer In NamedSelection.ToNodeSelection(model)
				Select Case EffectiveAxis()
					Case 1
						Writer.WriteStartElement("rotx")
						Writer.WriteAttributeString("nid", "", nid)
						Writer.WriteAttributeString("value", "", Me.ScalarValue.NativeValueTimeless)
						Writer.WriteEndElement()
					Case 2
						Writer.WriteStartElement("roty")
						Writer.WriteAttributeString("nid", "", nid)
						Writer.WriteAttributeString("value", "", Me.ScalarValue.NativeValueTimeless)
						Writer.WriteEndElement()
					Case 3
						Writer.WriteStartElement("rotz")
						Writer.WriteAttributeString("nid", "", nid)
						Writer.WriteAttributeString("value", "", Me.ScalarValue.NativeValueTimeless)
						Writer.WriteEndElement()
				End Select
			Next
		End If
	End Sub
#End Region


#Region "Apply Loads"
	Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
		Get
			Return False
		End Get
	End Property
#End Region

	''' <summary>
	''' Returns True when the selection's nodes carry differing angles and the rotation has been
	''' split into new properties, one per distinct angle. Returns False when all nodes share one
	''' angle (this axis is then transformed in place), when the selection is empty, or when
	''' IsV7or80 is False. angles is indexed by node ID.
	''' </summary>
	Public Function ConvertFromTransformedNodes(ByVal model As ModelData, ByVal angles As IndexedList(Of NodeRotationAngles)) As Boolean
		'Check if all nodes have consistent rotations.  If so, they can all be consolidated to a single NodeRotationCommand
		Dim outputNodeRotationCommand As Boolean = True
		If Me.IsV7or80 Then
			Dim firstNode As Boolean = True
			Dim firstNodeID As Integer
			' This first pass only decides consistency: it compares each node's angle with the
			' first node's, and any mismatch clears outputNodeRotationCommand for the second pass.
			For Each id As Integer In NamedSelection.ToNodeSelection(model)
				If firstNode Then
					firstNodeID = id
					firstNode = False
				End If
				If Not angles.Item(id).EqualsAngle(angles.Item(firstNodeID)) Then
					outputNodeRotationCommand = False
				End If
			Next

			' Groups nodes by equal angle, keeping one representative per group in conversionList.
			' For example, nodes 4, 5 and 6 with angles A, A and B end up in node selections {4,
			' 5} and {6}.
			Dim conversionList As New List(Of NodeRotationAngles)
			For Each id As Integer In NamedSelection.ToNodeSelection(model)
				Dim foundAngle As NodeRotationAngles = Nothing
				For Each conversionangle As NodeRotationAngles In conversionList
					If conversionangle.EqualsAngle(angles(id)) Then
						foundAngle = conversionangle
					End If
				Next
				' The axis is transformed once per group, so when all angles agree the in-place
				' replacement happens only for the first node.
				If foundAngle Is Nothing Then
					'Create a new Node angle for the conversion
					conversionList.Add(angles(id))
					foundAngle = angles(id)
					Dim vx As Double = Me.VectorValue.nativeXtimeless
					Dim vy As Double = Me.VectorValue.nativeYtimeless
					Dim vz As Double = Me.VectorValue.nativeZtimeless
					foundAngle.TransformVector(vx, vy, vz)
					If outputNodeRotationCommand Then
						VectorValue = New LoadVector(QuantityType.Dimensionless, vx, vy, vz, False)
					Else
						' The new properties use the constructor that leaves IsV7or80 False, so
						' they are not transformed again. The selection stored on the
						' representative collects the group's later nodes.
						foundAngle.NamedSelection = model.NamedSelections.AddNodeSelection(NamedSelection.Name)
						model.SelectionProperties.Add(New spNodeRotation(foundAngle.NamedSelection, vx, vy, vz, Me.ScalarValue.NativeValueTimeless))

					End If
				End If
				If Not outputNodeRotationCommand Then
					model.NamedSelections.AddNode(foundAngle.NamedSelection, id)
				End If
			Next
		End If

		'Return value
		Return Not outputNodeRotationCommand

	End Function

	''' <summary>
	''' Rebuilds both values for the new unit system and flags the manager view as changed.
	''' UpdateUnitSystem below updates the existing values in place and sets no flag.
	''' </summary>
	Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
		ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
		VectorValue = New LoadVector(VectorValue, newSystem, convertValues)
		ViewChanges.Manager = True
	End Sub

	Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
		ScalarValue.UpdateUnitSystem(system)
		VectorValue.UpdateUnitSystem(system)
	End Sub

End Class
