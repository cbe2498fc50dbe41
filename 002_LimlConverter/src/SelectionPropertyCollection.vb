Option Explicit On
Imports LimlConverter.CommonCode

''' <summary>
''' Owns the ordered list of selection properties, such as loads, supports and joints, and only Add
''' and Delete put items into that list or take them out. The readers below turn LIML records into
''' named selections through a NamedSelectionCollection and then hand each new property to Add, so
''' the IsUnique rule applies to everything read from a file as well as to properties added by
''' callers. Writing, unit changes and searches all walk Items in insertion order.
''' </summary>
Friend Class SelectionPropertyCollection

#Region "Member variables"
    ''' <summary>
    ''' Insertion order is kept. WriteLimlFile writes in this order, FindByType returns the earliest
    ''' match, and the order in which the v7 readers in ReadLimlFile run decides the order of the
    ''' items they add. Suppressed items stay in the list, and each member decides for itself
    ''' whether to skip them.
    ''' </summary>
    Private Items As New List(Of ISelectionProperty)
    ''' <summary>
    ''' Nothing in this class sets it to an item. Delete only clears it when the item being deleted
    ''' is the active one, so it cannot keep pointing at a removed property.
    ''' </summary>
    Private ActiveProperty As ISelectionProperty
    ''' <summary>
    ''' Set to True by both constructors, by Add whenever the list grows, and by Delete. No member
    ''' here sets it back to False.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    Private m_IsInitialConditions As Boolean
#End Region
#Region "Nested structures"
    ''' <summary>
    ''' A structure, so the ViewChanges field exists as a value from the start and its Manager flag
    ''' can be set in the constructors without creating anything.
    ''' </summary>
    Private Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
#End Region
#Region "Declarations"
    ''' <summary>
    ''' XML element names of v7 face load records. The areaforce, areaforcelocal and lineforce names
    ''' are read at top level by ReadV7FaceLoads and also inside each timestep element by
    ''' ReadV7TimeStepLoads, so renaming one changes what both readers accept.
    ''' </summary>
    Private Const Name_ForcePerAreaGlobal As String = "areaforce"
    Private Const Name_ForcePerAreaLocal As String = "areaforcelocal"
    Private Const Name_ForcePerLengthGlobal As String = "lineforce"
    Private Const Name_ForcePerLengthLocal As String = "lineforcelocal"
    ''' <summary>
    ''' Read only by ReadV7FaceLoads, which also puts this name into the message it reports when a
    ''' group of these loads is dropped.
    ''' </summary>
    Private Const Name_TrapezoidalForcePerLengthLocal As String = "linearlineforcelocal"
    ''' <summary>
    ''' Per-node force or moment components used while grouping v7 node loads. Nodes and Used exist
    ''' only for the grouping pass in ReadV7NodeLoads.
    ''' </summary>
    Private Class Triple
        ''' <summary>
        ''' ReadV7NodeLoads builds a new Triple for a node on every component record and copies the
        ''' two slots it does not change. The Nodes list and Used flag of earlier instances are
        ''' therefore discarded, and grouping always starts from fresh state once all records are
        ''' read.
        ''' </summary>
        Public Sub New(ByVal value1 As Double, ByVal value2 As Double, ByVal value3 As Double)
            _value1 = value1
            _value2 = value2
            _value3 = value3
            Nodes = New System.Collections.Generic.List(Of Integer)
            Used = False
        End Sub
        Private _value1 As Double
        Public ReadOnly Property Value1() As Double
            Get
                Return _value1
            End Get
        End Property
        Private _value2 As Double
        Public ReadOnly Property Value2() As Double
            Get
                Return _value2
            End Get
        End Property
        Private _value3 As Double
        Public ReadOnly Property Value3() As Double
            Get
                Return _value3
            End Get
        End Property
        ''' <summary>
        ''' After grouping, only the first triple of each group has entries: every node whose triple
        ''' equals it, that node included. Triples absorbed into an earlier group keep an empty
        ''' list, and the force creation loop skips them for that reason.
        ''' </summary>
        Public Nodes As System.Collections.Generic.List(Of Integer)
        ''' <summary>
        ''' Set once a triple has joined a group, so later passes of the outer grouping loop neither
        ''' add it to another group nor start a new group from it.
        ''' </summary>
        Public Used As Boolean
        ''' <summary>
        ''' Equality is exact equality of the three values. Nodes and Used are not compared.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            ' Only Triple instances are passed in, from the grouping loop in ReadV7NodeLoads. The
            ' three properties are looked up on obj at run time because obj is typed Object.
            Return ((obj.Value1 = Value1) And (obj.Value2 = Value2) And (obj.Value3 = Value3))
        End Function
    End Class

    ''' <summary>
    ''' Collects the faces that share one set of up to three load values while v7 face loads are
    ''' read. Unused values are passed as 0.
    ''' </summary>
    Private Class TemporaryFaceLoad
        ''' <summary>
        ''' The value set that identifies this group. It is fixed at construction and only read
        ''' afterwards: by CompareAdd as the match key, and by the caller through Value1 to Value3
        ''' when the property is built.
        ''' </summary>
        Private _value1 As Double
        Private _value2 As Double
        Private _value3 As Double
        ''' <summary>
        ''' Faces in the order they were read, the first being the face that caused the group to be
        ''' created. Each record creates its own AFace, so a face listed twice in the file appears
        ''' twice here.
        ''' </summary>
        Private faces As System.Collections.Generic.List(Of AFace)

        ''' <summary>
        ''' Called only after no existing group matched the values, so a group never starts empty.
        ''' </summary>
        Public Sub New(ByVal testValue1 As Double, ByVal testValue2 As Double, ByVal testValue3 As Double, ByVal face As AFace)
            _value1 = testValue1
            _value2 = testValue2
            _value3 = testValue3
            faces = New System.Collections.Generic.List(Of AFace)
            faces.Add(face)
        End Sub

        ''' <summary>
        ''' Adds the face and sets matches only when all three values are exactly equal. It never
        ''' sets matches to False, so the caller resets it before scanning.
        ''' </summary>
        Public Sub CompareAdd(ByVal testValue1 As Double, ByVal testValue2 As Double, ByVal testValue3 As Double, ByVal face As AFace, ByRef matches As Boolean)
            ' Exact Double comparison: 1.0 and 1.0000001 form separate groups. A new group is made
            ' only when none matched, so no two groups share values and at most one CompareAdd in
            ' a scan adds the face.
            If _value1 = testValue1 And _value2 = testValue2 And _value3 = testValue3 Then
                faces.Add(face)
                matches = True
            End If
        End Sub

        ''' <summary>
        ''' Called once per group after all records of one kind are read, so the selection is built
        ''' from the complete face list.
        ''' </summary>
        Public Function CreateNamedSelection(ByVal selectionProperties As SelectionPropertyCollection, ByVal namedSelections As NamedSelectionCollection) As INamedSelection
            ' The selection is created empty and filled with every collected face. The caller then
            ' sets its default name.
            Dim namedSelection As INamedSelection = namedSelections.AddFaceSelection("", 0)
            Dim face As AFace
            For Each face In faces
                namedSelections.AddFace(namedSelection, face)
            Next
            Return namedSelection
        End Function

        Public ReadOnly Property Value1() As Double
            Get
                Return _value1
            End Get
        End Property
        Public ReadOnly Property Value2() As Double
            Get
                Return _value2
            End Get
        End Property
        Public ReadOnly Property Value3() As Double
            Get
                Return _value3
            End Get
        End Property
    End Class
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Starts with the view marked as changed.
    ''' </summary>
    Public Sub New()
        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Same start state as the parameterless constructor, plus the isInitialConditions value stored
    ''' in m_IsInitialConditions.
    ''' </summary>
    Public Sub New(ByVal isInitialConditions As Boolean)
        ViewChanges.Manager = True
        Me.m_IsInitialConditions = isInitialConditions
    End Sub
