' Writes the code_aster load commands for pressures, line pressures and gravity into the shared
' text buffer Sb, and returns MechanicalLoad records that pair each written load name with the
' time function that scales it. Each writer walks the unsuppressed items of one kind, rejects
' cases that can't be exported, and skips loads that are zero at every time point. It writes a
' section header only before its first real command. Element or node groups are registered in Mesh
' before any command refers to them by name. A constant load uses ConstantLoadFunction(), while a
' time-varying one is written through WriteTimeFunction before the AFFE_CHAR_MECA command that
' uses it. Line pressures on shells go through WriteShellNodalLoads and WriteShellNodalLoad, which
' turn the load into nodal forces and group nodes that carry identical forces.
Option Strict On

Imports System.Text
Imports GMathLibrary
Imports Bridador.EmbeddedData

Partial Friend Class CommFileBuilder

    ''' <summary>
    ''' Builds one PRES_REP load per non-zero uniform pressure on shell surface faces and returns
    ''' the loads in writing order. A pressure with no named selection, or with no faces, adds
    ''' nothing. A pressure that depends on position, or that touches a non-shell element or a shell
    ''' edge face, aborts the whole export with an exception.
    ''' </summary>
    Private Function WritePressures() As List(Of MechanicalLoad)
        Dim loads As New List(Of MechanicalLoad)
        Dim writtenHeader As Boolean = False
        For Each pressure In Model.SelectionProperties.UnsuppressedItems(Of spPressure)()
            Dim selection = pressure.GetNamedSelection
            If selection Is Nothing Then Continue For
            Dim loadComponent = pressure.NormalPressureLoad.Component
            CheckTimeDependence(pressure.DisplayName, {loadComponent})
            If loadComponent.DependsOnPosition Then
                Throw New InvalidOperationException(CommonUtilities.Capitalize(pressure.DisplayName) & " depends on position. Only uniform pressures can be exported to code_aster so far.")
            End If

            ' Get lists of faces of shell elements for each face type.
            Dim topFaces = New List(Of Integer)
            Dim bottomFaces = New List(Of Integer)
            ' Faces are split by face number: 5 goes to the top list and 6 to the bottom list.
            ' Each element is listed once per side, so a face that appears twice in the selection
            ' doesn't put a duplicate cell in the group.
            For Each face In Model.NamedSelections.FacesInSelection(selection)
                If Not Model.Element(face.ElemID).IsShell Then Throw New InvalidOperationException(CommonUtilities.Capitalize(pressure.DisplayName) & " is applied to element " & face.ElemID & ", which isn't a shell. Only pressures on the surface faces of shells can be exported to code_aster so far.")
                Select Case face.FaceID
                    Case 5
                        If Not topFaces.Contains(face.ElemID) Then topFaces.Add(face.ElemID)
                    Case 6
                        If Not bottomFaces.Contains(face.ElemID) Then bottomFaces.Add(face.ElemID)
                    Case Else
                        Throw New InvalidOperationException(CommonUtilities.Capitalize(pressure.DisplayName) & " is applied to an edge face of shell element " & face.ElemID & ". Only pressures on the surface faces of shells can be exported to code_aster so far.")
                End Select
            Next
            If topFaces.Count = 0 And bottomFaces.Count = 0 Then Continue For

            ' The time points come from the load component over the model's time period. A single
            ' point means the load is treated as constant in time.
            Dim times = New TimePoints({loadComponent}, Model.TimeStepSettings.TimePeriod)

            ' Numbering uses the count of loads already kept, so skipped pressures use up no
            ' numbers. For example, if the first pressure is zero, the second one becomes cpr_1
            ' and uses fpr_1.
            Dim loadNumber = loads.Count + 1

            ' Get the load...
            Dim [load] = New MechanicalLoad With {
                .LoadName = "cpr_" & loadNumber,
                .Follower = True
            }


            Dim timeTable As InterpolationTable = Nothing
            Dim magnitude As Double

            ' For a constant load the real magnitude goes into PRES and the shared constant
            ' function scales it.
            If times.Count <= 1 Then
                magnitude = loadComponent.NativeValue(times.ByIndex(0))
                If magnitude = 0 Then Continue For  ' skip because zero everywhere
                [load].FunctionName = ConstantLoadFunction()
            Else
                ' For a time-varying load the table holds the real values and PRES is set to 1, so
                ' the function fpr_n alone supplies both size and time history.
                timeTable = New InterpolationTable(times.Count)
                Dim allZero As Boolean = True
                For Each time In times.GetAsList
                    Dim transitionMagnitude = loadComponent.NativeValue(time)
                    If transitionMagnitude <> 0 Then allZero = False
                    timeTable.AddNextPair(time, transitionMagnitude)
                Next
                If allZero Then Continue For  ' skip because zero everywhere

                magnitude = 1
                [load].FunctionName = "fpr_" & loadNumber
            End If

            ' The header is written only here, after the zero checks, so a section in which every
            ' pressure is skipped leaves no empty "# Pressures" heading.
            If Not writtenHeader Then
                Sb.AppendLine("# Pressures")
                Sb.AppendLine()
                writtenHeader = True
            End If

            ' Write the time function.
            If timeTable IsNot Nothing Then
                WriteTimeFunction([load].FunctionName, timeTable)
            End If

            Dim groups = New List(Of String)

            ' Add the top face to the group.
            If topFaces.Count > 0 Then
                Dim groupIndex = Mesh.AddGroup("pres_" & loadNumber & "_top")
                For Each faceIndex In topFaces
                    Mesh.AddCellToGroups(faceIndex, {groupIndex})
                Next
                ' The top group gets +magnitude and the bottom group gets -magnitude, so both
                ' sides describe the same physical pressure. For example, a magnitude of 2.5
                ' writes PRES=2.5 on the top group and PRES=-2.5 on the bottom group.
                groups.Add("        _F(GROUP_MA='" & Mesh(groupIndex) & "', PRES=" & AsterNumber(magnitude) & "),")
            End If

            ' Add the bottom face to the group.
            If bottomFaces.Count > 0 Then
                Dim groupIndex = Mesh.AddGroup("pres_" & loadNumber & "_bot")
                For Each faceIndex In bottomFaces
                    Mesh.AddCellToGroups(faceIndex, {groupIndex})
                Next
                groups.Add("        _F(GROUP_MA='" & Mesh(groupIndex) & "', PRES=" & AsterNumber(-magnitude) & "),")
            End If

            ' Write the load assignment command.
            Sb.AppendLine("# " & CommentText(pressure.DisplayName) & ", shells")
            ' The load name, model and group entries written here must match the groups just added
            ' to Mesh, because the command refers to them only by name.
            Sb.AppendLine([load].LoadName & " = AFFE_CHAR_MECA(")
            Sb.AppendLine("    MODELE=model,")
            Sb.AppendLine("    PRES_REP=(")
            For Each group In groups
                Sb.AppendLine(group)
            Next
            Sb.AppendLine("    ),")
            Sb.AppendLine(")")
            Sb.AppendLine()

            ' Add to list.
            loads.Add([load])
        Next
        Return loads
    End Function

    ''' <summary>
    ''' Exports each line pressure in global coordinates. Beam elements, trusses and springs go to
    ''' WriteBeamLoad, and shell edge faces go to WriteShellNodalLoads. One line pressure can
    ''' therefore add several loads: a beam load plus up to three shell component loads.
    ''' </summary>
    Private Function WriteLinePressures() As List(Of MechanicalLoad)
        Dim loads As New List(Of MechanicalLoad)
        Dim writtenHeader As Boolean = False
        For Each pi In Model.SelectionProperties.UnsuppressedItems(Of spLinePressure)()
            If pi.GetNamedSelection Is Nothing Then Continue For
            If pi.InElementCoordinates Then Throw New InvalidOperationException(CommonUtilities.Capitalize(pi.DisplayName) & " is in element coordinates. Only line pressures in global coordinates can be exported to code_aster.")

            ' Get beam force factors.
            Dim beamFactors = New Dictionary(Of Integer, Double)
            Dim beamFactorElements = New List(Of Integer)

            ' Get truss line factors.
            Dim trussFactors = New Dictionary(Of Integer, Double)
            Dim trussFactorElements = New List(Of Integer)

            ' Also check if any shell faces are in the selection.
            Dim hasShellFaces As Boolean = False

            ' Faces are sorted by element kind. Trusses and springs are checked first, so a truss
            ' or spring is never treated as a beam. Every truss, spring or beam face gets a factor
            ' of 1. A shell face only sets a flag, because shell loads are computed later through
            ' the apply delegate.
            For Each face In pi.FacesForGlobalCoordinates(Model)
                Dim elem = Model.Element(face.ElemID)
                If IsExportedTruss(elem) OrElse IsExportedSpring(elem) Then
                    AddTrussLineFactor(face.ElemID, 1, trussFactors, trussFactorElements, Nothing)
                ElseIf elem.IsBeam Then
                    AddFactor(beamFactors, beamFactorElements, face.ElemID, 1)
                ElseIf elem.IsShell Then
                    hasShellFaces = True
                Else
                    If IsExportedSixDofSpring(elem) Then
                        Throw New InvalidOperationException(CommonUtilities.Capitalize(pi.DisplayName) & " is applied to 6 DOF spring element " & face.ElemID & ". Line pressure can't be applied to 6 DOF springs, because their nodes are meant to coincide, so they have no length to carry it.")
                    Else
                        Throw New InvalidOperationException(CommonUtilities.Capitalize(pi.DisplayName) & " is applied to element " & face.ElemID & ", which isn't a beam, truss, spring or shell. Only line pressures on beam, truss and spring elements and their edge faces, and on shell edge faces, can be exported to code_aster so far.")
                    End If
                End If
            Next

            ' The beam and shell parts of one line pressure share this number. Since loads can
            ' grow by more than one per item, numbers may skip. For example, a beam load plus X
            ' and Z shell loads adds three entries, so the next line pressure uses number 4.
            Dim loadNumber = loads.Count + 1

            Dim beamLoad = WriteBeamLoad(pi.DisplayName, pi.LinePressureVector, beamFactors, beamFactorElements, trussFactors, trussFactorElements, "lpressure_", "endlpressure_", "cl_", "fl_", loadNumber, "# Line pressures", writtenHeader)
            If beamLoad IsNot Nothing Then loads.Add(beamLoad)

            If hasShellFaces Then
                ' No sampling positions are passed here, so a line pressure whose components
                ' depend on position and that reaches shell faces raises the exception in
                ' WriteShellNodalLoads. The header flag is passed ByRef, so "# Line pressures" is
                ' written only once.
                loads.AddRange(WriteShellNodalLoads(pi.DisplayName, pi.LinePressureVector, Sub(loadable, load) ApplyLinePressureFactor(loadable, load, pi), Nothing, "csl_", "fsl_", "lpshell_", loadNumber, "# Line pressures", writtenHeader))
            End If
        Next
        Return loads
    End Function

    ''' <summary>
    ''' Turns a load vector into FORCE_NODALE loads on shell nodes, choosing one of three paths.
    ''' With one time point, the load is evaluated once. When it is position-dependent and
    ''' time-varying, it is evaluated at every time point and each node gets its own time functions.
    ''' When it is time-varying but uniform, it is split into X, Y and Z unit loads, each scaled by
    ''' its own table. The apply delegate turns the load field into nodal values.
    ''' </summary>
    Private Function WriteShellNodalLoads(displayName As String, loadVector As LoadVector, apply As Action(Of ILoadable, DelegateVectorToVector), samplingPositions As Func(Of IEnumerable(Of VectorDouble)), loadPrefix As String, functionPrefix As String, groupPrefix As String, loadNumber As Integer, header As String, ByRef headerWritten As Boolean) As List(Of MechanicalLoad)
        Dim loads As New List(Of MechanicalLoad)

        Dim components = LoadComponents(loadVector)
        CheckTimeDependence(displayName, components)

        ' Check if any components depend on position.
        Dim hasPositionDependence = components.Exists(Function(component) component.DependsOnPosition)
        If hasPositionDependence AndAlso samplingPositions Is Nothing Then
            Throw New InvalidOperationException("E683018")
        End If

        ' Get the time points to sample at.
        Dim times As TimePoints
        If hasPositionDependence Then
            ' Position-dependent components are sampled at the caller's positions to find their
            ' time points, and those positions are only evaluated in this case.
            times = SampledTimePoints(components, samplingPositions())
        Else
            times = New TimePoints(components, Model.TimeStepSettings.TimePeriod)
        End If

        Dim comment = CommentText(displayName) & ", shells"

        If times.Count <= 1 Then

            ' The single time point is captured, so the delegate evaluates every position at that
            ' same time.
            Dim time = times.ByIndex(0)
            Dim nodalLoadVector = New LoadableTimeVector(1)
            apply(nodalLoadVector, Function(position) LoadValue(components, time, position))
            Dim timeLess = WriteShellNodalLoad(nodalLoadVector, Nothing, loadPrefix & loadNumber, ConstantLoadFunction(), groupPrefix & loadNumber, comment, header, headerWritten)
            If timeLess IsNot Nothing Then loads.Add(timeLess)

        ElseIf hasPositionDependence Then

            ' Put the values at every time into a single function set by submitting one single-valued function for every position.
            Dim nodalLoadVector = New LoadableTimeVector(times.Count)
            ' SetTimePoint must come before each apply, so that the nodal values for this time
            ' land in its own slot of the vector sized for all times.
            For timeIndex = 0 To times.Count - 1
                Dim time = times.ByIndex(timeIndex)
                nodalLoadVector.SetTimePoint(timeIndex)
                apply(nodalLoadVector, Function(position) LoadValue(components, time, position))
            Next
            ' No function name is returned for this load, because each node group's time history
            ' is written as fh_ functions inside WriteShellNodalLoad.
            Dim timeDependentLoad = WriteShellNodalLoad(nodalLoadVector, times, loadPrefix & loadNumber, Nothing, groupPrefix & loadNumber, comment, header, headerWritten)
            If timeDependentLoad IsNot Nothing Then loads.Add(timeDependentLoad)

        Else

            Dim componentNames = {"x", "y", "z"}
            Dim componentDirections = {New VectorDouble(1, 0, 0), New VectorDouble(0, 1, 0), New VectorDouble(0, 0, 1)}

            ' Each axis is exported separately. A unit vector along the axis is applied, and the
            ' axis's time table carries the real values. An axis that is zero at every time is
            ' skipped, so for example a purely vertical load writes only the Z load.
            For componentIndex = 0 To 2
                Dim timeTable = New InterpolationTable(times.Count)
                Dim allZero As Boolean = True
                For Each time In times.GetAsList
                    Dim nativeValue = components(componentIndex).NativeValue(time)
                    If nativeValue <> 0 Then allZero = False
                    timeTable.AddNextPair(time, nativeValue)
                Next

                If Not allZero Then

                    ' Apply a unit load along the component direction.
                    Dim direction = componentDirections(componentIndex)
                    Dim nodalLoadVector = New LoadableTimeVector(1)
                    apply(nodalLoadVector, Function(position) direction)

                    Dim singleLoad = WriteShellNodalLoad(nodalLoadVector, Nothing, loadPrefix & loadNumber & componentNames(componentIndex), functionPrefix & loadNumber & componentNames(componentIndex), groupPrefix & loadNumber & componentNames(componentIndex), comment & ", " & componentNames(componentIndex).ToUpper & " component", header, headerWritten, timeTable)
                    If singleLoad IsNot Nothing Then loads.Add(singleLoad)

                End If

            Next

        End If

        Return loads

    End Function

    ''' <summary>
    ''' Evaluates the first three components at one time and position as an X, Y, Z vector. The list
    ''' must have at least three entries.
    ''' </summary>
    Private Shared Function LoadValue(components As List(Of ILoadComponent), time As Double, position As VectorDouble) As VectorDouble
        Return New VectorDouble(components(0).NativeValue(time, position), components(1).NativeValue(time, position), components(2).NativeValue(time, position))
    End Function

    ''' <summary>
    ''' Writes one AFFE_CHAR_MECA (constant) or AFFE_CHAR_MECA_F (when times is given) command with
    ''' FORCE_NODALE entries, and returns its load. It returns Nothing, without writing a header,
    ''' when every node's forces are zero. timeTable, if given, is written under functionName.
    ''' </summary>
    Private Function WriteShellNodalLoad(nodalLoads As LoadableTimeVector, times As TimePoints, loadName As String, functionName As String, groupPrefix As String, comment As String, header As String, ByRef headerWritten As Boolean, Optional timeTable As InterpolationTable = Nothing) As MechanicalLoad

        Dim directions = {"FX", "FY", "FZ", "MX", "MY", "MZ"}
        Dim types = {PointLoad.PointLoadType.ForceX, PointLoad.PointLoadType.ForceY, PointLoad.PointLoadType.ForceZ, PointLoad.PointLoadType.MomX, PointLoad.PointLoadType.MomY, PointLoad.PointLoadType.MomZ}
        ' Without times, only slot 0 of the nodal vector is read. With times, one slot is read per
        ' time point.
        Dim timeCount = If(times Is Nothing, 1, times.Count)

        Dim nodes = nodalLoads.Nodes().ToList()
        ' Nodes are sorted so that groups, group names and function numbers come out in a fixed
        ' order for the same model.
        nodes.Sort()

        ' Get the strings for non-zero point loads at each node, grouped
        ' into groups with identical point loads.
        Dim loadGroups = New Dictionary(Of String, List(Of Integer))
        Dim loadDefinitions = New Dictionary(Of String, Double()())
        Dim loadOrder = New List(Of String)

        For Each node In nodes
            ' For each node, six DOF rows (forces and moments) are gathered, each holding one
            ' value per time step. All of them are joined into a string key, with "," between time
            ' values and ";" between DOFs.
            Dim loadData(types.Length - 1)() As Double
            Dim anyNonzero As Boolean = False
            Dim loadParts As New List(Of String)
            For componentIndex = 0 To types.Length - 1
                ' Get this component at this node at every time step.
                Dim componentData(timeCount - 1) As Double
                For timeStepIndex = 0 To timeCount - 1
                    ' The +0 keeps the keys of otherwise identical nodes from differing only in
                    ' the sign of zero, which would split them into separate groups.
                    componentData(timeStepIndex) = nodalLoads(New NodeAndDof(node, types(componentIndex)), timeStepIndex) + 0 ' make -0 into 0
                    If componentData(timeStepIndex) <> 0 Then
                        anyNonzero = True
                    End If
                Next
                ' Save it in the array.
                loadData(componentIndex) = componentData
                ' Add its string to the list.
                loadParts.Add(String.Join(",", componentData.Select(Function(value) AsterNumber(value))))
            Next
            If anyNonzero Then
                Dim loadString = String.Join(";", loadParts)
                ' Add the node to the group it belongs to, identified by its load string.
                Dim nodeList As List(Of Integer) = Nothing
                ' Nodes with equal keys share one group, and loadOrder keeps groups in the order
                ' they first appear. For example, if nodes 3 and 7 carry FZ=-1 and node 9 carries
                ' FZ=-2, two groups are formed: {3, 7} then {9}.
                If Not loadGroups.TryGetValue(loadString, nodeList) Then
                    nodeList = New List(Of Integer)
                    loadGroups.Add(loadString, nodeList)
                    loadDefinitions.Add(loadString, loadData)
                    loadOrder.Add(loadString)
                End If
                nodeList.Add(node)
            End If
        Next


        If loadOrder.Count = 0 Then Return Nothing

        If Not headerWritten Then
            Sb.AppendLine(header)
            Sb.AppendLine()
            headerWritten = True
        End If

        If timeTable IsNot Nothing Then
            ' Write the time function separately.
            WriteTimeFunction(functionName, timeTable)
        End If

        ' For each group, write FORCE_NODALE commands.
        ' If node loads aren't the same at each time point, create a time function for each component.
        Dim functionLookup = New Dictionary(Of String, String)
        Dim forceNodaleCommands As New List(Of String)
        For groupIndex = 0 To loadOrder.Count - 1
            Dim group = loadGroups(loadOrder(groupIndex))
            Dim loadData = loadDefinitions(loadOrder(groupIndex))
            ' Make the load vector.
            Dim vectorComponents As New List(Of String)
            For i = 0 To types.Length - 1
                ' A DOF that is zero in every time step is left out of the entry. If all six DOFs
                ' were zero, the node would not have been grouped at all.
                If Not Array.TrueForAll(loadData(i), Function(value) value = 0) Then
                    If times Is Nothing Then
                        vectorComponents.Add(directions(i) & "=" & AsterNumber(loadData(i)(0)))
                    Else
                        Dim loadString = String.Join(",", loadData(i).Select(Function(value) AsterNumber(value)))
                        Dim timeFunction As String = Nothing
                        ' Within one call, an identical time series on any DOF or group reuses the
                        ' same function. ShellFunctionCount only increases here, which gives each
                        ' newly written series a fresh fh_ number.
                        If Not functionLookup.TryGetValue(loadString, timeFunction) Then
                            ' Write new shell function
                            ShellFunctionCount += 1
                            timeFunction = "fh_" & ShellFunctionCount
                            Dim timeSeries = New InterpolationTable(times.Count)
                            For timeIndex = 0 To times.Count - 1
                                timeSeries.AddNextPair(times.ByIndex(timeIndex), loadData(i)(timeIndex))
                            Next
                            WriteTimeFunction(timeFunction, timeSeries)
                            functionLookup.Add(loadString, timeFunction)
                        End If
                        vectorComponents.Add(directions(i) & "=" & timeFunction)
                    End If
                End If
            Next
            ' Make the node group.
            Dim groupName = groupPrefix
            ' The suffix is added only when there are several groups. A single group keeps the
            ' bare prefix, such as lpshell_1, while several become lpshell_1_1, lpshell_1_2 and so
            ' on.
            If loadOrder.Count > 1 Then
                groupName &= "_" & (groupIndex + 1)
            End If
            Dim gr1 = Mesh.AddNodeGroup(groupName)
            For Each node In group
                Mesh.AddNodeToGroups(node, {gr1})
            Next
            ' Add to the FORCE_NODALE command.
            forceNodaleCommands.Add("_F(GROUP_NO='" & Mesh(gr1) & "', " & String.Join(", ", vectorComponents) & ")")
        Next


        ' Write the load assignment command.
        Dim load = New MechanicalLoad With {
            .LoadName = loadName,
            .FunctionName = functionName
        }
        Sb.AppendLine("# " & comment)
        ' The _F variant is needed when times is set, because the DOF entries then hold function
        ' names rather than numbers.
        Sb.AppendLine(load.LoadName & " = " & If(times Is Nothing, "AFFE_CHAR_MECA", "AFFE_CHAR_MECA_F") & "(")
        Sb.AppendLine("    MODELE=model,")
        Sb.AppendLine("    FORCE_NODALE=(")
        For Each force In forceNodaleCommands
            Sb.AppendLine("        " & force & ",")
        Next
        Sb.AppendLine("    ),")
        Sb.AppendLine(")")
        Sb.AppendLine()

        Return load
    End Function

    ''' <summary>
    ''' Writes gravity, returning the loads using gravity written. Returns no loads if gravity is absent or there are no masses.
    ''' </summary>
    Private Function WriteGravity(beamGroups As List(Of BeamSectionGroup), trussGroups As List(Of TrussSectionGroup), shellGroups As List(Of ShellGroup), pointMasses As PointMassCells) As List(Of MechanicalLoad)
        ' Returns one load per non-zero static gravity, or one load per non-zero axis of a
        ' time-varying gravity. Later time-varying gravities number from the loads already added.
        Dim loads As New List(Of MechanicalLoad)
        Dim gravities As List(Of spGravity) = Model.SelectionProperties.UnsuppressedItems(Of spGravity)()
        If gravities.Count = 0 Then Return loads

        ' Make a list of the groups that have densities on them and that accept gravity.
        Dim massGroupNames = New List(Of String)
        ' Only groups with a simple density type and a non-zero first density are named, so
        ' massless groups get no gravity. The point mass group is added whenever one exists.
        For Each b In beamGroups
            If b.Material.DensityType = MaterialTypeType.SimpleDensity AndAlso b.Material.Prop(MaterialProp.FirstDensity) <> 0 Then massGroupNames.Add(b.GroupName)
        Next
        For Each b In trussGroups
            If b.Material.DensityType = MaterialTypeType.SimpleDensity AndAlso b.Material.Prop(MaterialProp.FirstDensity) <> 0 Then massGroupNames.Add(b.GroupName)
        Next
        For Each b In shellGroups
            If b.Material.DensityType = MaterialTypeType.SimpleDensity AndAlso b.Material.Prop(MaterialProp.FirstDensity) <> 0 Then massGroupNames.Add(b.GroupName)
        Next
        If pointMasses IsNot Nothing Then massGroupNames.Add(pointMasses.GroupName)

        If massGroupNames.Count = 0 Then
            Return loads
        End If

        ' String for "GROUP_MA=..." including all mass groups for gravity.
        Dim gravGroupsString = "GROUP_MA=(" & String.Join(", ", massGroupNames.Select(Function(name) "'" & name & "'")) & ",)"

        ' Gravity direction code.
        Dim componentNames As String() = {"x", "y", "z"}
        Dim vecComponentNames As String() = {"(1.0, 0.0, 0.0)", "(0.0, 1.0, 0.0)", "(0.0, 0.0, 1.0)"}

        ' Write each gravity into the command file using a PESANTEUR command.
        Dim writtenHeader As Boolean = False
        For Each gravity In gravities
            Dim components = LoadComponents(gravity.ForcePerMassLoadVector)
            CheckTimeDependence(gravity.DisplayName, components)

            ' Get load times.
            Dim times = New TimePoints(components, Model.TimeStepSettings.TimePeriod)

            Dim loadNumber = loads.Count + 1

            ' A constant gravity is written as its magnitude plus its raw, unnormalized vector as
            ' DIRECTION. For example, (0, 0, -9.81) gives GRAVITE=9.81 and DIRECTION=(0, 0, -9.81)
            ' as formatted by AsterNumber.
            If times.Count <= 1 Then

                ' Static gravity.

                ' Get the acceleration vector.
                Dim accelVector = New VectorDouble(components(0).NativeValue(times.ByIndex(0)), components(1).NativeValue(times.ByIndex(0)), components(2).NativeValue(times.ByIndex(0)))

                ' Skip if it's zero.
                If accelVector.Magnitude() = 0 Then Continue For

                ' Write the gravity and time-function commands to the file.
                WriteGravityHeader(writtenHeader)
                Dim [load] = New MechanicalLoad With {
                    .LoadName = "cg_" & loadNumber,
                    .FunctionName = ConstantLoadFunction()
                }
                Dim accelVectorText = "(" & AsterNumber(accelVector.X) & ", " & AsterNumber(accelVector.Y) & ", " & AsterNumber(accelVector.Z) & ")"
                Sb.AppendLine("# " & CommentText(gravity.DisplayName))
                Sb.AppendLine([load].LoadName & " = AFFE_CHAR_MECA(")
                Sb.AppendLine("    MODELE=model,")
                Sb.AppendLine("    PESANTEUR=_F(" & gravGroupsString & ", GRAVITE=" & AsterNumber(accelVector.Magnitude) & ", DIRECTION=" & accelVectorText & "),")
                Sb.AppendLine(")")
                Sb.AppendLine()
                loads.Add([load])

            Else

                ' A time-varying gravity gets one load per non-zero axis, with GRAVITE=1.0 and a
                ' unit direction. The function fg_nX, fg_nY or fg_nZ carries the signed value over
                ' time. All axis loads share the gravity's number.
                For componentIndex = 0 To 2

                    ' Check if all zero.
                    Dim timeSeries = New InterpolationTable(times.Count)
                    Dim allZero As Boolean = True
                    For Each time In times.GetAsList
                        Dim nativeValue = components(componentIndex).NativeValue(time)
                        If nativeValue <> 0 Then allZero = False
                        timeSeries.AddNextPair(time, nativeValue)
                    Next

                    If Not allZero Then

                        ' Write the gravity and time-function commands to the file.
                        WriteGravityHeader(writtenHeader)
                        Dim [load] = New MechanicalLoad With {
                            .LoadName = "cg_" & loadNumber & componentNames(componentIndex),
                            .FunctionName = "fg_" & loadNumber & componentNames(componentIndex)
                        }
                        WriteTimeFunction([load].FunctionName, timeSeries)
                        Sb.AppendLine("# " & CommentText(gravity.DisplayName) & ", " & componentNames(componentIndex).ToUpper & " component")
                        Sb.AppendLine([load].LoadName & " = AFFE_CHAR_MECA(")
                        Sb.AppendLine("    MODELE=model,")
                        Sb.AppendLine("    PESANTEUR=_F(" & gravGroupsString & ", GRAVITE=1.0, DIRECTION=" & vecComponentNames(componentIndex) & "),")
                        Sb.AppendLine(")")
                        Sb.AppendLine()
                        loads.Add([load])

                    End If

                Next

            End If

        Next
        Return loads
    End Function

    ''' <summary>
    ''' Writes the "# Gravity" heading the first time it is called with a false flag and sets that
    ''' flag, so both gravity branches share a single heading.
    ''' </summary>
    Private Sub WriteGravityHeader(ByRef headerWritten As Boolean)
        If Not headerWritten Then
            Sb.AppendLine("# Gravity")
            Sb.AppendLine()
            headerWritten = True
        End If
    End Sub

    ''' <summary>
    ''' Reports whether an element or face selection touches any shell, stopping at the first one
    ''' found. Any other selection type gives False.
    ''' </summary>
    Private Function SelectionHasShells(selection As INamedSelection) As Boolean
        If selection.MatchesType(SelectionType.Elements) Then
            For Each elemIndex In Model.NamedSelections.ElementsInSelection(Model, False, selection)
                If Model.Element(elemIndex).IsShell Then Return True
            Next
        ElseIf selection.MatchesType(SelectionType.Faces) Then
            For Each face In Model.NamedSelections.FacesInSelection(selection)
                If Model.Element(face.ElemID).IsShell Then Return True
            Next
        End If
        Return False
    End Function

End Class
