' Builds parts of a code_aster command file from the model: point-mass cells, linear DOF
' relations, and force and traction loads. Masses are summed per node and sorted into mesh groups,
' one group per distinct mass value. Forces and tractions are turned into per-element or per-node
' factors, grouped by factor or by sampled values, and handed to WriteLoad through WriteBeamLoad;
' shell parts go to WriteShellNodalLoads. The mesh groups, the Sb text buffer, MassNodeIds and the
' headerWritten flag are shared, so the group names and load numbers depend on call order. Each
' loop keeps insertion order so that the output is deterministic.
Option Strict On

Partial Friend Class CommFileBuilder

    Private Function AddMassCells() As PointMassCells

        'Map from node ID to mass
        Dim massByNode As New SortedDictionary(Of Integer, Double)
        ' A SortedDictionary keeps nodes in ascending ID order, so the mass groups below are
        ' numbered by the first node, in ID order, that carries each mass value.
        For Each mass In Model.SelectionProperties.UnsuppressedItems(Of spMass)()
            ' A node listed by several masses, or twice by one mass, gets each share added. For
            ' example 1.5 + 1.5 = 3.0.
            Dim massPerNode = mass.MassPerNode
            For Each nodeId In mass.NodesToApplyTo
                Dim existingMass As Double
                ' TryGetValue resets existingMass to 0 when the node is absent, so the local
                ' declared inside the loop never carries a value over from the previous iteration.
                massByNode.TryGetValue(nodeId, existingMass)
                massByNode(nodeId) = existingMass + massPerNode
            Next
        Next

        ' With no masses, or only masses that sum to zero on every node, no point_mass group is
        ' made and callers get Nothing.
        If Not massByNode.Values.Any(Function(value) value <> 0) Then
            Return Nothing
        End If

        Dim result = New PointMassCells()

        ' Every mass cell joins this common group as well as its own per-value group.
        Dim groupId = Mesh.AddGroup("point_mass")
        result.GroupName = Mesh(groupId)

        ' Keys are compared by exact Double equality, so 2.0 and 2.0000001 get separate groups.
        ' Example: nodes 3→2.0, 5→1.0, 7→2.0 give mass_1 (2.0) holding nodes 3 and 7, and mass_2
        ' (1.0) holding node 5.
        Dim groupIdByMass = New Dictionary(Of Double, Integer)

        For Each nodeMass In massByNode
            ' Nodes whose contributions cancel to zero get no cell.
            If nodeMass.Value <> 0 Then
                'Create a cell for this node.

                Dim massGroupId As Integer
                If Not groupIdByMass.TryGetValue(nodeMass.Value, massGroupId) Then
                    ' Group names count up from mass_1 in order of first appearance.
                    massGroupId = Mesh.AddGroup("mass_" & CStr(groupIdByMass.Count + 1))
                    groupIdByMass.Add(nodeMass.Value, massGroupId)

                    ' Each distinct mass value is recorded once with the name of its group, so the
                    ' writer can assign one mass per group.
                    result.MassGroups.Add(New PointMassGroup With {
                        .GroupName = Mesh(massGroupId), .Mass = nodeMass.Value})
                End If

                'Use the 1-based node ID as the mesh ID.
                Mesh.AddCell(1, {nodeMass.Key}, {groupId, massGroupId})
                ' Records the node so that other code in the class can tell which nodes received a
                ' point-mass cell.
                MassNodeIds.Add(nodeMass.Key)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Exported trusses count as beam nodes here too. The node qualifies if any connected element
    ''' matches.
    ''' </summary>
    Private Function IsBeamNode(nodeId As Integer) As Boolean
        Return Model.ElementsConnectedToNode(nodeId).Any(
                     Function(elemId)
                         Dim element = Model.Element(elemId)
                         Return element.IsBeam() OrElse IsExportedTruss(element)
                     End Function)
    End Function

    Private Function IsSixDofSpringNode(nodeId As Integer) As Boolean
        Return Model.ElementsConnectedToNode(nodeId).Any(Function(elemId) IsExportedSixDofSpring(Model.Element(elemId)))
    End Function

    Private Function IsRotationalSixDofSpringNode(nodeId As Integer) As Boolean
        Return Model.ElementsConnectedToNode(nodeId).Any(Function(elemId) IsRotationalSixDofSpring(Model.Element(elemId)))
    End Function

    Private Function NodeHasRotations(nodeId As Integer) As Boolean
        ' A node has rotational DOFs when it touches a beam or truss, a shell, or a rotational 6
        ' DOF spring, or when it is a reference node.
        Return IsBeamNode(nodeId) OrElse IsShellNode(nodeId) OrElse IsRotationalSixDofSpringNode(nodeId) OrElse ReferenceNodeIds.Contains(nodeId)
    End Function

    Private Function IsShellNode(nodeId As Integer) As Boolean
        Return Model.ElementsConnectedToNode(nodeId).Any(Function(elemId) Model.Element(elemId).IsShell())
    End Function

    Private Function IsTrussNode(nodeId As Integer) As Boolean
        Return Model.ElementsConnectedToNode(nodeId).Any(Function(elemId) IsExportedTruss(Model.Element(elemId)))
    End Function

    Private Function IsSpringNode(nodeId As Integer) As Boolean
        Return Model.ElementsConnectedToNode(nodeId).Any(Function(elemId) IsExportedSpring(Model.Element(elemId)))
    End Function

    ''' <summary>
    ''' Writes one LIAISON_DDL entry per equation, in the form sum(coef × DOF) = 0. The nodeGroups
    ''' dictionary is passed to every SingleNodeGroup call of this load.
    ''' </summary>
    Private Sub WriteLinearRelations(load As MechanicalLoad, ByVal equations As IEnumerable(Of MpcLowLevel), ByVal groupPrefix As String)
        Dim nodeGroups = New Dictionary(Of Integer, String)

        Sb.AppendLine(load.LoadName & " = AFFE_CHAR_MECA(")
        Sb.AppendLine("    MODELE=model,")
        Sb.AppendLine("    LIAISON_DDL=(")

        For Each equation In equations
            Dim groups = New List(Of String)
            ' The condensed term comes first, followed by the retained terms. GROUP_NO, DDL and
            ' COEF_MULT are all built from this one list, so their positions line up term by term.
            Dim terms As New List(Of NodeDofValue) From {equation.CondensedTerm}
            terms.AddRange(equation.RetainedTerms)
            ' Zero coefficients are dropped, so an equation whose terms are all zero is skipped.
            terms.RemoveAll(Function(term) term.Value = 0)

            'Skip equations that have no nonzero terms left.
            If terms.Count = 0 Then
                Continue For
            End If

            For Each term In terms
                groups.Add("'" & SingleNodeGroup(term.NodeId, nodeGroups, groupPrefix) & "'")
            Next

            Sb.AppendLine("        _F(")
            WriteTuple("GROUP_NO", groups, indent:=12)
            WriteTuple("DDL", terms.Select(Function(term) "'" & AsterDofName(term.Dof) & "'"), indent:=12)
            WriteTuple("COEF_MULT", terms.Select(Function(term) AsterNumber(term.Value)), indent:=12)
            ' The right-hand side is always zero.
            Sb.AppendLine("            COEF_IMPO=0.0,")
            Sb.AppendLine("        ),")
        Next

        Sb.AppendLine("    ),")
        Sb.AppendLine(")")
        Sb.AppendLine()
    End Sub

    ''' <summary>
    ''' Writes keyword=( ... ), with at most eight items per line and a trailing comma on each line.
    ''' For example, 10 items give one line of 8 and one line of 2. An empty list gives just the
    ''' opening and closing lines.
    ''' </summary>
    Private Sub WriteTuple(keyword As String, items As IEnumerable(Of String), indent As Integer)
        Dim itemList = items.ToList()
        Dim indentText As String = New String(" "c, indent)
        Sb.AppendLine(indentText & keyword & "=(")

        For iItem = 0 To itemList.Count - 1 Step 8
            Sb.AppendLine(indentText & "    " & String.Join(", ", itemList.Skip(iItem).Take(8)) & ",")
        Next
        Sb.AppendLine(indentText & "),")
    End Sub

    ''' <summary>
    ''' Writes one or more loads per unsuppressed force that has a selection and returns them in
    ''' order. Forces without a selection, and node selections with no nodes, are skipped.
    ''' </summary>
    Private Function WriteForces() As List(Of MechanicalLoad)

        Dim forceLoads As New List(Of MechanicalLoad)
        Dim headerWritten As Boolean = False

        For Each force In Model.SelectionProperties.UnsuppressedItems(Of spForce)()

            Dim selection = force.GetNamedSelection()
            If selection IsNot Nothing Then
                ' The load number comes from how many loads earlier forces produced. A force that
                ' added a beam load plus two shell loads moves the next number up by 3.
                Dim nextLoadNumber = forceLoads.Count + 1
                Dim shellLoadNeeded = False

                Dim forceComponents As MechanicalLoad
                ' Element and face selections go to the beam/truss path. Any other selection is
                ' spread over its nodes.
                If selection.MatchesType(SelectionType.Elements) OrElse selection.MatchesType(SelectionType.Faces) Then
                    forceComponents = WriteBeamForce(force, selection, nextLoadNumber, headerWritten)
                    ' The shell share of an element or face selection is written separately, after
                    ' the beam load, and uses the same load number.
                    shellLoadNeeded = SelectionHasShells(selection)
                Else
                    Dim nodeIds As New List(Of Integer)
                    For Each nodeId In Model.NamedSelections.NodesInSelection(Model, False, selection)
                        nodeIds.Add(CInt(nodeId))
                    Next

                    If nodeIds.Count = 0 Then
                        ' Skipping here also avoids dividing by zero on the next line.
                        Continue For
                    End If

                    ' Each node takes an equal share of the force. For example, 4 nodes each get
                    ' 0.25 of the force vector.
                    Dim factorByNode = 1 / nodeIds.Count
                    forceComponents = WriteNodeLoad(force.DisplayName, nodeIds, force.ForceLoadVector, factorByNode, {"FX", "FY", "FZ"}, "cf_", "force_", "ff_", nextLoadNumber, "# Forces", headerWritten)
                End If

                If forceComponents IsNot Nothing Then
                    forceLoads.Add(forceComponents)
                End If

                ' The shell nodal load uses ShellForceFactors for this selection and no
                ' area-fraction function.
                If shellLoadNeeded Then
                    forceLoads.AddRange(WriteShellNodalLoads(force.DisplayName, force.ForceLoadVector, Sub(loadable, load) AddShellPressureNodalLoadComponent(loadable, load, selection, ShellForceFactors(selection)), Nothing, "csf_", "fsf_", "fshell_", nextLoadNumber, "# Forces", headerWritten))
                End If
            End If
        Next

        Return forceLoads
    End Function

    ''' <summary>
    ''' Turns a force on elements or faces into factors on beam elements (distributed force) and on
    ''' nodes (point forces). It then writes them through WriteBeamLoad with the force name
    ''' prefixes.
    ''' </summary>
    Private Function WriteBeamForce(ByVal force As spForce, ByVal selection As INamedSelection, ByVal loadNumber As Integer, ByRef headerWritten As Boolean) As MechanicalLoad
        Dim factorByElement As New Dictionary(Of Integer, Double)
        Dim elementOrder As New List(Of Integer)

        Dim factorByNode As New Dictionary(Of Integer, Double)
        Dim nodeOrder As New List(Of Integer)

        If selection.MatchesType(SelectionType.Elements) Then
            ' The total includes springs, 6 DOF springs and shells, which get no factor below, so
            ' the truss fractions can sum to less than 1. Trusses of volume 2 and 6 alone give
            ' factors 0.25 and 0.75; a beam takes its force per length, its area over the total.
            Dim totalVolume As Double = 0
            For Each elementId In Model.NamedSelections.ElementsInSelection(Model, False, selection)
                ' Each element is checked before its volume counts. With no volume in total, the
                ' force can't be spread, so an exception is thrown.
                CheckBeamForceElement(force, elementId, True)
                totalVolume += Model.ElementVolume(elementId, Poses(elementId), False)
            Next

            If totalVolume = 0 Then
                Throw New InvalidOperationException("Elements that " & force.DisplayName & " is applied to have no volume.")
            End If

            For Each elementId In Model.NamedSelections.ElementsInSelection(Model, False, selection)
                Dim element = Model.Element(elementId)

                'Exclude springs, 6DOF springs and shells from the factor calculation
                If IsExportedSpring(element) OrElse IsExportedSixDofSpring(element) OrElse element.IsShell() Then
                    Continue For
                End If

                Dim material = element.MaterialNeverNone()
                Dim Volume = Model.ElementVolume(elementId, Poses(elementId), False)

                If IsExportedTruss(element) Then
                    ' Trusses spread their volume fraction over their nodes through
                    ' AddTrussLineFactor instead of getting an element factor.
                    AddTrussLineFactor(elementId, Volume / totalVolume, factorByNode, nodeOrder, Nothing)
                Else
                    ' Here the factor is cross-section / total volume, not a volume fraction, so
                    ' FORCE_POUTRE gets force per length.
                    AddFactor(factorByElement, elementOrder, elementId, material.CalcProp(MaterialProp.CrossSection, False) / totalVolume)
                End If
            Next

        Else
            Dim totalArea As Double = 0
            'Add up the area first.
            For Each aface In Model.NamedSelections.FacesInSelection(selection)
                ' Every face, shells included, must have a nonzero area and adds to the total.
                ' Shells are then skipped below, so they get no factor here; their share is
                ' handled by the shell path in WriteForces.
                CheckBeamForceElement(force, aface.ElemID, False)
                Dim area = Model.Element(aface.ElemID).AreaOfFace(aface.FaceId, Poses(aface.ElemID), Nothing)
                If area = 0 Then
                    Throw New InvalidOperationException("No face area for element " & CStr(aface.ElemID) & ". Set the area and perimeter of its cross-section.")
                End If
                totalArea += area
            Next

            For Each aface In Model.NamedSelections.FacesInSelection(selection)
                Dim elem = Model.Element(aface.ElemID)

                If elem.IsShell() Then
                    Continue For
                End If

                ' A point face, such as a beam end, takes its area fraction as a nodal force on
                ' its first corner node.
                If elem.FaceShape(aface.FaceId) = FaceShapeType.Point Then
                    Dim faceArea = elem.AreaOfFace(aface.FaceId, Poses(aface.ElemID), Nothing)
                    Dim nodeId = elem(elem.FaceCornerNode(1, aface.FaceId))
                    AddFactor(factorByNode, nodeOrder, nodeId, faceArea / totalArea)
                Else
                    Dim material = elem.MaterialNeverNone()
                    Dim crossSectionArea = 0.0

                    ' Elements without a cross-section keep an area of 0, so their factor is 0.
                    If Not ElementMatrices.LineElementHasCrossSection(Model.AnalysisType, material) = 0 Then
                        crossSectionArea = material.CalcProp(MaterialProp.CrossSection, False)
                    End If

                    If IsExportedTruss(elem) Then
                        AddTrussLineFactor(aface.ELemId, crossSectionArea / totalArea, factorByNode, nodeOrder, Nothing)
                    Else
                        AddFactor(factorByElement, elementOrder, aface.ELemId, crossSectionArea / totalArea)
                    End If
                End If
            Next
        End If

        Return WriteBeamLoad(force.DisplayName, force.ForceLoadVector, factorByElement, elementOrder, factorByNode, nodeOrder,
                             "lforce_", "endforce_", "cf_", "ff_", loadNumber, "# Forces", headerWritten)
    End Function

    ''' <summary>
    ''' Groups the element and node factors and registers one mesh group per group. It returns the
    ''' load written by WriteLoad, or Nothing when every group list is empty.
    ''' </summary>
    Private Function WriteBeamLoad(displayName As String, loadVector As LoadVector,
                             ByVal factorByElement As Dictionary(Of Integer, Double), ByVal elementOrder As List(Of Integer),
                             ByVal factorByNode As Dictionary(Of Integer, Double), ByVal nodeOrder As List(Of Integer),
                             ByVal elementGroupPrefix As String, ByVal nodeGroupPrefix As String, ByVal loadPrefix As String, functionPrefix As String,
                             ByVal loadNumber As Integer, ByVal header As String, ByRef headerWritten As Boolean,
                             Optional positionByElement As Dictionary(Of Integer, VectorDouble) = Nothing,
                             Optional positionByNode As Dictionary(Of Integer, VectorDouble) = Nothing) As MechanicalLoad

        Dim groupsOfElements As List(Of BeamLoadGroup)
        Dim groupsOfNodes As List(Of BeamLoadGroup)

        Dim sampledTimes As TimePoints = Nothing
        ' Without positions, the load is taken to depend only on time, so grouping by factor is
        ' enough.
        If positionByElement Is Nothing AndAlso positionByNode Is Nothing Then
            groupsOfElements = GroupByFactor(factorByElement, elementOrder)
            groupsOfNodes = GroupByFactor(factorByNode, nodeOrder)

        Else
            Dim allComponents = LoadComponents(loadVector)
            ' With positions, the components are checked for time dependence, and the times are
            ' sampled at the position of every element and node.
            CheckTimeDependence(displayName, allComponents)

            Dim positions = New List(Of VectorDouble)
            If positionByElement IsNot Nothing Then
                positions.AddRange(elementOrder.Select(Function(elemId) positionByElement(elemId)))
            End If

            If positionByNode IsNot Nothing Then
                positions.AddRange(nodeOrder.Select(Function(nodeId) positionByNode(nodeId)))
            End If

            ' The same sampled times are used for elements and nodes, so their signatures are
            ' comparable.
            sampledTimes = SampledTimePoints(allComponents, positions)

            groupsOfElements = GroupBySampledValues(allComponents, sampledTimes, factorByElement, elementOrder, positionByElement)
            groupsOfNodes = GroupBySampledValues(allComponents, sampledTimes, factorByNode, nodeOrder, positionByNode)
        End If

        'No groups, so nothing needs to be written
        If groupsOfElements.Count = 0 And groupsOfNodes.Count = 0 Then
            Return Nothing
        End If

        ' Element groups carry a distributed beam force and node groups a nodal force, each on a
        ' mesh group named prefix, load number and group number, e.g. "lforce_1_1".
        Dim groupsFunc =
            Function() As List(Of LoadTarget)
                Dim targets As New List(Of LoadTarget)
                For groupNumber = 1 To groupsOfElements.Count
                    ' Element groups are cell groups (GROUP_MA) and node groups are node groups
                    ' (GROUP_NO), matching FORCE_POUTRE and FORCE_NODALE.
                    Dim groupIndex = Mesh.AddGroup(elementGroupPrefix & loadNumber & "_" & groupNumber)
                    For Each elemId In groupsOfElements(groupNumber - 1).Ids
                        Mesh.AddCellToGroups(elemId, groupIndex)
                    Next
                    targets.Add(New LoadTarget With {.Keyword = "FORCE_POUTRE", .GroupKeyword = "GROUP_MA", .GroupName = Mesh(groupIndex),
                                                     .Factor = groupsOfElements(groupNumber - 1).Factor, .Position = groupsOfElements(groupNumber - 1).Position})
                Next
                For groupNumber = 1 To groupsOfNodes.Count
                    Dim groupIndex = Mesh.AddNodeGroup(nodeGroupPrefix & loadNumber & "_" & groupNumber)
                    For Each nodeId In groupsOfNodes(groupNumber - 1).Ids
                        Mesh.AddNodeToGroups(nodeId, groupIndex)
                    Next
                    targets.Add(New LoadTarget With {.Keyword = "FORCE_NODALE", .GroupKeyword = "GROUP_NO", .GroupName = Mesh(groupIndex),
                                                     .Factor = groupsOfNodes(groupNumber - 1).Factor, .Position = groupsOfNodes(groupNumber - 1).Position})
                Next
                Return targets
            End Function
        Return WriteLoad(displayName, loadVector, groupsFunc, {"FX", "FY", "FZ"}, loadPrefix, functionPrefix, loadNumber, header, headerWritten, sampledTimes)
    End Function

    ''' <summary>
    ''' Merges the time points needed at each position. Once the merged set grows past
    ''' MaxSampledTimePoints, it returns a TimePoints built from the time period and that cap
    ''' instead.
    ''' </summary>
    Private Function SampledTimePoints(components As List(Of ILoadComponent), positions As IEnumerable(Of VectorDouble)) As TimePoints

        Dim timePeriod = Model.TimeStepSettings.TimePeriod

        Dim combinedTimes = New TimePoints()
        For Each position In positions

            combinedTimes.Merge(New TimePoints(components, timePeriod, position, 1))
            If combinedTimes.Count > MaxSampledTimePoints Then
                Return New TimePoints(timePeriod, MaxSampledTimePoints)
            End If
        Next

        'If there are no positions, sample the components without a position.
        If combinedTimes.Count = 0 Then
            ' An empty position list still yields time points, from the components sampled without
            ' a position.
            combinedTimes = New TimePoints(components, timePeriod, Nothing, 1)
        End If
        Return combinedTimes
    End Function

    ''' <summary>
    ''' Groups ids whose scaled load values match at every sampled time for every component. Ids
    ''' whose values are all zero are dropped.
    ''' </summary>
    Private Shared Function GroupBySampledValues(ByVal components As List(Of ILoadComponent), ByVal times As TimePoints,
                                ByVal factorById As Dictionary(Of Integer, Double), ByVal order As List(Of Integer), ByVal positionById As Dictionary(Of Integer, VectorDouble)) As List(Of BeamLoadGroup)
        'Creates lists of nodes or elements with the same flux density function
        Dim resultList As New List(Of BeamLoadGroup)
        Dim groupBySignature As New Dictionary(Of String, BeamLoadGroup)

        For Each id In order
            ' The order list drives the loop, so every id in order needs an entry in factorById,
            ' and in positionById when one is given.
            Dim factor = factorById(id)
            Dim position = If(positionById IsNot Nothing, positionById(id), Nothing)

            Dim signature As New List(Of Double)
            For Each component In components
                For Each time As Double In times.GetAsList()
                    ' The signature holds one value per component per time: 3 components × 4 times
                    ' give 12 values.
                    signature.Add(component.NativeValue(time, position) * factor)
                Next
            Next

            ' Use the signature as a string key for the dictionary
            If Not signature.TrueForAll(Function(value) value = 0) Then

                ' Adding 0.0 turns -0.0 into +0.0, so that a -0 and a 0 produce the same key
                ' string.
                Dim sigString As String = String.Join(",", signature.Select(
                            Function(value) AsterNumber(value + 0.0))) 'avoid -0.0
                Dim group As BeamLoadGroup = Nothing
                If Not groupBySignature.TryGetValue(sigString, group) Then
                    ' A group keeps the factor and position of its first id. Later ids with the
                    ' same signature only add their id.
                    group = New BeamLoadGroup With {.Factor = factor, .Position = position}
                    groupBySignature.Add(sigString, group)
                    resultList.Add(group)
                End If
                group.Ids.Add(id)
            End If
        Next
        Return resultList
    End Function

    Private Shared Function LoadComponents(loadVector As LoadVector) As List(Of ILoadComponent)

        Dim result = New List(Of ILoadComponent)

        ' Components are always in X, Y, Z order, which the FX, FY, FZ keyword lists rely on.
        For Each axis In {AxisType.X, AxisType.Y, AxisType.Z}
            result.Add(loadVector(axis))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Writes the loads for each unsuppressed traction. Selections other than faces become shell
    ''' nodal loads only. Face selections are split into beam/truss loads and shell loads.
    ''' </summary>
    Private Function WriteTractions() As List(Of MechanicalLoad)
        Dim tractionLoads As New List(Of MechanicalLoad)

        Dim headerWritten As Boolean = False

        For Each traction In Model.SelectionProperties.UnsuppressedItems(Of spTraction)()

            Dim selection = traction.GetNamedSelection()

            If selection Is Nothing Then
                Continue For
            End If

            ' Both the beam load and the shell loads of one traction use this number.
            Dim nextLoadNumber = tractionLoads.Count + 1

            If selection.MatchesType(SelectionType.Faces) = False Then
                tractionLoads.AddRange(WriteShellNodalLoads(traction.DisplayName, traction.XYZPressureLoad(), Sub(loadable, load) AddShellPressureNodalLoadComponent(loadable, load, selection, Nothing), Function() AreaFractionsFromFaces(selection), "cst_", "fst_", "tshell_", nextLoadNumber, "# Tractions", headerWritten))
                Continue For
            End If

            Dim loadVector = traction.XYZPressureLoad
            ' If any component depends on position, positions are collected for every element and
            ' node, which makes WriteBeamLoad group by sampled values.
            Dim needsPositionFunctions = LoadComponents(loadVector).Exists(Function(component) component.DependsOnPosition())

            Dim factorByElement As New Dictionary(Of Integer, Double)
            Dim elementOrder As New List(Of Integer)

            Dim factorByNode As New Dictionary(Of Integer, Double)
            Dim nodeOrder As New List(Of Integer)

            Dim positionByElement As Dictionary(Of Integer, VectorDouble) = Nothing
            Dim positionByNode As Dictionary(Of Integer, VectorDouble) = Nothing
            If needsPositionFunctions Then
                positionByElement = New Dictionary(Of Integer, VectorDouble)
                positionByNode = New Dictionary(Of Integer, VectorDouble)
            End If

            Dim shellLoadNeeded = False

            For Each aface In Model.NamedSelections.FacesInSelection(selection)
                Dim elem = Model.Element(aface.ElemID)

                If elem.IsShell() Then
                    ' Shell faces are only counted here. They are written afterwards through the
                    ' shell nodal load path.
                    shellLoadNeeded = True
                    Continue For
                End If

                If IsExportedSixDofSpring(elem) Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(traction.DisplayName) & " is applied to a face of 6 DOF spring element " & CStr(aface.ElemID) & ". 6 DOF springs have no cross-section, so their faces have no area for a traction.")
                End If

                If Not elem.IsBeam() AndAlso Not IsExportedTruss(elem) Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(traction.DisplayName) & " is applied to element " & CStr(aface.ElemID) & ", which isn't a beam, truss or shell. Only tractions on the edge and end faces of beams and trusses, and on shell faces and elements, can be exported to code_aster so far.")
                End If

                If elem.FaceShape(aface.FaceId) = FaceShapeType.Point Then
                    Dim faceArea = elem.AreaOfFace(aface.FaceId, Poses(aface.ElemID), Nothing)
                    Dim nodeIndex = elem.FaceCornerNode(1, aface.FaceId)
                    Dim nodeId = elem(nodeIndex)

                    ' Unlike forces, tractions use the raw area as the factor, not a fraction, so
                    ' the load value is scaled by the face area itself.
                    AddFactor(factorByNode, nodeOrder, nodeId, faceArea)
                    If needsPositionFunctions Then
                        ' The node position is the undeformed coordinate of the face's first
                        ' corner node.
                        positionByNode(nodeId) = elem.GetAllCoordinatesNonDeformed(Poses(aface.ElemID))(nodeIndex)
                    End If

                Else
                    Dim material = elem.MaterialNeverNone()
                    Dim crossSectionArea = 0.0

                    ' Line faces use the cross-section area, or 0 when the element has none.
                    If Not ElementMatrices.LineElementHasCrossSection(Model.AnalysisType, material) = 0 Then
                        crossSectionArea = material.CalcProp(MaterialProp.CrossSection, False)
                    End If

                    If IsExportedTruss(elem) Then
                        ' positionByNode is Nothing unless positions are needed, so
                        ' AddTrussLineFactor receives it as is.
                        AddTrussLineFactor(aface.ELemId, crossSectionArea, factorByNode, nodeOrder, positionByNode)

                    Else

                        AddFactor(factorByElement, elementOrder, aface.ELemId, crossSectionArea)
                        If needsPositionFunctions Then
                            ' A beam's position is the midpoint of its undeformed nodes.
                            positionByElement(aface.ELemID) = elem.MidpointOfNodesNonDeformed(Poses(aface.ElemID))
                        End If
                    End If
                End If
            Next

            Dim beamLoad = WriteBeamLoad(traction.DisplayName, loadVector, factorByElement, elementOrder, factorByNode, nodeOrder,
                                         "ltraction_", "endtraction_", "ct_", "ft_", nextLoadNumber, "# Tractions", headerWritten,
                                         positionByElement, positionByNode)
            ' WriteBeamLoad returns Nothing when only shell faces, or only zero-valued groups,
            ' were found.
            If beamLoad IsNot Nothing Then
                tractionLoads.Add(beamLoad)
            End If

            If shellLoadNeeded Then
                tractionLoads.AddRange(WriteShellNodalLoads(traction.DisplayName, loadVector, Sub(loadable, load) AddShellPressureNodalLoadComponent(loadable, load, selection, Nothing), Function() AreaFractionsFromFaces(selection), "cst_", "fst_", "tshell_", nextLoadNumber, "# Tractions", headerWritten))
            End If
        Next

        Return tractionLoads
    End Function

End Class
