' Builds the text of a code_aster command file in the shared StringBuilder from a ModelData and a
' MedFile mesh. Build drives the whole path in a fixed order: it checks the analysis settings,
' then gathers each element kind into groups and turns each non-empty kind into one AFFE_MODELE
' entry. It then writes the mesh, the model, sections, temperatures, materials, loads, the ramp
' function, the STAT_NON_LINE solve and the results, ending with FIN. Several fields, such as
' GapGroups and GapNodeGroupName, are filled during that path and read by later steps, so the
' order of calls in Build matters. Text returns whatever Build has appended so far.
Imports System.Text

Partial Friend Class CommFileBuilder

    Private ReadOnly Model As ModelData
    Public ReadOnly Mesh As MedFile
    Private ReadOnly Sb As New StringBuilder
    Private ReadOnly RequestedMacros As IList(Of FieldVariableType)

    Public ReadOnly Property WritesResults As Boolean

    Private Const SpringYoungsModulus As Double = 1.0
    Private Const SpringMaterialName As String = "mat_spr"

    ' Prepended to make a 24-character material name ending with the face ID.
    Private Const PretensionMaterialPrefix As String = "ms_"

    Private Const SixDofSpringMaterialName As String = "mat_dis"

    ''' <summary>
    ''' Filled by AddGapGroups during Build, then read by Build and WriteNonlinearStatic, so it is
    ''' empty until that call has run.
    ''' </summary>
    Private ReadOnly GapGroups As New List(Of GapGroup)
    Private ReadOnly GapTies As New List(Of Tuple(Of Integer, Integer))

    ''' <summary>Contains the IDs of all the nodes for all possible
    ''' gaps.  The elements in GAP_GROUPS, which have nodes for one
    ''' gap, do not look them up here.</summary>
    Private ReadOnly GapNodeIds As New HashSet(Of Integer)

    ''' <summary>
    ''' Stays Nothing until set while gaps are gathered. WriteNonlinearStatic adds it to the ELAS
    ''' node groups only when it is not Nothing.
    ''' </summary>
    Private GapNodeGroupName As String

    Private Const PlasticShellLayers As Integer = 3

    Private HasTri6Shells As Boolean
    Private HasQuad8Shells As Boolean

    ''' <summary>Contains the IDs of all nodes at the reference
    ''' points where 6-DOF springs are attached.</summary>
    Private ReadOnly ReferenceNodeIds As New HashSet(Of Integer)

    Private ReadOnly MassNodeIds As New HashSet(Of Integer)

    ''' <summary>
    ''' Backing field for Poses, computed on first use and then reused.
    ''' </summary>
    Private _Poses As List(Of ElementPose)
    Private ReadOnly Property Poses As List(Of ElementPose)
        Get
            ' The element poses are fetched once with both arguments Nothing, and every later read
            ' returns the same list.
            If _Poses Is Nothing Then
                _Poses = Model.ElementPoses(Nothing, Nothing)
            End If
            Return _Poses
        End Get
    End Property

    ' These are defined as functions so that the Ramp macro
    ' can be disabled if it is not needed.  The macro might
    ' be unstable if it is unnecessary.
    Private Const RampFunctionName As String = "ramp"
    Private Const MedSegment2 As Integer = 102
    Private Const MedPoint1 As Integer = 1

    Private Const MaxSampledTimePoints As Integer = 1001

    Private ShellFunctionCount As Integer
    Private Const NonQuasiStaticMinTimeStep As Double = 0.000001

    Private Const MaxOutputTimePoints As Integer = 100000

    ''' <summary>
    ''' Only stores the inputs. Nothing is written until Build is called.
    ''' </summary>
    Public Sub New(ByVal model As ModelData, ByVal mesh As MedFile, ByVal requestedMacros As IList(Of FieldVariableType))
        Me.Model = model
        Me.Mesh = mesh
        Me.RequestedMacros = requestedMacros
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return Sb.ToString()
        End Get
    End Property

    Public Sub Build()
        CheckAnalysisSettings()
        Sb.AppendLine("# " & CommonUtilities.GeneratedBy() & " for code_aster")
        Sb.AppendLine("DEBUT(LANG='EN')")
        Sb.AppendLine()
        ' Each element kind adds at most one _F entry here, and only when it has groups. If the
        ' list stays empty, the whole AFFE_MODELE block is left out.
        Dim modelAssignments As New List(Of String)
        Dim beamSectionGroups As New List(Of BeamSectionGroup)
        Dim beamOrientationGroups As New List(Of BeamOrientationGroup)
        AddBeamGroups(beamSectionGroups, beamOrientationGroups)
        If beamSectionGroups.Count > 0 Then
            modelAssignments.Add("_F(GROUP_MA=" & GroupNameTuple(beamSectionGroups) & ", PHENOMENE='MECANIQUE', MODELISATION='POU_D_T_GD')")
        End If
        Dim trussSectionGroups As List(Of TrussSectionGroup) = AddTrussGroups()
        Dim springSectionGroups As List(Of SpringSectionGroup) = AddSpringGroups()
        ' Truss and spring groups are merged into a single list of names, and that list gets the
        ' CABLE modelisation.
        Dim cableGroupNames As List(Of String) = CableGroups(trussSectionGroups, springSectionGroups)
        If cableGroupNames.Count > 0 Then
            modelAssignments.Add("_F(GROUP_MA=" & NameTuple(cableGroupNames) & ", PHENOMENE='MECANIQUE', MODELISATION='CABLE')")
        End If
        Dim sixDofSpringGroups As List(Of SixDofSpringGroup) = AddSixDofSpringGroups()
        ' Groups are split on HasRotations: those with rotations get DIS_TR, and the others get
        ' DIS_T.
        Dim dampingGroups As List(Of SixDofSpringGroup) = (From group In sixDofSpringGroups Where group.HasRotations).ToList         ' Must be full rank
        Dim displacementGroups As List(Of SixDofSpringGroup) = (From group In sixDofSpringGroups Where Not group.HasRotations).ToList ' Not full rank
        If dampingGroups.Count > 0 Then
            modelAssignments.Add("_F(GROUP_MA=" & NameTuple(From group In dampingGroups Select group.GroupName) & ", PHENOMENE='MECANIQUE', MODELISATION='DIS_TR')")
        End If
        If displacementGroups.Count > 0 Then
            modelAssignments.Add("_F(GROUP_MA=" & NameTuple(From group In displacementGroups Select group.GroupName) & ", PHENOMENE='MECANIQUE', MODELISATION='DIS_T')")
        End If
        ' A Nothing result means there are no reference-node cells, so no model entry is added for
        ' them.
        Dim referenceNodeGroupName As String = AddReferenceNodeCells()
        If referenceNodeGroupName IsNot Nothing Then
            modelAssignments.Add("_F(GROUP_MA='" & referenceNodeGroupName & "', PHENOMENE='MECANIQUE', MODELISATION='DIS_TR')")
        End If
        Dim pointMasses As PointMassCells = AddMassCells()
        If pointMasses IsNot Nothing Then
            modelAssignments.Add("_F(GROUP_MA='" & pointMasses.GroupName & "', PHENOMENE='MECANIQUE', MODELISATION='DIS_T')")
        End If
        ' Nothing is returned here. Instead, GapGroups and GapNodeGroupName are filled, and both
        ' must be set before the gap entry below and the solve section read them.
        AddGapGroups()
        If GapGroups.Count > 0 Then
            ' The gap node group is appended after the gap groups. For example, gap groups g1 and
            ' g2 plus node group gn give one DIS_T entry for all three names.
            modelAssignments.Add("_F(GROUP_MA=" & NameTuple((From group In GapGroups Select group.GroupName).Concat({GapNodeGroupName})) & ", PHENOMENE='MECANIQUE', MODELISATION='DIS_T')")
        End If
        Dim shellGroups As List(Of ShellGroup) = AddShellGroups()
        If shellGroups.Count > 0 Then
            modelAssignments.Add("_F(GROUP_MA=" & NameTuple(From group In shellGroups Select group.GroupName) & ", PHENOMENE='MECANIQUE', MODELISATION='COQUE_3D')")
        End If
        ' The mesh is written after all groups are gathered, and before AFFE_MODELE, which refers
        ' to the name mesh.
        WriteMesh(shellGroups)
        If modelAssignments.Count > 0 Then
            Sb.AppendLine("model = AFFE_MODELE(")
            Sb.AppendLine("    MAILLAGE=mesh,")
            Sb.AppendLine("    AFFE=(")
            For Each line In modelAssignments
                Sb.AppendLine("        " & line & ",")
            Next
            Sb.AppendLine("    ),")
            Sb.AppendLine(")")
            Sb.AppendLine()
        End If
        ' Reference nodes and point masses alone do not count as exportable elements. When this
        ' throws, Sb already holds the header, the mesh and any model block written above.
        If beamSectionGroups.Count = 0 And trussSectionGroups.Count = 0 And
           springSectionGroups.Count = 0 And sixDofSpringGroups.Count = 0 And
           GapGroups.Count = 0 And shellGroups.Count = 0 Then
            Throw New InvalidOperationException("There are no elements that can be exported to code_aster. Only 2-node beams, trusses, springs, 6 DOF springs, gaps and 6-node triangle and 8-node quadrilateral shells are supported so far.")
        End If
        WriteBeamSections(beamSectionGroups, beamOrientationGroups, trussSectionGroups,
                          springSectionGroups, sixDofSpringGroups, shellGroups,
                          referenceNodeGroupName, pointMasses)
        Dim temperatureFiles As TemperatureVariable = WriteTemperatures(shellGroups)
        WriteMaterials(beamSectionGroups, trussSectionGroups, springSectionGroups, sixDofSpringGroups,
                       shellGroups, temperatureFiles, WritePretensionTemperature(springSectionGroups))
        ' Loads are collected in this order, and STAT_NON_LINE lists them in the same order under
        ' EXCIT.
        Dim loads As List(Of MechanicalLoad) = WriteDisplacementConstraints()
        loads.AddRange(WritePinnedSupports())
        loads.AddRange(WriteNodeSurfaceCouplings())
        loads.AddRange(WriteConstraintEquations())
        loads.AddRange(WriteGapTies())
        loads.AddRange(WriteForces())
        loads.AddRange(WriteTractions())
        loads.AddRange(WritePressures())
        loads.AddRange(WriteLinePressures())
        loads.AddRange(WriteGravity(beamSectionGroups, trussSectionGroups, shellGroups, pointMasses))
        loads.AddRange(WriteMoments())
        ' This must come after every load is collected, because the ramp function is written only
        ' if some load names it. It also comes before STAT_NON_LINE, which refers to it through
        ' FONC_MULT.
        WriteRamp(loads)
        WriteNonlinearStatic(loads, beamSectionGroups, cableGroupNames, sixDofSpringGroups, shellGroups,
                             referenceNodeGroupName, pointMasses)
        ' The flag is true when any 6-DOF spring group has rotations, that is, when DIS_TR spring
        ' groups exist.
        WriteResults(beamSectionGroups, cableGroupNames, dampingGroups.Count > 0, shellGroups)
        Sb.AppendLine("FIN()")
    End Sub

    ''' <summary>
    ''' Only the Nonlinear3D analysis type passes. The time-step checks apply only when a time
    ''' period is set. A missing minimum step counts as 0 and a missing maximum as the time period.
    ''' So a period of 0 with no maximum step gives maxStep 0 and throws, and a minimum of 0.1 with
    ''' a maximum of 0.05 also throws.
    ''' </summary>
    Private Sub CheckAnalysisSettings()
        If Model.AnalysisType <> AnalysisTypeType.Nonlinear3D Then
            Throw New InvalidOperationException("Only the " & ModelData.AnalysisTypeName(AnalysisTypeType.Nonlinear3D) & " analysis type can be exported to code_aster.")
        End If
        If QuasiStatic() Then
            If Model.TimeStepSettings.TimePeriod < 0.0 Then
                Throw New InvalidOperationException("The time period is negative.")
            End If
            If Not Model.TimeStepSettings.AutomaticIncrementation Then
                Throw New InvalidOperationException("Turn on automatic time stepping in the analysis settings.")
            End If
            Dim minStep As Double = MinTimeStep()
            Dim maxStep As Double = MaxTimeStep()
            If minStep < 0.0 Then
                Throw New InvalidOperationException("The minimum time step size is negative.")
            End If
            If maxStep <= 0.0 Then
                Throw New InvalidOperationException("The maximum time step size must be greater than zero.")
            End If
            If minStep > maxStep Then
                Throw New InvalidOperationException("The minimum time step size is greater than the maximum time step size.")
            End If
            ' The increment is checked only when output times are regular.
            If Model.TimeStepSettings.OutputTimes = TimeStepSettingsClass.OutputTimesType.Regular AndAlso Model.TimeStepSettings.RegularTimePointsIncrement.NativeValue <= 0.0 Then
                Throw New InvalidOperationException("The increment of the regular time points must be greater than zero.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' A model counts as quasi-static exactly when its time-step settings have a time period.
    ''' </summary>
    Private Function QuasiStatic() As Boolean
        Return Model.TimeStepSettings.HasTimePeriod
    End Function

    ''' <summary>
    ''' In quasi-static runs, constant loads get no multiplier function. Otherwise they use the
    ''' ramp, so they grow from zero to full value at time 1.
    ''' </summary>
    Private Function ConstantLoadFunction() As String
        If QuasiStatic() Then
            Return Nothing
        Else
            Return RampFunctionName
        End If
    End Function

    ''' <summary>
    ''' This throws only when there is no time period and at least one component depends on time.
    ''' With a time period set, time-dependent components are allowed.
    ''' </summary>
    Private Sub CheckTimeDependence(ByVal displayName As String, ByVal components As IEnumerable(Of ILoadComponent))
        If Not QuasiStatic() AndAlso components.Any(Function(component) component.DependsOnTime()) Then
            Throw New InvalidOperationException(CommonUtilities.Capitalize(displayName) & " depends on time. Set a time period in the analysis settings to use time dependent loads and constraints.")
        End If
    End Sub

    ''' <summary>
    ''' The two-point table (0,0), (1,1) is written under the ramp name only when at least one
    ''' collected load uses that name as its FunctionName.
    ''' </summary>
    Private Sub WriteRamp(ByVal loads As List(Of MechanicalLoad))
        If loads.Exists(Function(load) load.FunctionName = RampFunctionName) Then
            Sb.AppendLine("# Loads and constraints are ramped up from zero to their full values at time 1")
            Dim ramp As New InterpolationTable(2)
            ramp.AddNextPair(0.0, 0.0)
            ramp.AddNextPair(1.0, 1.0)
            WriteTimeFunction(RampFunctionName, ramp)
        End If
    End Sub

    Private Function MinTimeStep() As Double
        ' An unset minimum step is treated as zero.
        If Model.TimeStepSettings.MinTimeStep Is Nothing Then
            Return 0.0
        Else
            Return Model.TimeStepSettings.MinTimeStep.NativeValue
        End If
    End Function

    Private Function MaxTimeStep() As Double
        ' An unset maximum step falls back to the full time period, which allows a single step
        ' over the period.
        If Model.TimeStepSettings.MaxTimeStep Is Nothing Then
            Return Model.TimeStepSettings.TimePeriod
        Else
            Return Model.TimeStepSettings.MaxTimeStep.NativeValue
        End If
    End Function

    Private Sub WriteNonlinearStatic(ByVal loads As List(Of MechanicalLoad), ByVal beamGroups As List(Of BeamSectionGroup), ByVal cableGroupNames As List(Of String), ByVal sixDofSpringGroups As List(Of SixDofSpringGroup), ByVal shellGroups As List(Of ShellGroup), ByVal referenceNodeGroupName As String, ByVal pointMasses As PointMassCells)
        ' WriteTimeList is called first, so anything it writes comes before STAT_NON_LINE. Its
        ' returned text is used as the ARCHIVAGE argument.
        Dim timeList As String = WriteTimeList()
        Sb.AppendLine()
        Sb.AppendLine("result = STAT_NON_LINE(")
        Sb.AppendLine("    MODELE=model,")
        Sb.AppendLine("    CHAM_MATER=material,")
        Sb.AppendLine("    CARA_ELEM=cara,")
        If loads.Count > 0 Then
            Sb.AppendLine("    EXCIT=(")
            For Each load In loads
                ' For example, load1 using the ramp and marked as a follower load becomes
                ' _F(CHARGE=load1, FONC_MULT=ramp, TYPE_CHARGE='SUIV').
                Dim line As String = "CHARGE=" & load.LoadName
                If load.FunctionName IsNot Nothing Then
                    line = line & ", FONC_MULT=" & load.FunctionName
                End If
                If load.Follower Then
                    line = line & ", TYPE_CHARGE='SUIV'"
                End If
                Sb.AppendLine("        _F(" & line & "),")
            Next
            Sb.AppendLine("    ),")
        End If
        ' Node-based groups get one shared ELAS relation with small strains. These are reference
        ' nodes, point masses, every 6-DOF spring group and the gap nodes.
        Dim nodeGroupNames As New List(Of String)
        If referenceNodeGroupName IsNot Nothing Then
            nodeGroupNames.Add(referenceNodeGroupName)
        End If
        If pointMasses IsNot Nothing Then
            nodeGroupNames.Add(pointMasses.GroupName)
        End If
        nodeGroupNames.AddRange(From group In sixDofSpringGroups Select group.GroupName)
        If GapNodeGroupName IsNot Nothing Then
            nodeGroupNames.Add(GapNodeGroupName)
        End If
        ' This branch is taken when none of the other kinds need a relation. A single COMPORTEMENT
        ' entry without GROUP_MA then gives the beam relation to the whole model.
        If nodeGroupNames.Count = 0 And cableGroupNames.Count = 0 And
           GapGroups.Count = 0 And shellGroups.Count = 0 Then
            Sb.AppendLine("    COMPORTEMENT=_F(RELATION='ELAS_POUTRE_GR', DEFORMATION='GROT_GDEP'),")
        Else
            Sb.AppendLine("    COMPORTEMENT=(")
            If beamGroups.Count > 0 Then
                Sb.AppendLine("        _F(GROUP_MA=" & GroupNameTuple(beamGroups) & ", RELATION='ELAS_POUTRE_GR', DEFORMATION='GROT_GDEP'),")
            End If
            If cableGroupNames.Count > 0 Then
                Sb.AppendLine("        _F(GROUP_MA=" & NameTuple(cableGroupNames) & ", RELATION='CABLE', DEFORMATION='GROT_GDEP'),")
            End If
            If nodeGroupNames.Count > 0 Then
                Sb.AppendLine("        _F(GROUP_MA=(" &
                              String.Join(", ", From name In nodeGroupNames Select "'" & name & "'") &
                              ",), RELATION='ELAS', DEFORMATION='PETIT'),")
            End If
            If GapGroups.Count > 0 Then
                Sb.AppendLine("        _F(GROUP_MA=" & NameTuple(From group In GapGroups Select group.GroupName) & ", RELATION='DIS_CHOC', DEFORMATION='PETIT'),")
            End If
            ' Shell groups are grouped by their distinct relation. For example, group A with
            ' isotropic hardening and groups B and C that are elastic give two entries:
            ' VMIS_ISOT_LINE for A and ELAS for B and C.
            For Each relation In (From group In shellGroups Select ShellRelation(group.Material)).Distinct
                Dim groupNames As IEnumerable(Of String) = From group In shellGroups
                                                           Where ShellRelation(group.Material) = relation
                                                           Select group.GroupName
                Sb.AppendLine("        _F(GROUP_MA=" & NameTuple(groupNames) &
                              ", RELATION='" & relation & "', DEFORMATION='GROT_GDEP'),")
            Next
            Sb.AppendLine("    ),")
        End If
        Sb.AppendLine("    INCREMENT=_F(LIST_INST=steps),")
        ' Each increment is allowed at most 50 global iterations.
        Sb.AppendLine("    CONVERGENCE=_F(ITER_GLOB_MAXI=50),")
        Sb.AppendLine("    ARCHIVAGE=_F(" & timeList & "),")
        Sb.AppendLine(")")
        Sb.AppendLine()
    End Sub

    ''' <summary>
    ''' Maps the shell material's plastic type to a code_aster relation. Bilinear isotropic
    ''' hardening and bilinear kinematic hardening have their own relations, and every other type
    ''' falls back to ELAS.
    ''' </summary>
    Private Shared Function ShellRelation(ByVal material As MaterialProperties) As String
        Select Case material.PlasticType
            Case MaterialTypeType.BilinearIsotropicHardening : Return "VMIS_ISOT_LINE"
            Case MaterialTypeType.BilinearKinematicHardening : Return "VMIS_ECMI_LINE"
            Case Else : Return "ELAS"
        End Select
    End Function

    ''' <summary>
    ''' A shell is plastic exactly when ShellRelation picks a relation other than ELAS, so the two
    ''' functions always agree.
    ''' </summary>
    Private Shared Function IsPlasticShell(ByVal material As MaterialProperties) As Boolean
        Return ShellRelation(material) <> "ELAS"
    End Function

End Class
