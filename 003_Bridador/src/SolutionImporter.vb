' Imports solver results into a model. Numbered animation frames are read one after another until
' the reader returns nothing without an error. The first frame supplies any nodes and elements the
' model lacks. Each frame's nodal and element results go into the field variables of the time step
' one below the frame number. Read drives everything: AddExtraElement grows the element list for
' new ids, and ElementValue copies one value into every per-node entry of an element. Shell stress
' parts arrive in separate scalar and tensor lists, so they are gathered per frame and written
' after all 2D lists are done. A time-history file then adds global energies and time step values,
' matched to existing steps by exact time, or creating one step per sample when there are none.
Imports System.IO

Friend Class SolutionImporter
    ''' <summary>
    ''' Upper bound of the frame loop, which in practice ends earlier when a frame file cannot be
    ''' found. Frame numbers are padded to at least three digits, so frame 7 is "A007" and frame
    ''' 1000 is "A1000".
    ''' </summary>
    Public Const MaxAnimNumber As Integer = 99999999

    ''' <summary>
    ''' Mutates model in place. excludeMacros suppresses some built-in result groups.
    ''' numExcludeNodes widens the range of node ids treated as already present. minTimeStep is only
    ''' ever lowered: it starts from the caller's value, or from Double.MaxValue if it is empty, and
    ''' takes the minimum of every global time step value accepted from the history file.
    ''' </summary>
    Public Shared Sub Read(directory As String, runName As String, ByRef model As ModelData, reinterpretations As RadiossReinterpretations, Optional excludeMacros As List(Of FieldVariableType) = Nothing, Optional numExcludeNodes As Integer = 0, Optional ByRef minTimeStep As Double? = Nothing)
        ' Counts are captured before any node or element is added, so the tests below compare ids
        ' against the model as it was on entry and not against a growing count.
        Dim originalNumNodes As Integer = model.NumNodes
        Dim originalNumElements As Integer = model.NumElements
        ' Created lazily by the first AddExtraElement call and passed ByRef, so every element
        ' added in this call shares one "Extra_elements" component.
        Dim extraElementsComponentId As Integer? = Nothing
        ' Set only when frame 1 is actually read in this call. If time step 0 already exists, the
        ' mesh pass is skipped and the log lines at the end fire.
        Dim haveMesh = False
        model.Solver = SolverType.Radioss

        ' Replaced by an empty list so the many Contains checks below need no null test.
        If excludeMacros Is Nothing Then excludeMacros = New List(Of FieldVariableType)

        'read .anim files
        For ianim = 1 To MaxAnimNumber
            ' Filled by AnimReader.Read. A Nothing result with an empty string is treated as the
            ' end of the frame sequence. A Nothing result with a message aborts the whole import.
            Dim errorString As String
            ' Frame numbers are 1-based and time steps 0-based, so file A001 fills step 0 and A002
            ' fills step 1.
            Dim time = ianim - 1
            ' Frames whose time step already exists are neither opened nor rewritten. Only steps
            ' missing from the model are filled.
            If Not model.TimeSteps.HasTimeStep(time) Then
                Dim animfile As AnimReader = AnimReader.Read(Path.Combine(directory, runName & "A" & ianim.ToString("D3")), errorString)
                If animfile Is Nothing Then
                    If String.IsNullOrEmpty(errorString) Then Exit For Else Throw New Exception("Reading anim file: " & errorString)
                End If

                'some element results are stored with a node, but Bridador likes them with the element, so collect them with the node id 
                Dim elemLater As New Dictionary(Of Integer, Double())
                ' Each dictionary entry is an 18-value array: three layers (lower, membrane,
                ' upper) of six components in the order XX, YY, ZZ, XY, YZ, ZX. Lower uses 0-5,
                ' membrane 6-11, upper 12-17. The ZZ slots 2, 8 and 14 are not written, so they
                ' stay 0.
                Dim ssMaxId = 17

                ' The solver's own time for this frame is recorded on the step. The history-file
                ' pass later compares against it.
                model.TimeSteps.NativeTimeValue(time) = animfile.Time

                If ianim = 1 Then
                    'need to find undeformed positions of nodes from the deformed ones...
                    Dim dispVectorIndex As Integer = Array.FindIndex(animfile.NodeVectorNames, Function(input) input = "Displacement")
                    For i = 0 To animfile.Nodes.Count - 1
                        Dim id = animfile.ToUserNode(i)
                        ' Nodes up to originalNumNodes + numExcludeNodes are assumed to exist already. The
                        ' undeformed position is the deformed position minus the displacement. For
                        ' example, (10,0,0) minus (2,0,0) gives (8,0,0). The throw happens only if
                        ' a new node exists and there is no displacement vector.
                        If id > originalNumNodes + numExcludeNodes Then
                            If dispVectorIndex = -1 Then Throw New Exception("No displacement vector. It is needed to determine the undeformed node coordinates.")
                            model.AddNode(id, animfile.Nodes(i).Minus(animfile.NodeVectorValues(dispVectorIndex, i)))
                        End If
                    Next
                    ' 1D elements with ids beyond the original elements plus the
                    ' reinterpretation's extra elements are created as two-node lines. Lower ids
                    ' are assumed to exist already and keep their own shape and connectivity.
                    For i = 0 To animfile.Elements1D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem1D(i)
                        If id > originalNumElements + reinterpretations.NumExtraElements Then
                            AddExtraElement(model, extraElementsComponentId, id)
                            model.ElementShape(id) = ShapeType.LINE2
                            For enIndex = 0 To 1
                                ' The file stores element-to-node links as file node indices,
                                ' which are mapped to user node ids. Element node slots are
                                ' 1-based, hence enIndex + 1.
                                model.Mesh.ElementNodeQuick(id, enIndex + 1) = animfile.ToUserNode(animfile.Elements1D(i, enIndex))
                            Next
                        End If
                    Next
                    ' Same creation rule as for 1D elements, with four-node quads.
                    For i = 0 To animfile.Elements2D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem2D(i)
                        If id > originalNumElements + reinterpretations.NumExtraElements Then
                            AddExtraElement(model, extraElementsComponentId, id)
                            model.ElementShape(id) = ShapeType.QUAD4
                            For enIndex = 0 To 3
                                model.Mesh.ElementNodeQuick(id, enIndex + 1) = animfile.ToUserNode(animfile.Elements2D(i, enIndex))
                            Next
                        End If
                    Next
                    ' Same creation rule again, with eight-node hexahedra.
                    For i = 0 To animfile.Elements3D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem3D(i)
                        If id > originalNumElements + reinterpretations.NumExtraElements Then
                            AddExtraElement(model, extraElementsComponentId, id)
                            model.ElementShape(id) = ShapeType.HEX8
                            For enIndex = 0 To 7
                                model.Mesh.ElementNodeQuick(id, enIndex + 1) = animfile.ToUserNode(animfile.Elements3D(i, enIndex))
                            Next
                        End If
                    Next
                    ' Called once after all connectivity is written, since nodes and elements are
                    ' only added on the first frame.
                    model.SetMaxElementNodes()
                    'no need to do this on every frame using AddNode
                    haveMesh = True
                End If

                'Nodal field results...
                If animfile.NodeMass.Count > 0 Then
                    ' Node mass, when present, goes into a user-defined variable named "nodal
                    ' mass" for this step.
                    Dim nmassvar = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable("nodal mass")
                    For i = 0 To animfile.Nodes.Count - 1
                        Dim id = animfile.ToUserNode(i)
                        ' File nodes whose user id is above the model's node count are dropped,
                        ' here and in the scalar and vector loops below.
                        If id <= model.NumNodes Then model.TimeSteps.FieldVariables(time).NodeValue(nmassvar, id) = animfile.NodeMass(i)
                    Next
                End If
                ' Each nodal scalar becomes a user-defined variable under its file name.
                For sIndex = 0 To animfile.NodeScalarNames.Length - 1
                    Dim name = animfile.NodeScalarNames(sIndex)
                    Dim scalarvar = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.NodeScalarNames(sIndex))

                    For i = 0 To animfile.Nodes.Count - 1
                        Dim id = animfile.ToUserNode(i)
                        If id <= model.NumNodes Then model.TimeSteps.FieldVariables(time).NodeValue(scalarvar, id) = animfile.NodeScalarValues(sIndex, i)
                    Next
                Next
                For vIndex = 0 To animfile.NodeVectorNames.Length - 1
                    '
                    ' Mapping vector variables to Bridador variables
                    '
                    Dim xVariable As FieldVariableType
                    Dim yVariable As FieldVariableType
                    Dim zVariable As FieldVariableType

                    Dim name = animfile.NodeVectorNames(vIndex)

                    ' Known vector names map to built-in X/Y/Z variables. Any other name gets
                    ' three user variables with suffixes, so a vector "Contact Forces" becomes
                    ' "Contact Forces_X", "_Y" and "_Z". Matching is exact and case-sensitive.
                    Select Case name
                        Case "Displacement"
                            xVariable = FieldVariableType.DisplacementX
                            yVariable = FieldVariableType.DisplacementY
                            zVariable = FieldVariableType.DisplacementZ
                        Case "Velocity"
                            xVariable = FieldVariableType.VelocityX
                            yVariable = FieldVariableType.VelocityY
                            zVariable = FieldVariableType.VelocityZ
                        Case "Acceleration"
                            xVariable = FieldVariableType.AccelerationX
                            yVariable = FieldVariableType.AccelerationY
                            zVariable = FieldVariableType.AccelerationZ
                        Case "Rotational Velocity"
                            xVariable = FieldVariableType.AngularVelocityX
                            yVariable = FieldVariableType.AngularVelocityY
                            zVariable = FieldVariableType.AngularVelocityZ
                        Case "Reaction Forces"
                            xVariable = FieldVariableType.ReactionForceX
                            yVariable = FieldVariableType.ReactionForceY
                            zVariable = FieldVariableType.ReactionForceZ
                        Case "Reaction Moments"
                            xVariable = FieldVariableType.ReactionMomentX
                            yVariable = FieldVariableType.ReactionMomentY
                            zVariable = FieldVariableType.ReactionMomentZ
                        Case "Rotational DOF"
                            xVariable = FieldVariableType.RotationX
                            yVariable = FieldVariableType.RotationY
                            zVariable = FieldVariableType.RotationZ
                        Case Else
                            xVariable = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(name & "_X")
                            yVariable = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(name & "_Y")
                            zVariable = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(name & "_Z")
                    End Select

                    For i = 0 To animfile.Nodes.Count - 1
                        Dim id = animfile.ToUserNode(i)
                        If id <= model.NumNodes Then
                            model.TimeSteps.FieldVariables(time).NodeValue(xVariable, id) = animfile.NodeVectorValues(vIndex, i).X
                            model.TimeSteps.FieldVariables(time).NodeValue(yVariable, id) = animfile.NodeVectorValues(vIndex, i).Y
                            model.TimeSteps.FieldVariables(time).NodeValue(zVariable, id) = animfile.NodeVectorValues(vIndex, i).Z
                        End If
                    Next
                Next

                'Element 1D field results...
                If animfile.ElementMass1D.Count > 0 Then
                    ' Uses the same variable name as the 2D and 3D mass blocks, so masses of all
                    ' element kinds are looked up under one name.
                    Dim mass1dvar = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable("element mass")
                    For i = 0 To animfile.Elements1D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem1D(i)
                        ' Unlike the 2D and 3D blocks, 1D results are filtered by
                        ' model.RealElement, so ids it rejects get no values.
                        If model.RealElement(id) Then ElementValue(model, time, mass1dvar, id, animfile.ElementMass1D(i))
                    Next
                End If
                For sIndex = 0 To animfile.ElementScalar1DNames.Length - 1
                    Dim scalarvar As FieldVariableType
                    ' The element time step maps to the built-in variable. Any other 1D scalar
                    ' becomes a user variable under its own name.
                    If animfile.ElementScalar1DNames(sIndex) = "Element Time Step" Then
                        scalarvar = FieldVariableType.ElementTimeStep
                    Else
                        scalarvar = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementScalar1DNames(sIndex))
                    End If
                    For i = 0 To animfile.Elements1D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem1D(i)
                        If model.RealElement(id) Then ElementValue(model, time, scalarvar, id, animfile.ElementScalar1DValues(sIndex, i))
                    Next
                Next
                For tIndex = 0 To animfile.ElementTensor1DNames.Length - 1
                    Select Case animfile.ElementTensor1DNames(tIndex)
                        ' The name must match exactly, including the trailing space. Other
                        ' spellings fall to Case Else and are stored as nine generic components.
                        Case "Force & Moment "
                            ' Each flag gates a group of outputs rather than one variable.
                            ' shouldId2 covers both SectionForceV and W, shouldId4 covers bending
                            ' moments about V and W, and the two magnitude flags cover all three
                            ' U/V/W components of the spring force or moment.
                            Dim shouldId1 = Not excludeMacros.Contains(FieldVariableType.SectionForceU)
                            Dim shouldId2 = Not excludeMacros.Contains(FieldVariableType.SectionForceV)
                            Dim shouldId3 = Not excludeMacros.Contains(FieldVariableType.Torsion)
                            Dim shouldId4 = Not excludeMacros.Contains(FieldVariableType.BendingMomentV)
                            Dim shouldForce1Mag = Not excludeMacros.Contains(FieldVariableType.ForceNode1Mag)
                            Dim shouldMoment1Mag = Not excludeMacros.Contains(FieldVariableType.MomentNode1Mag)
                            For i = 0 To animfile.Elements1D.GetUpperBound(0)
                                Dim id = animfile.ToUserElem1D(i)
                                If model.RealElement(id) Then
                                    ' ElementTypes is a bit set; any element with the SixDofSpring
                                    ' bit takes the spring layout, and all other real elements
                                    ' take the beam/section layout.
                                    If (reinterpretations.ElementTypes(id) And ElementType.SixDofSpring) <> 0 Then
                                        'six dof spring
                                        If shouldForce1Mag Then
                                            ' Tensor components 0-2 are forces and are copied
                                            ' unchanged to every node entry of the spring.
                                            ElementValue(model, time, FieldVariableType.ForceNode1U, id, animfile.ElementTensor1DValues(tIndex, i, 0))
                                            ElementValue(model, time, FieldVariableType.ForceNode1V, id, animfile.ElementTensor1DValues(tIndex, i, 1))
                                            ElementValue(model, time, FieldVariableType.ForceNode1W, id, animfile.ElementTensor1DValues(tIndex, i, 2))
                                        End If
                                        If shouldMoment1Mag Then
                                            ' Components 3-5 are node 1 moments. Components 6-8 go
                                            ' to node 2 with their sign flipped, so a component 6
                                            ' of 5.0 is stored as MomentNode1U = -5.0 at node 2.
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.MomentNode1U, id, 1) = animfile.ElementTensor1DValues(tIndex, i, 3)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.MomentNode1V, id, 1) = animfile.ElementTensor1DValues(tIndex, i, 4)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.MomentNode1W, id, 1) = animfile.ElementTensor1DValues(tIndex, i, 5)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.MomentNode1U, id, 2) = -animfile.ElementTensor1DValues(tIndex, i, 6)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.MomentNode1V, id, 2) = -animfile.ElementTensor1DValues(tIndex, i, 7)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.MomentNode1W, id, 2) = -animfile.ElementTensor1DValues(tIndex, i, 8)
                                        End If
                                    Else
                                        ' Components 0-2 are section forces, the same at both
                                        ' ends, so ElementValue copies them to every node entry.
                                        If shouldId1 Then ElementValue(model, time, FieldVariableType.SectionForceU, id, animfile.ElementTensor1DValues(tIndex, i, 0))
                                        If shouldId2 Then
                                            ElementValue(model, time, FieldVariableType.SectionForceV, id, animfile.ElementTensor1DValues(tIndex, i, 1))
                                            ElementValue(model, time, FieldVariableType.SectionForceW, id, animfile.ElementTensor1DValues(tIndex, i, 2))
                                        End If
                                        If shouldId3 Then
                                            ' For torsion and bending the sign is flipped at node
                                            ' 1 and kept at node 2, the opposite of the spring
                                            ' moments. Torsion takes components 3/6, V bending 4/7
                                            ' and W bending 5/8.
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.Torsion, id, 1) = -animfile.ElementTensor1DValues(tIndex, i, 3)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.Torsion, id, 2) = animfile.ElementTensor1DValues(tIndex, i, 6)
                                        End If
                                        If shouldId4 Then
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.BendingMomentV, id, 1) = -animfile.ElementTensor1DValues(tIndex, i, 4)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.BendingMomentV, id, 2) = animfile.ElementTensor1DValues(tIndex, i, 7)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.BendingMomentW, id, 1) = -animfile.ElementTensor1DValues(tIndex, i, 5)
                                            model.TimeSteps.FieldVariables(time).ElementValue(FieldVariableType.BendingMomentW, id, 2) = animfile.ElementTensor1DValues(tIndex, i, 8)
                                        End If
                                        ' For beams whose section has a non-zero principal angle,
                                        ' the V/W force and moment pairs just written are rotated
                                        ' back to element axes at each node index. This runs even
                                        ' when the matching write was suppressed by excludeMacros,
                                        ' and then rotates whatever those slots already hold.
                                        If model.Element(id).IsBeam Then
                                            Dim prangle = BeamSection.PrincipalAngleFromV(model.Element(id).MaterialNeverNone)
                                            If 0 <> prangle Then
                                                For inode = 1 To model.Element(id).Etype 'turn back to element axes
                                                    model.TimeSteps.FieldVariables(time).TurnToElementAxesVW(FieldVariableType.SectionForceV, FieldVariableType.SectionForceW, id, inode, prangle)
                                                    model.TimeSteps.FieldVariables(time).TurnToElementAxesVW(FieldVariableType.BendingMomentV, FieldVariableType.BendingMomentW, id, inode, prangle)
                                                Next
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Case Else
                            ' Any other 1D tensor is kept as nine user variables suffixed _1 to
                            ' _9, in file component order.
                            Dim entries(8) As FieldVariableType
                            For ientry = 0 To 8
                                entries(ientry) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor1DNames(tIndex) & "_" & (ientry + 1).ToString)
                            Next
                            For i = 0 To animfile.Elements1D.GetUpperBound(0)
                                Dim id = animfile.ToUserElem1D(i)
                                If model.RealElement(id) Then
                                    For ientry = 0 To 8
                                        ElementValue(model, time, entries(ientry), id, animfile.ElementTensor1DValues(tIndex, i, ientry))
                                    Next
                                End If
                            Next
                    End Select
                Next

                'Element 2D field results...
                If animfile.ElementMass2D.Count > 0 Then
                    ' Shares the "element mass" name with the 1D and 3D blocks. 2D ids are not
                    ' filtered by RealElement.
                    Dim mass2dvar = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable("element mass")
                    For i = 0 To animfile.Elements2D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem2D(i)
                        ElementValue(model, time, mass2dvar, id, animfile.ElementMass2D(i))
                    Next
                End If
                ' has11 records, per layer (0 lower, 1 membrane, 2 upper), whether that layer's
                ' in-plane stress tensor arrived in this frame. gotYZ and gotZX do the same for
                ' the two transverse shear scalars. All three are frame-wide flags, not per
                ' element.
                Dim has11() As Boolean = New Boolean(2) {}
                Dim gotYZ As Boolean = False
                Dim gotZX As Boolean = False
                For sIndex = 0 To animfile.ElementScalar2DNames.Length - 1
                    For i = 0 To animfile.Elements2D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem2D(i)
                        Dim value As Double = animfile.ElementScalar2DValues(sIndex, i)
                        ' "Stress YZ" and "Stress ZX" are not written directly. They are copied
                        ' into all three layers of the element's pending array and combined with
                        ' the in-plane tensors after all 2D lists are read. Continue For moves on
                        ' to the next element, skipping the generic write.
                        Select Case animfile.ElementScalar2DNames(sIndex)
                            Case "Element Time Step"
                                ElementValue(model, time, FieldVariableType.ElementTimeStep, id, value)
                                Continue For
                            Case "Stress YZ"
                                'add to all plies / IPT layers when got all six
                                If Not elemLater.ContainsKey(id) Then elemLater(id) = New Double(ssMaxId) {}
                                elemLater(id)(4) = value
                                elemLater(id)(10) = value
                                elemLater(id)(16) = value
                                gotYZ = True
                                Continue For
                            Case "Stress ZX"
                                'add to all plies / IPT layers when got all six
                                If Not elemLater.ContainsKey(id) Then elemLater(id) = New Double(ssMaxId) {}
                                elemLater(id)(5) = value
                                elemLater(id)(11) = value
                                elemLater(id)(17) = value
                                gotZX = True
                                Continue For
                        End Select

                        ' Every other 2D scalar, including names not listed above, is stored under
                        ' a user variable with the scalar's own name.
                        Dim var = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementScalar2DNames(sIndex))
                        ElementValue(model, time, var, id, value)
                    Next
                Next

                For tIndex = 0 To animfile.ElementTensor2DNames.Length - 1

                    ' tensorKind selects how this tensor is stored: 0 as generic _xx/_yy/_xy, 1-3
                    ' as the lower/membrane/upper shell stress layers, 4 and 5 as ply mid-plane
                    ' stress and strain, and 6 as not stored at all. plynum is the ply id from the
                    ' name, and ipt is the ply number it maps to.
                    Dim ipt As Integer = 0
                    Dim plynum As Integer = 0
                    Dim tensorName As String = animfile.ElementTensor2DNames(tIndex)
                    Dim tensorKind As Integer = 0
                    If tensorName.StartsWith("Stress (PLY/IPT") Then
                        ' The ply name is parsed by dropping the last character and splitting on
                        ' spaces. For example, "Stress (PLY/IPT 3 2)" becomes Stress, (PLY/IPT, 3,
                        ' 2, giving plynum 3 and integration point 2. Any other token count leaves
                        ' tensorKind at 0, so the tensor is written as a generic _xx/_yy/_xy variable.
                        Dim nameParts = tensorName.Remove(tensorName.Length - 1).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                        ' Ply parsing also needs reinterpretation data; without it the tensor
                        ' stays generic.
                        If nameParts.Count = 4 And Not reinterpretations.IsEmpty Then
                            plynum = CommonUtilities.ValInt(nameParts(2))
                            Dim ipnum = CommonUtilities.ValInt(nameParts(3))

                            ' The ply id read from the name is mapped to the ply number used for
                            ' ply variables and ply angles.
                            ipt = reinterpretations.PlyIdToPlyNum(plynum)
                            ' Only the ply's mid integration point is kept. Every other point sets
                            ' tensorKind 6, which writes nothing for this tensor.
                            If ipnum = reinterpretations.PlyIdToMidIntPoint(plynum) Then
                                'stress in central iplane of ply ipt
                                tensorKind = 4
                            Else
                                'stress at bottom / top of ply ipt
                                tensorKind = 6
                            End If
                        End If
                    ElseIf tensorName.StartsWith("Strain (PLY/IPT") Then
                        ' Parsed as in the stress branch above, with code 5 for the mid point and
                        ' 6 for the other points.
                        Dim nameParts = tensorName.Remove(tensorName.Length - 1).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                        If nameParts.Count = 4 And Not reinterpretations.IsEmpty Then
                            plynum = CommonUtilities.ValInt(nameParts(2))
                            Dim ipnum = CommonUtilities.ValInt(nameParts(3))

                            ipt = reinterpretations.PlyIdToPlyNum(plynum)
                            If ipnum = reinterpretations.PlyIdToMidIntPoint(plynum) Then
                                'strain in central iplane of ply ipt
                                tensorKind = 5
                            Else
                                'strain at bottom / top of ply ipt
                                tensorKind = 6
                            End If
                        End If
                    Else
                        ' The three whole-shell stress layers are recognised by exact name. Any
                        ' other tensor keeps code 0.
                        Select Case tensorName
                            Case "Stress (lower)"
                                tensorKind = 1
                            Case "Stress (membrane)"
                                tensorKind = 2
                            Case "Stress (upper)"
                                tensorKind = 3
                            Case Else
                                'all other arbitary 2d variables
                        End Select
                    End If

                    ' Without reinterpretation data, even the lower/membrane/upper stresses are
                    ' stored generically. has11 then stays false, and the pending YZ/ZX values
                    ' collected above are not written.
                    If reinterpretations.IsEmpty Then
                        tensorKind = 0
                    End If

                    'composite main body
                    For i = 0 To animfile.Elements2D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem2D(i)
                        ' Only the in-plane XX, YY and XY values come from the file. The other
                        ' three components are built as 0.
                        Dim st As Vector6 = Vector6.From1BasedArray(0, animfile.ElementTensor2DValues(tIndex, i).XX, animfile.ElementTensor2DValues(tIndex, i).YY, 0, animfile.ElementTensor2DValues(tIndex, i).XY, 0, 0)
                        ' A code-6 tensor is read but nothing is stored for it.
                        Select Case tensorKind
                            Case 6
                                'already dealt with
                            Case 1
                                'stress lower first ply or ip
                                If Not elemLater.ContainsKey(id) Then elemLater(id) = New Double(ssMaxId) {}
                                ' The lower layer fills slots 0, 1 and 3 of the pending array. YZ
                                ' and ZX come from the scalar pass, and ZZ stays 0.
                                elemLater(id)(0) = st.UU
                                elemLater(id)(1) = st.VV
                                elemLater(id)(3) = st.UV
                                has11(0) = True
                            Case 2
                                'stress membrane first ply or ip
                                If Not elemLater.ContainsKey(id) Then elemLater(id) = New Double(ssMaxId) {}
                                ' The membrane layer fills slots 6, 7 and 9.
                                elemLater(id)(6) = st.UU
                                elemLater(id)(7) = st.VV
                                elemLater(id)(9) = st.UV
                                has11(1) = True
                            Case 3
                                'stress upper first ply or ip
                                If Not elemLater.ContainsKey(id) Then elemLater(id) = New Double(ssMaxId) {}
                                ' The upper layer fills slots 12, 13 and 15.
                                elemLater(id)(12) = st.UU
                                elemLater(id)(13) = st.VV
                                elemLater(id)(15) = st.UV
                                has11(2) = True
                            Case 4
                                'stress mid-plane of ply
                                If reinterpretations.PlyIdToElemIds(plynum).Contains(id) Then
                                    ' The tensor is rotated into the element's material axes
                                    ' before the material UU/VV/UV components are stored.
                                    Dim newStress = reinterpretations.TransformShellVector6ToMaterial(id, st, False)
                                    If Not excludeMacros.Contains(FieldVariableType.StressUU) Then
                                        ' The last argument 0 is the same layer position that the
                                        ' pending-stress pass uses for the membrane layer.
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressUU, ipt, 0), id, newStress.UU)
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressVV, ipt, 0), id, newStress.VV)
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressUV, ipt, 0), id, newStress.UV)
                                    End If
                                    ' Results whose UU equals exactly NoValue are
                                    ' not turned to ply axes. In this stress case, UU/VV/UV are
                                    ' still written above.
                                    If Not excludeMacros.Contains(FieldVariableType.Stress11) AndAlso newStress.UU <> NoValue Then
                                        'turn to ply axes
                                        Dim plyRotation = LittleMatrix.RotationMatrixAxisAngle(VectorDouble.UnitAxis(AxisType.Z), model.Element(id).MaterialNeverNone.PlyAnglePlyOrNot(ipt))
                                        Dim plyStrain = newStress.Transform(plyRotation, 1, True)
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.Stress11, ipt, 0), id, plyStrain.UU)
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.Stress22, ipt, 0), id, plyStrain.VV)
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.Stress12, ipt, 0), id, plyStrain.UV)
                                    End If
                                End If
                            Case 5
                                'strain mid-plane of ply
                                If reinterpretations.PlyIdToElemIds(plynum).Contains(id) Then
                                    ' Strain stores only ply-axis components, unlike stress, which
                                    ' also stores material UU/VV/UV, and it has no excludeMacros
                                    ' check.
                                    Dim newStrain = reinterpretations.TransformShellVector6ToMaterial(id, st, False)
                                    If newStrain.UU <> NoValue Then
                                        'turn to ply axes
                                        Dim plyRotation = LittleMatrix.RotationMatrixAxisAngle(VectorDouble.UnitAxis(AxisType.Z), model.Element(id).MaterialNeverNone.PlyAnglePlyOrNot(ipt))
                                        Dim plyStrain = newStrain.Transform(plyRotation, 1, True)
                                        ' The ply shear is doubled, so a tensor shear of 0.001 is
                                        ' stored as 0.002.
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.Strain11, ipt, 0), id, plyStrain.UU)
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.Strain22, ipt, 0), id, plyStrain.VV)
                                        ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.Strain12, ipt, 0), id, plyStrain.UV * 2) 'eng strain
                                    End If
                                End If
                            Case 0
                                'non-composite
                                Dim v1 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor2DNames(tIndex) & "_xx")
                                Dim v2 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor2DNames(tIndex) & "_yy")
                                Dim v3 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor2DNames(tIndex) & "_xy")
                                ElementValue(model, time, v1, id, st.XX)
                                ElementValue(model, time, v2, id, st.YY)
                                ElementValue(model, time, v3, id, st.XY)
                            Case Else
                                ' tensorKind is only ever set to 0 through 6 above, so this branch is
                                ' not reached from this method.
                                Throw New Exception("E998162") 'should never happen
                        End Select
                    Next
                Next

                'later add stresses previously computed
                For Each elemid In elemLater.Keys
                    ' Elements the reinterpretation lists as composite shells get nothing from
                    ' this pass.
                    If reinterpretations.CompositeShells.Contains(elemid) Then Continue For
                    ' iply runs -1, 0, 1 for lower, membrane and upper. The base slot is (iply +
                    ' 1) * 6, so iply 0 reads slots 6-11.
                    For iply = -1 To 1
                        Dim stress As Vector6
                        stress.XX = elemLater(elemid)((iply + 1) * 6)
                        stress.YY = elemLater(elemid)((iply + 1) * 6 + 1)
                        stress.ZZ = elemLater(elemid)((iply + 1) * 6 + 2)
                        stress.XY = elemLater(elemid)((iply + 1) * 6 + 3)
                        stress.YZ = elemLater(elemid)((iply + 1) * 6 + 4)
                        stress.ZX = elemLater(elemid)((iply + 1) * 6 + 5)
                        ' All six components, including the transverse shears, are turned to
                        ' material axes before the layer is written.
                        stress = reinterpretations.TransformShellVector6ToMaterial(elemid, stress, False)
                        ' A layer is written only if its in-plane tensor and both transverse shear
                        ' scalars all arrived in this frame. An element missing from one of those
                        ' lists still has zeros in the matching slots.
                        If has11(iply + 1) And gotYZ And gotZX Then
                            ' These go to ply 1 at layer position iply, and StressWW is written as
                            ' 0 regardless of the transformed value.
                            ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressUU, 1, iply), elemid, stress.UU)
                            ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressVV, 1, iply), elemid, stress.VV)
                            ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressWW, 1, iply), elemid, 0)
                            ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressUV, 1, iply), elemid, stress.UV)
                            ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressVW, 1, iply), elemid, stress.VW)
                            ElementValue(model, time, FieldVariableNames.PlyVariable(FieldVariableType.StressWU, 1, iply), elemid, stress.WU)
                        End If
                    Next
                Next

                'Element 3D field results...
                If animfile.ElementMass3D.Count > 0 Then
                    ' Same shared "element mass" name as the 1D and 2D blocks.
                    Dim mass3dvar = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable("element mass")
                    For i = 0 To animfile.Elements3D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem3D(i)
                        ElementValue(model, time, mass3dvar, id, animfile.ElementMass3D(i))
                    Next
                End If
                ' The element time step and von Mises scalars map to built-in variables. Other 3D
                ' scalars become user variables under their own names.
                For sIndex = 0 To animfile.ElementScalar3DNames.Length - 1
                    Dim scalarvar As FieldVariableType
                    Select Case animfile.ElementScalar3DNames(sIndex)
                        Case "Element Time Step"
                            scalarvar = FieldVariableType.ElementTimeStep
                        Case "Von Mises"
                            scalarvar = FieldVariableType.StressVonMises
                        Case Else
                            scalarvar = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementScalar3DNames(sIndex))
                    End Select
                    For i = 0 To animfile.Elements3D.GetUpperBound(0)
                        Dim id = animfile.ToUserElem3D(i)
                        ElementValue(model, time, scalarvar, id, animfile.ElementScalar3DValues(sIndex, i))
                    Next
                Next

                For tIndex = 0 To animfile.ElementTensor3DNames.Length - 1
                    Select Case animfile.ElementTensor3DNames(tIndex)
                        ' A tensor named exactly "Stress" fills the built-in stress components
                        ' unchanged.
                        Case "Stress"
                            For i = 0 To animfile.Elements3D.GetUpperBound(0)
                                Dim id = animfile.ToUserElem3D(i)
                                Dim str As Vector6 = animfile.ElementTensor3DValues(tIndex, i)
                                ElementValue(model, time, FieldVariableType.StressXX, id, str.c11)
                                ElementValue(model, time, FieldVariableType.StressYY, id, str.c22)
                                ElementValue(model, time, FieldVariableType.StressZZ, id, str.c33)
                                ElementValue(model, time, FieldVariableType.StressXY, id, str.c12)
                                ElementValue(model, time, FieldVariableType.StressYZ, id, str.c23)
                                ElementValue(model, time, FieldVariableType.StressZX, id, str.c31)
                            Next
                        ' For strain, the three shear terms are doubled, so a tensor c12 of 0.003
                        ' is stored as StrainXY 0.006. The normal terms are copied as they are.
                        Case "Strain"
                            For i = 0 To animfile.Elements3D.GetUpperBound(0)
                                Dim id = animfile.ToUserElem3D(i)
                                Dim st As Vector6 = animfile.ElementTensor3DValues(tIndex, i)
                                ElementValue(model, time, FieldVariableType.StrainXX, id, st.c11)
                                ElementValue(model, time, FieldVariableType.StrainYY, id, st.c22)
                                ElementValue(model, time, FieldVariableType.StrainZZ, id, st.c33)
                                ElementValue(model, time, FieldVariableType.StrainXY, id, st.c12 * 2)
                                ElementValue(model, time, FieldVariableType.StrainYZ, id, st.c23 * 2)
                                ElementValue(model, time, FieldVariableType.StrainZX, id, st.c31 * 2)
                            Next
                        Case Else
                            ' Any other 3D tensor is stored as six user variables suffixed _xx,
                            ' _yy, _zz, _xy, _yz and _zx.
                            Dim v1 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor3DNames(tIndex) & "_xx")
                            Dim v2 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor3DNames(tIndex) & "_yy")
                            Dim v3 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor3DNames(tIndex) & "_zz")
                            Dim v4 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor3DNames(tIndex) & "_xy")
                            Dim v5 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor3DNames(tIndex) & "_yz")
                            Dim v6 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(animfile.ElementTensor3DNames(tIndex) & "_zx")
                            For i = 0 To animfile.Elements3D.GetUpperBound(0)
                                Dim id = animfile.ToUserElem3D(i)
                                ElementValue(model, time, v1, id, animfile.ElementTensor3DValues(tIndex, i).XX)
                                ElementValue(model, time, v2, id, animfile.ElementTensor3DValues(tIndex, i).YY)
                                ElementValue(model, time, v3, id, animfile.ElementTensor3DValues(tIndex, i).ZZ)
                                ElementValue(model, time, v4, id, animfile.ElementTensor3DValues(tIndex, i).XY)
                                ElementValue(model, time, v5, id, animfile.ElementTensor3DValues(tIndex, i).YZ)
                                ElementValue(model, time, v6, id, animfile.ElementTensor3DValues(tIndex, i).ZX)
                            Next
                    End Select
                Next
            End If
        Next
        ' Only diagnostics: the mesh pass did not run in this call, for example because step 0
        ' already existed.
        If Not haveMesh Then
            DebugLog.GetInstance.AppendLine("Solution mesh not encountered in anim files.", DebugLog.LogLevel.Info)
            DebugLog.GetInstance.AppendLine("Time steps read after anim = " & model.TimeSteps.Count, DebugLog.LogLevel.Debug)
        End If

        ' Taken after the frame loop, so it includes steps present before the call as well as
        ' those just read, and it decides how history samples are matched.
        Dim haveTimeSteps = model.TimeSteps.Count > 0
        Dim errorStringTH As String = Nothing
        ' The history file is optional: a Nothing result without a message is skipped quietly, for
        ' example when runName "run" has no "run_0001.thy".
        Dim thyfile As ThReader = ThReader.Read(Path.Combine(directory, runName & "_0001.thy"), errorStringTH)
        If thyfile Is Nothing Then
            If Not String.IsNullOrEmpty(errorStringTH) Then Throw New Exception("Reading .thy file: " & errorStringTH)
        Else
            For i = 0 To thyfile.GlobalVariableTimes.Count - 1
                Dim timeStep As Integer
                Dim time As Double = thyfile.GlobalVariableTimes(i)
                Dim acceptTime As Boolean
                ' With existing steps, a sample is used only if its time equals the nearest step's
                ' native time exactly. With steps at 0.0 and 0.01, a sample at 0.005 is dropped.
                If haveTimeSteps Then
                    timeStep = model.TimeSteps.NearistTimeStep(time)
                    If time = model.TimeSteps.NativeTimeValue(timeStep) Then acceptTime = True Else acceptTime = False
                Else
                    ' With no steps at all, each sample creates the step with its own index and
                    ' records its time there.
                    timeStep = i
                    model.TimeSteps.NativeTimeValue(timeStep) = time
                    acceptTime = True
                End If
                If acceptTime Then
                    For ientry = 0 To thyfile.GlobalVariableIds.Count - 1
                        Dim value As Double = thyfile.GlobalVariableValues(i)(ientry)
                        ' Only global variable ids 1, 2 and 7 are stored, as internal energy,
                        ' kinetic energy and time step. Other ids are ignored.
                        Select Case thyfile.GlobalVariableIds(ientry)
                            Case 1
                                If Not excludeMacros.Contains(FieldVariableType.InternalEnergy) Then model.TimeSteps.FieldVariables(timeStep).GlobalValue(FieldVariableType.InternalEnergy) = value
                            Case 2
                                If Not excludeMacros.Contains(FieldVariableType.KineticEnergy) Then model.TimeSteps.FieldVariables(timeStep).GlobalValue(FieldVariableType.KineticEnergy) = value
                            Case 7
                                If Not excludeMacros.Contains(FieldVariableType.TimeStep) Then
                                    model.TimeSteps.FieldVariables(timeStep).GlobalValue(FieldVariableType.TimeStep) = value
                                End If
                                ' Updated even when the time step variable itself is excluded.
                                ' Samples of 1e-6 then 5e-7 leave 5e-7, unless the caller passed
                                ' something smaller.
                                If Not minTimeStep.HasValue Then minTimeStep = Double.MaxValue
                                minTimeStep = Math.Min(minTimeStep.Value, value)
                            Case Else
                        End Select
                    Next
                End If
            Next
        End If
        If Not haveMesh Then
            DebugLog.GetInstance.AppendLine("Time steps read after .thy = " & model.TimeSteps.Count, DebugLog.LogLevel.Debug)
        End If
    End Sub

    ''' <summary>
    ''' Appends elements until the count reaches elemId, so ids stay contiguous. With 100 elements
    ''' and elemId 103, it adds 101, 102 and 103, but only 103 is given the component here. When
    ''' elemId is already within the count, no element is added and only the component is set.
    ''' </summary>
    Private Shared Sub AddExtraElement(model As ModelData, ByRef extraElementsComponentId As Integer?, elemId As Integer)
        For i = model.NumElements + 1 To elemId
            model.Mesh.AddElement()
        Next
        If Not extraElementsComponentId.HasValue Then extraElementsComponentId = model.Components.Add("Extra_elements")
        model.Element(elemId).ComponentId = extraElementsComponentId.Value
    End Sub

    ''' <summary>
    ''' Writes the same value into entries 1 through the element's Etype, so an element with Etype 2
    ''' gets equal values at entries 1 and 2. Per-node results that differ by node are written
    ''' directly through FieldVariables instead.
    ''' </summary>
    Private Shared Sub ElementValue(model As ModelData, timeStep As Integer, fieldVariableId As FieldVariableType, elemId As Integer, value As Double)
        For ientry = 1 To model.Element(elemId).Etype
            model.TimeSteps.FieldVariables(timeStep).ElementValue(fieldVariableId, elemId, ientry) = value
        Next
    End Sub
End Class
