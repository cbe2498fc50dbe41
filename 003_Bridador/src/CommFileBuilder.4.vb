' Generates code_aster command text for thermal-stress temperatures and spring pre-tension
' temperatures, and checks symmetry, frictionless and pinned supports before export.
' WriteTemperatures gathers a temperature per mesh node and groups nodes that share a temperature
' into mesh node groups. It then appends CREA_CHAMP and, if there are several instants, CREA_RESU
' commands to Sb, and returns the operands text plus the reference temperature.
' WritePretensionTemperature does the same for a uniform unit field. The check routines raise
' InvalidOperationException with a user-facing message at the first constraint that can't be
' exported.
Imports System.Text
Imports Bridador.CodeAsterStudyFiles

Partial Friend Class CommFileBuilder

    '-----------------------------------------------------------------------
    'Temperature
    '-----------------------------------------------------------------------

    Private Function WriteTemperatures(shellGroups As List(Of ShellGroup)) As TemperatureVariable
        ' The first unsuppressed thermal stress property supplies the reference temperature; with
        ' none, nothing is written even if temperature loads exist.
        Dim first = CommonCode.GetFirst(Model.SelectionProperties.UnsuppressedItems(Of spThermalStress)())
        If first Is Nothing Then Return Nothing

        Dim refTemp = first.ReferenceTemperature().NativeValueTimeless()

        ' Keyed by node id and sorted, so groups are created in ascending node order. Assignment
        ' through add overwrites, so a node hit by several sources keeps the last one; node
        ' temperatures, handled after the loads, therefore win over temperature loads.
        Dim temperatureTags = New SortedDictionary(Of Integer, NodeTemperatureSource)()
        Dim add As Action(Of Integer, NodeTemperatureSource) =
                Sub(nodeId, tempSource)
                    temperatureTags(nodeId) = tempSource
                End Sub

        'Mesh nodes where temperature loads or static prescribed temperature boundary conditions are applied
        Dim timeDependentTemps = New List(Of ILoadComponent)
        For Each temp As spTemperature In Model.SelectionProperties.UnsuppressedItems(Of spTemperature)()
            ' A load without a named selection has no nodes and is skipped.
            If temp.GetNamedSelection Is Nothing Then Continue For

            If temp.UseInterval Then _
                Throw New InvalidOperationException(CommonUtilities.Capitalize(temp.DisplayName) & " doesn't apply at all times. Only temperatures that apply at all times can be exported to code_aster.")

            Dim tempLoadComponent = temp.TemperatureLoad().Component

            CheckTimeDependence(temp.DisplayName, {tempLoadComponent})
            If tempLoadComponent.DependsOnTime() And tempLoadComponent.DependsOnPosition() Then _
                Throw New InvalidOperationException(CommonUtilities.Capitalize(temp.DisplayName) & " depends on both time and position, which can't be exported to code_aster.")

            ' A time-dependent load shares one source object across all its nodes so they fall
            ' into one group. A constant load is evaluated at time 0 at each node's own position,
            ' so a position-dependent load yields a separate constant for each node.
            If tempLoadComponent.DependsOnTime() Then
                Dim tempSource = New NodeTemperatureSource With {.TimeFunction = tempLoadComponent, .DisplayName = temp.DisplayName}
                timeDependentTemps.Add(tempLoadComponent)
                For Each nodeId In temp.NodesToUse(Model)
                    add(nodeId, tempSource)
                Next
            Else
                For Each nodeAndPosition In temp.NodesAndPositionsToUse(Model, Poses)
                    add(nodeAndPosition.NodeId, New NodeTemperatureSource With {.Constant = tempLoadComponent.NativeValue(0, nodeAndPosition.Position), .DisplayName = temp.DisplayName})
                Next
            End If
        Next
        For Each temp As spNodeTemperature In Model.SelectionProperties.UnsuppressedItems(Of spNodeTemperature)()
            For Each nodeId In temp.NodeListExisting(Model.NumNodes)
                add(nodeId, New NodeTemperatureSource With {.Constant = temp.NativeValue(nodeId), .DisplayName = temp.DisplayName})
            Next
        Next

        ' No node received a temperature, so no field is written.
        If temperatureTags.Count = 0 Then Return Nothing

        Dim nodeGroupNames = New List(Of String)
        Dim nodeGroups = New List(Of Integer)
        Dim temperatureSources = New List(Of NodeTemperatureSource)

        'If the same temperature is used on different nodes, then we group the nodes together
        'into a different node group for each different temperature. A temperature field is
        'then defined for each node group.
        Dim constantTempGroups = New Dictionary(Of Double, Integer)
        ' Time-dependent sources are keyed by their load component, so each such load gets its own
        ' group.
        Dim timeFuncTempGroups = New Dictionary(Of ILoadComponent, Integer)
        For Each nodeAndTemp In temperatureTags
            Dim nodeGroup As Integer
            Dim nodeGroupFound As Boolean
            Dim source = nodeAndTemp.Value
            If source.TimeFunction Is Nothing Then
                nodeGroupFound = constantTempGroups.TryGetValue(source.Constant, nodeGroup)
            Else
                nodeGroupFound = timeFuncTempGroups.TryGetValue(source.TimeFunction, nodeGroup)
            End If

            If Not nodeGroupFound Then
                ' The group index is the position in nodeGroupNames, nodeGroups and
                ' temperatureSources; these three lists must stay aligned because formateTempVal
                ' reads them by the same index.
                nodeGroup = nodeGroupNames.Count
                Dim groupId = Mesh.AddNodeGroup("temp_" & (nodeGroup + 1))
                ' Stores the name the mesh holds for the new group, which is later written as
                ' GROUP_NO.
                nodeGroupNames.Add(Mesh(groupId))
                nodeGroups.Add(groupId)
                temperatureSources.Add(source)
                If source.TimeFunction Is Nothing Then
                    constantTempGroups.Add(source.Constant, nodeGroup)
                Else
                    timeFuncTempGroups.Add(source.TimeFunction, nodeGroup)
                End If
            End If
            Mesh.AddNodeToGroups(nodeAndTemp.Key, nodeGroups(nodeGroup))
        Next

        Sb.AppendLine("# Temperatures for thermal stress, reference temperature " & AsterNumber(refTemp))
        Sb.AppendLine()

        ' Shell groups need four temperature components; formatTemp repeats the same value in all
        ' four, so shell temperature is uniform through the thickness.
        Dim isShell = shellGroups.Count > 0
        Dim operands = If(isShell, "NOM_CMP=('TEMP', 'TEMP_MIL', 'TEMP_INF', 'TEMP_SUP'), ", "NOM_CMP='TEMP', ")

        Dim WriteTempField = Sub(tempVariable As String, cham As String, value As String)
                                 'Create the temperature field
                                 Sb.AppendLine(tempVariable & " = CREA_CHAMP(")
                                 Sb.AppendLine("    TYPE_CHAM='" & cham & "',")
                                 Sb.AppendLine("    OPERATION='AFFE',")
                                 Sb.AppendLine("    MAILLAGE=mesh,")
                                 Sb.AppendLine("    AFFE=(")
                                 If isShell AndAlso cham = "NOEU_TEMP_R" Then
                                     'Shell temperature field (TEMP_SUP is the value at +Z)
                                     Sb.AppendLine("        _F(TOUT='OUI', " & operands & "VALE=(" & value & ")),")
                                 Else
                                     'Solid or truss temperature field
                                     Sb.AppendLine("        _F(TOUT='OUI', NOM_CMP='TEMP', VALE=" & value & "),")
                                 End If
                                 Sb.AppendLine("    ),")
                                 Sb.AppendLine(")")
                                 Sb.AppendLine()
                             End Sub

        ' Shared by the formateTempVal closure, so successive calls write tfld_1, tfld_2 and so
        ' on.
        Dim valueIndex = 0

        Dim formatTemp = Function(temp As Double) As String
                             If isShell Then Return "(" & AsterNumber(temp) & ", " & AsterNumber(temp) & ", " & AsterNumber(temp) & ", " & AsterNumber(temp) & ")"
                             Return AsterNumber(temp)
                         End Function

        ' Appends one nodal temperature field and returns its variable name. A whole-mesh entry at
        ' the reference temperature comes first, then one entry per node group, so nodes outside
        ' every group stay at the reference temperature.
        Dim formateTempVal = Function(val As Double?) As String
                                 valueIndex += 1
                                 Dim fieldName = "tfld_" & valueIndex
                                 Sb.AppendLine(fieldName & " = CREA_CHAMP(")
                                 Sb.AppendLine("    TYPE_CHAM='NOEU_TEMP_R',")
                                 Sb.AppendLine("    OPERATION='AFFE',")
                                 Sb.AppendLine("    MAILLAGE=mesh,")
                                 Sb.AppendLine("    AFFE=(")
                                 Sb.AppendLine("        _F(TOUT='OUI', " & operands & "VALE=" & formatTemp(refTemp) & "),")
                                 ' Without a time the field holds the reference temperature alone.
                                 If val IsNot Nothing Then
                                     For g = 0 To nodeGroupNames.Count - 1
                                         Dim groupSource = temperatureSources(g)
                                         ' Time-dependent sources are evaluated at the requested
                                         ' time with no position; loads depending on both time and
                                         ' position were rejected above.
                                         Dim groupTemp As Double = If(groupSource.TimeFunction Is Nothing, groupSource.Constant, groupSource.TimeFunction.NativeValue(val.Value, Nothing))
                                         Sb.AppendLine("        _F(GROUP_NO='" & nodeGroupNames(g) & "', " & operands & "VALE=" & formatTemp(groupTemp) & "),")
                                     Next
                                 End If
                                 Sb.AppendLine("    ),")
                                 Sb.AppendLine(")")
                                 Sb.AppendLine()
                                 Return fieldName
                             End Function

        ' Each pair is an instant written to the result (Key) and the time at which loads are
        ' evaluated (Value); a Value of Nothing means the reference temperature alone.
        Dim Series As New List(Of KeyValuePair(Of Double, Double?))
        ' In a non-quasi-static analysis the load ramps: instant 0 is the reference field and
        ' instant 1 holds the loads evaluated at time 0. In a quasi-static analysis with
        ' time-dependent loads, each merged time point becomes an instant evaluated at that same
        ' time. A quasi-static analysis with only constant loads leaves the series empty.
        If Not QuasiStatic() Then
            Series.Add(New KeyValuePair(Of Double, Double?)(0, Nothing))
            Series.Add(New KeyValuePair(Of Double, Double?)(1, 0))
        ElseIf timeDependentTemps.Count > 0 Then

            Dim TimeSteps As New TimePoints
            For Each tempComponent In timeDependentTemps
                TimeSteps.Merge(New TimePoints({tempComponent}, Model.TimeStepSettings.TimePeriod, Nothing, 1))
            Next

            For Each t As Double In TimeSteps.GetAsList()
                Series.Add(New KeyValuePair(Of Double, Double?)(t, t))
            Next

        End If

        Dim temps = New TemperatureVariable With {.ReferenceTemperature = refTemp}

        ' With zero or one entry, a single field evaluated at time 0 is passed directly; for
        ' example, a quasi-static analysis with only constant temperatures.
        If Series.Count <= 1 Then
            temps.Operands = "CHAM_GD=" & formateTempVal(0)
        Else
            ' All fields are written before CREA_RESU because it refers to them by name.
            Dim valueStrings = New List(Of String)
            For Each S In Series
                valueStrings.Add(formateTempVal(S.Value))
            Next

            Sb.AppendLine("temps = CREA_RESU(")
            Sb.AppendLine("    OPERATION='AFFE',")
            Sb.AppendLine("    TYPE_RESU='EVOL_THER',")
            Sb.AppendLine("    NOM_CHAM='TEMP',")
            Sb.AppendLine("    AFFE=(")

            For v = 0 To Series.Count - 1
                Sb.AppendLine("        _F(CHAM_GD=" & valueStrings(v) & ", INST=" & AsterNumber(Series(v).Key) & "),")
            Next

            Sb.AppendLine("    ),")
            Sb.AppendLine(")")
            Sb.AppendLine()
            ' Constant extrapolation keeps the first and last fields outside the range of
            ' instants.
            temps.Operands = "EVOL=temps, NOM_CHAM='TEMP', PROL_GAUCHE='CONSTANT', PROL_DROITE='CONSTANT'"
        End If

        Return temps
    End Function

    Private Function WritePretensionTemperature(springGroups As List(Of SpringSectionGroup)) As TemperatureVariable

        ' Only needed when at least one spring group has a nonzero pre-tension strain.
        If Not springGroups.Exists(Function(group As SpringSectionGroup) group.PretensionStrain <> 0) Then Return Nothing

        Sb.AppendLine("# Temperature that multiplies the thermal strain of springs with pre-tension")

        'Uniform temperature field
        Dim WriteTempField = Sub(tempScalarName As String, value As Double)
                                 Sb.AppendLine(tempScalarName & " = CREA_CHAMP(")
                                 Sb.AppendLine("    TYPE_CHAM='NOEU_TEMP_R',")
                                 Sb.AppendLine("    OPERATION='AFFE',")
                                 Sb.AppendLine("    MAILLAGE=mesh,")
                                 Sb.AppendLine("    AFFE=_F(TOUT='OUI', NOM_CMP='TEMP', VALE=" & AsterNumber(value) & "),")
                                 Sb.AppendLine(")")
                                 Sb.AppendLine()
                             End Sub

        ' A reference temperature of 0 with a field value of 1 gives a temperature difference of
        ' exactly 1.
        Dim temps = New TemperatureVariable With {.ReferenceTemperature = 0}
        ' Quasi-static applies the unit field at once; otherwise it ramps from 0 at instant 0 to 1
        ' at instant 1, matching the ramp in WriteTemperatures, and stays constant afterwards.
        If QuasiStatic() Then
            WriteTempField("tpre_1", 1)
            temps.Operands = "CHAM_GD=tpre_1"

        Else
            WriteTempField("tpre_0", 0)
            WriteTempField("tpre_1", 1)

            Sb.AppendLine("pretens = CREA_RESU(")
            Sb.AppendLine("    OPERATION='AFFE',")
            Sb.AppendLine("    TYPE_RESU='EVOL_THER',")
            Sb.AppendLine("    NOM_CHAM='TEMP',")
            Sb.AppendLine("    AFFE=(")
            Sb.AppendLine("        _F(CHAM_GD=tpre_0, INST=" & AsterNumber(0) & "),")
            Sb.AppendLine("        _F(CHAM_GD=tpre_1, INST=" & AsterNumber(1) & "),")
            Sb.AppendLine("    ),")
            Sb.AppendLine(")")
            Sb.AppendLine()
            temps.Operands = "EVOL=pretens, NOM_CHAM='TEMP', PROL_GAUCHE='CONSTANT', PROL_DROITE='CONSTANT'"
        End If

        Return temps
    End Function

    '-----------------------------------------------------------------------
    'Constraint checks
    '-----------------------------------------------------------------------

    Private Sub CheckUnsupportedConstraints()
        ' Symmetries are checked first, then frictionless supports, then pinned supports; the
        ' first unsupported item throws and stops the export.
        For Each symmetry In Model.SelectionProperties.UnsuppressedItems(Of spSymmetry)()
            CheckSymmetry(symmetry)
        Next

        For Each support In Model.SelectionProperties.UnsuppressedItems(Of spFrictionlessSupport)
            CheckFrictionlessSupport(support)
        Next

        For Each support In Model.SelectionProperties.UnsuppressedItems(Of spPinnedSupport)
            Dim ns = support.GetNamedSelection
            ' A pinned support without a named selection is skipped; the others must be on a node
            ' selection.
            If ns Is Nothing Then Continue For
            If Not ns.MatchesType(SelectionType.Nodes) Then _
                Throw New InvalidOperationException(CommonUtilities.Capitalize(support.DisplayName) & " is applied to faces. Only pinned supports on nodes can be exported to code_aster so far.")
        Next
    End Sub

    ''' <summary>
    ''' Returns the node of each pinned support whose node selection holds exactly one node; a node
    ''' shared by two such supports appears twice.
    ''' </summary>
    Private Function SingleNodePinnedSupportNodes() As List(Of Integer)
        Dim nodes = New List(Of Integer)
        For Each support In Model.SelectionProperties.UnsuppressedItems(Of spPinnedSupport)
            Dim ns = support.GetNamedSelection
            If ns Is Nothing OrElse Not ns.MatchesType(SelectionType.Nodes) OrElse ns.Count <> 1 Then Continue For
            nodes.Add(CommonCode.GetFirst(ns.NodesOrdered))
        Next
        Return nodes
    End Function

    ''' <summary>
    ''' Checks run in order and the first match wins; any other element is reported as a beam. Used
    ''' only to word error messages.
    ''' </summary>
    Private Shared Function LineElementKind(element As ElementWrapper) As String
        If IsExportedTruss(element) Then Return "truss"
        If IsExportedSpring(element) Then Return "spring"
        If IsExportedSixDofSpring(element) Then Return "6 DOF spring"
        If IsExportedGap(element) Then Return "gap"
        Return "beam"
    End Function

    Private Sub CheckSymmetry(symmetry As spSymmetry)
        Dim selection = symmetry.GetNamedSelection
        If selection IsNot Nothing Then
            ' Shells may only receive symmetry on 1D (edge) faces; beams and the exported line
            ' kinds only on point (end) faces; any other element type throws.
            For Each face In Model.NamedSelections.FacesInSelection(selection)
                Dim element = Model.Element(face.ElemID)
                If element.IsShell() Then
                    If Not element.Face(face.FaceID).Is1D() Then _
                        Throw New InvalidOperationException(CommonUtilities.Capitalize(symmetry.DisplayName) & " is applied to a surface face of shell element " & face.ElemID & ". Symmetry can only be applied to the edge faces of shells.")
                ElseIf Not element.IsBeam() AndAlso Not IsExportedTruss(element) AndAlso Not IsExportedSpring(element) AndAlso Not IsExportedSixDofSpring(element) AndAlso Not IsExportedGap(element) Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(symmetry.DisplayName) & " is applied to element " & face.ElemID & ", which isn't a beam, truss, spring, 6 DOF spring, gap or shell. Only symmetry on the end faces of beams, trusses, springs, 6 DOF springs and gaps and the edge faces of shells can be exported to code_aster so far.")
                ElseIf element.FaceShape(face.FaceID) <> FaceShapeType.Point Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(symmetry.DisplayName) & " is applied to the edge face of " & LineElementKind(element) & " element " & face.ElemID & ". Symmetry can only be applied to the end faces of beams, trusses, springs, 6 DOF springs and gaps.")
                End If
            Next
        End If
    End Sub

    Private Sub CheckFrictionlessSupport(support As spFrictionlessSupport)
        ' A nonzero normal displacement is requested when the distance varies in time or has a
        ' nonzero timeless value.
        Dim permitNonzeroNormalDisp = support.DistanceLoadScalar.Component.DependsOnTime() OrElse support.DistanceLoadScalar.NativeValueTimeless() <> 0
        Dim selection = support.GetNamedSelection
        If selection IsNot Nothing Then
            For Each face In Model.NamedSelections.FacesInSelection(selection)
                Dim element = Model.Element(face.ElemID)
                Dim isTrussOrSpring = IsExportedTruss(element) OrElse IsExportedSpring(element)
                ' 6 DOF springs are rejected on any face. Trusses and springs accept only face 1,
                ' the edge face. Line elements may use face 1 only with zero normal displacement,
                ' so beam end faces may still carry a nonzero distance, and shells accept any
                ' face.
                If IsExportedSixDofSpring(element) Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(support.DisplayName) & " is applied to 6 DOF spring element " & face.ElemID & ". Frictionless supports can't be applied to 6 DOF springs, because their faces have no direction. Constrain the spring's nodes instead.")
                ElseIf Not element.IsBeam() AndAlso Not isTrussOrSpring AndAlso Not element.IsShell() Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(support.DisplayName) & " is applied to element " & face.ElemID & ", which isn't a beam, truss, spring or shell. Only frictionless supports on the edge and end faces of beams, the edge faces of trusses and springs and the faces of shells can be exported to code_aster so far.")
                ElseIf isTrussOrSpring AndAlso face.FaceID <> 1 Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(support.DisplayName) & " is applied to the end face of " & LineElementKind(element) & " element " & face.ElemID & ". It can only be applied to the edge faces of trusses and springs.")
                ElseIf element.IsLine() AndAlso face.FaceID = 1 AndAlso permitNonzeroNormalDisp Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(support.DisplayName) & " is applied to the edge face of " & LineElementKind(element) & " element " & face.ElemID & ". Its normal displacement must be zero at all times on edge faces.")
                End If
            Next
        End If
    End Sub

End Class