#End Region
#Region "Loads"

    ''' <summary>
    ''' True as soon as one force or pressure reports a force on shell faces. Other property types
    ''' are not checked.
    ''' </summary>
    Public Function LookForForcesOnShellFaces(ByVal model As ModelData) As Boolean
        ' Suppressed items are checked too, since Suppressed is not tested here. If there are no
        ' items, or neither type reports a hit, the loop ends and False is returned.
        For Each selProp As ISelectionProperty In Items
            If TypeOf selProp Is spForce Then
                If CType(selProp, spForce).LookForForcesOnShellFaces(model) = True Then
                    Return True
                End If
            ElseIf TypeOf selProp Is spPressure Then
                If CType(selProp, spPressure).LookForForcesOnShellFaces(model) = True Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' BeingDeleted runs first, while the property is still in Items, so it can work on
    ''' namedSelections before the removal. If the property is not in Items, Remove leaves the list
    ''' unchanged, but BeingDeleted still runs and the view is still flagged.
    ''' </summary>
    Public Sub Delete(ByVal selectionProperty As ISelectionProperty, ByVal namedSelections As NamedSelectionCollection)

        'Perform deletion below
        selectionProperty.BeingDeleted(namedSelections)
        ' Clears the active property before removal, so it never refers to an item no longer in
        ' the collection.
        If ActiveProperty Is selectionProperty Then ActiveProperty = Nothing
        Items.Remove(selectionProperty)
        ' Deletion changes the list, so the view is marked for update.
        ViewChanges.Manager = True

    End Sub

    ''' <summary>
    ''' Adds a property. A property whose IsUnique is True is added only if no item of exactly the
    ''' same runtime type exists. Otherwise newSP is replaced through ByRef with the existing item
    ''' and the result is False, so callers must use newSP afterwards and not their own instance.
    ''' </summary>
    Public Function Add(ByRef newSP As ISelectionProperty) As Boolean
        If newSP.IsUnique Then
            Dim match As Boolean = False
            ' The loop does not exit at the first match, so if several items of the same type are
            ' present, newSP ends up as the last of them. Items is not changed inside the loop, so
            ' enumerating it here does not throw.
            For Each oldSP In Items 'We will create a new BCO only if a similar one was not found
                ' Compares exact runtime types, so a subclass does not count as a match.
                If oldSP.GetType Is newSP.GetType Then
                    match = True
                    newSP = oldSP
                End If
            Next oldSP
            If match = False Then
                Items.Add(newSP)
                ViewChanges.Manager = True
                Return True
            End If
        Else
            ' Properties that are not unique are appended every time, even when an item with the
            ' same values already exists. Duplicate records in a file therefore become duplicate
            ' items.
            Items.Add(newSP)
            ViewChanges.Manager = True
            Return True
        End If
        ' Reached only when a unique property found an item of the same type. ViewChanges is left
        ' alone because Items did not change.
        Return False
    End Function

    ''' <summary>
    ''' Counts suppressed items as well, so a collection holding only suppressed properties is not
    ''' empty.
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return Items.Count = 0
    End Function

    ''' <summary>
    ''' For v8, every item is written whether suppressed or not, and ReadLimlFile restores
    ''' Suppressed from each element's suppressed attribute. For other versions suppressed items are
    ''' skipped, and v7 also gets a second section built from the loads and constraints of the
    ''' items.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion, ByVal inALoadCase As Boolean, ByVal convertTemperatures As Boolean)
        For Each selectionProp In Items
            ' The Suppressed test only matters for versions other than v8, because the Or makes
            ' the condition True for every v8 item.
            If (fileFormatVersion = LimlFormatVersion.v8 Or Not selectionProp.Suppressed) Then
                ' For v7, four property types first write extra records through their own
                ' WriteLimlFileV7 and then reach the common WriteLimlFile call like every other
                ' type. The model goes to three of them, and convertTemperatures only to
                ' convection.
                If fileFormatVersion = LimlFormatVersion.v7 Then
                    If TypeOf selectionProp Is spConvection Then
                        CType(selectionProp, spConvection).WriteLimlFileV7(Writer, convertTemperatures)
                    ElseIf TypeOf selectionProp Is spFixed Then
                        CType(selectionProp, spFixed).WriteLimlFileV7(Writer, model)
                    ElseIf TypeOf selectionProp Is spDisplacement Then
                        CType(selectionProp, spDisplacement).WriteLimlFileV7(Writer, model)
                    ElseIf TypeOf selectionProp Is spNodeRotation Then
                        CType(selectionProp, spNodeRotation).WriteLimlFileV7(Writer, model)
                    End If
                End If
                selectionProp.WriteLimlFile(Writer, fileFormatVersion)
            End If
        Next

        'If the latest version was selected, all BCo data are written within the loadable load. Otherwise they are written globally
        If fileFormatVersion = LimlFormatVersion.v7 Then
            ' The flag is True only for the static 2D, 3D and axisymmetric analysis types.
            Dim loadableLoad As New LoadableLoadCollection(model.AnalysisType = AnalysisTypeType.Static2D Or model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.StaticAxi)
            ' Second pass over Items. Each non-suppressed item that reports CanWriteLimlLoads puts
            ' its loads and then its constraints into the one shared LoadableLoadCollection, which
            ' is written only after every item has contributed. ApplyLoads gets 1 and Nothing as
            ' its last two arguments.
            For Each selectionProp In Items
                If selectionProp.CanWriteLimlLoads And Not selectionProp.Suppressed Then
                    selectionProp.ApplyLoads(model, loadableLoad, 1, Nothing)
                    selectionProp.ApplyConstraints(model, loadableLoad)
                End If
            Next
            ' The last argument is True only for NavierStokesAxi models. The same analysis type
            ' makes ReadLimlFile swap the x and y velocity components when it reads a v7 file.
            loadableLoad.WriteLimlFileV7(Writer, inALoadCase, convertTemperatures, model.AnalysisType = AnalysisTypeType.NavierStokesAxi)
        End If

    End Sub

    ''' <summary>
    ''' Reads properties from the children of the current node and always leaves the navigator back
    ''' on that node. Every reader below depends on this, because each starts with MoveToChild from
    ''' the same parent. v8 reads one element per property, while v7 rebuilds properties from the
    ''' older node, element and face records.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal timeStepSize As Double, ByVal namedSelections As NamedSelectionCollection, _
                             ByVal model As ModelData, ByVal convertTemperatures As Boolean, ByVal fileFormatVersion As Integer, Optional ByVal inALoadCase As Boolean = False)
        'Read everything that is not a LoadableLoad or has changed in v8
        If fileFormatVersion = 8 Then
            ' Element names not matched below are skipped silently. The loop only moves over
            ' element siblings.
            If xpiter.Current.MoveToFirstChild() Then
                ' The name of each child element is tested against the TypeName of each property
                ' class in turn. The matching constructor receives the iterator while it is on
                ' that element, and the first matching branch wins.
                Do
                    ' Reset on every pass, so an element whose name matches nothing adds no
                    ' property and the previous element's property is not added a second time.
                    Dim newSP As ISelectionProperty = Nothing
                    If xpiter.Current.Name = spForce.TypeName Then
                        newSP = New spForce(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spFixed.TypeName Then
                        newSP = New spFixed(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spFrictionlessSupport.TypeName Then
                        newSP = New spFrictionlessSupport(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spElasticSupport.TypeName Then
                        newSP = New spElasticSupport(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spCompressionOnlySupport.TypeName Then
                        newSP = New spCompressionOnlySupport(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spDisplacement.TypeName Then
                        newSP = New spDisplacement(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spNodeRotation.TypeName Then
                        newSP = New spNodeRotation(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spFlexibleJoint.TypeName Then
                        newSP = New spFlexibleJoint(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spPressure.TypeName Then
                        newSP = New spPressure(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spMoment.TypeName Then
                        newSP = New spMoment(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spLinePressure.TypeName Then
                        newSP = New spLinePressure(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spHydrostaticPressure.TypeName Then
                        newSP = New spHydrostaticPressure(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spMass.TypeName Then
                        newSP = New spMass(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spRotationalInertia.TypeName Then
                        newSP = New spRotationalInertia(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spTemperature.TypeName Then
                        newSP = New spTemperature(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spThermalStress.TypeName Then
                        ' spThermalStress, like spTensionPerLength, spRayleighDamping, spGravity
                        ' and spCentrifugal below, is built from the iterator alone, without the
                        ' named selections.
                        newSP = New spThermalStress(xpiter)
                    ElseIf xpiter.Current.Name = spPressureGradient.TypeName Then
                        newSP = New spPressureGradient(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spHeatFlow.TypeName Then
                        newSP = New spHeatFlow(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spHeatGeneration.TypeName Then
                        newSP = New spHeatGeneration(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spFlowRate.TypeName Then
                        newSP = New spFlowRate(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spVelocityPotential.TypeName Then
                        newSP = New spVelocityPotential(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spVelocity.TypeName Then
                        newSP = New spVelocity(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spFluidPressure.TypeName Then
                        newSP = New spFluidPressure(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spAcceleration.TypeName Then
                        newSP = New spAcceleration(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spVoltage.TypeName Then
                        newSP = New spVoltage(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spCharge.TypeName Then
                        newSP = New spCharge(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spCurrent.TypeName Then
                        newSP = New spCurrent(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spMagneticVectorPotential.TypeName Then
                        newSP = New spMagneticVectorPotential(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spConvection.TypeName Then
                        newSP = New spConvection(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spRadiation.TypeName Then
                        newSP = New spRadiation(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spRobin.TypeName Then
                        newSP = New spRobin(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spCyclicSymmetry.TypeName Then
                        newSP = New spCyclicSymmetry(xpiter, namedSelections)
                    ElseIf xpiter.Current.Name = spStressStiffening.TypeName Then
                        ' Built without the iterator, so from its element only the suppressed
                        ' attribute read below is used.
                        newSP = New spStressStiffening()
                    ElseIf xpiter.Current.Name = spTensionPerLength.TypeName Then
                        newSP = New spTensionPerLength(xpiter)
                    ElseIf xpiter.Current.Name = spRayleighDamping.TypeName Then
                        newSP = New spRayleighDamping(xpiter)
                    ElseIf xpiter.Current.Name = spGravity.TypeName Then
                        newSP = New spGravity(xpiter)
                    ElseIf xpiter.Current.Name = spCentrifugal.TypeName Then
                        newSP = New spCentrifugal(xpiter)
                    End If
                    If Not newSP Is Nothing Then
                        ' Suppression is applied after construction, so the constructors do not
                        ' need to handle the attribute.
                        newSP.Suppressed = WordToBool(xpiter.Current.GetAttribute("suppressed", ""))
                        ' Goes through Add, so when a unique type appears twice the second element
                        ' is dropped. The first item keeps its own suppressed value, because the
                        ' Suppressed value set just above went to the discarded instance.
                        Me.Add(newSP)
                    End If
                Loop While xpiter.Current.MoveToNext(System.Xml.XPath.XPathNodeType.Element)
                ' Returns to the parent after the sibling loop, because the v7 readers and
                ' ReadV80NodeLoads navigate from the parent.
                xpiter.Current.MoveToParent()
            End If
        End If

        'Read loadable loads if this is being called from a .liml file. No v7 file will contain these loads under analyzed conditions
        If Not inALoadCase Then ReadV80NodeLoads(xpiter, namedSelections, model.AnalysisType = AnalysisTypeType.NavierStokesAxi And fileFormatVersion = 7)
        ' The v7 readers run in a fixed sequence, each starting from and returning to the same
        ' parent node. The sequence sets the order of Items and so the later write order. For
        ' example, properties from timestep records are added before the static node loads.
        If fileFormatVersion = 7 Then
            ReadV7FlexibleJoints(xpiter, namedSelections)
            ReadV7ThermalStrainRefTemp(xpiter)
            ReadV7TensionPerLength(xpiter)
            ReadV7GravityAndCentrifugal(xpiter)
            ReadV7TimeStepLoads(xpiter, timeStepSize, namedSelections, model, convertTemperatures)
            ReadV7NodeLoads(xpiter, namedSelections)
            ReadV7ElementLoads(xpiter, namedSelections, model)
            ReadV7FaceLoads(xpiter, namedSelections, convertTemperatures)
            'Read cyclic symmetry
            Dim selectionProperty As ISelectionProperty
            ' Stays Nothing when the file has no cyclic symmetry element. ReadV7CyclicNodes then
            ' still builds the Symmetry Face selections but attaches them to no property.
            Dim cSymProp As spCyclicSymmetry
            ' Only the first cyclic symmetry child is read. The navigator returns to the parent
            ' right after, so ReadV7CyclicNodes can search from there.
            If xpiter.Current.MoveToChild(spCyclicSymmetry.TypeName, "") Then
                selectionProperty = New spCyclicSymmetry(xpiter, namedSelections)
                cSymProp = CType(selectionProperty, spCyclicSymmetry)
                Add(selectionProperty)
                xpiter.Current.MoveToParent()
            End If
            ReadV7CyclicNodes(xpiter, namedSelections, model, cSymProp)

            ' Reads its flag from the "analysis" child, not from a property element.
            ReadV7StressStiffening(xpiter)
        End If
    End Sub 'ReadLimlFile

    ''' <summary>
    ''' Passes factor to each spRadiation, suppressed or not. Every other type is left unchanged,
    ''' and nothing is added or removed.
    ''' </summary>
    Public Sub AdjustEmissivities(ByVal factor As Double)
        For Each selProp As ISelectionProperty In Items
            If TypeOf selProp Is spRadiation Then
                CType(selProp, spRadiation).AdjustEmissivities(factor)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only elset elements that contain elem children produce joints. Releases are read per elem
    ''' and per end with no grouping, so a hundred released ends give a hundred selections and a
    ''' hundred spFlexibleJoint items.
    ''' </summary>
    Private Sub ReadV7FlexibleJoints(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim eid As Integer
        Dim releaseU, releaseV, releaseW As Boolean
        Dim namedSelection As INamedSelection
        Dim modelFace As AFace
        Dim selectionProperty As ISelectionProperty
        ' Reads the v7 joint releases stored on beam elements. Each released end becomes its own
        ' face selection and spFlexibleJoint: node 1 uses face 2 and node 2 uses face 3.
        If xpiter.Current.MoveToChild("elset", "") Then
            ' The outer loop walks elset siblings and the inner loop their elem children. Each
            ' loop ends on its last matching node, so MoveToParent after it climbs exactly one
            ' level; without it, later readers would search from the wrong node.
            Do
                If xpiter.Current.MoveToChild("elem", "") Then
                    Do
                        ' eid is read once per elem and used for both of its ends.
                        eid = ValInt(xpiter.Current.GetAttribute("eid", ""))

                        'Look for a joint at the first node  of this element
                        releaseU = xpiter.Current.GetAttribute("releaserotu1", "").Trim.ToLower = BoolToWord(True)
                        ' Each release attribute is trimmed, lower-cased and compared with
                        ' BoolToWord(True). Any other text leaves that rotation unreleased.
                        releaseV = xpiter.Current.GetAttribute("releaserotv1", "").Trim.ToLower = BoolToWord(True)
                        releaseW = xpiter.Current.GetAttribute("releaserotw1", "").Trim.ToLower = BoolToWord(True)
                        ' A joint is created only if at least one rotation at that end is
                        ' released.
                        If releaseU Or releaseV Or releaseW Then
                            ' As in ReadV80NodeLoads, the selection is created empty, named
                            ' through SetDirect with the property's DefaultNameShared, and given
                            ' its members. Only then is a property created that refers to it.
                            namedSelection = namedSelections.AddFaceSelection("", 0)
                            namedSelections.SetDirect(spFlexibleJoint.DefaultNameShared, namedSelection)
                            'add the face to the named selection
                            modelFace = New AFace(eid, 2)
                            namedSelections.AddFace(namedSelection, modelFace)
                            'create and apply the selection property
                            selectionProperty = New spFlexibleJoint(namedSelection, releaseU, releaseV, releaseW)
                            ' Example: an elem with releaserotu1 and releaserotw2 set gives two
                            ' joints, one on face 2 with (True, False, False) and one on face 3
                            ' with (False, False, True).
                            Add(selectionProperty)
                        End If

                        'Look for a joint at the second node of the element
                        releaseU = xpiter.Current.GetAttribute("releaserotu2", "").Trim.ToLower = BoolToWord(True)
                        ' The releases are read again into the same three variables, so the values
                        ' of the first end do not carry over to the second.
                        releaseV = xpiter.Current.GetAttribute("releaserotv2", "").Trim.ToLower = BoolToWord(True)
                        releaseW = xpiter.Current.GetAttribute("releaserotw2", "").Trim.ToLower = BoolToWord(True)
                        If releaseU Or releaseV Or releaseW Then
                            namedSelection = namedSelections.AddFaceSelection("", 0)
                            namedSelections.SetDirect(spFlexibleJoint.DefaultNameShared, namedSelection)
                            'add the face to the named selection
                            modelFace = New AFace(eid, 3)
                            namedSelections.AddFace(namedSelection, modelFace)
                            'create and apply the selection property
                            selectionProperty = New spFlexibleJoint(namedSelection, releaseU, releaseV, releaseW)
                            Add(selectionProperty)
                        End If
                    Loop While xpiter.Current.MoveToNext("elem", "")
                    ' Returns to "elset" after the last "elem", so the next MoveToNext looks among
                    ' elset siblings.
                    xpiter.Current.MoveToParent() 'the while loop ends at the last "elem" so move to parent
                End If
            Loop While xpiter.Current.MoveToNext("elset", "")
            ' Returns to the parent so later readers start from the same node.
            xpiter.Current.MoveToParent() 'the while loop ends at the last "elset" so move to parent
        End If
    End Sub

    ''' <summary>
    ''' The analysis element is looked up as a direct child of the parent. The navigator returns to
    ''' the parent whether or not a property was added.
    ''' </summary>
    Private Sub ReadV7StressStiffening(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        Dim selectionProperty As ISelectionProperty
        If xpiter.Current.MoveToChild("analysis", "") Then
            If WordToBool(xpiter.Current.GetAttribute("stressstiffening", "")) Then
                selectionProperty = New spStressStiffening()
                Add(selectionProperty)
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Node ids come from the nid attribute of each cyclicmaster and cyclicslave child, in file
    ''' order. Duplicates are kept in the lists and passed to AddNode again.
    ''' </summary>
    Private Sub ReadV7CyclicNodes(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal selectionProperty As spCyclicSymmetry)
        Dim cyclicMaster As New List(Of Integer)
        Dim namedSelection As INamedSelection
        Dim nid As Integer
        Dim cyclicSlave As New List(Of Integer)
        If xpiter.Current.MoveToChild("cyclicmaster", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                cyclicMaster.Add(nid)
            Loop While xpiter.Current.MoveToNext("cyclicmaster", "")
            xpiter.Current.MoveToParent() 'the while loop ends at the last "cyclicmaster" so move to parent
        End If
        If xpiter.Current.MoveToChild("cyclicslave", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                cyclicSlave.Add(nid)
            Loop While xpiter.Current.MoveToNext("cyclicslave", "")
            xpiter.Current.MoveToParent() 'the while loop ends at the last "cyclicslave" so move to parent
        End If
        ' Each list is handled on its own. Example: masters but no slaves gives only Symmetry Face
        ' A, and the property's SlaveNamedSelection is left as it was.
        If cyclicMaster.Count > 0 Then
            ' Master nodes become "Symmetry Face A" and slave nodes "Symmetry Face B". A selection
            ' is made only when at least one node was read.
            namedSelection = namedSelections.AddNodeSelection("Symmetry Face A")
            For Each nid In cyclicMaster
                model.NamedSelections.AddNode(namedSelection, nid)
            Next
            If Not selectionProperty Is Nothing Then selectionProperty.MasterNamedSelection = namedSelection
        End If
        If cyclicSlave.Count > 0 Then
            namedSelection = namedSelections.AddNodeSelection("Symmetry Face B")
            For Each nid In cyclicSlave
                model.NamedSelections.AddNode(namedSelection, nid)
            Next
            If Not selectionProperty Is Nothing Then selectionProperty.SlaveNamedSelection = namedSelection
        End If

    End Sub

    ''' <summary>
    ''' Faces with identical values for one load kind share one named selection and one property.
    ''' TemporaryFaceLoad holds each distinct value set with its faces.
    ''' </summary>
    Private Sub ReadV7FaceLoads(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal convertTemperatures As Boolean)
        Dim eid, faceid As Integer
        Dim thisTemporaryFaceLoadFound As Boolean
        Dim tempList As List(Of TemporaryFaceLoad)
        Dim val1, val2, val3 As Double
        Dim thisTemporaryFaceLoad, newTempFaceLoad, convectionL, newConvectionL As TemporaryFaceLoad
        Dim convNamedSelection As INamedSelection
        Dim radiationL, newRadiationL As TemporaryFaceLoad
        Dim radNamedSelection As INamedSelection
        Dim robinL, newRobinL As TemporaryFaceLoad
        Dim robNamedSelection As INamedSelection
        Dim forceperlengthGlobalL, newForcePerLengthGlobalL As TemporaryFaceLoad
        Dim lineNamedSelection As INamedSelection
        Dim forcePerAreaGlobalL, newForcePerAreaGlobalL As TemporaryFaceLoad
        Dim pressureNamedSelection As INamedSelection
        Dim forcePerAreaLocalL, newForcePerAreaLocalL As TemporaryFaceLoad
        Dim pressureNamedSelectionB As INamedSelection
        Dim forcePerLengthLocalL, newForcePerLengthLocalL As TemporaryFaceLoad
        Dim lineNamedSelectionB As INamedSelection
        Dim linearForcePerLengthLocalL, newLinearForcePerLengthLocalL As TemporaryFaceLoad
        Dim lineNamedSelectionC As INamedSelection

        ' Convection groups on (ambient temperature, coefficient). CelsiusOffset is added before
        ' grouping, so both the grouping and the stored property use the converted temperature.
        If xpiter.Current.MoveToChild("convection", "") Then
            tempList = New List(Of TemporaryFaceLoad)
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                val1 = ValDbl(xpiter.Current.GetAttribute("ambienttemp", ""))
                If convertTemperatures Then val1 += CelsiusOffset
                val2 = ValDbl(xpiter.Current.GetAttribute("coefficient", ""))
                ' A coefficient child element is reported and ignored. Only the coefficient
                ' attribute read above is kept.
                If xpiter.Current.MoveToChild("coefficient", "") Then 'Could be a file from a pre SP-6 version
                    FileReadError("Temperature dependent convection coefficients are no longer supported and will be removed from the loaded model.")
                    xpiter.Current.MoveToParent()
                End If
                ' Must be reset before each scan, because CompareAdd only ever sets it to True.
                thisTemporaryFaceLoadFound = False
                ' Example: records with (20, 5), (20, 5) and (25, 5) give two groups, the first
                ' holding two faces. The result is two spConvection items on two selections.
                For Each thisTemporaryFaceLoad In tempList
                    thisTemporaryFaceLoad.CompareAdd(val1, val2, 0, New AFace(eid, faceid), thisTemporaryFaceLoadFound)
                Next
                If thisTemporaryFaceLoadFound = False Then
                    tempList.Add(New TemporaryFaceLoad(val1, val2, 0, New AFace(eid, faceid)))
                End If
            Loop While xpiter.Current.MoveToNext("convection", "")
            ' Leaves the last convection element for the parent, so the next load kind is looked
            ' for among the same children.
            xpiter.Current.MoveToParent()
            ' Properties are built only after every record of this kind is read, one per group, in
            ' the order the groups were first seen.
            For Each thisTemporaryFaceLoad In tempList
                convNamedSelection = thisTemporaryFaceLoad.CreateNamedSelection(Me, namedSelections)
                namedSelections.SetDirect(spConvection.DefaultNameShared, convNamedSelection)
                Add(New spConvection(thisTemporaryFaceLoad.Value1, thisTemporaryFaceLoad.Value2, convNamedSelection))
            Next
        End If

        ' Same grouping as convection, keyed by (ambient temperature, emissivity), with the same
        ' CelsiusOffset shift before grouping.
        If xpiter.Current.MoveToChild("radiation", "") Then
            tempList = New List(Of TemporaryFaceLoad)
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                val1 = ValDbl(xpiter.Current.GetAttribute("ambienttemp", ""))
                If convertTemperatures Then val1 += CelsiusOffset
                val2 = ValDbl(xpiter.Current.GetAttribute("emissivity", ""))
                thisTemporaryFaceLoadFound = False
                For Each thisTemporaryFaceLoad In tempList
                    thisTemporaryFaceLoad.CompareAdd(val1, val2, 0, New AFace(eid, faceid), thisTemporaryFaceLoadFound)
                Next
                If thisTemporaryFaceLoadFound = False Then
                    tempList.Add(New TemporaryFaceLoad(val1, val2, 0, New AFace(eid, faceid)))
                End If
            Loop While xpiter.Current.MoveToNext("radiation", "")
            xpiter.Current.MoveToParent()
            For Each thisTemporaryFaceLoad In tempList
                radNamedSelection = thisTemporaryFaceLoad.CreateNamedSelection(Me, namedSelections)
                namedSelections.SetDirect(spRadiation.DefaultNameShared, radNamedSelection)
                Add(New spRadiation(thisTemporaryFaceLoad.Value1, thisTemporaryFaceLoad.Value2, radNamedSelection))
            Next
        End If

        ' Keyed by (c0, c1). No temperature conversion is applied to either value.
        If xpiter.Current.MoveToChild("robin", "") Then
            tempList = New List(Of TemporaryFaceLoad)
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                val1 = ValDbl(xpiter.Current.GetAttribute("c0", ""))
                val2 = ValDbl(xpiter.Current.GetAttribute("c1", ""))
                thisTemporaryFaceLoadFound = False
                For Each thisTemporaryFaceLoad In tempList
                    thisTemporaryFaceLoad.CompareAdd(val1, val2, 0, New AFace(eid, faceid), thisTemporaryFaceLoadFound)
                Next
                If thisTemporaryFaceLoadFound = False Then
                    tempList.Add(New TemporaryFaceLoad(val1, val2, 0, New AFace(eid, faceid)))
                End If
            Loop While xpiter.Current.MoveToNext("robin", "")
            xpiter.Current.MoveToParent()
            For Each thisTemporaryFaceLoad In tempList
                robNamedSelection = thisTemporaryFaceLoad.CreateNamedSelection(Me, namedSelections)
                namedSelections.SetDirect(spRobin.DefaultNameShared, robNamedSelection)
                Add(New spRobin(thisTemporaryFaceLoad.Value1, thisTemporaryFaceLoad.Value2, robNamedSelection))
            Next
        End If

        ' Global force per length groups on all three components. The last spLinePressure argument
        ' is False here and True for the two local line loads below.
        If xpiter.Current.MoveToChild(Name_ForcePerLengthGlobal, "") Then
            tempList = New List(Of TemporaryFaceLoad)
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                val1 = ValDbl(xpiter.Current.GetAttribute("x", ""))
                val2 = ValDbl(xpiter.Current.GetAttribute("y", ""))
                val3 = ValDbl(xpiter.Current.GetAttribute("z", ""))
                thisTemporaryFaceLoadFound = False
                For Each thisTemporaryFaceLoad In tempList
                    thisTemporaryFaceLoad.CompareAdd(val1, val2, val3, New AFace(eid, faceid), thisTemporaryFaceLoadFound)
                Next
                If thisTemporaryFaceLoadFound = False Then
                    tempList.Add(New TemporaryFaceLoad(val1, val2, val3, New AFace(eid, faceid)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_ForcePerLengthGlobal, "")
            xpiter.Current.MoveToParent()
            For Each thisTemporaryFaceLoad In tempList
                lineNamedSelection = thisTemporaryFaceLoad.CreateNamedSelection(Me, namedSelections)
                namedSelections.SetDirect(spLinePressure.DefaultNameShared, lineNamedSelection)
                Add(New spLinePressure(thisTemporaryFaceLoad.Value1, thisTemporaryFaceLoad.Value2, _
                                       thisTemporaryFaceLoad.Value3, lineNamedSelection, False))
            Next
        End If

        ' Global force per area groups on (x, y, z) and becomes a three-component spPressure on
        ' each group's faces.
        If xpiter.Current.MoveToChild(Name_ForcePerAreaGlobal, "") Then
            tempList = New List(Of TemporaryFaceLoad)
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                val1 = ValDbl(xpiter.Current.GetAttribute("x", ""))
                val2 = ValDbl(xpiter.Current.GetAttribute("y", ""))
                val3 = ValDbl(xpiter.Current.GetAttribute("z", ""))
                thisTemporaryFaceLoadFound = False
                For Each thisTemporaryFaceLoad In tempList
                    thisTemporaryFaceLoad.CompareAdd(val1, val2, val3, New AFace(eid, faceid), thisTemporaryFaceLoadFound)
                Next
                If thisTemporaryFaceLoadFound = False Then
                    tempList.Add(New TemporaryFaceLoad(val1, val2, val3, New AFace(eid, faceid)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_ForcePerAreaGlobal, "")
            xpiter.Current.MoveToParent()
            For Each thisTemporaryFaceLoad In tempList
                pressureNamedSelection = thisTemporaryFaceLoad.CreateNamedSelection(Me, namedSelections)
                namedSelections.SetDirect(spPressure.DefaultNameShared, pressureNamedSelection)
                Add(New spPressure(thisTemporaryFaceLoad.Value1, thisTemporaryFaceLoad.Value2, _
                                   thisTemporaryFaceLoad.Value3, pressureNamedSelection))
            Next
        End If

        ' Local area force reads only z and groups on it alone. The group value is negated when
        ' the property is built, so a file z of 3 gives spPressure(-3) on that group's faces.
        If xpiter.Current.MoveToChild(Name_ForcePerAreaLocal, "") Then
            tempList = New List(Of TemporaryFaceLoad)
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                val1 = ValDbl(xpiter.Current.GetAttribute("z", ""))
                thisTemporaryFaceLoadFound = False
                For Each thisTemporaryFaceLoad In tempList
                    thisTemporaryFaceLoad.CompareAdd(val1, 0, 0, New AFace(eid, faceid), thisTemporaryFaceLoadFound)
                Next
                If thisTemporaryFaceLoadFound = False Then
                    tempList.Add(New TemporaryFaceLoad(val1, 0, 0, New AFace(eid, faceid)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_ForcePerAreaLocal, "")
            xpiter.Current.MoveToParent()
            For Each thisTemporaryFaceLoad In tempList
                pressureNamedSelectionB = thisTemporaryFaceLoad.CreateNamedSelection(Me, namedSelections)
                namedSelections.SetDirect(spPressure.DefaultNameShared, pressureNamedSelectionB)
                Add(New spPressure(-thisTemporaryFaceLoad.Value1, pressureNamedSelectionB))
            Next
        End If

        ' Reads and groups x, y and z like the global line load. Only the last spLinePressure
        ' argument differs.
        If xpiter.Current.MoveToChild(Name_ForcePerLengthLocal, "") Then
            tempList = New List(Of TemporaryFaceLoad)
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                val1 = ValDbl(xpiter.Current.GetAttribute("x", ""))
                val2 = ValDbl(xpiter.Current.GetAttribute("y", ""))
                val3 = ValDbl(xpiter.Current.GetAttribute("z", ""))
                thisTemporaryFaceLoadFound = False
                For Each thisTemporaryFaceLoad In tempList
                    thisTemporaryFaceLoad.CompareAdd(val1, val2, val3, New AFace(eid, faceid), thisTemporaryFaceLoadFound)
                Next
                If thisTemporaryFaceLoadFound = False Then
                    tempList.Add(New TemporaryFaceLoad(val1, val2, val3, New AFace(eid, faceid)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_ForcePerLengthLocal, "")
            xpiter.Current.MoveToParent()
            For Each thisTemporaryFaceLoad In tempList
                lineNamedSelectionB = thisTemporaryFaceLoad.CreateNamedSelection(Me, namedSelections)
                namedSelections.SetDirect(spLinePressure.DefaultNameShared, lineNamedSelectionB)
                Add(New spLinePressure(thisTemporaryFaceLoad.Value1, thisTemporaryFaceLoad.Value2, _
                                       thisTemporaryFaceLoad.Value3, lineNamedSelectionB, True))
            Next
        End If

        ' Trapezoidal records group on the pair (w1, w2). Two uniform faces with values 4 and 5
        ' therefore end up in two separate groups.
        If xpiter.Current.MoveToChild(Name_TrapezoidalForcePerLengthLocal, "") Then
            tempList = New List(Of TemporaryFaceLoad)
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                val1 = ValDbl(xpiter.Current.GetAttribute("w1", ""))
                val2 = ValDbl(xpiter.Current.GetAttribute("w2", ""))
                thisTemporaryFaceLoadFound = False
                For Each thisTemporaryFaceLoad In tempList
                    thisTemporaryFaceLoad.CompareAdd(val1, val2, 0, New AFace(eid, faceid), thisTemporaryFaceLoadFound)
                Next
                If thisTemporaryFaceLoadFound = False Then
                    tempList.Add(New TemporaryFaceLoad(val1, val2, 0, New AFace(eid, faceid)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_TrapezoidalForcePerLengthLocal, "")
            xpiter.Current.MoveToParent()
            For Each thisTemporaryFaceLoad In tempList
                ' Only uniform trapezoidal loads, where w1 = w2, are kept, as a local line load
                ' with the value in the second component. All others are reported and dropped.
                If thisTemporaryFaceLoad.Value1 = thisTemporaryFaceLoad.Value2 Then
                    lineNamedSelectionC = thisTemporaryFaceLoad.CreateNamedSelection(Me, namedSelections)
                    namedSelections.SetDirect(spLinePressure.DefaultNameShared, lineNamedSelectionC)
                    ' Example: w1 = w2 = 4 gives spLinePressure(0, 4, 0, selection, True).
                    Add(New spLinePressure(0, thisTemporaryFaceLoad.Value1, 0, lineNamedSelectionC, True))
                Else
                    ' No selection is created for a dropped group, because CreateNamedSelection is
                    ' called only in the uniform branch. Example: w1 = 2, w2 = 6 reports both
                    ' values and adds nothing.
                    FileReadError("Linear Force per Length in Local Coordinates (" & Name_TrapezoidalForcePerLengthLocal & ") with a non-rectangular force distribution is no longer supported. " & _
                                  vbCrLf & vbCrLf & "The loads with w1=" & CStr(thisTemporaryFaceLoad.Value1) & _
                                  ", w2=" & CStr(thisTemporaryFaceLoad.Value2) & " will be removed.")
                End If
            Next
        End If

    End Sub 'ReadV7FaceLoads

    ''' <summary>
    ''' Reads node records grouped into node selections: rotations about each axis, rotational
    ''' inertia, mass, node pressure, velocity potential and velocity components. ReadLimlFile calls
    ''' it for v7 and v8 files alike unless the read is inside a load case. swapVelXY is True only
    ''' for v7 NavierStokesAxi models.
    ''' </summary>
    Private Sub ReadV80NodeLoads(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal swapVelXY As Boolean)
        ' Maps each exact value to the node ids that carry it. A node listed twice for one
        ' component is added twice to its group's list and, for mass, counted twice in the sum.
        Dim dict As New Dictionary(Of Double, List(Of Integer))
        Dim nid, nodesWithSameValue As Integer
        Dim NamedSelection As INamedSelection
        Dim value, currentNodeRotX, currentNodeRotY, currentNodeRotZ, currentRotInertiaX, currentRotInertiaY, currentRotInertiaZ As Double
        Dim currentMass, currentPressure, currentPotential, currentVelX, currentVelY, currentVelZ As Double
        dict.Clear()
        If xpiter.Current.MoveToChild("rotx", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                ' Nodes are grouped by exact value, so each distinct value becomes one named
                ' selection and one property. Values differing only by rounding end up in separate
                ' groups.
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("rotx", "")
            xpiter.Current.MoveToParent()
        End If
        ' Keys of one component are enumerated only after that component's elements are all read,
        ' and the dictionary is cleared before the next component.
        For Each currentNodeRotX In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spNodeRotation.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentNodeRotX)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' rotx records pass (1, 0, 0) ahead of the group value. The roty and rotz records
            ' below pass (0, 1, 0) and (0, 0, 1).
            Add(New spNodeRotation(1, 0, 0, currentNodeRotX, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("roty", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("roty", "")
            xpiter.Current.MoveToParent()
        End If
        For Each currentNodeRotY In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spNodeRotation.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentNodeRotY)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spNodeRotation(0, 1, 0, currentNodeRotY, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("rotz", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("rotz", "")
            xpiter.Current.MoveToParent()
        End If
        For Each currentNodeRotZ In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spNodeRotation.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentNodeRotZ)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spNodeRotation(0, 0, 1, currentNodeRotZ, NamedSelection))
        Next
        ' Rotational inertia is not grouped: every node gets its own selection and property.
        If xpiter.Current.MoveToChild("rotationalinertiax", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                NamedSelection = namedSelections.AddNodeSelection("")
                namedSelections.SetDirect(spRotationalInertia.DefaultNameShared, NamedSelection)
                namedSelections.AddNode(NamedSelection, nid)
                ' The second argument is 1, 2 or 3 for the rotationalinertiax, y or z record kind.
                Add(New spRotationalInertia(value, 1, NamedSelection))

            Loop While xpiter.Current.MoveToNext("rotationalinertiax", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotationalinertiay", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                NamedSelection = namedSelections.AddNodeSelection("")
                namedSelections.SetDirect(spRotationalInertia.DefaultNameShared, NamedSelection)
                namedSelections.AddNode(NamedSelection, nid)
                Add(New spRotationalInertia(value, 2, NamedSelection))

            Loop While xpiter.Current.MoveToNext("rotationalinertiay", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotationalinertiaz", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                NamedSelection = namedSelections.AddNodeSelection("")
                namedSelections.SetDirect(spRotationalInertia.DefaultNameShared, NamedSelection)
                namedSelections.AddNode(NamedSelection, nid)
                Add(New spRotationalInertia(value, 3, NamedSelection))
            Loop While xpiter.Current.MoveToNext("rotationalinertiaz", "")
            xpiter.Current.MoveToParent()
        End If
        dict.Clear()
        ' Unlike rotational inertia above, mass is grouped by value like rotation, and the group
        ' total is built below.
        If xpiter.Current.MoveToChild("mass", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("mass", "")
            xpiter.Current.MoveToParent()
        End If
        For Each currentMass In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spMass.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentMass)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' The file mass is per node, and the property gets the sum over the group. Example:
            ' 2.5 at 4 nodes gives 10.
            Add(New spMass(currentMass * dict(currentMass).Count, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("nodepressure", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("nodepressure", "")
            xpiter.Current.MoveToParent()
        End If
        For Each currentPressure In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spFluidPressure.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentPressure)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' Node pressure keeps the per-node value. It is not multiplied by the group size as
            ' mass is.
            Add(New spFluidPressure(currentPressure, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("velocitypotential", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("velocitypotential", "")
            xpiter.Current.MoveToParent()
        End If
        For Each currentPotential In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spVelocityPotential.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentPotential)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' Velocity potential, like node pressure, keeps the per-node value without scaling.
            Add(New spVelocityPotential(currentPotential, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("velx", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("velx", "")
            xpiter.Current.MoveToParent()
        End If
        For Each currentVelX In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spVelocity.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentVelX)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' With swapVelXY, velx records become component 2 and vely records component 1, while
            ' velz is always 3. Example: a v7 NavierStokesAxi velx of 0.2 gives spVelocity(0.2, 2,
            ' selection).
            If swapVelXY Then
                Add(New spVelocity(currentVelX, 2, NamedSelection))
            Else
                Add(New spVelocity(currentVelX, 1, NamedSelection))
            End If
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("vely", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("vely", "")
            xpiter.Current.MoveToParent()
        End If
        For Each currentVelY In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spVelocity.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentVelY)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            If swapVelXY Then
                Add(New spVelocity(currentVelY, 1, NamedSelection))
            Else
                Add(New spVelocity(currentVelY, 2, NamedSelection))
            End If
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("velz", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("velz", "")
            xpiter.Current.MoveToParent()
        End If
        For Each currentVelZ In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spVelocity.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentVelZ)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spVelocity(currentVelZ, 3, NamedSelection))
        Next
    End Sub

    ''' <summary>
    ''' Reads the remaining v7 node records. Displacement, flow rate, pressure, electric and
    ''' magnetic potential, current, charge and heat flux are grouped by exact value. Forces are
    ''' grouped by their whole (x, y, z) triple, and moments stay one per node.
    ''' </summary>
    Private Sub ReadV7NodeLoads(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim dict As New Dictionary(Of Double, List(Of Integer))
        Dim nid, nodesWithSameValue As Integer
        Dim NamedSelection As INamedSelection
        Dim value As Double
        dict.Clear()
        If xpiter.Current.MoveToChild("displx", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("displx", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentDisplacementX As Double
        For Each currentDisplacementX In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spDisplacement.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentDisplacementX)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' The second argument is 1, 2 or 3 for displx, disply or displz. The file value is
            ' used without scaling.
            Add(New spDisplacement(currentDisplacementX, 1, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("disply", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("disply", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentDisplacementY As Double
        For Each currentDisplacementY In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spDisplacement.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentDisplacementY)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spDisplacement(currentDisplacementY, 2, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("displz", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("displz", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentDisplacementZ As Double
        For Each currentDisplacementZ In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spDisplacement.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentDisplacementZ)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spDisplacement(currentDisplacementZ, 3, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("flowrate", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("flowrate", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentFlowRate As Double
        For Each currentFlowRate In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spFlowRate.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentFlowRate)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' Flow rate is per node in the file, and the group gets the sum, as current, charge
            ' and heat flux do below. Example: 0.1 at 5 nodes gives 0.5.
            Add(New spFlowRate(currentFlowRate * dict(currentFlowRate).Count, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("pressure", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("pressure", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentPressure As Double
        For Each currentPressure In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spFluidPressure.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentPressure)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' Pressure, like the electric and magnetic potentials below, keeps the per-node value
            ' without scaling.
            Add(New spFluidPressure(currentPressure, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("electricpotential", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("electricpotential", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentElectricPotential As Double
        For Each currentElectricPotential In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spVoltage.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentElectricPotential)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spVoltage(currentElectricPotential, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("magneticpotential", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("magneticpotential", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentMagneticPotential As Double
        For Each currentMagneticPotential In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spMagneticVectorPotential.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentMagneticPotential)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spMagneticVectorPotential(currentMagneticPotential, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("current", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("current", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentCurrent As Double
        For Each currentCurrent In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spCurrent.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentCurrent)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spCurrent(currentCurrent * dict(currentCurrent).Count, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("charge", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("charge", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentElectricCharge As Double
        For Each currentElectricCharge In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spCharge.DefaultNameShared, NamedSelection)
            For Each nodesWithSameValue In dict(currentElectricCharge)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            Add(New spCharge(currentElectricCharge * dict(currentElectricCharge).Count, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("heatflux", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(nid)
            Loop While xpiter.Current.MoveToNext("heatflux", "")
            xpiter.Current.MoveToParent()
        End If
        Dim currentHeatFlux As Double
        ' Unlike the other groups here, these selections get no default name through SetDirect.
        For Each currentHeatFlux In dict.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            For Each nodesWithSameValue In dict(currentHeatFlux)
                namedSelections.AddNode(NamedSelection, nodesWithSameValue)
            Next
            ' Example: a heat flux of 2 at 3 nodes gives spHeatFlow(6).
            Add(New spHeatFlow(currentHeatFlux * dict(currentHeatFlux).Count, NamedSelection))
        Next

        Dim selectionPropertyForce As ISelectionProperty
        Dim thisTripleForce, thisTripleMoment As Triple
        ' Keyed by node id. The Triple for a node is rebuilt on each component record, so the
        ' forcex, forcey and forcez records for one node combine into one triple wherever they
        ' appear in the file.
        Dim dictForce As Dictionary(Of Integer, Triple)
        Dim nodeIdA, nodeIdB As Integer
        dictForce = New Dictionary(Of Integer, Triple)
        dict.Clear()
        If xpiter.Current.MoveToChild("forcex", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                ' A node missing one component keeps 0 for it. Each forcex, forcey or forcez
                ' record replaces only its own slot of the triple.
                If Not dictForce.ContainsKey(nid) Then dictForce(nid) = New Triple(0, 0, 0)
                ' A second forcex record for the same node overwrites the first value rather than
                ' adding to it.
                dictForce(nid) = New Triple(value, dictForce(nid).Value2, dictForce(nid).Value3)
            Loop While xpiter.Current.MoveToNext("forcex", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("forcey", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dictForce.ContainsKey(nid) Then dictForce(nid) = New Triple(0, 0, 0)
                dictForce(nid) = New Triple(dictForce(nid).Value1, value, dictForce(nid).Value3)
            Loop While xpiter.Current.MoveToNext("forcey", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("forcez", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dictForce.ContainsKey(nid) Then dictForce(nid) = New Triple(0, 0, 0)
                dictForce(nid) = New Triple(dictForce(nid).Value1, dictForce(nid).Value2, value)
            Loop While xpiter.Current.MoveToNext("forcez", "")
            xpiter.Current.MoveToParent()
        End If
        ' Groups nodes with equal triples. For each node A, every node B not yet used whose triple
        ' equals A's joins A's list and is marked used; A itself is included. Example: nodes 1 and
        ' 3 with (0, -5, 0) and node 2 with (1, 0, 0) give groups {1, 3} and {2}, and node 3's own
        ' list stays empty.
        For Each nodeIdA In dictForce.Keys
            ' Only fields of the Triple objects change inside these loops, not the dictionary's
            ' entries, so enumerating dictForce.Keys in both loops does not throw. The work grows
            ' with the square of the node count.
            For Each nodeIdB In dictForce.Keys
                If Not dictForce(nodeIdB).Used Then
                    If dictForce(nodeIdA).Equals(dictForce(nodeIdB)) Then
                        dictForce(nodeIdA).Nodes.Add(nodeIdB)
                        dictForce(nodeIdB).Used = True
                    End If
                End If
            Next
            dictForce(nodeIdA).Used = True
        Next
        For Each thisTripleForce In dictForce.Values
            ' Skips triples that were absorbed into an earlier group.
            If thisTripleForce.Nodes.Count > 0 Then
                NamedSelection = namedSelections.AddNodeSelection("")
                namedSelections.SetDirect(spForce.DefaultNameShared, NamedSelection)
                For Each nid In thisTripleForce.Nodes
                    namedSelections.AddNode(NamedSelection, nid)
                Next
                ' The file value is per node, and the new force is the sum over the group.
                ' Example: (0, -5, 0) at 3 nodes becomes (0, -15, 0) on one selection.
                Add(New spForce(thisTripleForce.Value1 * thisTripleForce.Nodes.Count, _
                                thisTripleForce.Value2 * thisTripleForce.Nodes.Count, _
                                thisTripleForce.Value3 * thisTripleForce.Nodes.Count, _
                                NamedSelection))
            End If
        Next

        Dim dictMoment As Dictionary(Of Integer, Triple)
        dictMoment = New Dictionary(Of Integer, Triple)
        dict.Clear()
        ' Moments are read exactly like forces, each record replacing one slot of the node's
        ' triple, but they are not grouped afterwards.
        If xpiter.Current.MoveToChild("momx", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dictMoment.ContainsKey(nid) Then dictMoment(nid) = New Triple(0, 0, 0)
                dictMoment(nid) = New Triple(value, dictMoment(nid).Value2, dictMoment(nid).Value3)
            Loop While xpiter.Current.MoveToNext("momx", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("momy", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dictMoment.ContainsKey(nid) Then dictMoment(nid) = New Triple(0, 0, 0)
                dictMoment(nid) = New Triple(dictMoment(nid).Value1, value, dictMoment(nid).Value3)
            Loop While xpiter.Current.MoveToNext("momy", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("momz", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dictMoment.ContainsKey(nid) Then dictMoment(nid) = New Triple(0, 0, 0)
                dictMoment(nid) = New Triple(dictMoment(nid).Value1, dictMoment(nid).Value2, value)
            Loop While xpiter.Current.MoveToNext("momz", "")
            xpiter.Current.MoveToParent()
        End If
        ' Moments are not grouped or scaled: each node gets its own selection and property.
        For Each nid In dictMoment.Keys
            NamedSelection = namedSelections.AddNodeSelection("")
            namedSelections.SetDirect(spMoment.DefaultNameShared, NamedSelection)
            namedSelections.AddNode(NamedSelection, nid)
            ' Example: a node with momx 4 and momz 1 gives spMoment(4, 0, 1, selection) on a
            ' one-node selection.
            Add(New spMoment(dictMoment(nid).Value1, dictMoment(nid).Value2, dictMoment(nid).Value3, NamedSelection))
        Next

    End Sub 'ReadV7NodeLoads

    ''' <summary>
    ''' Reads v7 element records and groups element ids by exact value per kind. Every kind becomes
    ''' an element selection except current density, which is put on faces.
    ''' </summary>
    Private Sub ReadV7ElementLoads(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData)
        Dim eid As Integer
        Dim dict As New Dictionary(Of Double, List(Of Integer))
        Dim NamedSelection As INamedSelection
        Dim value, totalVolume, totalArea As Double
        dict.Clear()
        If xpiter.Current.MoveToChild("pressuregradient", "") Then
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(eid)
            Loop While xpiter.Current.MoveToNext("pressuregradient", "")
            xpiter.Current.MoveToParent()
        End If
        For Each value In dict.Keys
            ' Example: a file value of 2 gives spPressureGradient(-2) on a selection of every
            ' element that carried 2.
            NamedSelection = namedSelections.AddElementSelection("")
            namedSelections.SetDirect(spPressureGradient.DefaultNameShared, NamedSelection)
            For Each eid In dict(value)
                namedSelections.AddElement(NamedSelection, eid)
            Next
            ' The file pressure gradient is negated on import.
            Add(New spPressureGradient(-value, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("flowratedensity", "") Then
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(eid)
            Loop While xpiter.Current.MoveToNext("flowratedensity", "")
            xpiter.Current.MoveToParent()
        End If
        For Each value In dict.Keys
            NamedSelection = namedSelections.AddElementSelection("")
            namedSelections.SetDirect(spFlowRate.DefaultNameShared, NamedSelection)
            ' Flow rate density times the summed element volume gives the total. Example: 0.5 over
            ' elements with a total volume of 4 gives 2.
            totalVolume = 0
            For Each eid In dict(value)
                ' ElementVolume is called with False once per listed element. An element listed
                ' twice for the same value counts its volume twice.
                totalVolume += model.ElementVolume(eid, False)
                namedSelections.AddElement(NamedSelection, eid)
            Next
            Add(New spFlowRate(value * totalVolume, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("heatsource", "") Then
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(eid)
            Loop While xpiter.Current.MoveToNext("heatsource", "")
            xpiter.Current.MoveToParent()
        End If
        For Each value In dict.Keys
            NamedSelection = namedSelections.AddElementSelection("")
            namedSelections.SetDirect(spHeatGeneration.DefaultNameShared, NamedSelection)
            For Each eid In dict(value)
                namedSelections.AddElement(NamedSelection, eid)
            Next
            ' Heat source keeps the file value as it is. Flow rate density and charge density, by
            ' contrast, are turned into totals over volume.
            Add(New spHeatGeneration(value, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("currentdensity", "") Then
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(eid)
            Loop While xpiter.Current.MoveToNext("currentdensity", "")
            xpiter.Current.MoveToParent()
        End If
        For Each value In dict.Keys
            ' Current density becomes a face selection on face 6 of each element. The total
            ' current is the density times the summed area of those faces.
            NamedSelection = namedSelections.AddFaceSelection("", 0)
            namedSelections.SetDirect(spCurrent.DefaultNameShared, NamedSelection)
            totalArea = 0
            For Each eid In dict(value)
                ' Example: a density of 3 on two elements whose face 6 areas are 0.5 and 1.5 gives
                ' spCurrent(6).
                totalArea += model.element(eid).AreaOfFace(6, False, Nothing, Nothing, Nothing)
                namedSelections.AddFace(NamedSelection, New AFace(eid, 6))
            Next
            Add(New spCurrent(value * totalArea, NamedSelection))
        Next
        dict.Clear()
        If xpiter.Current.MoveToChild("chargedensity", "") Then
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                If Not dict.ContainsKey(value) Then dict(value) = New List(Of Integer)
                dict(value).Add(eid)
            Loop While xpiter.Current.MoveToNext("chargedensity", "")
            xpiter.Current.MoveToParent()
        End If
        For Each value In dict.Keys
            NamedSelection = namedSelections.AddElementSelection("")
            namedSelections.SetDirect(spCharge.DefaultNameShared, NamedSelection)
            totalVolume = 0
            For Each eid In dict(value)
                totalVolume += model.ElementVolume(eid, False)
                namedSelections.AddElement(NamedSelection, eid)
            Next
            ' Charge density times the summed element volume gives the total charge.
            Add(New spCharge(value * totalVolume, NamedSelection))
        Next
    End Sub

    ''' <summary>
    ''' Can add several spThermalStress items: one from the physics t0 value and one for each
    ''' temperaturets element found. Each goes through Add, whose IsUnique rule decides whether more
    ''' than the first is kept.
    ''' </summary>
    Private Sub ReadV7ThermalStrainRefTemp(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        Dim referenceTemperature As Double
        If xpiter.Current.MoveToChild("physics", "") Then
            ' Adds a reference temperature only when t0 is present. An empty attribute adds
            ' nothing.
            If xpiter.Current.GetAttribute("t0", "") <> "" Then
                referenceTemperature = ValDbl(xpiter.Current.GetAttribute("t0", ""))
                Add(New spThermalStress(referenceTemperature))
            End If
            xpiter.Current.MoveToParent()
        End If
        ' Any temperaturets element, inside a load case or at top level, adds a thermal stress
        ' property with reference 0.
        If xpiter.Current.MoveToChild("loadcase", "") Then
            ' Only the first temperaturets child of each loadcase is looked at. The navigator
            ' climbs back to the loadcase straight away, and to the parent after the last
            ' loadcase.
            Do
                If xpiter.Current.MoveToChild("temperaturets", "") Then
                    Add(New spThermalStress(0))
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("loadcase", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("temperaturets", "") Then
            Add(New spThermalStress(0))
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Like t0, an empty tensionperlength attribute adds nothing, and only the first physics child
    ''' is read.
    ''' </summary>
    Private Sub ReadV7TensionPerLength(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("physics", "") Then
            If xpiter.Current.GetAttribute("tensionperlength", "") <> "" Then
                Add(New spTensionPerLength(ValDbl(xpiter.Current.GetAttribute("tensionperlength", ""))))
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Private Sub ReadV7GravityAndCentrifugal(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        Dim axis, angularVelocity As Double
        If xpiter.Current.MoveToChild("gravity", "") Then
            ' Only the first gravity child is read, and each of x, y and z goes through ValDbl.
            Add(New spGravity(ValDbl(xpiter.Current.GetAttribute("x", "")), ValDbl(xpiter.Current.GetAttribute("y", "")), ValDbl(xpiter.Current.GetAttribute("z", ""))))
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("centrifugal", "") Then
            ' axis is a Double, so the cases match 1 and 2 exactly. A value such as 1.5 falls to
            ' the z branch.
            axis = ValDbl(xpiter.Current.GetAttribute("axis", ""))
            angularVelocity = ValDbl(xpiter.Current.GetAttribute("angularvelocity", ""))
            ' Axis 1 is x, axis 2 is y, and any other value is z.
            Select Case axis
                Case 1
                    Add(New spCentrifugal(angularVelocity, 0, 0))
                Case 2
                    Add(New spCentrifugal(0, angularVelocity, 0))
                Case Else
                    Add(New spCentrifugal(0, 0, angularVelocity))
            End Select
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Reads the v7 timestep elements: point loads, temperatures and face loads per node or face
    ''' and step, collected into one TimeStepLoads instance. Top-level temperatures of thermal
    ''' transient models go into the same instance under a marker key.
    ''' </summary>
    Private Sub ReadV7TimeStepLoads(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal timeStepSize As Double, ByVal namedSelections As NamedSelectionCollection, _
                                     ByVal model As ModelData, ByVal convertTemperatures As Boolean)
        Dim nid, eid, faceid, timeStep As Integer
        Dim timeStepLoads As TimeStepLoads
        Dim value, component1, component2 As Double
        timeStepLoads = New TimeStepLoads
        Dim typeToRead As PointLoad.PointLoadType
        ' Each record kind inside a timestep is entered with MoveToChild and left with
        ' MoveToParent, so every kind is searched from the timestep element. After the last
        ' timestep, the navigator returns to the original parent.
        If xpiter.Current.MoveToChild("timestep", "") Then
            Do
                ' File step ids start at 0 and are shifted up by one here. Step 1 loads are also
                ' copied to step 0 so each series has a value at the start.
                timeStep = ValInt(xpiter.Current.GetAttribute("id", "")) + 1
                ' Reads every point load type in the enum range ForceX to PointCharge. Types not listed
                ' in the Select below are read and ignored without a message.
                For typeToRead = PointLoad.PointLoadType.ForceX To PointLoad.PointLoadType.PointCharge
                    ' The element name for each enum value comes from PointLoad.TypeToTypeName, so
                    ' the names accepted here change with that function.
                    If xpiter.Current.MoveToChild(PointLoad.TypeToTypeName(typeToRead), "") Then
                        Do
                            nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                            value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                            Select Case typeToRead
                                ' Example: a forcex with file id 0 is stored at step 1 and again
                                ' at step 0, while one with id 3 is stored only at step 4.
                                Case PointLoad.PointLoadType.ForceX, PointLoad.PointLoadType.ForceY, PointLoad.PointLoadType.ForceZ
                                    timeStepLoads.Add(nid, typeToRead, timeStep, value)
                                    If timeStep = 1 Then timeStepLoads.Add(nid, typeToRead, 0, value)
                                ' Moments get the same step handling as forces. TimeStepLoads.Add
                                ' routes them to their own map.
                                Case PointLoad.PointLoadType.MomX, PointLoad.PointLoadType.MomY, PointLoad.PointLoadType.MomZ
                                    timeStepLoads.Add(nid, typeToRead, timeStep, value)
                                    If timeStep = 1 Then timeStepLoads.Add(nid, typeToRead, 0, value)
                                Case PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.VelX, PointLoad.PointLoadType.VelY, _
                                        PointLoad.PointLoadType.VelZ, PointLoad.PointLoadType.AccX, PointLoad.PointLoadType.AccY, PointLoad.PointLoadType.AccZ
                                    ' Displacement, velocity and acceleration records per node are
                                    ' reported and dropped.
                                    FileReadError("Displacement, velocity and acceleration initial conditions are not allowed on indiviual nodes and will be ignored. Node " & _
                                                  CStr(nid) & ", " & _
                                                  PointLoad.TypeToTypeName(typeToRead))
                            End Select
                        Loop While xpiter.Current.MoveToNext(PointLoad.TypeToTypeName(typeToRead), "")
                        xpiter.Current.MoveToParent()
                    End If
                Next
                ' Unlike forces and face loads, temperatures get no extra copy at step 0.
                If xpiter.Current.MoveToChild("temperature", "") Then
                    Do
                        nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                        value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                        If convertTemperatures Then value += CelsiusOffset
                        ' Temperatures use the file id unshifted (timeStep - 1), so file step 0
                        ' lands on key 0, unlike the forces and face loads.
                        timeStepLoads.Add(nid, PointLoad.PointLoadType.Temperature, timeStep - 1, value)
                    Loop While xpiter.Current.MoveToNext("temperature", "")
                    xpiter.Current.MoveToParent()
                End If
                If xpiter.Current.MoveToChild(Name_ForcePerAreaLocal, "") Then
                    Do
                        eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                        faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                        value = ValDbl(xpiter.Current.GetAttribute("z", ""))
                        ' Only z is kept. It is passed as the first component with the other two
                        ' as 0, and stored at the shifted step, plus step 0 when that step is 1,
                        ' like the point forces.
                        timeStepLoads.Add(New AFace(eid, faceid), FaceThingType.ForcePerAreaLocal, timeStep, value, 0, 0)
                        If timeStep = 1 Then
                            timeStepLoads.Add(New AFace(eid, faceid), FaceThingType.ForcePerAreaLocal, 0, value, 0, 0)
                        End If
                    Loop While xpiter.Current.MoveToNext(Name_ForcePerAreaLocal, "")
                    xpiter.Current.MoveToParent()
                End If
                If xpiter.Current.MoveToChild(Name_ForcePerAreaGlobal, "") Then
                    Do
                        eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                        faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                        value = ValDbl(xpiter.Current.GetAttribute("x", ""))
                        component1 = ValDbl(xpiter.Current.GetAttribute("y", ""))
                        component2 = ValDbl(xpiter.Current.GetAttribute("z", ""))
                        ' Global area and line forces keep x, y and z, in that order, as the three
                        ' components.
                        timeStepLoads.Add(New AFace(eid, faceid), FaceThingType.ForcePerAreaGlobal, timeStep, value, component1, component2)
                        If timeStep = 1 Then
                            timeStepLoads.Add(New AFace(eid, faceid), FaceThingType.ForcePerAreaGlobal, 0, value, component1, component2)
                        End If
                    Loop While xpiter.Current.MoveToNext(Name_ForcePerAreaGlobal, "")
                    xpiter.Current.MoveToParent()
                End If
                If xpiter.Current.MoveToChild(Name_ForcePerLengthGlobal, "") Then
                    Do
                        eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                        faceid = ValInt(xpiter.Current.GetAttribute("faceid", ""))
                        value = ValDbl(xpiter.Current.GetAttribute("x", ""))
                        component1 = ValDbl(xpiter.Current.GetAttribute("y", ""))
                        component2 = ValDbl(xpiter.Current.GetAttribute("z", ""))
                        timeStepLoads.Add(New AFace(eid, faceid), FaceThingType.ForcePerLengthGlobal, timeStep, value, component1, component2)
                        If timeStep = 1 Then timeStepLoads.Add(New AFace(eid, faceid), FaceThingType.ForcePerLengthGlobal, 0, value, component1, component2)
                    Loop While xpiter.Current.MoveToNext(Name_ForcePerLengthGlobal, "")
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("timestep", "")
            xpiter.Current.MoveToParent()
        End If
        ' Top-level temperature records are read only for ThermalTransient3D models.
        If model.AnalysisType = AnalysisTypeType.ThermalTransient3D Then
            ' Read only after all timestep elements, from the parent node.
            If xpiter.Current.MoveToChild("temperature", "") Then
                Do
                    nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                    value = ValDbl(xpiter.Current.GetAttribute("value", ""))
                    If convertTemperatures Then value += CelsiusOffset
                    ' -100 is a marker key read back by TimeStepTemperatures.Convert and by the
                    ' step-0 pruning in TimeStepLoads.Convert. It must not collide with a real
                    ' step number.
                    timeStepLoads.Add(nid, PointLoad.PointLoadType.Temperature, -100, value)
                Loop While xpiter.Current.MoveToNext("temperature", "")
                xpiter.Current.MoveToParent()
            End If
        End If
        ' All step data is gathered first and converted at the end, so one node or face collects
        ' its values from every timestep element.
        timeStepLoads.Convert(Me, timeStepSize, namedSelections, model, convertTemperatures)
    End Sub 'ReadV7TimeStepLoads

#Region "Convert timestep loads"
    ''' <summary>
    ''' Collects v7 per-step loads by node and by face, then turns them into time-dependent
    ''' properties. Moments, temperatures and the other point loads are kept in separate maps
    ''' because each converts differently.
    ''' </summary>
    Private Class TimeStepLoads

        ''' <summary>
        ''' Keyed by node id. The forces of every step for that node share one entry.
        ''' </summary>
        Private LoadsByNodeId As New Dictionary(Of Integer, TimeStepLoadsAtNode)
        ''' <summary>
        ''' Keyed by AFace instances built per record, so whether two records for the same face
        ''' share an entry depends on AFace's own equality.
        ''' </summary>
        Private LoadsByFaceId As New Dictionary(Of AFace, TimeStepLoadsAtFace)
        Private MomentsByNodeId As New Dictionary(Of Integer, TimeStepMoments)
        ''' <summary>
        ''' One series per node. Nodes with identical series are grouped only in Convert.
        ''' </summary>
        Private TemperaturesByNodeId As New Dictionary(Of Integer, TimeStepTemperatures)

        Public Sub New()
        End Sub

        Public Sub Add(ByVal nodeId As Integer, ByVal nodePropertyType As PointLoad.PointLoadType, ByVal timeStep As Integer, ByVal value As Double)
            ' Moments and temperatures have their own maps. Every other point load type goes to
            ' TimeStepLoadsAtNode, which keeps only the force components.
            If nodePropertyType = PointLoad.PointLoadType.MomX Or nodePropertyType = PointLoad.PointLoadType.MomY Or nodePropertyType = PointLoad.PointLoadType.MomZ Then
                ' Created on first use for a node. Every later moment component for that node, at
                ' any step, lands in the same object.
                If Not MomentsByNodeId.ContainsKey(nodeId) Then MomentsByNodeId(nodeId) = New TimeStepMoments
                MomentsByNodeId(nodeId).Add(nodePropertyType, timeStep, value)
            ElseIf nodePropertyType = PointLoad.PointLoadType.Temperature Then
                If Not TemperaturesByNodeId.ContainsKey(nodeId) Then TemperaturesByNodeId(nodeId) = New TimeStepTemperatures
                TemperaturesByNodeId(nodeId).Add(timeStep, value)
            Else
                ' From ReadV7TimeStepLoads only force types reach this branch, because
                ' displacement, velocity and acceleration records are reported there and never
                ' added.
                If Not LoadsByNodeId.ContainsKey(nodeId) Then LoadsByNodeId(nodeId) = New TimeStepLoadsAtNode
                LoadsByNodeId(nodeId).Add(nodePropertyType, timeStep, value)
            End If
        End Sub

        Public Sub Add(ByVal faceId As AFace, ByVal facePropertyType As FaceThingType, ByVal timeStep As Integer, ByVal component1 As Double, _
                       ByVal component2 As Double, ByVal component3 As Double)
            ' One entry per face holds all three face load kinds for every step.
            If Not LoadsByFaceId.ContainsKey(faceId) Then LoadsByFaceId(faceId) = New TimeStepLoadsAtFace
            LoadsByFaceId(faceId).Add(facePropertyType, timeStep, component1, component2, component3)
        End Sub

        ''' <summary>
        ''' Builds properties in a fixed order: forces per node, moments per node, grouped
        ''' temperatures, then face loads per face. Every property enters through the owning
        ''' collection's Add.
        ''' </summary>
        Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal convertTemperatures As Boolean)
            Dim namedSelection As INamedSelection
            ' Forces and moments get one selection per node. They are not grouped like
            ' temperatures.
            For Each nodeId As Integer In LoadsByNodeId.Keys
                ' A node with both forces and moments gets two separate selections, one for each
                ' map.
                namedSelection = namedSelections.AddNodeSelection("")
                namedSelections.SetDirect(spForce.DefaultNameShared, namedSelection)
                namedSelections.AddNode(namedSelection, nodeId)
                LoadsByNodeId(nodeId).Convert(selectionProperties, timeStepSize, namedSelection)
            Next
            For Each nodeId As Integer In MomentsByNodeId.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                namedSelections.SetDirect(spMoment.DefaultNameShared, namedSelection)
                namedSelections.AddNode(namedSelection, nodeId)
                MomentsByNodeId(nodeId).Convert(selectionProperties, timeStepSize, namedSelection)
            Next

            ' With no temperature records at all, this block is skipped and no temperature
            ' property is made.
            If TemperaturesByNodeId.Count > 0 Then
                'Divide into groups of nodes with the same temperatures, and
                'Special case for the temperature data on thermal transients

                Dim toRemove As System.Collections.Generic.List(Of Integer)
                ' Groups hold nodes whose series are identical after pruning, in the order in
                ' which the first member of each group was met.
                Dim groups As New List(Of GroupOfNodesWithSameTemperatures)
                For Each nodeId2 As Integer In TemperaturesByNodeId.Keys
                    If TemperaturesByNodeId.ContainsKey(nodeId2) Then
                        ' Example: a node whose only step is 0 loses that entry and is removed as
                        ' empty below, while a node with {0, 1, 2} or with the -100 key keeps step
                        ' 0. Only the inner series changes, so enumerating TemperaturesByNodeId
                        ' continues safely.
                        If TemperaturesByNodeId(nodeId2).ContainsTimeStep(0) And Not TemperaturesByNodeId(nodeId2).ContainsTimeStep(1) And Not TemperaturesByNodeId(nodeId2).ContainsTimeStep(-100) Then
                            'Only an initial temperature was given for this node, so delete the 0 entry.
                            TemperaturesByNodeId(nodeId2).RemoveTimeStep(0)
                        End If
                    End If
                Next
                ' Empty nodes are collected first and removed afterwards, because removing keys
                ' from a Dictionary while enumerating it throws.
                toRemove = New System.Collections.Generic.List(Of Integer)
                ' A series can only be empty here because of the step 0 removal above, since every
                ' series got at least one Add when it was created.
                For Each nodeId2 As Integer In TemperaturesByNodeId.Keys
                    If TemperaturesByNodeId(nodeId2).IsEmpty Then
                        toRemove.Add(nodeId2)
                    End If
                Next
                For Each nodeId2 As Integer In toRemove
                    TemperaturesByNodeId.Remove(nodeId2)
                Next
                ' Nodes whose temperature series are identical, with the same steps and exactly
                ' equal values, share one named selection. The first matching group wins.
                For Each nodeId2 As Integer In TemperaturesByNodeId.Keys
                    Dim addedToGroup As Boolean = False
                    ' Each node is compared with the existing groups until one matches, so the
                    ' cost grows with nodes times groups. Example: two nodes with {1: 20} share a
                    ' group, while {1: 20, 2: 25} starts its own.
                    For Each otherGroup As GroupOfNodesWithSameTemperatures In groups
                        If otherGroup.Temperatures.ContainsSameData(TemperaturesByNodeId(nodeId2)) Then
                            addedToGroup = True
                            otherGroup.Nodes.Add(nodeId2)
                            Exit For
                        End If
                    Next
                    If Not addedToGroup Then
                        Dim group As New GroupOfNodesWithSameTemperatures
                        ' The group reuses that node's series, and later nodes are compared
                        ' against it.
                        group.Temperatures = TemperaturesByNodeId(nodeId2)
                        group.Nodes.Add(nodeId2)
                        groups.Add(group)
                    End If
                Next

                ' One node selection per group. The shared series then turns into one or more
                ' spTemperature items on that selection.
                For Each group As GroupOfNodesWithSameTemperatures In groups
                    namedSelection = namedSelections.AddNodeSelection("")
                    namedSelections.SetDirect(spTemperature.DefaultNameShared, namedSelection)
                    For Each nodeId As Integer In group.Nodes
                        namedSelections.AddNode(namedSelection, nodeId)
                    Next
                    group.Temperatures.Convert(selectionProperties, timeStepSize, model.NumberOfTimeSteps, namedSelection, convertTemperatures)
                Next

            End If

            ' Each face gets its own selection, named "face load".
            For Each faceId As AFace In LoadsByFaceId.Keys
                namedSelection = namedSelections.AddFaceSelection("", 0)
                namedSelections.SetDirect("face load", namedSelection)
                namedSelections.AddFace(namedSelection, faceId)
                LoadsByFaceId(faceId).Convert(selectionProperties, timeStepSize, namedSelection, model)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Per-step face load values for one face, one dictionary per component. Each dictionary stays
    ''' Nothing until a record of its kind arrives, and Convert uses that to tell which kinds were
    ''' present.
    ''' </summary>
    Private Class TimeStepLoadsAtFace

        Dim Pressure, ForcePerAreaX, ForcePerAreaY, ForcePerAreaZ As Dictionary(Of Integer, Double)
        Dim ForcePerLengthX, ForcePerLengthY, ForcePerLengthZ As Dictionary(Of Integer, Double)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Setting the same step again overwrites the earlier value. The local area force keeps
        ''' only its first component.
        ''' </summary>
        Public Sub Add(ByVal facePropertyType As FaceThingType, ByVal timeStep As Integer, ByVal component1 As Double, ByVal component2 As Double, ByVal component3 As Double)
            Select Case facePropertyType
                Case FaceThingType.ForcePerAreaLocal
                    If Pressure Is Nothing Then Pressure = New Dictionary(Of Integer, Double)
                    ' ReadV7TimeStepLoads puts the file's z value into component1, so that is the
                    ' value stored for each step.
                    Pressure(timeStep) = component1

                Case FaceThingType.ForcePerAreaGlobal
                    ' The three component dictionaries are created together, so checking X alone
                    ' is enough later.
                    If ForcePerAreaX Is Nothing Then
                        ForcePerAreaX = New Dictionary(Of Integer, Double)
                        ForcePerAreaY = New Dictionary(Of Integer, Double)
                        ForcePerAreaZ = New Dictionary(Of Integer, Double)
                    End If
                    ForcePerAreaX(timeStep) = component1
                    ForcePerAreaY(timeStep) = component2
                    ForcePerAreaZ(timeStep) = component3

                Case FaceThingType.ForcePerLengthGlobal
                    If ForcePerLengthX Is Nothing Then
                        ForcePerLengthX = New Dictionary(Of Integer, Double)
                        ForcePerLengthY = New Dictionary(Of Integer, Double)
                        ForcePerLengthZ = New Dictionary(Of Integer, Double)
                    End If
                    ForcePerLengthX(timeStep) = component1
                    ForcePerLengthY(timeStep) = component2
                    ForcePerLengthZ(timeStep) = component3
            End Select
        End Sub

        ''' <summary>
        ''' Adds up to three properties to the same face selection, in the order local pressure,
        ''' global line force, global area force. Kinds that never appeared add nothing.
        ''' </summary>
        Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection, ByVal model As ModelData)
            If Not Pressure Is Nothing Then
                ' A new dictionary is filled, so Pressure itself stays unchanged. Example: {0: 3,
                ' 1: 3, 2: 5} becomes {0: -3, 1: -3, 2: -5}, matching the negation of static local
                ' area forces.
                Dim negatedPressure As New Dictionary(Of Integer, Double)
                For Each timeStep As Integer In Pressure.Keys
                    negatedPressure(timeStep) = -Pressure(timeStep)
                Next
                selectionProperties.Add(New spPressure(negatedPressure, timeStepSize, namedSelection))
            End If

            If Not ForcePerLengthX Is Nothing Then
                ' The three dictionaries are passed as stored and share the same step keys,
                ' because every line force record writes all three at one step.
                selectionProperties.Add(New spLinePressure(ForcePerLengthX, ForcePerLengthY, ForcePerLengthZ, timeStepSize, namedSelection))
            End If

            If Not ForcePerAreaX Is Nothing Then
                ' Likewise for the global area force, which becomes a three-component spPressure
                ' over the steps.
                selectionProperties.Add(New spPressure(ForcePerAreaX, ForcePerAreaY, ForcePerAreaZ, timeStepSize, namedSelection))
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Per-step force components of one node. Each component dictionary stays Nothing until a
    ''' record for it arrives.
    ''' </summary>
    Private Class TimeStepLoadsAtNode

        Private ForceX, ForceY, ForceZ As Dictionary(Of Integer, Double)

        Public Sub New()
        End Sub

        Public Sub Add(ByVal nodePropertyType As PointLoad.PointLoadType, ByVal timeStep As Integer, ByVal value As Double)
            Select Case nodePropertyType
                Case PointLoad.PointLoadType.ForceX
                    If ForceX Is Nothing Then ForceX = New Dictionary(Of Integer, Double)
                    ' A later record for the same step overwrites the earlier value. The same
                    ' holds for the moment and temperature series.
                    ForceX(timeStep) = value
                Case PointLoad.PointLoadType.ForceY
                    If ForceY Is Nothing Then ForceY = New Dictionary(Of Integer, Double)
                    ForceY(timeStep) = value
                Case PointLoad.PointLoadType.ForceZ
                    If ForceZ Is Nothing Then ForceZ = New Dictionary(Of Integer, Double)
                    ForceZ(timeStep) = value
            End Select
        End Sub

        Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
            ' A component that never appeared is passed as Nothing.
            selectionProperties.Add(New spForce(ForceX, ForceY, ForceZ, timeStepSize, namedSelection))
        End Sub

    End Class

    ''' <summary>
    ''' Per-step moment components of one node. They are kept like the forces in TimeStepLoadsAtNode
    ''' but converted to spMoment.
    ''' </summary>
    Private Class TimeStepMoments

        Private MomX, MomY, MomZ As Dictionary(Of Integer, Double)

        Public Sub New()
        End Sub

        Public Sub Add(ByVal nodePropertyType As PointLoad.PointLoadType, ByVal timeStep As Integer, ByVal value As Double)
            Select Case nodePropertyType
                Case PointLoad.PointLoadType.MomX
                    If MomX Is Nothing Then MomX = New Dictionary(Of Integer, Double)
                    MomX(timeStep) = value
                Case PointLoad.PointLoadType.MomY
                    If MomY Is Nothing Then MomY = New Dictionary(Of Integer, Double)
                    MomY(timeStep) = value
                Case PointLoad.PointLoadType.MomZ
                    If MomZ Is Nothing Then MomZ = New Dictionary(Of Integer, Double)
                    MomZ(timeStep) = value
            End Select
        End Sub

        Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
            ' Components that never appeared are passed as Nothing.
            selectionProperties.Add(New spMoment(MomX, MomY, MomZ, timeStepSize, namedSelection))
        End Sub

    End Class

    ''' <summary>
    ''' A temperature series for one node, keyed by step, where key -100 is a marker. Temperature
    ''' stays Nothing until the first Add, so the other members expect Add to have run at least
    ''' once.
    ''' </summary>
    Private Class TimeStepTemperatures

        Private Temperature As Dictionary(Of Integer, Double)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' True only when both series have the same steps with exactly equal values. Nothing counts
        ''' as different.
        ''' </summary>
        Public Function ContainsSameData(ByVal otherData As TimeStepTemperatures) As Boolean
            If otherData Is Nothing Then Return False
            ' The count check rejects a series with a different number of steps before any scan.
            ' Example: {0: 20, 1: 30} matches {0: 20, 1: 30} but not {0: 20, 1: 31} or {0: 20}.
            If otherData.Temperature.Count <> Temperature.Count Then Return False
            For Each pair As KeyValuePair(Of Integer, Double) In Temperature
                If Not otherData.Temperature.ContainsKey(pair.Key) Then
                    Return False
                Else
                    If otherData.Temperature(pair.Key) <> pair.Value Then Return False
                End If
            Next
            Return True
        End Function

        Public Sub Add(ByVal timeStep As Integer, ByVal value As Double)
            If Temperature Is Nothing Then Temperature = New Dictionary(Of Integer, Double)
            Temperature(timeStep) = value
        End Sub

        Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal numberOfTimeSteps As Integer, ByVal namedSelection As INamedSelection, ByVal convertTemperatures As Boolean)
            Dim initialTemperature, propagatedInitialTemperature As Double
            ' The marker branch makes one spTemperature from a start value and the marker value,
            ' not a step series. Keys other than 0 and -100 are not used in this branch.
            If Temperature.ContainsKey(-100) Then
                'Special case: transient thermal temperature initial condition
                If Not Temperature.TryGetValue(0, initialTemperature) Then
                    If convertTemperatures Then
                        initialTemperature = CelsiusOffset
                    Else
                        initialTemperature = 0
                    End If
                End If
                ' Example: {-100: 50} with no step 0 and convertTemperatures False gives
                ' spTemperature(0, 50, …). With conversion, the start value is CelsiusOffset.
                propagatedInitialTemperature = Temperature(-100)
                selectionProperties.Add(New spTemperature(initialTemperature, propagatedInitialTemperature, timeStepSize, namedSelection))
            Else

                'make the temperatures array dense and increasing 
                Dim SortedTemperature As New SortedDictionary(Of Integer, Double)
                ' SortedDictionary keeps the keys in ascending order, which the gap test below
                ' relies on.
                For Each ts As Integer In Temperature.Keys
                    SortedTemperature.Add(ts, Temperature(ts))
                Next
                Dim firstTimeStep As Integer
                ' Seeds the previous step as one less than the smallest step, so the first key
                ' never counts as a gap. Example: steps 4, 5, 6 give a seed of 3.
                For Each ts As Integer In SortedTemperature.Keys
                    firstTimeStep = ts - 1
                    Exit For
                Next
                Dim currentDictionary As New Dictionary(Of Integer, Double)
                ' Starts a new spTemperature whenever a step jumps by more than one from the one
                ' before, in increasing step order. Example: steps 0, 1, 2, 5, 6 give two
                ' properties, {0, 1, 2} and {5, 6}.
                For Each ts As Integer In SortedTemperature.Keys
                    If ts > firstTimeStep + 1 Then
                        ' A gap closes the run so far into its own property. The dictionary is
                        ' then cleared, and the step that caused the gap starts the next run.
                        selectionProperties.Add(New spTemperature(currentDictionary, timeStepSize, namedSelection))
                        currentDictionary.Clear()
                    End If
                    currentDictionary.Add(ts, Temperature(ts))
                    firstTimeStep = ts
                Next
                ' The last run is always added after the loop, so a series with k gaps gives k + 1
                ' properties, and a single-step series gives exactly one.
                selectionProperties.Add(New spTemperature(currentDictionary, timeStepSize, namedSelection))
            End If
        End Sub

        Public Function ContainsTimeStep(ByVal timeStep As Integer) As Boolean
            Return Temperature.ContainsKey(timeStep)
        End Function

        Public Sub RemoveTimeStep(ByVal timeStep As Integer)
            ' Removing a step that is not present leaves the series unchanged.
            Temperature.Remove(timeStep)
        End Sub

        Public Function IsEmpty() As Boolean
            Return Temperature.Count = 0
        End Function

    End Class

    ''' <summary>
    ''' Pairs a temperature series with the nodes that share it. It is built only inside
    ''' TimeStepLoads.Convert.
    ''' </summary>
    Private Class GroupOfNodesWithSameTemperatures
        ''' <summary>
        ''' The default instance is replaced by the first member's series in TimeStepLoads.Convert
        ''' before it is used.
        ''' </summary>
        Public Temperatures As New TimeStepTemperatures
        Public Nodes As New System.Collections.Generic.List(Of Integer)
    End Class
#End Region 'Convert timestep loads
#End Region 'Loads
#Region "Supports"
    ''' <summary>
    ''' Rebuilds every element end release from the flexible joints currently in Items, so calling
    ''' it again after adding, removing or suppressing a joint gives the current state. Joints are
    ''' applied in list order.
    ''' </summary>
    Public Sub ApplyReleasedDof(ByVal model As ModelData)
        Dim r As ElementWrapper
        ' Clears every release flag before applying joints, so removed or suppressed flexible
        ' joints leave no release behind.
        For Each r In model.Elements
            r.ReleaseRotUNode1 = False
            r.ReleaseRotVNode1 = False
            r.ReleaseRotWNode1 = False
            r.ReleaseRotUNode2 = False
            r.ReleaseRotVNode2 = False
            r.ReleaseRotWNode2 = False
        Next
        For Each ref As ISelectionProperty In Items
            ' Suppressed joints are skipped, so their releases stay cleared.
            If TypeOf ref Is spFlexibleJoint AndAlso Not ref.Suppressed Then
                CType(ref, spFlexibleJoint).ApplyReleasedDof(model)
            End If
        Next
    End Sub
#End Region
#Region "General"
    ''' <summary>
    ''' Returns the first non-suppressed item of exactly this runtime type. Subclasses do not match,
    ''' and the result is Nothing when there is none.
    ''' </summary>
    Public Function FindByType(ByVal spType As Type) As ISelectionProperty
        For Each sp As ISelectionProperty In Items
            If sp.GetType Is spType AndAlso Not sp.Suppressed Then Return sp
        Next
        Return Nothing
    End Function
#End Region
#Region "Pre SP-6 CAD motions"
    ''' <summary>
    ''' Only spDisplacement and spNodeRotation take part. Each converts itself against the node
    ''' angles and, when its ConvertFromTransformedNodes returns True, is removed through Delete,
    ''' which also calls its BeingDeleted with model.NamedSelections.
    ''' </summary>
    Public Sub ConvertTransformToDirectedConstraints(ByVal model As ModelData, ByVal angles As IndexedList(Of NodeRotationAngles))
        Dim listOfAllProperties As New List(Of ISelectionProperty)
        ' Iterates over a copy because Delete removes items from Items, and changing a List during
        ' For Each throws InvalidOperationException.
        listOfAllProperties.AddRange(Items)
        Dim thisSelectionProperty As ISelectionProperty
        ' Every property present at the start is visited exactly once, even those added back or
        ' removed by earlier conversions in this loop.
        For Each thisSelectionProperty In listOfAllProperties
            If TypeOf thisSelectionProperty Is spDisplacement Then
                If CType(thisSelectionProperty, spDisplacement).ConvertFromTransformedNodes(model, angles) Then Delete(thisSelectionProperty, model.NamedSelections)
            ElseIf TypeOf thisSelectionProperty Is spNodeRotation Then
                If CType(thisSelectionProperty, spNodeRotation).ConvertFromTransformedNodes(model, angles) Then Delete(thisSelectionProperty, model.NamedSelections)
            End If
        Next
    End Sub
#End Region 'Pre SP-6 CAD motions
#Region "Change units"

    ''' <summary>
    ''' Every property converts itself, including suppressed ones.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        For Each selProp As ISelectionProperty In Items
            selProp.ChangeUnits(newSystem, convertValues)
        Next
    End Sub

    ''' <summary>
    ''' Unlike ChangeUnits, there is no convertValues flag. Each item receives the system,
    ''' suppressed or not.
    ''' </summary>
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        For Each selProp As ISelectionProperty In Items
            selProp.UpdateUnitSystem(system)
        Next
    End Sub 'UpdateUnitSystem

#End Region 'Change units
End Class 'SelectionPropertyCollection
