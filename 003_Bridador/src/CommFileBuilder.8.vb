' Writes the code_aster command text for moments and other mechanical loads, the time-stepping
' list and its archive clause, and holds the small record classes the builder fills elsewhere.
' Moments are checked by selection type and sent either to the shell-face path or to
' WriteNodeLoad, which hands off to WriteLoad. WriteLoad turns each component of a load vector
' into an AFFE_CHAR_MECA block with constant values, or into an AFFE_CHAR_MECA_F block backed by
' DEFI_FONCTION tables. Every writer appends to the shared Sb in call order, so each time function
' is written before the load that names it. A headerWritten flag passed by reference lets a
' section header appear once across several loads.
Imports System.Globalization
Imports System.Text

Partial Friend Class CommFileBuilder

    ' Smallest time step of a non quasi-static analysis.

    ' The most output times that regular time points may give.

    Private Sub CheckBeamForceElement(ByVal force As spForce, ByVal elemId As Integer, ByVal allowSpring As Boolean)
        ' Shell elements pass unchecked. Springs and 6 DOF springs pass only when allowSpring is
        ' true. Beams and exported trusses pass, and every other element throws.
        Dim element As ElementWrapper = Model.Element(elemId)
        If element.IsShell Then Return
        ' Springs get their own branch, so the beam-or-truss test below is never applied to them.
        If IsExportedSpring(element) OrElse IsExportedSixDofSpring(element) Then
            If allowSpring = False Then
                Throw New InvalidOperationException(CommonUtilities.Capitalize(force.DisplayName) & " is applied to a face of " & LineElementKind(element) & " element " & elemId.ToString() & ". Springs have no cross-section, so their faces have no area to share a force over. Apply it to the spring's nodes instead.")
            End If
        ElseIf element.IsBeam() = False AndAlso IsExportedTruss(element) = False Then
            Throw New InvalidOperationException(CommonUtilities.Capitalize(force.DisplayName) & " is applied to element " & elemId.ToString() & ", which isn't a beam, truss, spring, 6 DOF spring or shell. Only forces on nodes, beam, truss, spring, 6 DOF spring and shell elements and the faces of beams, trusses and shells can be exported to code_aster so far.")
        End If
    End Sub

    ' Adds to the running factor of a load element.
    Private Shared Sub AddFactor(ByVal factorById As Dictionary(Of Integer, Double), ByVal order As List(Of Integer), ByVal id As Integer, ByVal factor As Double)
        ' The first call for an id adds it to both the dictionary and order; later calls only sum.
        ' For example, id 7 with 0.5 and then 0.25 ends at 0.75, and order holds 7 once, in
        ' first-seen position.
        Dim total As Double
        If factorById.TryGetValue(id, total) Then
            factorById(id) = total + factor
        Else
            factorById.Add(id, factor)
            order.Add(id)
        End If
    End Sub

    ' One distributed load on code_aster is a list of element ids sharing
    ' a single intensity.

    Private Class BeamLoadGroup
        ''' <summary>
        ''' The intensity shared by every element id in Ids.
        ''' </summary>
        Public Factor As Double
        Public Position As VectorDouble
        Public Ids As New List(Of Integer)
    End Class

    ' Collects the finished factor of every load element into one group per
    ' intensity, so code_aster gets one load per intensity instead of one
    ' per element.
    Private Shared Function GroupByFactor(ByVal factorById As Dictionary(Of Integer, Double), ByVal order As List(Of Integer)) As List(Of BeamLoadGroup)
        ' Walks the ids in first-seen order, so the groups and their ids come out in a stable
        ' order. For example, order [3, 5, 9] with factors 0.5, 0.25 and 0.5 gives the groups
        ' 0.5:{3, 9} and 0.25:{5}. Factors are matched by exact Double equality, so totals that
        ' differ in the last bit form separate groups.
        Dim groups As New List(Of BeamLoadGroup)
        Dim groupsByFactor As New Dictionary(Of Double, BeamLoadGroup)
        For Each id As Integer In order
            Dim factor As Double = factorById(id)
            ' A total of zero, such as +0.5 and -0.5 that cancel, gives no load at all.
            If factor = 0 Then Continue For
            Dim group As BeamLoadGroup = Nothing
            If groupsByFactor.TryGetValue(factor, group) = False Then
                group = New BeamLoadGroup With {.Factor = factor}
                groupsByFactor.Add(factor, group)
                groups.Add(group)
            End If
            group.Ids.Add(id)
        Next
        Return groups
    End Function


    Private Function WriteMoments() As List(Of MechanicalLoad)
        ' Load numbers come from loads.Count + 1, so names stay sequential across the face and
        ' node branches. The shared headerWritten flag writes the "# Moments" header at most once.
        Dim loads As New List(Of MechanicalLoad)
        Dim headerWritten As Boolean = False

        For Each moment As spMoment In Model.SelectionProperties.UnsuppressedItems(Of spMoment)()

            Dim namedSelection As INamedSelection = moment.GetNamedSelection
            ' A moment without a named selection is skipped without an error.
            If namedSelection IsNot Nothing Then
                If namedSelection.MatchesType(SelectionType.Faces) Then
                    ' Every face is checked before anything is written, so one non-shell face
                    ' aborts the moment with no partial output.
                    For Each face As AFace In Model.NamedSelections.FacesInSelection(namedSelection)
                        If Model.Element(face.ElemID).IsShell = False Then
                            Throw New InvalidOperationException(CommonUtilities.Capitalize(moment.DisplayName) & " is applied to a face of element " & face.ElemID.ToString() & ", which isn't a shell. Only moments on nodes and on shell faces can be exported to code_aster so far.")
                        End If
                    Next
                    ' The callback passes each face, and the transform's image of a zero vector,
                    ' to ApplyToShellFaces. The prefixes name the load, group and function
                    ' concepts for shell moments.
                    loads.AddRange(WriteShellNodalLoads(moment.DisplayName, moment.MomentLoadVector, Sub(face As ILoadable, transform As DelegateVectorToVector) moment.ApplyToShellFaces(Model, face, transform(New VectorDouble()), Poses),
                                                        Nothing, "csm_", "fsm_",
                                                        "mshell_", loads.Count + 1, "# Moments", headerWritten))
                Else
                    ' A selection that is neither faces nor nodes is rejected here.
                    If namedSelection.MatchesType(SelectionType.Nodes) = False Then
                        Throw New InvalidOperationException(CommonUtilities.Capitalize(moment.DisplayName) & " is applied to elements. Only moments on nodes and on shell faces can be exported to code_aster so far.")
                    End If
                    Dim nodeIds As New List(Of Integer)
                    ' The ids are copied into a list so that they can be counted.
                    For Each nodeId As Integer In Model.NamedSelections.NodesInSelection(Model, True, namedSelection)
                        nodeIds.Add(nodeId)
                    Next

                    ' An empty node selection yields no load and no error.
                    If nodeIds.Count <> 0 Then
                        If nodeIds.Count > 1 Then
                            Throw New InvalidOperationException(CommonUtilities.Capitalize(moment.DisplayName) & " is applied to more than one node. A moment can only be applied to a single node.")
                        End If
                        ' perNode is 1, so the single node carries the whole moment, and MX, MY
                        ' and MZ take components 0, 1 and 2. The result is Nothing when WriteLoad
                        ' finds the load to be zero.
                        Dim momentLoad As MechanicalLoad = WriteNodeLoad(moment.DisplayName, nodeIds, moment.MomentLoadVector, 1, {"MX", "MY", "MZ"}, "cm_", "moment_", "fm_", loads.Count + 1, "# Moments", headerWritten)
                        If momentLoad IsNot Nothing Then loads.Add(momentLoad)
                    End If
                End If
            End If
        Next
        Return loads
    End Function

    Private Function WriteNodeLoad(ByVal displayName As String, ByVal nodeIds As List(Of Integer), ByVal loadVector As LoadVector, ByVal perNode As Double, ByVal keywords As String(), ByVal loadPrefix As String, ByVal groupPrefix As String, ByVal functionPrefix As String, ByVal loadNumber As Integer, ByVal header As String, ByRef headerWritten As Boolean) As MechanicalLoad
        ' Targets are built lazily through the lambda, so they are created only after WriteLoad's
        ' zero check passes. With no times given, WriteLoad takes the time points from the
        ' components.
        Return WriteLoad(displayName, loadVector, Function() OneLoadTargetPerNode(nodeIds, perNode, groupPrefix, loadNumber), keywords, loadPrefix, functionPrefix, loadNumber, header, headerWritten, Nothing)
    End Function

    ' One load target is one group of code_aster nodes a part of the load is
    ' assigned to, together with the amount of the load that part holds.

    Private Class LoadTarget
        ''' <summary>
        ''' The AFFE_CHAR_MECA keyword this assignment is listed under. Targets sharing it are
        ''' gathered into one tuple.
        ''' </summary>
        Public Keyword As String
        ''' <summary>
        ''' The keyword inside _F(...) that names the group, written before GroupName.
        ''' </summary>
        Public GroupKeyword As String
        Public GroupName As String
        ''' <summary>
        ''' Multiplies every component value of this target, both constant and tabulated.
        ''' </summary>
        Public Factor As Double
        ''' <summary>
        ''' Passed to NativeValue, so position-dependent components are evaluated at this point.
        ''' </summary>
        Public Position As VectorDouble
    End Class


    ' Writes the load assigned to the code_aster nodes by nodal group.
    Private Function WriteLoad(ByVal displayName As String, ByVal loadVector As LoadVector, ByVal createTargets As Func(Of List(Of LoadTarget)), ByVal keywords() As String, ByVal loadPrefix As String, ByVal functionPrefix As String, ByVal loadNumber As Integer, ByVal header As String, ByRef headerWritten As Boolean, Optional ByVal times As TimePoints = Nothing) As MechanicalLoad
        ' The suffixes for function names follow component order, as keywords does. Both arrays
        ' need at least as many entries as there are components.
        Dim directions As String() = {"x", "y", "z"}
        Dim components As List(Of ILoadComponent) = LoadComponents(loadVector)
        CheckTimeDependence(displayName, components)
        ' Without a time list from the caller the load carries the times its
        ' own components have values on.
        If times Is Nothing Then times = New TimePoints(components, Model.TimeStepSettings.TimePeriod, Nothing, 1)
        ' One time point means the load is constant, and only timeNative is used.
        Dim isTimeDependent As Boolean = times.Count > 1
        Dim timeNative As Double = times.ByIndex(0)
        Dim dependsOnPosition As Boolean = components.Exists(Function(component As ILoadComponent) component.DependsOnPosition())
        ' A constant, position-independent load whose components are all zero returns Nothing and
        ' writes nothing, not even the header. Components are tested at a zero position vector.
        If isTimeDependent = False AndAlso dependsOnPosition = False AndAlso components.TrueForAll(Function(component As ILoadComponent) component.NativeValue(timeNative, New VectorDouble()) = 0.0) Then Return Nothing
        ' headerWritten is ByRef, so the header goes out only for the first non-zero load of a
        ' section.
        If headerWritten = False Then
            Sb.AppendLine(header)
            Sb.AppendLine()
            headerWritten = True
        End If
        Dim load As New MechanicalLoad With {.LoadName = loadPrefix & loadNumber.ToString()}
        ' Only constant loads get a shared constant function. Time-dependent loads carry their
        ' time variation in their own DEFI_FONCTION tables.
        If isTimeDependent = False Then load.FunctionName = ConstantLoadFunction()

        Dim targets As List(Of LoadTarget) = createTargets.Invoke()

        ' The assignments are collected per keyword, in the order the
        ' keywords first appear.
        Dim assignmentKeywords As New Dictionary(Of String, List(Of String))
        Dim keywordOrder As New List(Of String)

        For targetIndex As Integer = 0 To targets.Count - 1

            Dim target As LoadTarget = targets(targetIndex)
            Dim components_ As New List(Of String)

            If isTimeDependent Then
                Dim componentValues As InterpolationTable
                For componentIndex As Integer = 0 To components.Count - 1
                    ' A fresh table is made per component. Each time point t maps to the component
                    ' value at (t, target position) times the target factor.
                    componentValues = New InterpolationTable(times.Count)
                    For Each t As Double In times.GetAsList()
                        componentValues.AddNextPair(t, components(componentIndex).NativeValue(t, target.Position) * target.Factor)
                    Next
                    ' For example, prefix fm_, load 2, three targets, the second target and the y
                    ' component give fm_2_2y. With a single target the same case gives fm_2y.
                    Dim functionName As String = functionPrefix & loadNumber.ToString()
                    If targets.Count > 1 Then functionName &= "_" & (targetIndex + 1).ToString()
                    functionName &= directions(componentIndex)
                    ' Written at once, so the function sits in Sb above the AFFE_CHAR_MECA_F block
                    ' that refers to it.
                    WriteTimeFunction(functionName, componentValues)
                    components_.Add(keywords(componentIndex) & "=" & functionName)
                Next
            Else
                For componentIndex As Integer = 0 To components.Count - 1
                    Dim component As Double = components(componentIndex).NativeValue(timeNative, target.Position)
                    ' In the constant case zero components are left out. A value of 10 with factor
                    ' 0.25 under keyword MX gives MX=2.5.
                    If component <> 0 Then components_.Add(keywords(componentIndex) & "=" & AsterNumber(component * target.Factor))
                Next
            End If

            Dim assignments As List(Of String) = Nothing
            ' The first target using a keyword fixes that keyword's place in keywordOrder.
            If assignmentKeywords.TryGetValue(target.Keyword, assignments) = False Then
                assignments = New List(Of String)
                assignmentKeywords.Add(target.Keyword, assignments)
                keywordOrder.Add(target.Keyword)
            End If
            assignments.Add("_F(" & target.GroupKeyword & "='" & target.GroupName & "', " & String.Join(", ", components_) & ")")
        Next

        Sb.AppendLine("# " & CommentText(displayName))
        ' The _F variant is needed when the assigned values are function names rather than
        ' numbers.
        Sb.AppendLine(load.LoadName & " = " & If(isTimeDependent, "AFFE_CHAR_MECA_F", "AFFE_CHAR_MECA") & "(")
        Sb.AppendLine("    MODELE=model,")
        For Each keyword As String In keywordOrder
            Dim assignments As List(Of String) = assignmentKeywords(keyword)
            ' A single assignment is written inline. Several are written as a parenthesised tuple,
            ' each ending in a comma.
            If assignments.Count = 1 Then
                Sb.AppendLine("    " & keyword & "=" & assignments(0) & ",")
            Else
                Sb.AppendLine("    " & keyword & "=(")
                For Each assignment As String In assignments
                    Sb.AppendLine("        " & assignment & ",")
                Next
                Sb.AppendLine("    ),")
            End If
        Next
        Sb.AppendLine(")")
        Sb.AppendLine()
        Return load
    End Function

    Private Sub WriteTimeFunction(ByVal functionName As String, ByVal timeTable As InterpolationTable)
        ' VALE lists the table as flat time, value pairs; for example, (0, 0) and (1, 10) give the
        ' lines "0, 0," and "1, 10,". The constant prolongations hold the first and last values
        ' outside the tabulated range.
        Sb.AppendLine(functionName & " = DEFI_FONCTION(")
        Sb.AppendLine("    NOM_PARA='INST',")
        Sb.AppendLine("    VALE=(")
        For i As Integer = 0 To timeTable.Count - 1
            Sb.AppendLine("        " & AsterNumber(timeTable(i)) & ", " & AsterNumber(timeTable.Value(i)) & ",")
        Next
        Sb.AppendLine("    ),")
        Sb.AppendLine("    PROL_GAUCHE='CONSTANT',")
        Sb.AppendLine("    PROL_DROITE='CONSTANT',")
        Sb.AppendLine(")")
        Sb.AppendLine()
    End Sub

    Private Shared Function DofValuesText(ByVal values As SortedDictionary(Of PointLoad.PointLoadType, Double)) As String
        ' The SortedDictionary enumerates in PointLoadType order, so the output is stable, for
        ' example "DX=0, DRZ=0".
        Return String.Join(", ", values.Select(Function(pair As KeyValuePair(Of PointLoad.PointLoadType, Double)) AsterDofName(pair.Key) & "=" & AsterNumber(pair.Value)))
    End Function

    ''' <summary>
    ''' Only the six displacement and rotation types map to code_aster names. Any other type throws.
    ''' </summary>
    Private Shared Function AsterDofName(ByVal dof As PointLoad.PointLoadType) As String
        Select Case dof
            Case PointLoad.PointLoadType.DisplX : Return "DX"
            Case PointLoad.PointLoadType.DisplY : Return "DY"
            Case PointLoad.PointLoadType.DisplZ : Return "DZ"
            Case PointLoad.PointLoadType.RotX : Return "DRX"
            Case PointLoad.PointLoadType.RotY : Return "DRY"
            Case PointLoad.PointLoadType.RotZ : Return "DRZ"
            Case Else : Throw New InvalidOperationException("A constraint has a degree of freedom that can't be exported to code_aster.")
        End Select
    End Function

    Private Shared Function NauticalAnglesText(ByVal transform As ModelToInpConverter.TransformAxes) As String
        ' Builds the three angles in degrees from axes A and B, with C = A × B. Beta is A's
        ' elevation, alpha is its azimuth, and gamma is the twist about A. For example, A=(1,0,0)
        ' and B=(0,1,0) give C=(0,0,1), and all three angles are 0.
        Dim a As VectorDouble = transform.A
        Dim b As VectorDouble = transform.B
        Dim c As VectorDouble = a.Cross(b)
        Dim alpha, beta, gamma As Double
        Dim horizontal As Double = Math.Sqrt(a.X * a.X + a.Y * a.Y)
        beta = Math.Atan2(-a.Z, horizontal)
        ' For example, A=(0,0,1) and B=(0,1,0) give horizontal 0 and C=(-1,0,0), so beta is -90°,
        ' alpha is 0 and gamma is atan2(0, 1) = 0.
        If horizontal < 0.000000000001 Then
            ' A along the z axis, alpha is undefined.
            alpha = 0
            ' With alpha fixed at 0, the twist is read from the y components of C and B instead.
            gamma = Math.Atan2(-c.Y, b.Y)
        Else
            alpha = Math.Atan2(a.Y, a.X)
            gamma = Math.Atan2(b.Z, c.Z)
        End If
        Const toDegrees As Double = 180.0 / Math.PI

        Return "(" & AsterNumber(alpha * toDegrees) & ", " & AsterNumber(beta * toDegrees) & ", " & AsterNumber(gamma * toDegrees) & ")"
    End Function

    ' A display name may contain a line break, which a comment line can't hold.
    Private Shared Function CommentText(ByVal text As String) As String
        ' Nothing becomes an empty string, and a CR LF pair becomes two spaces.
        Return If(text, "").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    ' Reads a cross-section property of a beam section group and fails when
    ' its material doesn't specify it.
    Private Shared Function SectionProperty(ByVal group As BeamSectionGroup, ByVal propertyId As MaterialProp, ByVal description As String) As Double
        Dim specified As Boolean
        ' CalcProp reports through the ByRef flag whether the material sets the property.
        ' FirstElementId in the message lets the user find the group.
        Dim value As Double = group.Material.CalcProp(propertyId, specified)
        If specified = False Then Throw New InvalidOperationException("Beam element " & group.FirstElementId.ToString() & " has no cross-section " & description & ". Set a section in its material.")
        Return value
    End Function

    ' The shear coefficients are the reciprocals of the shear correction
    ' factors of the principal section.
    Private Shared Sub ShearCoefficients(ByVal group As BeamSectionGroup, ByRef coefficientY As Double, ByRef coefficientZ As Double)
        Dim section As BeamSection = BeamSection.PrincipalSection(group.Material)
        Dim asymmetricFactor As Double = section.ShearFactor1()
        Dim principalFactor As Double = section.ShearFactor2()
        ' Zero or negative factors are rejected before dividing, so no infinite coefficient is
        ' written. Factors of 0.8 and 0.5 give 1.25 and 2.
        If asymmetricFactor <= 0 OrElse principalFactor <= 0 Then Throw New InvalidOperationException("Beam element " & group.FirstElementId.ToString() & " has no shear correction factor.")
        coefficientY = 1.0 / asymmetricFactor
        coefficientZ = 1.0 / principalFactor
    End Sub


    Private Shared Function GroupNameTuple(ByVal groups As List(Of BeamSectionGroup)) As String
        ' The trailing comma keeps a one-name list a Python tuple, so group g1 gives ('g1',).
        Return "(" & String.Join(", ", groups.Select(Function(group) "'" & group.GroupName & "'")) & ",)"
    End Function

    Private Shared Function NameTuple(ByVal names As IEnumerable(Of String)) As String
        ' Uses the same tuple form as GroupNameTuple, for any sequence of names.
        Return "(" & String.Join(", ", names.Select(Function(name As String) "'" & name & "'")) & ",)"
    End Function


    ''' <summary>
    ''' Both paths write the times and steps concepts. The returned text is the archive clause,
    ''' either LIST_INST=archive or PAS_ARCH=n.
    ''' </summary>
    Private Function WriteTimeList() As String
        If QuasiStatic() = False Then
            Return WriteNonQuasiStaticTimeList()
        End If
        Return WriteAutomaticTimeList()
    End Function


    Private Function WriteNonQuasiStaticTimeList() As String
        ' A non quasi-static analysis runs from time 0 to 1 with an
        ' automatically adapted time step.
        WriteRealList("times", {0.0, 1.0})
        Sb.AppendLine("steps = DEFI_LIST_INST(")
        Sb.AppendLine("    METHODE='AUTO',")
        ' Steps are bounded between NonQuasiStaticMinTimeStep and the whole 0-to-1 range.
        Sb.AppendLine("    DEFI_LIST=_F(LIST_INST=times, PAS_MINI=" & AsterNumber(NonQuasiStaticMinTimeStep) & ", PAS_MAXI=1.0),")
        ' On a failed step, the step is split into 4, for up to 50 levels, never going below the
        ' minimum step.
        Sb.AppendLine("    ECHEC=_F(EVENEMENT='ERREUR', ACTION='DECOUPE', SUBD_METHODE='MANUEL', SUBD_PAS=4, SUBD_NIVEAU=50, SUBD_PAS_MINI=" & AsterNumber(NonQuasiStaticMinTimeStep) & "),")
        Sb.AppendLine(")")
        ' Only the end time is archived.
        WriteRealList("archive", {1.0})
        Return "LIST_INST=archive"
    End Function

    Private Function WriteAutomaticTimeList() As String
        Dim timePeriod As Double = Model.TimeStepSettings.TimePeriod
        Dim minStep As Double = MinTimeStep()
        Dim maxStep As Double = MaxTimeStep()
        ' Adding stepLimit as a list time makes the first interval no longer than the maximum step
        ' or the period.
        Dim stepLimit As Double = Math.Min(timePeriod, maxStep)

        Dim outputTimes As List(Of Double) = OutputTimePoints()

        ' The tolerance scales with the period, so near-duplicate tests work at any time unit.
        Dim epsilon As Double = 0.000000001 * timePeriod

        ' The output times and the step limit, sorted and without near
        ' duplicates, below the end of the period, which is added last.
        Dim times As New List(Of Double)
        ' For example, a period of 10, a maximum step of 2 and outputs 2.5, 5 and 10 sort to 2,
        ' 2.5, 5 and 10. The 10 is dropped as not below the period, so the list written is 0, 2,
        ' 2.5, 5, 10.
        For Each time As Double In outputTimes.Concat({stepLimit}).OrderBy(Function(t) t)
            If time > epsilon AndAlso time < timePeriod - epsilon Then
                ' Values within epsilon of the last kept time are dropped, so 5 and 5 + 1e-10
                ' merge into one.
                If times.Count = 0 OrElse time > times(times.Count - 1) + epsilon Then times.Add(time)
            End If
        Next
        ' The period end is always the last time, and 0 is put first when writing.
        times.Add(timePeriod)

        WriteRealList("times", {0.0}.Concat(times))
        Sb.AppendLine("steps = DEFI_LIST_INST(")
        Sb.AppendLine("    METHODE='AUTO',")
        Dim rangeText As String = "    DEFI_LIST=_F(LIST_INST=times, "
        ' PAS_MINI is left out for steps below 1e-12. A minimum step between 0 and 1e-12 still
        ' sets SUBD_PAS_MINI below.
        If minStep >= 0.000000000001 Then rangeText &= "PAS_MINI=" & AsterNumber(minStep) & ", "
        rangeText &= "PAS_MAXI=" & AsterNumber(maxStep) & "),"
        Sb.AppendLine(rangeText)
        If minStep > 0.0 Then
            Sb.AppendLine("    ECHEC=_F(EVENEMENT='ERREUR', ACTION='DECOUPE', SUBD_METHODE='MANUEL', SUBD_PAS=4, SUBD_NIVEAU=50, SUBD_PAS_MINI=" & AsterNumber(minStep) & "),")
        Else
            ' Without a positive minimum, subdivision stops after 5 levels instead of at a minimum
            ' step size.
            Sb.AppendLine("    ECHEC=_F(EVENEMENT='ERREUR', ACTION='DECOUPE', SUBD_METHODE='MANUEL', SUBD_PAS=4, SUBD_NIVEAU=5),")
        End If
        Sb.AppendLine(")")
        ' All time steps, or every nth of them, are output.
        If Model.TimeStepSettings.OutputTimes = TimeStepSettingsClass.OutputTimesType.EveryN Then
            ' Math.Max keeps the archive step at 1 or more when the setting is zero or negative.
            Return "PAS_ARCH=" & Math.Max(1, Model.TimeStepSettings.KeepEveryNthTimeStep)
        End If
        ' The user's output times are output, or only time 0 if there are none.
        If outputTimes.Count = 0 Then
            ' An empty output list still archives time 0, so the archive list is never empty.
            WriteRealList("archive", {0.0})
        Else
            WriteRealList("archive", outputTimes)
        End If
        Return "LIST_INST=archive"
    End Function

    Private Function OutputTimePoints() As List(Of Double)
        Dim timePeriod As Double = Model.TimeStepSettings.TimePeriod
        Dim epsilon As Double = 0.000000001 * timePeriod

        ' The SortedSet sorts the times and drops exact duplicates, for example one given twice in
        ' a user list.
        Dim times As New SortedSet(Of Double)
        With Model.TimeStepSettings
            Select Case .OutputTimes
                Case TimeStepSettingsClass.OutputTimesType.Regular
                    Dim timeStart As Double = .RegularTimePointsStart.NativeValue
                    Dim timeIncrement As Double = .RegularTimePointsIncrement.NativeValue
                    If timeStart <= (timePeriod + epsilon) Then
                        ' For example, a period of 1, a start of 0 and an increment of 0.25 give
                        ' floor(4.000000004) + 1 = 5 points: 0, 0.25, 0.5, 0.75 and 1. The epsilon
                        ' keeps the last point when the quotient falls just short of 4.
                        Dim count As Double = Math.Floor((timePeriod - timeStart + epsilon) / timeIncrement) + 1
                        ' The count is checked before the loop, so an oversized request throws
                        ' without generating any times.
                        If count > MaxOutputTimePoints Then Throw New InvalidOperationException("The regular time points give more than " & MaxOutputTimePoints & " output times. Use a larger increment.")
                        For timeIndex As Long = 0 To CLng(count) - 1
                            ' Clamping keeps a point that overshoots by rounding from passing the
                            ' period.
                            times.Add(Math.Min(timeStart + timeIndex * timeIncrement, timePeriod))
                        Next
                    End If
                Case TimeStepSettingsClass.OutputTimesType.List
                    For Each timeUser As Double In .ListTimePointsUser
                        ' User times are converted from their unit into native time.
                        times.Add(.ListTimePointsUnit.ConvertToNative(timeUser))
                    Next
            End Select
        End With

        ' Times beyond the period plus epsilon are dropped, and those just above it are clamped to
        ' the period. Other output types give an empty list.
        Return times.Where(Function(time As Double) time <= timePeriod + epsilon).Select(Function(time As Double) Math.Min(time, timePeriod)).ToList()
    End Function

    Private Sub WriteRealList(ByVal name As String, ByVal values As IEnumerable(Of Double))
        Dim valuesList As List(Of Double) = values.ToList()
        Sb.AppendLine(name & " = DEFI_LIST_REEL(")
        Sb.AppendLine("    VALE=(")
        ' Writes eight values per line, each line ending with a comma. For example, ten values
        ' give lines of 8 and 2, and an empty list writes VALE=( ) with no lines.
        For valueIndex As Integer = 0 To valuesList.Count - 1 Step 8
            Sb.AppendLine("        " & String.Join(", ", valuesList.Skip(valueIndex).Take(8).Select(Function(value As Double) AsterNumber(value))) & ",")
        Next
        Sb.AppendLine("    ),")
        Sb.AppendLine(")")
    End Sub

    Private Shared Function AsterNumber(ByVal value As Double) As String
        ' The round-trip format and invariant culture give a '.' decimal point in every locale,
        ' for example 0.1 as "0.1" and 0.00001 as "1E-05".
        Return value.ToString("R", CultureInfo.InvariantCulture)
    End Function

    Private Class BeamSectionGroup
        Public GroupName As String
        Public GroupIndex As Integer
        Public Material As MaterialProperties
        ''' <summary>
        ''' Used in error messages, such as those of SectionProperty and ShearCoefficients, to point
        ''' at one element of the group.
        ''' </summary>
        Public FirstElementId As Integer
    End Class

    Private Class TrussSectionGroup
        Public GroupName As String
        Public GroupIndex As Integer
        Public Material As MaterialProperties
        Public FirstElementId As Integer
    End Class

    Private Class SpringSectionGroup
        Public GroupName As String
        Public GroupIndex As Integer
        Public Section As Double
        Public PretensionStrain As Double
    End Class

    Private Class SixDofSpringGroup
        Public GroupName As String
        Public GroupIndex As Integer
        Public Stiffnesses As Double()

        Public ReadOnly Property HasRotations As Boolean
            Get
                ' True when any of the entries at indices 3 to 5 is nonzero. Stiffnesses must hold
                ' at least six entries.
                Return Stiffnesses(3) <> 0 OrElse Stiffnesses(4) <> 0 OrElse Stiffnesses(5) <> 0
            End Get
        End Property
    End Class

    Private Class GapGroup
        Public GroupName As String
        Public GroupIndex As Integer
        Public Material As MaterialProperties
        Public Stiffness As Double
        Public Distance As Double
        Public MaterialName As String
    End Class

    Private Class PointMassCells
        Public GroupName As String
        Public MassGroups As New List(Of PointMassGroup)
    End Class

    Private Class PointMassGroup
        Public GroupName As String
        Public Mass As Double
    End Class

    Private Class ShellGroup
        Public GroupName As String
        Public GroupIndex As Integer
        Public Material As MaterialProperties
        Public FirstElementId As Integer
        Public VectorU As VectorDouble
    End Class

    Private Class BeamOrientationGroup
        Public GroupName As String
        Public GroupIndex As Integer
        Public VectorY As VectorDouble
    End Class

    Private Class MechanicalLoad
        Public LoadName As String
        ''' <summary>
        ''' WriteLoad sets this only for constant loads, to the name from ConstantLoadFunction.
        ''' </summary>
        Public FunctionName As String
        Public Follower As Boolean
    End Class

    Private Class ConstrainedNodeGroup
        Public GroupName As String
        Public GroupIndex As Integer
        Public TransformIndex As Integer
        ''' <summary>
        ''' Sorted by degree of freedom, so DofValuesText writes the values in a stable order.
        ''' </summary>
        Public Values As SortedDictionary(Of PointLoad.PointLoadType, Double)
    End Class

    Private Class ShellStressSet
        Public Groups As List(Of ShellGroup)
        Public Layers As Integer
        Public ConceptPrefix As String
        Public FieldNames As String()

        Public Function ConceptName(ByVal level As Integer) As String
            ' Joins ConceptPrefix with the lowercased ShellLevels entry at index level, giving a
            ' distinct concept name per level.
            Return ConceptPrefix & CodeAsterStudyFiles.ShellLevels(level).ToLowerInvariant()
        End Function
    End Class

    Private Class MaterialAssignment
        Public GroupName As String
        Public Material As MaterialProperties
        Public FirstElementId As Integer
        Public ElementKind As String
    End Class

    Private Class TemperatureVariable
        Public Operands As String
        Public ReferenceTemperature As Double
    End Class

    Private Class NodeTemperatureSource
        Public Constant As Double
        Public TimeFunction As ILoadComponent
        Public DisplayName As String
    End Class
End Class
