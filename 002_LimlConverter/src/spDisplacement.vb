''' <summary>
''' Represents a prescribed displacement on a named selection as a scalar magnitude and a
''' dimensionless direction vector. It writes one v8 element, or for v7 one axis-specific element
''' per node. A property built from an axis number, either through the XML axis attribute or through
''' the axis constructor, sets IsV7or80. Only such a property is processed by
''' ConvertFromTransformedNodes, which rotates the direction into each node's frame using a per-node
''' NodeRotationAngles table. WriteLimlFileV7 relies on EffectiveAxis to map the direction back to a
''' single axis element.
''' </summary>
Friend Class spDisplacement
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private VectorValue As LoadVector

    Private ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' True when the direction came from an axis number, through the XML axis attribute or the axis
    ''' constructor. Only then does ConvertFromTransformedNodes do any work.
    ''' </summary>
    Private IsV7or80 As Boolean

    ''' <summary>
    ''' The default direction is the unit X vector, and the magnitude is the LoadScalar default.
    ''' </summary>
    Public Sub New(ByVal selection As INamedSelection)
        ScalarValue = New LoadScalar(QuantityType.First)
        VectorValue = New LoadVector(QuantityType.Dimensionless, 1.0, 0.0, 0.0, False)
        NamedSelection = selection
    End Sub

    ''' <summary>
    ''' ConvertFromTransformedNodes uses this constructor to create per-angle copies whose direction
    ''' is already rotated. IsV7or80 stays False here, so those copies are never converted again.
    ''' </summary>
    Public Sub New(ByVal selection As INamedSelection, ByVal axisX As Double, ByVal axisY As Double, ByVal axisZ As Double, ByVal value As Double)
        ScalarValue = New LoadScalar(QuantityType.First, value)
        VectorValue = New LoadVector(QuantityType.Dimensionless, axisX, axisY, axisZ, False)
        NamedSelection = selection
    End Sub

    Public Sub New( _
    ByVal xpiter As Xml.XPath.XPathNodeIterator, _
    ByVal namedSelections As NamedSelectionCollection _
    )
        Dim TempString As String
        Dim TempInt As Integer

        TempString = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(TempString)

        ScalarValue = New LoadScalar(QuantityType.First, xpiter, "value")
        VectorValue = New LoadVector(QuantityType.Dimensionless, xpiter, False)

        TempInt = CommonUtilities.ValInt(xpiter.Current.GetAttribute("axis", ""))
        ' A nonzero axis attribute replaces the vector just read with a unit vector on that axis.
        ' A value other than 1, 2 or 3 keeps the vector read from XML but still sets IsV7or80.
        If TempInt <> 0 Then
            IsV7or80 = True
            Select Case TempInt
                Case 1
                    VectorValue = New LoadVector(QuantityType.Dimensionless, 1.0, 0.0, 0.0, False)
                Case 2
                    VectorValue = New LoadVector(QuantityType.Dimensionless, 0.0, 1.0, 0.0, False)
                Case 3
                    VectorValue = New LoadVector(QuantityType.Dimensionless, 0.0, 0.0, 1.0, False)
                Case Else
            End Select
        End If


    End Sub

    Public Sub New( _
            ByVal value As Double, ByVal axisId As Integer, ByVal selection As INamedSelection _
            )
        NamedSelection = selection
        ScalarValue = New LoadScalar(QuantityType.First, value)
        IsV7or80 = True
        Select Case axisId
            Case 1
                VectorValue = New LoadVector(QuantityType.Dimensionless, 1.0, 0.0, 0.0, False)
            Case 2
                VectorValue = New LoadVector(QuantityType.Dimensionless, 0.0, 1.0, 0.0, False)
            Case 3
                VectorValue = New LoadVector(QuantityType.Dimensionless, 0.0, 0.0, 1.0, False)
            ' An unknown axis id gives a zero vector. EffectiveAxis maps that vector to 0, so
            ' WriteLimlFileV7 writes nothing for it.
            Case Else
                VectorValue = New LoadVector(QuantityType.Dimensionless, 0.0, 0.0, 0.0, False)
        End Select
    End Sub


    ''' <summary>
    ''' The copy is built with a Nothing selection. Only this class's own values are copied here,
    ''' with the magnitude and direction deep-copied.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim copy As New spDisplacement(Nothing)

        copy.ViewChanges = ViewChanges
        copy.ScalarValue = ScalarValue.DeepCopy
        copy.VectorValue = VectorValue.DeepCopy
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        copy.IsV7or80 = IsV7or80
        Return copy
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "displacement"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "displacement"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile( _
            ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Only v8 produces an element here; v7 output comes from WriteLimlFileV7.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)

            ScalarValue.WriteLimlFile(Writer, "value")
            VectorValue.WriteLimlFile(Writer)
            Writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Returns an axis number only when exactly one component is nonzero, using exact comparisons
    ''' against 0. For example, (0, -2, 0) gives 2, while (1, 1, 0) or (0, 0, 0) gives 0. In VB, Not
    ''' binds more loosely than =, so each Not negates the whole comparison.
    ''' </summary>
    Private Function EffectiveAxis() As Integer
        If Not VectorValue.nativeXtimeless = 0 And _
        VectorValue.nativeYtimeless = 0 And _
        VectorValue.nativeZtimeless = 0 Then
            Return 1
        ElseIf VectorValue.nativeXtimeless = 0 And _
        Not VectorValue.nativeYtimeless = 0 And _
        VectorValue.nativeZtimeless = 0 Then
            Return 2
        ElseIf VectorValue.nativeXtimeless = 0 And _
        VectorValue.nativeYtimeless = 0 And _
        Not VectorValue.nativeZtimeless = 0 Then
            Return 3
        Else
            Return 0
        End If

    End Function

    Public Sub WriteLimlFileV7(ByVal Writer As Xml.XmlWriter, ByVal model As ModelData)
        Dim Node As Integer
        If NamedSelection IsNot Nothing Then
            ' The selection is expanded to nodes, and each node gets one element. The value
            ' written is the scalar magnitude alone, because the direction only chooses the
            ' element name. An EffectiveAxis of 0 writes nothing.
            For Each Node In NamedSelection.ToNodeSelection(model)
                Select Case EffectiveAxis()

                    Case 1 'X
                        Writer.WriteStartElement("displx")
                        Writer.WriteAttributeString("nid", "", Node)
                        Writer.WriteAttributeString("value", "", ScalarValue.NativeValueTimeless)
                        Writer.WriteEndElement()

                    Case 2 'Y
                        Writer.WriteStartElement("disply")
                        Writer.WriteAttributeString("nid", "", Node)
                        Writer.WriteAttributeString("value", "", ScalarValue.NativeValueTimeless)
                        Writer.WriteEndElement()

                    Case 3 'Z
                        Writer.WriteStartElement("displz")
                        Writer.WriteAttributeString("nid", "", Node)
                        Writer.WriteAttributeString("value", "", ScalarValue.NativeValueTimeless)
                        Writer.WriteEndElement()

                End Select
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the displacement was split into per-angle copies added to
    ''' model.SelectionProperties. It returns False otherwise, including when IsV7or80 is False or
    ''' the selection has no nodes.
    ''' </summary>
    Public Function ConvertFromTransformedNodes( _
    ByVal model As ModelData, ByVal angles As IndexedList(Of NodeRotationAngles) _
    ) As Boolean
        Dim newDX As Double
        Dim newDY As Double
        Dim newDZ As Double
        Dim node As Integer
        Dim SingleAngleNode As Integer

        Dim returnValue As Boolean = True


        If IsV7or80 Then
            Dim OneOnly As Boolean = True
            ' First pass: compares each node's angles with those of the first node. A single
            ' mismatch clears returnValue, meaning the nodes do not share one frame.
            For Each node In NamedSelection.ToNodeSelection(model)
                If OneOnly Then
                    SingleAngleNode = node
                    OneOnly = False
                End If
                If Not angles(node).EqualsAngle(angles(SingleAngleNode)) Then
                    returnValue = False
                End If
            Next

            Dim AngleMatch As NodeRotationAngles
            Dim NewNamedSelection As NodeRotationAngles

            ' Second pass: groups nodes by equal angles. The first node of each group supplies the
            ' NodeRotationAngles object that later matching nodes find in distinctAngles.
            Dim distinctAngles As New List(Of NodeRotationAngles)
            For Each node In NamedSelection.ToNodeSelection(model)
                NewNamedSelection = Nothing
                For Each AngleMatch In distinctAngles
                    If AngleMatch.EqualsAngle(angles(node)) Then
                        NewNamedSelection = AngleMatch
                    End If
                Next

                If NewNamedSelection Is Nothing Then
                    distinctAngles.Add(angles(node))
                    NewNamedSelection = angles(node)

                    ' Each new group rotates a fresh copy of this property's direction components.
                    newDX = VectorValue.nativeXtimeless
                    newDY = VectorValue.nativeYtimeless
                    newDZ = VectorValue.nativeZtimeless
                    NewNamedSelection.TransformVector(newDX, newDY, newDZ)

                    ' When all nodes share one frame, this property's own direction is replaced.
                    ' Otherwise a new node selection with this selection's name is created and
                    ' kept on the group's angles object. That selection then gets its own
                    ' displacement with the rotated direction and the same magnitude.
                    If returnValue Then
                        VectorValue = New LoadVector( _
                            QuantityType.Dimensionless, newDX, newDY, newDZ, False)
                    Else
                        NewNamedSelection.NamedSelection = _
                            model.NamedSelections.AddNodeSelection(NamedSelection.Name)
                        model.SelectionProperties.Add( _
                            New spDisplacement(NewNamedSelection.NamedSelection, newDX, newDY, newDZ, ScalarValue.NativeValueTimeless) _
                            )
                    End If
                End If

                ' In the split case, every node, including the first of its group, is added to its
                ' group's selection. Example: angles A, A, B give two new selections (the first
                ' two nodes, then the third), two new displacements, and a return of True.
                If Not returnValue Then
                    model.NamedSelections.AddNode(NewNamedSelection.NamedSelection, node)
                End If
            Next
        End If
        Return Not returnValue
    End Function

    ''' <summary>
    ''' Rebuilds both values in the new unit system and raises the Manager flag.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        VectorValue = New LoadVector(VectorValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
        VectorValue.UpdateUnitSystem(system)
    End Sub
End Class
