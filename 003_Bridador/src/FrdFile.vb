''' <summary>
''' Reads an FRD result file into a new ModelData marked as a CCX solution: node and element
''' definitions become the mesh, and each result block becomes time-step, static, mode-frequency or
''' buckling-factor data. Read makes several passes over one in-memory line array. ReadElements
''' collects element definitions, a node pass adds coordinates, elements are then added through the
''' FRD-to-model node map, a prescan decides how static blocks are stored, and a last pass walks
''' result blocks using ReadUpTo and GetField. The CcxReinterpretations object is shared throughout:
''' it decides which nodes, elements and modes are dropped or redirected, and it receives the
''' FRD-to-model element map. ModeMap numbers modes, FrdToNativeNode reorders element links, and
''' ConvertHexToPyr turns collapsed hexahedra into pyramids.
''' </summary>
Friend Class FrdFile

    ''' <summary>
    ''' Builds the model in a fixed order: nodes, then elements, then the node maps handed to the
    ''' reinterpretations, then results. Each later stage looks up maps filled by the earlier ones.
    ''' When no reinterpretations are passed, a default instance is used, so the rest of the method
    ''' reads its members without null checks.
    ''' </summary>
    Public Shared Function Read(ByVal FileName As String,
                                Optional ByVal reinterpretations As CcxReinterpretations = Nothing) As ModelData

        ' Only the keys of this table are used, through ContainsKey. Nodal values of these stress,
        ' strain and energy variables are rescaled by the gap-element ratio further down. The
        ' Integer values are never read.
        Dim NumFieldsToAverage As Dictionary(Of FieldVariableType, Integer) =
            New Dictionary(Of FieldVariableType, Integer) From {
                {FieldVariableType.StressXX, 0},
                {FieldVariableType.StressYY, 0},
                {FieldVariableType.StressZZ, 0},
                {FieldVariableType.StressXY, 0},
                {FieldVariableType.StressYZ, 0},
                {FieldVariableType.StressZX, 0},
                {FieldVariableType.StrainXX, 0},
                {FieldVariableType.StrainYY, 0},
                {FieldVariableType.StrainZZ, 0},
                {FieldVariableType.StrainXY, 0},
                {FieldVariableType.StrainYZ, 0},
                {FieldVariableType.StrainZX, 0},
                {FieldVariableType.StrainEnergyDensity, 0},
                {FieldVariableType.EquivalentPlasticStrain, 0},
                {FieldVariableType.GreenLagrangeStrainXX, 0},
                {FieldVariableType.GreenLagrangeStrainYY, 0},
                {FieldVariableType.GreenLagrangeStrainZZ, 0},
                {FieldVariableType.GreenLagrangeStrainXY, 0},
                {FieldVariableType.GreenLagrangeStrainYZ, 0},
                {FieldVariableType.GreenLagrangeStrainZX, 0}
            }

        ' Every pass below indexes this same array. Positions handed to ReadUpTo and to the error
        ' messages count lines from 1.
        Dim Lines() As String = ReadAllLinesSharing(FileName).ToArray()

        Dim md As ModelData = New ModelData(False) With {.Solver = SolverType.CCX}

        ' Maps an FRD node number to the model node id returned by AddNode. Element creation and
        ' every nodal result look nodes up here. A lookup of a node that was never added throws
        ' KeyNotFoundException.
        Dim FrdToModelNode As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

        'Preserve FRD node numbers where possible.

        If reinterpretations Is Nothing Then
            reinterpretations = New CcxReinterpretations
        End If

        ' Holds a count of gap elements per FRD node. Nodes absent from it count as zero, because
        ' TryGetValue leaves the default when placing averaged results.
        Dim NumGapUniElementsOnNodes As Dictionary(Of Integer, Integer) =
            If(reinterpretations IsNot Nothing,
               reinterpretations.NumGapUniElementsOnNodes(),
               New Dictionary(Of Integer, Integer))

        ' Counts, for each gap mesh node, the elements that reference it. Only nodes seeded in the
        ' next loop get an entry, so every one of them starts at zero even if no element touches
        ' it.
        Dim NumElementsOnFrdNode As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

        For Each NodeNo As Integer In reinterpretations.GapUniMeshNodes.Values
            NumElementsOnFrdNode(NodeNo) = 0
        Next

        Dim FrdElements As SortedDictionary(Of Integer, FrdElement) = ReadElements(Lines)

        For Each ElementNo As Integer In FrdElements.Keys
            ' Elements whose numbers are keys of GapUniFixedNodes are left out of the count, so a
            ' node used only by them keeps a count of zero.
            If Not reinterpretations.GapUniFixedNodes.ContainsKey(ElementNo) Then
                Dim elt As FrdElement = FrdElements(ElementNo)
                ' EType gives the number of links read for the shape, so only filled link slots
                ' are examined.
                For enodes As Integer = 1 To ElementImplementation.EType(elt.Shape)
                    Dim NodeNo As Integer = elt.FrdNodeLinks0(enodes - 1)
                    ' The IsGapUniMeshNode test keeps the increment to nodes that were seeded
                    ' above.
                    If reinterpretations.IsGapUniMeshNode(NodeNo) Then
                        NumElementsOnFrdNode(NodeNo) = NumElementsOnFrdNode(NodeNo) + 1
                    End If
                Next
            End If
        Next

        Dim UnconnectedFrdNodes As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

        ' Any gap mesh node still at zero becomes unconnected. For example, a gap node referenced
        ' only by excluded elements gets no model node, and all results at it are dropped.
        For Each Id As Integer In NumElementsOnFrdNode.Keys
            If NumElementsOnFrdNode(Id) = 0 Then
                UnconnectedFrdNodes(Id) = 0
            End If
        Next

        ' The UI setting is read once here, so every node in the file follows the same numbering
        ' rule.
        Dim PreserveFrdNodeNumbering As Boolean = UIState.PreserveFrdNodeNumbering

        ' First pass: node coordinate blocks only. Element and result blocks are skipped here.
        For Lineno As Integer = 1 To Lines.Length
            Dim ln As String = Lines(Lineno - 1)

            If ln.StartsWith("    2C") Then

                'Node coordinates.

                Dim nn As Integer = ValInt(GetField(ln, 24, 12, Lines, Lineno)) 'number of nodes to follow

                Dim nf As Integer = ValInt(GetField(ln, 73, 1, Lines, Lineno)) 'node format flag. 0 or 1 = ASCII, 2 or 3 = binary

                ' fw is the width of the node-number field. Each coordinate is always 12
                ' characters wide.
                Dim fw As Integer
                Select Case nf
                    Case 0 : fw = 5
                    Case 1 : fw = 10
                    Case 2, 3 : Throw New System.Exception("Binary format node coordinates are not supported." & ReadFrdLineNoErrorMessage(Lineno))
                    Case Else : Throw New System.Exception("Unrecognized node format indicator """ & nf & "." & ReadFrdLineNoErrorMessage(Lineno))
                End Select

                ' The nn lines after the header are scanned on the assumption of one line per
                ' node. Lines in that range that do not start with " -1" are ignored.
                For Index2 As Integer = Lineno + 1 To Lineno + nn
                    Dim l2 As String = Lines(Index2 - 1)

                    If l2.StartsWith(" -1") Then
                        ' GetField offsets count from zero. With fw = 10, the node number is at
                        ' characters 3 to 12, X at 13 to 24, Y at 25 to 36 and Z at 37 to 48.
                        Dim NodeNo As Integer = ValInt(GetField(l2, 3, fw, Lines, Index2)) 'node number
                        ' Two kinds of node get no model node: fixed nodes that map to a mesh
                        ' node, and unconnected gap nodes. Their results are later redirected to
                        ' the mesh node or dropped.
                        If reinterpretations.MeshNodeOfFixedNode(NodeNo) = 0 And Not UnconnectedFrdNodes.ContainsKey(NodeNo) Then
                            Dim coords As VectorDouble
                            coords.X = ValDbl(GetField(l2, 3 + fw, 12, Lines, Index2))
                            coords.Y = ValDbl(GetField(l2, 3 + fw + 12, 12, Lines, Index2))
                            coords.Z = ValDbl(GetField(l2, 3 + fw + 24, 12, Lines, Index2))
                            ' Both branches record the id that AddNode returns. Later code
                            ' therefore always goes through FrdToModelNode and never assumes the
                            ' FRD number equals the model id.
                            If PreserveFrdNodeNumbering Then
                                FrdToModelNode(NodeNo) = md.AddNode(NodeNo, coords)
                            Else
                                FrdToModelNode(NodeNo) = md.AddNode(coords)
                            End If
                        End If
                    End If
                Next

            End If
        Next

        'Element definitions.

        Dim FrdElementDefinitions As SortedDictionary(Of Integer, FrdElement) = ReadElements(Lines)

        ' Second stage: elements are added in ascending FRD element number, the order of the
        ' SortedDictionary.
        For Each FrdElementNo As Integer In FrdElementDefinitions.Keys
            ' An ignored element never gets a model element id, so its element results are skipped
            ' later by the same IgnoreElement test.
            If reinterpretations.IgnoreElement(FrdElementNo) Then Continue For
            Dim FrdElt As FrdElement = FrdElementDefinitions(FrdElementNo)

            ' A fresh 20-slot buffer is used for each element. Slots beyond the shape's link count
            ' stay zero.
            Dim links(19) As Integer

            For Fn As Integer = 1 To ElementImplementation.EType(FrdElt.Shape)
                ' Every link of a kept element must already be in FrdToModelNode. A fixed or
                ' unconnected node used by a non-ignored element would make this lookup throw.
                links(Fn - 1) = FrdToModelNode(FrdElt.FrdNodeLinks0(Fn - 1))
            Next
            Dim eNo As Integer = md.AddElement(FrdElt.Shape, links)

            ' The reinterpretations' default indexer records the FRD-to-model element id. Element
            ' results read this entry back to find where their values go.
            reinterpretations(FrdElementNo) = eNo
        Next

        md.SetMaxElementNodes()

        ' This map may be Nothing; that case is handled where NoRFNodes is built.
        Dim ModelNodeToFrdNodes As Dictionary(Of Integer, List(Of Integer)) =
            reinterpretations.ModelToFrdNodeMap(FrdElementDefinitions)

        ' This call needs both the node map and the element map, so it must come after nodes and
        ' elements have been added.
        reinterpretations.CreateModelToSolutionNodeIdMap(ModelNodeToFrdNodes, FrdToModelNode)

        'NoRFNodes.

        Dim NoRFNodes As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
        ' NoRFNodes is keyed by FRD node numbers and blocks external-force results at those nodes.
        ' Each key of NoRFNodeIds is looked up in ModelNodeToFrdNodes, so a key missing from that
        ' map throws.
        If ModelNodeToFrdNodes IsNot Nothing Then
            For Each eNo As Integer In reinterpretations.NoRFNodeIds.Keys
                For Each nodeId As Integer In ModelNodeToFrdNodes(eNo)
                    NoRFNodes(nodeId) = 0
                Next
            Next
        ElseIf reinterpretations.NoRFNodeIds.Count > 0 Then
            ' Without a model-to-FRD map, any non-empty NoRFNodeIds blocks external forces at
            ' every FRD node.
            For Each nodeId As Integer In FrdToModelNode.Keys
                NoRFNodes(nodeId) = 0
            Next
        End If


        ' Prescan of all "  100C" headers. It sets HasSetTimeStepTotalTime, which decides whether
        ' blocks with a zero type field are stored as time steps or as plain field variables.
        Dim Index As Integer = 0
        Dim HasSetTimeStepTotalTime As Boolean = False

        While Index < Lines.Length
            Dim l As String = ""

            ' ReadUpTo leaves Index on the matched line, so the next call resumes after it. At end
            ' of file it returns False with Index equal to Lines.Length, which ends the loop.
            If ReadUpTo("  100C", Index, Lines, l) Then
                Dim tt As Double = ValDbl(GetField(l, 12, 12, Lines, Index))
                Dim realPart As Integer = ValInt(GetField(l, 58, 5, Lines, Index))

                ' Example: a file whose only header has time 1.0 and step field 1 leaves the flag
                ' False. Any header with another time or step value sets it for the whole file.
                If tt <> 1 Or realPart <> 1 Then
                    HasSetTimeStepTotalTime = True
                End If
            End If
        End While

        ' One ModeMap serves the whole file, so mode numbers stay stable across all blocks.
        Dim ModeMap As New ModeMap

        Index = 0

        ' The counters and offsets here carry over from block to block. Once an offset becomes -1
        ' it stays -1 for every later block.
        Dim ModeNo As Integer = 0
        Dim BeginNewField As Boolean = True
        Dim TimeStepOffset As Integer = 0
        Dim ModeOffset As Integer = 0

        ' PlotNumber, tt0 and pno1 carry over between blocks, so consecutive data sets at the same
        ' time share one plot number.
        Dim PlotNumber As Integer
        Dim tt0 As Double
        Dim pno1 As Integer


        ' Each pass handles one result block: optional PHID and PMODE lines, the "  100C" header,
        ' the " -4" set header, the " -5" component lines, then one " -1" line per node or element
        ' node.
        Do While Index < Lines.Length

            Dim ln As String

            ' ph is set back to -1 on every pass, so a block without a PHID line is keyed under -1
            ' in ModeMap.
            Dim ph As Integer = -1
            Dim LineNo1 As Integer

            LineNo1 = Index
            ' The search stops at " -4" so that a PHID belonging to a later block is not picked
            ' up. On failure Index is restored, and the " -4" line stays available for the header
            ' search.
            If ReadUpTo("    1PHID", Index, Lines, ln, " -4") Then
                Dim GrpWidth As Integer = ln.Length - 6
                ' The value is read from character 10 onward. GetField starts at character 6, the
                ' "H" of "PHID", and Substring(4) removes "HID" and the character after it.
                Dim ph2 As String = GetField(ln, 6, GrpWidth, Lines, Index).Substring(4)
                ph = ValInt(ph2)
            Else
                Index = LineNo1
            End If

            LineNo1 = Index
            Dim MagFreqNo As Integer = -1
            ' Same bounded search as for PHID. With "PMODE", Substring(4) removes "MODE", so this
            ' value also starts at character 10.
            If ReadUpTo("    1PMODE", Index, Lines, ln, " -4") Then
                Dim GrpWidth As Integer = ln.Length - 6
                Dim pm2 As String = GetField(ln, 6, GrpWidth, Lines, Index).Substring(4)
                MagFreqNo = ValInt(pm2)
            Else
                Index = LineNo1
            End If

            ' If no further header exists, ReadUpTo runs to the end of the array and the loop
            ' exits.
            If ReadUpTo("  100C", Index, Lines, ln) Then
                ' The value read at characters 12 to 23 is stored as a time, frequency or buckling
                ' factor, depending on numEnts.
                Dim tt As Double = ValDbl(GetField(ln, 12, 12, Lines, Index))
                Dim numNodes As Integer = ValInt(GetField(ln, 24, 12, Lines, Index))
                ' numEnts is read from characters 56 and 57. Its value 0, 1, 2 or 4 routes both
                ' the block's tt and its field values further down.
                Dim numEnts As Integer = ValInt(GetField(ln, 56, 2, Lines, Index))

                'Convert from pHID & pMode to ModeNo.
                If MagFreqNo = -1 Then
                    ' Without a PMODE line each block takes the next number, so three such blocks
                    ' become modes 1, 2 and 3.
                    ModeNo += 1
                Else
                    ' ModeMap numbers each new (PHID, PMODE) pair in order of first appearance.
                    ' Example: (0,1)→1, (0,2)→2, (0,1) again→1, (1,1)→3.
                    ModeNo = ModeMap.GetMode(ph, MagFreqNo)
                End If

                Dim SkipMode As Boolean = False
                ' Mode 1 at a zero value is skipped. Setting ModeOffset to -1 then stores later
                ' modes one lower, so mode 2 lands in slot 1.
                If reinterpretations.SkipMode1Zero And ModeNo = 1 And tt = 0.0 Then
                    SkipMode = True
                    ModeOffset = -1
                End If

                Dim realPart As Integer = ValInt(GetField(ln, 58, 5, Lines, Index))

                ' Example: a block at tt = 0.5 with step field 3, followed by another at tt = 0.5
                ' with step field 4, stores both under plot number 3. A new tt, or the first
                ' block, takes the block's own step field.
                If tt = tt0 And Not BeginNewField Then
                    PlotNumber = pno1
                Else
                    PlotNumber = realPart
                    pno1 = PlotNumber
                    tt0 = tt
                End If
                BeginNewField = False

                ' A zero-time block is skipped when there is a contact ramping step.
                ' TimeStepOffset then shifts all later time steps down by one.
                If reinterpretations.HasContactRampingStep And tt = 0.0 Then
                    SkipMode = True
                    TimeStepOffset = -1
                End If

                GetField(ln, 63, 10, Lines, Index)

                ' numPerEnt is the width of the node and element number fields on the " -1" value
                ' lines.
                Dim nf As Integer = ValInt(GetField(ln, 73, 2, Lines, Index))
                Dim numPerEnt As Integer

                Select Case nf
                    Case 0 : numPerEnt = 5
                    Case 1 : numPerEnt = 10
                    Case 2 : Throw New System.Exception("Binary format results are not supported." & ReadFrdLineNoErrorMessage(Index))
                End Select

                ' The " -4" header gives the set name, its component count and the location code
                ' that tells nodal from element data.
                If ReadUpTo(" -4", Index, Lines, ln) Then

                    Dim aname As String = GetField(ln, 5, 8, Lines, Index).Trim 'DISP, STRESS, etc.
                    Dim ncomps As Integer = ValInt(GetField(ln, 13, 5, Lines, Index))
                    Dim numEntities As Integer = 0
                    ' lstr is read from characters 18 to 22. A value of 3 marks element data,
                    ' whose value lines carry an element number before the node number.
                    Dim lstr As Integer = ValInt(GetField(ln, 18, 5, Lines, Index))

                    ' Indexed by present-component count 1 to numEntities; slot 0 is unused.
                    Dim fieldVariableTypes(ncomps) As FieldVariableType
                    Dim ictype As Integer

                    ' One " -5" line is read per component. Each is found by ReadUpTo, which skips
                    ' any other lines in between.
                    For cn As Integer = 1 To ncomps

                        If ReadUpTo(" -5", Index, Lines, ln) Then
                            Dim ty As String = GetField(ln, 5, 8, Lines, Index).Trim
                            ' After the loop, ictype holds the type from the last component line
                            ' read. The rotation conversion below uses that value for every
                            ' entity.
                            ictype = ValInt(GetField(ln, 18, 5, Lines, Index)) '1=scalar, 2=vector, 4=tensor, 12=vector amplitude and phase.
                            Dim ndatatype As Integer = 0
                            Dim linePosICdext As Integer = 33
                            Dim lenndatatype As Integer = 5
                            ' A line too short to hold the field is treated as a present
                            ' component.
                            If ln.Length >= linePosICdext + lenndatatype Then ndatatype = ValInt(GetField(ln, linePosICdext, lenndatatype, Lines, Index)) 'NDATATYPE.

                            ' Only present components consume a value slot. Because numEntities
                            ' counts them, vals and fieldVariableTypes stay aligned.
                            If ndatatype = 0 Then
                                numEntities += 1
                                Dim fieldVar As FieldVariableType = FieldVariableType.None
                                Select Case ictype
                                    Case 1
                                        ' For scalars the set name alone picks the variable. The
                                        ' exceptions are CONTACT and DISP, where the component
                                        ' name decides.
                                        Select Case aname.ToUpper
                                            Case "ENER"
                                                fieldVar = FieldVariableType.StrainEnergyDensity
                                            Case "NDTEMP"
                                                fieldVar = FieldVariableType.Temperature
                                            Case "ELPOT"
                                                fieldVar = FieldVariableType.ElectricPotential
                                            Case "PE"
                                                fieldVar = FieldVariableType.EquivalentPlasticStrain
                                            Case "CONTACT"
                                                Select Case ty
                                                    Case "COPEN"
                                                        fieldVar = FieldVariableType.ContactDisplacementNormal
                                                    Case "CSLIP1"
                                                        fieldVar = FieldVariableType.ContactDisplacementTangential1
                                                    Case "CSLIP2"
                                                        fieldVar = FieldVariableType.ContactDisplacementTangential2
                                                    Case "CPRESS"
                                                        fieldVar = FieldVariableType.ContactPressure
                                                    Case "CSHEAR1"
                                                        fieldVar = FieldVariableType.ContactStressShear1
                                                    Case "CSHEAR2"
                                                        fieldVar = FieldVariableType.ContactStressShear2
                                                End Select
                                            Case "DISP"
                                                Select Case ty
                                                    Case "D4" : fieldVar = FieldVariableType.RotationX
                                                    Case "D5" : fieldVar = FieldVariableType.RotationY
                                                    Case "D6" : fieldVar = FieldVariableType.RotationZ
                                                End Select
                                        End Select
                                    Case 2
                                        ' The vector index at characters 23 to 27 picks the axis.
                                        ' DISP and DISPR map to the same displacement variables.
                                        Dim itmp As Integer = ValInt(GetField(ln, 23, 5, Lines, Index))
                                        Select Case aname.ToUpper
                                            Case "DISP", "DISPR"
                                                If itmp = 1 Then fieldVar = FieldVariableType.DisplacementX
                                                If itmp = 2 Then fieldVar = FieldVariableType.DisplacementY
                                                If itmp = 3 Then fieldVar = FieldVariableType.DisplacementZ
                                            Case "DISPI"
                                                If itmp = 1 Then fieldVar = FieldVariableType.DisplacementXImaginary
                                                If itmp = 2 Then fieldVar = FieldVariableType.DisplacementYImaginary
                                                If itmp = 3 Then fieldVar = FieldVariableType.DisplacementZImaginary
                                            Case "CURR"
                                                If itmp = 1 Then fieldVar = FieldVariableType.CurrentDensityX
                                                If itmp = 2 Then fieldVar = FieldVariableType.CurrentDensityY
                                                If itmp = 3 Then fieldVar = FieldVariableType.CurrentDensityZ
                                            Case "FLUX"
                                                If itmp = 1 Then fieldVar = FieldVariableType.HeatFluxX
                                                If itmp = 2 Then fieldVar = FieldVariableType.HeatFluxY
                                                If itmp = 3 Then fieldVar = FieldVariableType.HeatFluxZ
                                            Case "VELO"
                                                If itmp = 1 Then fieldVar = FieldVariableType.VelocityX
                                                If itmp = 2 Then fieldVar = FieldVariableType.VelocityY
                                                If itmp = 3 Then fieldVar = FieldVariableType.VelocityZ
                                            Case "FORC"
                                                If itmp = 1 Then fieldVar = FieldVariableType.ExternalForceX
                                                If itmp = 2 Then fieldVar = FieldVariableType.ExternalForceY
                                                If itmp = 3 Then fieldVar = FieldVariableType.ExternalForceZ
                                        End Select
                                    Case 4
                                        ' Tensor components carry two indices, read at characters
                                        ' 23 and 28. Symmetric pairs map to one variable; for
                                        ' example, (2,3) and (3,2) both give StressYZ.
                                        Dim i2read As Integer = ValInt(GetField(ln, 23, 5, Lines, Index))
                                        Dim i3read As Integer = ValInt(GetField(ln, 28, 5, Lines, Index))
                                        Select Case aname.ToUpper
                                            Case "STRESS", "STRESSR"

                                                ' With section forces, the STRESS tensor entries are
                                                ' read as section forces, torsion and bending
                                                ' moments. For example, (3,3) gives SectionForceU,
                                                ' and both (1,2) and (2,1) give Torsion.
                                                If reinterpretations.HasSectionForces Then
                                                    If i2read = 1 And i3read = 1 Then fieldVar = FieldVariableType.SectionForceV
                                                    If i2read = 1 And i3read = 2 Then fieldVar = FieldVariableType.Torsion
                                                    If i2read = 1 And i3read = 3 Then fieldVar = FieldVariableType.BendingMomentW
                                                    If i2read = 2 And i3read = 1 Then fieldVar = FieldVariableType.Torsion
                                                    If i2read = 2 And i3read = 2 Then fieldVar = FieldVariableType.SectionForceW
                                                    If i2read = 2 And i3read = 3 Then fieldVar = FieldVariableType.BendingMomentV
                                                    If i2read = 3 And i3read = 1 Then fieldVar = FieldVariableType.BendingMomentW
                                                    If i2read = 3 And i3read = 2 Then fieldVar = FieldVariableType.BendingMomentV
                                                    If i2read = 3 And i3read = 3 Then fieldVar = FieldVariableType.SectionForceU
                                                Else
                                                    If i2read = 1 And i3read = 1 Then fieldVar = FieldVariableType.StressXX
                                                    If i2read = 1 And i3read = 2 Then fieldVar = FieldVariableType.StressXY
                                                    If i2read = 1 And i3read = 3 Then fieldVar = FieldVariableType.StressZX
                                                    If i2read = 2 And i3read = 1 Then fieldVar = FieldVariableType.StressXY
                                                    If i2read = 2 And i3read = 2 Then fieldVar = FieldVariableType.StressYY
                                                    If i2read = 2 And i3read = 3 Then fieldVar = FieldVariableType.StressYZ
                                                    If i2read = 3 And i3read = 1 Then fieldVar = FieldVariableType.StressZX
                                                    If i2read = 3 And i3read = 2 Then fieldVar = FieldVariableType.StressYZ
                                                    If i2read = 3 And i3read = 3 Then fieldVar = FieldVariableType.StressZZ
                                                End If
                                            Case "STRNEG"

                                                ' STRNEG components are stored under PlyVariable
                                                ' with a last argument of -1, and STRPOS with +1.
                                                ' Only the six listed index pairs are mapped; any
                                                ' other pair becomes a user-defined variable.
                                                If i2read = 1 And i3read = 1 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressXX, 1, -1)
                                                If i2read = 2 And i3read = 2 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressYY, 1, -1)
                                                If i2read = 3 And i3read = 3 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressZZ, 1, -1)

                                                If i2read = 1 And i3read = 2 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressXY, 1, -1)
                                                If i2read = 2 And i3read = 3 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressYZ, 1, -1)
                                                If i2read = 3 And i3read = 1 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressZX, 1, -1)

                                            Case "STRPOS"
                                                If i2read = 1 And i3read = 1 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressXX, 1, 1)
                                                If i2read = 2 And i3read = 2 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressYY, 1, 1)
                                                If i2read = 3 And i3read = 3 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressZZ, 1, 1)

                                                If i2read = 1 And i3read = 2 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressXY, 1, 1)
                                                If i2read = 2 And i3read = 3 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressYZ, 1, 1)
                                                If i2read = 3 And i3read = 1 Then fieldVar = FieldVariableNames.PlyVariable(FieldVariableType.StressZX, 1, 1)
                                            Case "TOSTRAIN"
                                                ' The Nonlinear flag switches TOSTRAIN between the
                                                ' Green-Lagrange and the plain strain variables.
                                                ' Only these two variable families are rescaled by
                                                ' NumFieldsToAverage.
                                                If reinterpretations.Nonlinear Then

                                                    If i2read = 1 And i3read = 1 Then fieldVar = FieldVariableType.GreenLagrangeStrainXX
                                                    If i2read = 1 And i3read = 2 Then fieldVar = FieldVariableType.GreenLagrangeStrainXY
                                                    If i2read = 1 And i3read = 3 Then fieldVar = FieldVariableType.GreenLagrangeStrainZX
                                                    If i2read = 2 And i3read = 1 Then fieldVar = FieldVariableType.GreenLagrangeStrainXY
                                                    If i2read = 2 And i3read = 2 Then fieldVar = FieldVariableType.GreenLagrangeStrainYY
                                                    If i2read = 2 And i3read = 3 Then fieldVar = FieldVariableType.GreenLagrangeStrainYZ
                                                    If i2read = 3 And i3read = 1 Then fieldVar = FieldVariableType.GreenLagrangeStrainZX
                                                    If i2read = 3 And i3read = 2 Then fieldVar = FieldVariableType.GreenLagrangeStrainYZ
                                                    If i2read = 3 And i3read = 3 Then fieldVar = FieldVariableType.GreenLagrangeStrainZZ
                                                Else
                                                    If i2read = 1 And i3read = 1 Then fieldVar = FieldVariableType.StrainXX
                                                    If i2read = 1 And i3read = 2 Then fieldVar = FieldVariableType.StrainXY
                                                    If i2read = 1 And i3read = 3 Then fieldVar = FieldVariableType.StrainZX
                                                    If i2read = 2 And i3read = 1 Then fieldVar = FieldVariableType.StrainXY
                                                    If i2read = 2 And i3read = 2 Then fieldVar = FieldVariableType.StrainYY
                                                    If i2read = 2 And i3read = 3 Then fieldVar = FieldVariableType.StrainYZ
                                                    If i2read = 3 And i3read = 1 Then fieldVar = FieldVariableType.StrainZX
                                                    If i2read = 3 And i3read = 2 Then fieldVar = FieldVariableType.StrainYZ
                                                    If i2read = 3 And i3read = 3 Then fieldVar = FieldVariableType.StrainZZ
                                                End If
                                            Case "ZZSTR"

                                                If i2read = 1 And i3read = 1 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressXX
                                                If i2read = 1 And i3read = 2 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressXY
                                                If i2read = 1 And i3read = 3 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressZX
                                                If i2read = 2 And i3read = 1 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressXY
                                                If i2read = 2 And i3read = 2 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressYY
                                                If i2read = 2 And i3read = 3 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressYZ
                                                If i2read = 3 And i3read = 1 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressZX
                                                If i2read = 3 And i3read = 2 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressYZ
                                                If i2read = 3 And i3read = 3 Then fieldVar = FieldVariableType.ZienkiewiczZhuStressZZ

                                            Case "CONTACT"
                                                ' For CONTACT tensors, the diagonal entries give
                                                ' openings and slips, and the off-diagonal entries
                                                ' give pressure and shear.
                                                If i2read = 1 And i3read = 1 Then fieldVar = FieldVariableType.ContactDisplacementNormal
                                                If i2read = 2 And i3read = 2 Then fieldVar = FieldVariableType.ContactDisplacementTangential1
                                                If i2read = 3 And i3read = 3 Then fieldVar = FieldVariableType.ContactDisplacementTangential2
                                                If i2read = 1 And i3read = 2 Then fieldVar = FieldVariableType.ContactPressure
                                                If i2read = 2 And i3read = 3 Then fieldVar = FieldVariableType.ContactStressShear1
                                                If i2read = 3 And i3read = 1 Then fieldVar = FieldVariableType.ContactStressShear2

                                        End Select
                                    Case 12
                                        ' For vector amplitude-and-phase data only the DISP sets
                                        ' are mapped by axis. Every other set falls through to the
                                        ' user-defined path.
                                        Dim itmp As Integer = ValInt(GetField(ln, 23, 5, Lines, Index))
                                        Select Case aname.ToUpper
                                            Case "DISP", "DISPR"
                                                If itmp = 1 Then fieldVar = FieldVariableType.DisplacementX
                                                If itmp = 2 Then fieldVar = FieldVariableType.DisplacementY
                                                If itmp = 3 Then fieldVar = FieldVariableType.DisplacementZ
                                        End Select

                                End Select

                                ' Any component left unmapped gets a user-defined variable named
                                ' from the set and component joined by an underscore; for example,
                                ' set FOO with component BAR gives "FOO_BAR".
                                If fieldVar = FieldVariableType.None Then fieldVar = FieldVariableNames.GetInstance.
                                    AddOrFindUserDefinedVariable(aname & "_" & ty)
                                fieldVariableTypes(numEntities) = fieldVar
                            Else
                                ' Absent components are rejected for vector amplitude-and-phase
                                ' data. For other types they are simply not counted.
                                If ictype = 12 Then
                                    Throw New System.Exception("Entity """ & ty &
                                                """ does not exist. Cannot read vector amplitude and phase data with some entities not present (IEXIST>0)." &
                                                ReadFrdLineNoErrorMessage(Index))
                                End If
                            End If
                        End If
                    Next

                    ' The block's tt is stored according to numEnts. 0 stores a time value only
                    ' when the prescan flag is set, 1 stores a time value, 2 stores a native
                    ' frequency and 4 stores a buckling factor. Any other value stores nothing.
                    If Not SkipMode Then
                        Select Case numEnts
                            Case 0
                                If HasSetTimeStepTotalTime Then
                                    md.TimeSteps.NativeTimeValue(PlotNumber + TimeStepOffset) = tt
                                End If
                            Case 1
                                md.TimeSteps.NativeTimeValue(PlotNumber + TimeStepOffset) = tt
                            Case 2
                                md.Modes.NativeFrequency(ModeNo + ModeOffset) = tt
                            Case 4
                                md.Modes.BucklingFactor(ModeNo + ModeOffset) = tt
                        End Select
                    End If

                    ' Element data also sets md.Femaster, which stays True for the rest of the
                    ' read.
                    Dim IsElementData As Boolean = lstr = 3
                    If IsElementData Then md.Femaster = True
                    ' Example with numPerEnt = 10: nodal values start at character 13. Element
                    ' lines carry the element number at 3 to 12 and the node at 13 to 22, so their
                    ' values start at 23, then 35, 47 and so on.
                    Dim FirstColumn As Integer = 3 + numPerEnt
                    If IsElementData Then FirstColumn += numPerEnt

                    ' numNodes value lines are read. ReadUpTo skips any line that does not start
                    ' with " -1".
                    For NodeLineNo As Integer = 1 To numNodes
                        If ReadUpTo(" -1", Index, Lines, ln) Then
                            Dim ElementNo As Integer = 0
                            Dim NodeNo As Integer
                            If IsElementData Then
                                'Element data.
                                ElementNo = ValInt(GetField(ln, 3, numPerEnt, Lines, Index))
                                NodeNo = ValInt(GetField(ln, 3 + numPerEnt, numPerEnt, Lines, Index))
                            Else
                                'Nodal data.
                                NodeNo = ValInt(GetField(ln, 3, numPerEnt, Lines, Index))
                            End If

                            ' Same exclusion rule as in the node pass: fixed nodes mapped to a
                            ' mesh node and unconnected gap nodes are not treated as nodal
                            ' targets.
                            Dim IsNodal As Boolean = reinterpretations.MeshNodeOfFixedNode(NodeNo) = 0 _
                                                 And Not UnconnectedFrdNodes.ContainsKey(NodeNo)

                            ' The array is sized so that entities can be indexed from 1; slot 0 is
                            ' never filled.
                            Dim vals() As Double = New Double(numEntities) {}
                            ' Six values fit on each line. Example: 7 entities read 6 values from
                            ' the first line, then one " -2" continuation line supplies value 7 at
                            ' FirstColumn.
                            For Index1 As Integer = 0 To (numEntities - 1) \ 6
                                For TempDOF As Integer = 1 To Math.Min(numEntities - Index1 * 6, 6)
                                    Dim jj As Integer = Index1 * 6 + TempDOF
                                    vals(jj) = ValDbl(GetField(ln, FirstColumn + 12 * (TempDOF - 1),
                                                               12, Lines, Index))
                                Next
                                If Index1 < (numEntities - 1) \ 6 Then
                                    ' The search stops at the next " -1" line, so a missing
                                    ' continuation raises an error instead of taking another
                                    ' node's line.
                                    If Not ReadUpTo(" -2", Index, Lines, ln, " -1") Then _
                                        Throw New System.Exception(
                                            "Expected continuation line not found for data set name """ & aname &
                                            """ with " & numEntities & " entities on node " & NodeNo & "." &
                                            ReadFrdLineNoErrorMessage(Index))
                                End If
                            Next

                            Dim ModelElementId, ModelNodeId As Integer
                            ModelElementId = 0
                            ModelNodeId = 0

                            ' The FRD node is looked up within its element to find its local
                            ' position. The values are stored per element and local node, not per
                            ' global node.
                            If IsElementData AndAlso
                               Not reinterpretations.IgnoreElement(ElementNo) AndAlso
                               FrdElementDefinitions.ContainsKey(ElementNo) Then
                                Dim Elt As FrdFile.FrdElement = FrdElementDefinitions(ElementNo)
                                For n As Integer = 1 To ElementImplementation.EType(Elt.Shape)
                                    ' Link counts from 1 over the links already reordered by
                                    ' FrdToNativeNode. Example: in a TRI6 element whose third FRD
                                    ' link is node 88, node 88 is found at native position 5.
                                    If Elt.Link(n) = NodeNo Then
                                        ModelNodeId = n
                                        Exit For
                                    End If
                                Next

                                ' If the node is not part of the element, ModelElementId stays 0
                                ' and that line's values are dropped.
                                If ModelNodeId > 0 Then ModelElementId = reinterpretations(ElementNo)
                            End If

                            For Index1 As Integer = 1 To numEntities
                                Dim ModelNodeId1 As Integer = 0
                                Dim Val1 As Double = vals(Index1)
                                ' For vector amplitude-and-phase data, entities from the fourth
                                ' onward are multiplied by π/180; for example, 90 becomes about
                                ' 1.5708. The test uses ictype from the last component line read.
                                Dim fv As FieldVariableType = fieldVariableTypes(Index1)

                                'If it is a rotation:
                                If ictype = 12 And Index1 >= 4 Then Val1 *= Math.PI / 180
                                ' Shear strains are doubled from tensor to engineering form; for
                                ' example, an XY value of 0.001 is stored as 0.002.
                                If fv = FieldVariableType.StrainXY Or fv = FieldVariableType.StrainYZ Or
                                   fv = FieldVariableType.StrainZX Or
                                   fv = FieldVariableType.GreenLagrangeStrainXY Or
                                   fv = FieldVariableType.GreenLagrangeStrainYZ Or
                                   fv = FieldVariableType.GreenLagrangeStrainZX Then
                                    Val1 *= 2
                                End If
                                If IsElementData Then
                                    'This is element data.
                                    If Not SkipMode And ModelElementId > 0 Then
                                        Dim fv2 = fv
                                        ' On shell elements the six stress components are stored
                                        ' under the variable that PlyVariable(fv, 1, 0) returns,
                                        ' not under the plain stress variable.
                                        If (fv = FieldVariableType.StressXX Or fv = FieldVariableType.StressYY Or
                                            fv = FieldVariableType.StressZZ Or fv = FieldVariableType.StressXY Or
                                            fv = FieldVariableType.StressYZ Or fv = FieldVariableType.StressZX) AndAlso
                                           md.Element(ModelElementId).IsShell() Then fv2 = FieldVariableNames.PlyVariable(fv, 1, 0)
                                        ' And binds tighter than Or, so this reads as (numEnts = 0
                                        ' And the prescan flag) Or numEnts = 1. Both cases store
                                        ' into time steps.
                                        If numEnts = 0 And HasSetTimeStepTotalTime Or numEnts = 1 Then
                                            md.TimeSteps.ElementValue(PlotNumber + TimeStepOffset, fv2, ModelElementId, ModelNodeId) = Val1
                                        Else
                                            If numEnts = 0 Then
                                                md.FieldVariables.ElementValue(fv2, ModelElementId, ModelNodeId) = Val1
                                            Else
                                                If numEnts = 2 Or numEnts = 4 Then
                                                    md.Modes.FieldVariables(ModeNo + ModeOffset).ElementValue(fv2, ModelElementId, ModelNodeId) = Val1
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    'This is node data.
                                    If IsNodal Then
                                        ' This lookup needs the node to have been added in the
                                        ' node pass. IsNodal has already excluded fixed and
                                        ' unconnected nodes.
                                        ModelNodeId1 = FrdToModelNode(NodeNo)

                                        ' Section-force values are kept only at nodes where every
                                        ' connected element is a line element.
                                        If reinterpretations.HasSectionForces AndAlso
                                           (fv = FieldVariableType.SectionForceU Or
                                            fv = FieldVariableType.SectionForceV Or
                                            fv = FieldVariableType.SectionForceW Or
                                            fv = FieldVariableType.Torsion Or
                                            fv = FieldVariableType.BendingMomentV Or
                                            fv = FieldVariableType.BendingMomentW) Then
                                            Dim lineconnected As Boolean = False
                                            Dim shellconnected As Boolean = False
                                            For Each ElemtId As Integer In md.Mesh.ElementsConnectedToNode(ModelNodeId1)
                                                If md.Element(ElemtId).IsLine() Then
                                                    lineconnected = True
                                                Else
                                                    shellconnected = True
                                                End If
                                            Next
                                            ' Example: a node shared by a beam and a shell, or a
                                            ' node with no line element at all, gets NoValue.
                                            If (Not lineconnected) Or shellconnected Then Val1 = NoValue
                                        End If

                                        ' The listed fields are scaled by (connected + gap) /
                                        ' connected. Example: a node with 3 connected elements and
                                        ' 1 gap element has its value multiplied by 4/3. The test
                                        ' for more than zero connected elements avoids a division
                                        ' by zero.
                                        If NumFieldsToAverage.ContainsKey(fv) Then
                                            Dim NumNodesConnected As Integer =
                                                md.Mesh.ElementsConnectedToNode(ModelNodeId1).Count
                                            If NumNodesConnected > 0 Then
                                                Dim NumGapUniElements As Integer
                                                NumGapUniElementsOnNodes.TryGetValue(NodeNo, NumGapUniElements)
                                                Val1 *= (NumNodesConnected +
                                                         NumGapUniElements) / NumNodesConnected
                                            End If
                                        End If
                                    End If

                                    Dim ExtraNodeToAverage As Boolean = False

                                    ' External forces at a fixed node are moved to its mesh node,
                                    ' when that mesh node exists and is connected. A non-zero
                                    ' result from MeshNodeOfFixedNode selects the target.
                                    If fv = FieldVariableType.ExternalForceX Or
                                       fv = FieldVariableType.ExternalForceY Or
                                       fv = FieldVariableType.ExternalForceZ Then
                                        Dim MeshNodeNo As Integer = reinterpretations.MeshNodeOfFixedNode(NodeNo)
                                        If Not UnconnectedFrdNodes.ContainsKey(MeshNodeNo) AndAlso
                                           MeshNodeNo > 0 Then
                                            ModelNodeId1 = FrdToModelNode(MeshNodeNo)
                                            ExtraNodeToAverage = True
                                        End If

                                        ' FRD nodes in NoRFNodes get no external-force value, even
                                        ' after being redirected.
                                        If NoRFNodes.ContainsKey(NodeNo) Then ModelNodeId1 = 0

                                    End If

                                    ' Results at unconnected gap nodes are always discarded.
                                    If UnconnectedFrdNodes.ContainsKey(NodeNo) Then ModelNodeId1 = 0

                                    If Not SkipMode And ModelNodeId1 > 0 Then
                                        ' Redirected forces are added with += so that
                                        ' contributions from several fixed nodes sharing one mesh
                                        ' node sum together. All other values overwrite.
                                        If ExtraNodeToAverage Then
                                            If numEnts = 0 And HasSetTimeStepTotalTime Or numEnts = 1 Then
                                                md.TimeSteps(PlotNumber + TimeStepOffset, fv, ModelNodeId1) += Val1
                                            Else
                                                If numEnts = 0 Then
                                                    md.FieldVariables.NodeValue(fv, ModelNodeId1) += Val1
                                                Else
                                                    If numEnts = 2 Or numEnts = 4 Then
                                                        md.Modes(ModeNo + ModeOffset, fv, ModelNodeId1) += Val1
                                                    End If
                                                End If
                                            End If
                                        Else
                                            If numEnts = 0 And HasSetTimeStepTotalTime Or numEnts = 1 Then
                                                md.TimeSteps(PlotNumber + TimeStepOffset, fv, ModelNodeId1) = Val1
                                            Else
                                                If numEnts = 0 Then
                                                    md.FieldVariables.NodeValue(fv, ModelNodeId1) = Val1
                                                Else
                                                    If numEnts = 2 Or numEnts = 4 Then
                                                        md.Modes(ModeNo + ModeOffset, fv, ModelNodeId1) = Val1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Loop

        Return md
    End Function

    ''' <summary>
    ''' Scans for the first "    3C" block and returns its elements keyed by FRD element number.
    ''' Links are stored in native node order, and collapsed hexahedra are already converted to
    ''' pyramids.
    ''' </summary>
    Private Shared Function ReadElements(ByVal lines() As String) As SortedDictionary(Of Integer, FrdElement)
        Dim FrdElements As SortedDictionary(Of Integer, FrdElement) = New SortedDictionary(Of Integer, FrdElement)

        ' One link buffer is reused for every element. FrdElement clones it, so elements stored
        ' earlier are unaffected by later writes.
        Dim links(19) As Integer

        'Element definitions.
        For Lineno As Integer = 1 To lines.Length
            Dim ln As String = lines(Lineno - 1)
            If ln.StartsWith("    3C") Then

                Dim ne As Integer = ValInt(GetField(ln, 24, 12, lines, Lineno))  'number of elements to follow
                Dim enf As Integer = ValInt(GetField(ln, 73, 1, lines, Lineno)) 'element format flag. 0 or 1 = ASCII, 2 = binary

                Dim fw As Integer
                Dim ln2 As Integer 'number of links on each line
                ' fw is the width of each field, and ln2 is the number of links that fit on one
                ' link line: 15 five-wide fields or 10 ten-wide fields.
                Select Case enf
                    Case 0
                        fw = 5
                        ln2 = 15
                    Case 1
                        fw = 10
                        ln2 = 10
                    Case 2
                        Throw New System.Exception(
                            "Binary format element definitions are not supported." & ReadFrdLineNoErrorMessage(Lineno))
                    Case Else
                        Throw New System.Exception("Unrecognized element definition format indicator """ & enf & "." &
                                                   ReadFrdLineNoErrorMessage(Lineno))
                End Select

                ' Index counts from 1, like Lineno, so lines(Index - 1) is the current line.
                Dim Index As Integer = Lineno


                Do
                    Index += 1
                    Dim ln1 As String = lines(Index - 1)
                    If ln1.StartsWith(" -1") Then
                        ' Each header holds the element number, followed by the shape type, group
                        ' and material in 5-wide fields.
                        Dim ElementNo As Integer = ValInt(GetField(ln1, 3, fw, lines, Index)) 'element number
                        Dim elType As Integer = ValInt(GetField(ln1, 3 + fw, 5, lines, Index)) 'shape type
                        Dim ngroup As Integer = ValInt(GetField(ln1, 3 + fw + 5, 5, lines, Index))
                        Dim nmate As Integer = ValInt(GetField(ln1, 3 + fw + 10, 5, lines, Index))


                        Dim Shape As ShapeType

                        ' Type 4 maps to ShapeType.MaxShape, which ConvertHexToPyr handles
                        ' alongside HEX8. Any type not listed raises an error naming its line.
                        Select Case elType
                            Case 1 : Shape = ShapeType.HEX8
                            Case 2 : Shape = ShapeType.WEDGE6
                            Case 3 : Shape = ShapeType.TET4
                            Case 4 : Shape = ShapeType.MaxShape
                            Case 5 : Shape = ShapeType.WEDGE15
                            Case 6 : Shape = ShapeType.TET10
                            Case 7 : Shape = ShapeType.TRI3
                            Case 8 : Shape = ShapeType.TRI6
                            Case 9 : Shape = ShapeType.QUAD4
                            Case 10 : Shape = ShapeType.QUAD8
                            Case 11 : Shape = ShapeType.LINE2
                            Case 12 : Shape = ShapeType.LINE3
                            Case 15 : Shape = ShapeType.PYR5
                            Case 16 : Shape = ShapeType.PYR13
                            Case Else : Throw New System.Exception(
                                "Unknown element type " & elType & "." & ReadFrdLineNoErrorMessage(Index))
                        End Select


                        'Grab links on first line.
                        Index += 1
                        Dim ln2b As String = lines(Index - 1)
                        ' Each FRD link position is written to the slot FrdToNativeNode gives.
                        ' Example: for TRI6, FRD link 2 goes into slot 3 (index 2).
                        For Fn As Integer = 1 To Math.Min(ln2, ElementImplementation.EType(Shape))
                            links(FrdToNativeNode(Shape, Fn) - 1) = ValInt(GetField(ln2b, 3 + (Fn - 1) * fw, fw, lines, Index))
                        Next
                        ' Grab any links on the second line.
                        If ElementImplementation.EType(Shape) > ln2 Then
                            ' Only one continuation line is read. Example with ln2 = 10: a shape
                            ' with 12 links takes links 11 and 12 from this line at characters 3
                            ' and 13.
                            Index += 1
                            ln2b = lines(Index - 1)
                            For Fn As Integer = ln2 + 1 To ElementImplementation.EType(Shape)
                                links(FrdToNativeNode(Shape, Fn) - 1) = ValInt(GetField(ln2b, 3 + (Fn - ln2 - 1) * fw, fw, lines, Index))
                            Next
                        End If

                        ' This call may replace both the shape and the buffer reference, which is
                        ' why links is passed ByRef.
                        ConvertHexToPyr(Shape, links)

                        ' A repeated element number overwrites the earlier definition.
                        FrdElements(ElementNo) = New FrdElement(Shape, links)
                    ElseIf ln1.StartsWith(" -3") Then
                        ' Exit For leaves the outer line scan too, so reading stops at the first
                        ' block's " -3" terminator.
                        Exit For
                    End If
                Loop Until Index > lines.Length
            End If
        Next
        Return FrdElements
    End Function

    ''' <summary>
    ''' A hexahedron is turned into a pyramid when its last four corner links are equal and the
    ''' first corner differs from the other four base links. For MaxShape the mid-side links 8 to 15
    ''' are carried into slots 5 to 12.
    ''' </summary>
    Private Shared Sub ConvertHexToPyr(ByRef shape As ShapeType, ByRef links() As Integer)
        'Convert a degenerate hex element to a pyramid.

        If (shape = ShapeType.HEX8 Or shape = ShapeType.MaxShape) AndAlso
           (links(4) = links(5) And links(4) = links(6) And links(4) = links(7)) AndAlso
           (links(0) <> links(1) And links(0) <> links(2) And links(0) <> links(3) And links(0) <> links(4)) Then

            ' Example: HEX8 links (10,11,12,13,20,20,20,20) become PYR5 links (10,11,12,13,20).
            ' Slots from 5 up stay zero.
            Dim links2(19) As Integer
            links2(0) = links(0)
            links2(1) = links(1)
            links2(2) = links(2)
            links2(3) = links(3)
            links2(4) = links(4)

            If shape = ShapeType.MaxShape Then
                shape = ShapeType.PYR13
                links2(5) = links(8)
                links2(6) = links(9)
                links2(7) = links(10)
                links2(8) = links(11)
                links2(9) = links(12)
                links2(10) = links(13)
                links2(11) = links(14)
                links2(12) = links(15)
            Else
                shape = ShapeType.PYR5
            End If

            'Convert into pyramid and finish.
            links = links2
        End If
    End Sub

    ''' <summary>
    ''' Returns length characters from a zero-based position. A line too short for the field raises
    ''' an error that shows the 1-based column and the nearby lines. Example: GetField(ln, 73, 1) on
    ''' a 72-character line reports column 74.
    ''' </summary>
    Private Shared Function GetField(ByVal line As String, ByVal position As Integer, ByVal length As Integer,
                                     ByVal lines() As String, ByVal lineNo As Integer) As String
        Try
            Return line.Substring(position, length)
        Catch ex As ArgumentOutOfRangeException
            Dim context As String = ""
            ' Gathers up to ten nearby lines from the array for the message. Indexes outside the
            ' array are skipped.
            For i As Integer = lineNo - 9 To lineNo
                If i > 0 AndAlso i < lines.Length Then
                    context &= lines(i) & vbCrLf
                End If
            Next
            Throw New System.Exception("Field of length " & length & " missing at column " & position + 1 & " of line" & vbCrLf &
                                        vbCrLf & line & vbCrLf & vbCrLf & "Context:" & vbCrLf & vbCrLf & context)
        End Try
    End Function

    ''' <summary>
    ''' Advances lineNo one line at a time and stops on the first line starting with key, leaving
    ''' lineNo on that line counted from 1. If a line starting with stopAtKey comes first, it
    ''' returns False with lineNo on that line. Otherwise it reaches the end of the array and
    ''' returns False.
    ''' </summary>
    Private Shared Function ReadUpTo(ByVal key As String, ByRef lineNo As Integer, ByVal lines() As String,
                                     ByRef line As String, Optional stopAtKey As String = Nothing) As Boolean
        While lineNo < lines.Length
            lineNo += 1
            line = lines(lineNo - 1)
            If line.StartsWith(key, StringComparison.Ordinal) Then
                Return True
            ElseIf stopAtKey IsNot Nothing AndAlso line.StartsWith(stopAtKey, StringComparison.Ordinal) Then
                Return False
            End If
        End While
        Return False
    End Function

    ''' <summary>
    ''' Gives each distinct (PHID, PMODE) pair a sequential mode number from 1, in order of first
    ''' request.
    ''' </summary>
    Private Class ModeMap
        Public Sub New()
        End Sub

        Private Phids As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
        Private MaxModeNo As Integer = 0

        ''' <summary>
        ''' The first call for a pair takes MaxModeNo + 1. Any repeat returns the same number, so
        ''' repeated data sets for one mode land in the same slot.
        ''' </summary>
        Public Function GetMode(ByVal pHid As Integer, ByVal pMode As Integer) As Integer
            If Not Phids.ContainsKey(pHid) Then
                Phids(pHid) = New Dictionary(Of Integer, Integer)
            End If

            If Not Phids(pHid).ContainsKey(pMode) Then
                MaxModeNo += 1
                Phids(pHid)(pMode) = MaxModeNo
            End If

            Return Phids(pHid)(pMode)
        End Function
    End Class

    ''' <summary>
    ''' Holds one element's shape and its FRD node numbers in native link order, stored from index
    ''' 0.
    ''' </summary>
    Structure FrdElement

        Sub New(shape As ShapeType, frdNodeLinks0() As Integer)
            Me.Shape = shape
            ' Cloning keeps this element independent of the link buffer that ReadElements reuses.
            Me.FrdNodeLinks0 = CType(frdNodeLinks0.Clone, Integer())
        End Sub

        ''' <summary>
        ''' localNode counts from 1, so Link(1) is FrdNodeLinks0(0).
        ''' </summary>
        Function Link(localNode As Integer) As Integer
            Return FrdNodeLinks0(localNode - 1)
        End Function

        Public ReadOnly Shape As ShapeType
        Public ReadOnly FrdNodeLinks0() As Integer
    End Structure

    ''' <summary>
    ''' Gives the native slot, counted from 1, for an FRD link position. Only LINE3, TRI6 and QUAD8
    ''' are reordered; every other listed shape keeps its order.
    ''' </summary>
    Private Shared Function FrdToNativeNode(ByVal shape As ShapeType, ByVal localNode As Integer) As Integer

        Select Case shape
            Case ShapeType.LINE2
                Return localNode
            Case ShapeType.LINE3
                ' LINE3: FRD positions 2 and 3 swap, so FRD order (a,b,c) is stored as (a,c,b).
                Select Case localNode
                    Case 1
                        Return 1
                    Case 2
                        Return 3
                    Case 3
                        Return 2
                End Select
            Case ShapeType.TRI3
                Return localNode
            Case ShapeType.TRI6
                ' TRI6: FRD positions 1, 2 and 3 go to slots 1, 3 and 5, and positions 4, 5 and 6
                ' to slots 2, 4 and 6. FRD order (a,b,c,d,e,f) is stored as (a,d,b,e,c,f).
                Select Case localNode
                    Case 1
                        Return 1
                    Case 2
                        Return 3
                    Case 3
                        Return 5
                    Case 4
                        Return 2
                    Case 5
                        Return 4
                    Case 6
                        Return 6
                End Select
            Case ShapeType.QUAD4
                Return localNode
            Case ShapeType.QUAD8
                ' QUAD8: FRD positions 1 to 4 go to the odd slots 1, 3, 5 and 7, and positions 5
                ' to 8 to the even slots 2, 4, 6 and 8.
                Select Case localNode
                    Case 1
                        Return 1
                    Case 2
                        Return 3
                    Case 3
                        Return 5
                    Case 4
                        Return 7
                    Case 5
                        Return 2
                    Case 6
                        Return 4
                    Case 7
                        Return 6
                    Case 8
                        Return 8
                End Select
            Case ShapeType.TET4
                Return localNode
            Case ShapeType.PYR5
                Return localNode
            Case ShapeType.WEDGE6
                Return localNode
            Case ShapeType.HEX8
                Return localNode
            Case ShapeType.TET10
                Return localNode
            Case ShapeType.PYR13
                Return localNode
            Case ShapeType.WEDGE15
                Return localNode
            Case ShapeType.MaxShape
                Return localNode
        End Select
    End Function

    ''' <summary>
    ''' Callers pass line positions counted from 1, so the message names the line as a reader would
    ''' count it.
    ''' </summary>
    Private Shared Function ReadFrdLineNoErrorMessage(ByVal lineNo As Integer) As String
        Return " Line " & lineNo & "."
    End Function

End Class
