Friend Class RadiossWriter
    Private FileName As String
    'string that we cat all output onto
    Private FileContents As System.Text.StringBuilder
    ''' <summary>
    ''' Holds every validation problem, plus the message of any exception caught in the constructor.
    ''' Writing goes on after most problems, so a non-empty list means the deck may be missing
    ''' parts.
    ''' </summary>
    Public ReadOnly ErrorMessages As New List(Of String)
    'dictionaries matching model objects to radioss ids
    'name of material to integer id
    Dim Mat_Ids As New Dictionary(Of String, Integer)
    'name of named selection to integer id
    Dim NamedSelectionIds As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Group counter for named selections, kept apart from the general option counter.
    ''' NamedSelections throws unless it is still 1, so no group may be created before that step.
    ''' </summary>
    Dim NextGroupId As Integer = 1
    'ids of the composite shell groups, which named selection groups skip
    Dim CompositeGroupIds As New HashSet(Of Integer)
    ''' <summary>
    ''' Next free material id. SetMatIds raises it past the highest name-based id, so dummy
    ''' composite materials from GetNewMatId never reuse a real material's number.
    ''' </summary>
    Dim NextMatId As Integer = 1
    ''' <summary>
    ''' Single counter behind GetOptionId. Parts, properties, functions, skews, interfaces, plies,
    ''' stacks and ad hoc node groups all draw from it, so each id is unique in a run, and a part
    ''' shares its number with its own property.
    ''' </summary>
    Dim NextGeneralOptionId As Integer = 1
    ''' <summary>
    ''' Set in the constructor to one past the model's node count, so nodes added for beam
    ''' orientation and for support springs continue the mesh's own numbering.
    ''' </summary>
    Dim NextExtraNodeId As Integer = 0
    ''' <summary>
    ''' Set in the constructor to one past the model's element count. Support spring elements
    ''' created by NewElemId continue from there.
    ''' </summary>
    Dim NextExtraElemId As Integer = 0
    ''' <summary>
    ''' Counts every node handed out by NewNodeId.
    ''' </summary>
    Public NumExtraNodes As Integer = 0
    ''' <summary>
    ''' Filled by GenerateEngineOptions with the result fields whose shared output keywords were not
    ''' requested. Fields with their own immediate keyword, such as displacement or velocity, are
    ''' never added here.
    ''' </summary>
    Public ExcludeMacros As New List(Of FieldVariableType)
    ''' <summary>
    ''' Per-element orientation data, indexed by element id and fetched at the start of
    ''' GenerateStarterOptions. Shell angles, beam releases and orientation nodes, loads, couplings,
    ''' supports and constraints read it afterwards, so it must be set before Parts runs.
    ''' </summary>
    Dim Poses As List(Of ElementPose)
    ''' <summary>
    ''' Records decisions taken while writing: the element type per element id, ply id mappings and
    ''' composite shell set, shell material angles, the extra element count and the largest damping
    ''' beta.
    ''' </summary>
    Public Reinterpretations As New RadiossReinterpretations(False)
    ''' <summary>
    ''' Set while engine options are written, when rotation output is requested. It is read later
    ''' when deciding on the starter /IOFLAG block, so engine options must be generated first.
    ''' </summary>
    Dim RotationOutput As Boolean = False
    ''' <summary>
    ''' Filled by ModifyKeyword. AddStarterBlock drops any block whose keyword is a key here. Only
    ''' the keys matter; every value stored is 0.
    ''' </summary>
    Dim OmitStarterKeywords As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Ruler comment line appended before major sections. Its ticks every ten characters line up
    ''' with the 10-character fields from StrField, IntField and SkipFields and with the
    ''' 20-character real fields.
    ''' </summary>
    Public Shared ReadOnly FieldGuide As String = "#---1----|----2----|----3----|----4----|----5----|----6----|----7----|----8----|----9----|---10----|"
    ''' <summary>
    ''' Written into /VERS and /BEGIN. It also selects which trailing fields each /PLY block gets in
    ''' AddPartComposite.
    ''' </summary>
    Private Shared OrVersion As Integer = 2022
    ''' <summary>
    ''' Fixed list of starter keywords. The constructor copies it into AllowedStarterKeywordsLookup.
    ''' </summary>
    Public Shared AllowedStarterKeywords() As String = {
        "/ADMAS/0",
        "/BCS",
        "/BEAM",
        "/BEGIN",
        "/BRICK",
        "/BRIC20",
        "/CLOAD",
        "/DAMP",
        "/END",
        "/FUNCT",
        "/GRAV",
        "/GRBEAM/BEAM",
        "/GRBRIC/BRIC",
        "/GRNOD/NODE",
        "/GRSH3N/SH3N",
        "/GRSHEL/SHEL",
        "/GRSPRI/SPRI",
        "/GRTRUS/TRUS",
        "/IMPDISP",
        "/IMPVEL",
        "/INIVEL/TRA",
        "/INTER/TYPE2",
        "/INTER/TYPE24",
        "/IOFLAG",
        "/LINE/SEG",
        "/MAT/ELAST",
        "/MAT/COMPSH",
        "/MAT/PLAS_TAB",
        "/NODE",
        "/PART",
        "/PLOAD",
        "/PLY",
        "/PROP/BEAM",
        "/PROP/PCOMPP",
        "/PROP/SHELL",
        "/PROP/SOLID",
        "/PROP/SPR_GENE",
        "/PROP/SPRING",
        "/PROP/TRUSS",
        "/RBE2",
        "/RBE3",
        "/SH3N",
        "/SHELL",
        "/SKEW/FIX",
        "/SPRING",
        "/STACK",
        "/SURF/SEG",
        "/TETRA4",
        "/TETRA10",
        "/TRUSS"}
    ''' <summary>
    ''' Keys are the listed keywords; the stored values are always 0 and carry no meaning.
    ''' </summary>
    Private AllowedStarterKeywordsLookup As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Does all the work. After it returns, either FileContents holds the whole deck or
    ''' ErrorMessages explains where generation stopped. Callers check ErrorMessages and then call
    ''' WriteFile. The model's solver setting is switched for the duration and restored in Finally,
    ''' even when an exception is caught.
    ''' </summary>
    Public Sub New(ByVal fileName As String,
                   ByVal model As ModelData,
                   ByVal solutionObjects As SolutionObjectCollection)
        Me.FileName = fileName

        ' Filled before any validation, so the lookup exists whichever path the Try below takes.
        AllowedStarterKeywordsLookup = New Dictionary(Of String, Integer)
        For Each keyword As String In AllowedStarterKeywords
            AllowedStarterKeywordsLookup(keyword) = 0
        Next

        Dim solverTemp = model.Solver
        Try
            ' Restored in the Finally block, so model code sees this solver setting only while the
            ' deck is being generated.
            model.Solver = SolverType.Radioss 'this prevents fixing a material name to be Radioss -compatible

            ' Case-insensitive check through ToUpper. A name such as model_0000.rad passes and
            ' model.rad is rejected; Exit Try then skips all generation, so FileContents is never
            ' created.
            If Not fileName.ToUpper.EndsWith("_0000.RAD") Then
                ErrorMessages.Add("Incorrect filename. Must end with _0000.rad")
                Exit Try
            End If
            ' The run name is the file name without its directory and without its last nine
            ' characters, the length of "_0000.rad". For example, runs\bridge_0000.rad gives
            ' bridge.
            Dim runName As String = System.IO.Path.GetFileName(fileName)
            runName = runName.Substring(0, runName.Length - 9)
            ' Clipped to 80 characters, then padded with underscores to at least four. A file
            ' named ab_0000.rad therefore gives the run name ab__.
            runName = Sanitize(runName, 80)
            runName = runName.PadRight(4, "_")

            ' Extra nodes and elements are numbered after the mesh. With 500 nodes and 300
            ' elements, the first added node is 501 and the first added element 301.
            NextExtraNodeId = model.NumNodes() + 1
            NextExtraElemId = model.NumElements() + 1

            'STAR
            FileContents = New System.Text.StringBuilder
            ' Engine commands come first and are closed by /END/ENGINE; starter keywords follow in
            ' the same buffer after two comment lines.
            FileContents.AppendLine("# RADIOSS")
            FileContents.AppendLine("# " + CommonUtilities.GeneratedBy())
            ' Model comments are emitted with the same "# " prefix as the header lines.
            FileContents.Append(spComment.GenerateAllComments(model, "# ", 100))
            ' Must run before GenerateStarterOptions. It sets RotationOutput and fills
            ' ExcludeMacros, and the starter step reads RotationOutput to decide on /IOFLAG.
            GenerateEngineOptions(model, runName, solutionObjects)
            FileContents.AppendLine("/END/ENGINE")
            FileContents.AppendLine("#")
            FileContents.AppendLine("#")
            GenerateStarterOptions(model, runName)
        Catch ex As Exception
            ErrorMessages.Add(ex.Message)
        Finally
            ' Runs on every path, including the early Exit Try for a bad file name.
            model.Solver = solverTemp
        End Try

    End Sub

    ''' <summary>
    ''' Writes the engine commands: run header, time period, version, animation and time-history
    ''' timing, one animation keyword per requested result field, then keywords shared by several
    ''' fields once each, then any custom engine text. As a side effect it sets RotationOutput and
    ''' lists unrequested shared fields in ExcludeMacros.
    ''' </summary>
    Private Sub GenerateEngineOptions(ByVal model As ModelData,
                                      ByVal runName As String,
                                      ByVal solutionObjects As SolutionObjectCollection)
        ' The /RUN line carries the run name, and the next line carries the model's time period as
        ' plain text, not through a real field.
        FileContents.AppendLine("/RUN/" & runName & "/1/")
        FileContents.AppendLine(model.TimeStepSettings.TimePeriod)
        FileContents.AppendLine("/VERS/" & OrVersion.ToString())

        ' Animation frames start at RegularTimePointsStart and repeat every
        ' RegularTimePointsIncrement. The same increment is reused as the time-history file
        ' interval below, so both outputs share one sampling step.
        Dim dt_start As Double = model.TimeStepSettings.RegularTimePointsStart.NativeValue
        Dim dt_increment As Double = model.TimeStepSettings.RegularTimePointsIncrement.NativeValue

        FileContents.AppendLine("/ANIM/DT")
        FileContents.AppendLine(RealFieldAllowZero(dt_start) + RealFieldAllowZero(dt_increment))

        'turn on output based on the macros used by the solver
        FileContents.AppendLine("/TH/VERS/2021")
        ' The history interval line uses only the increment, written as one 20-character real
        ' field.
        FileContents.AppendLine("/TFILE/4")
        FileContents.AppendLine(RealFieldAllowZero(dt_increment))

        ' Flags for fields whose keywords are shared or deferred. Each shared keyword is then
        ' written once after the loop, however many fields ask for it, and the flags also decide
        ' what goes into ExcludeMacros.
        Dim sectionForceUOutputNeeded As Boolean = False
        Dim sectionForceVOutputNeeded As Boolean = False
        Dim torsionOutputNeeded As Boolean = False
        Dim bendingMomentVOutputNeeded As Boolean = False
        Dim ForceNode1MagNotNeeded As Boolean = False
        Dim MomentNode1MagNotNeeded As Boolean = False
        Dim internalEnergyOutputNeeded As Boolean = False
        Dim kineticEnergyOutputNeeded As Boolean = False
        Dim timeStepOutputNeeded As Boolean = False
        Dim stressNeeded As Boolean = False
        Dim stress11Needed As Boolean = False

        ' Each requested field either writes its keyword at once or sets a flag. Fields not named
        ' in the Select are skipped here and never excluded either.
        For Each fieldtype As FieldVariableType In solutionObjects.MacrosForSolverToGenerate(model, False)
            Select Case fieldtype
                Case FieldVariableType.DisplacementMag
                    FileContents.AppendLine("/ANIM/VECT/DISP")
                ' RotationX stands for rotational output as a whole. Besides its keyword it sets
                ' RotationOutput, which later adds the /IOFLAG block after /BEGIN.
                Case FieldVariableType.RotationX
                    FileContents.AppendLine("/ANIM/VECT/DROT")
                    RotationOutput = True
                Case FieldVariableType.VelocityMag
                    FileContents.AppendLine("/ANIM/VECT/VEL")
                Case FieldVariableType.AccelerationMag
                    FileContents.AppendLine("/ANIM/VECT/ACC")
                Case FieldVariableType.AngularVelocityMag
                    FileContents.AppendLine("/ANIM/VECT/VROT")
                Case FieldVariableType.ReactionForceMag
                    FileContents.AppendLine("/ANIM/VECT/FREAC")
                Case FieldVariableType.ReactionMomentMag
                    FileContents.AppendLine("/ANIM/VECT/MREAC")
                Case FieldVariableType.StressXX
                    FileContents.AppendLine("/ANIM/BRICK/TENS/STRESS")
                ' StressUU asks for shell stress tensors at the lower, upper and mid surfaces plus
                ' two transverse shear components. It also triggers the per-ply shell stress
                ' keyword after the loop.
                Case FieldVariableType.StressUU
                    FileContents.AppendLine("/ANIM/SHELL/TENS/STRESS/LOWER")
                    FileContents.AppendLine("/ANIM/SHELL/TENS/STRESS/UPPER")
                    FileContents.AppendLine("/ANIM/SHELL/TENS/STRESS/MEMB")
                    FileContents.AppendLine("/ANIM/SHELL/SIGYZ")
                    FileContents.AppendLine("/ANIM/SHELL/SIGZX")
                    stressNeeded = True
                Case FieldVariableType.Stress11
                    stress11Needed = True
                Case FieldVariableType.StressVonMises
                    FileContents.AppendLine("/ANIM/BRICK/VONM")
                Case FieldVariableType.StrainXX
                    FileContents.AppendLine("/ANIM/BRIC/TENS/STRAIN")
                Case FieldVariableType.Strain11
                    FileContents.AppendLine("/ANIM/SHELL/IDPLY/STRAIN/ALL")
                Case FieldVariableType.SectionForceU
                    sectionForceUOutputNeeded = True
                Case FieldVariableType.SectionForceV
                    sectionForceVOutputNeeded = True
                Case FieldVariableType.Torsion
                    torsionOutputNeeded = True
                Case FieldVariableType.BendingMomentV
                    bendingMomentVOutputNeeded = True
                Case FieldVariableType.ForceNode1Mag
                    ForceNode1MagNotNeeded = True
                Case FieldVariableType.MomentNode1Mag
                    MomentNode1MagNotNeeded = True
                Case FieldVariableType.ElementTimeStep
                    FileContents.AppendLine("/ANIM/ELEM/DT")
                Case FieldVariableType.InternalEnergy
                    internalEnergyOutputNeeded = True
                Case FieldVariableType.KineticEnergy
                    kineticEnergyOutputNeeded = True
                Case FieldVariableType.TimeStep
                    timeStepOutputNeeded = True
            End Select
        Next fieldtype

        ' Beam and truss force output is shared by section forces, torsion and bending. For
        ' example, asking only for Torsion still writes both force keywords.
        If sectionForceUOutputNeeded Or
           sectionForceVOutputNeeded Or
           torsionOutputNeeded Or
           bendingMomentVOutputNeeded Then
            FileContents.AppendLine("/ANIM/BEAM/FORC")
            FileContents.AppendLine("/ANIM/TRUSS/FORC")
        End If

        ' Spring force output serves the three fields tested here; SectionForceU also needs beam
        ' and truss forces above, so it appears in both conditions.
        If sectionForceUOutputNeeded Or
           ForceNode1MagNotNeeded Or
           MomentNode1MagNotNeeded Then
            FileContents.AppendLine("/ANIM/SPRING/FORC")
        End If

        ' Per-ply shell stress is written once when either StressUU or Stress11 is requested.
        If stressNeeded Or stress11Needed Then
            FileContents.AppendLine("/ANIM/SHELL/IDPLY/STRESS/ALL")
        End If

        ' Every shared-keyword field left unrequested goes into ExcludeMacros. For example, a run
        ' asking only for Torsion excludes the other ten fields tracked here.
        If sectionForceUOutputNeeded = False Then ExcludeMacros.Add(FieldVariableType.SectionForceU)
        If sectionForceVOutputNeeded = False Then ExcludeMacros.Add(FieldVariableType.SectionForceV)
        If torsionOutputNeeded = False Then ExcludeMacros.Add(FieldVariableType.Torsion)
        If bendingMomentVOutputNeeded = False Then ExcludeMacros.Add(FieldVariableType.BendingMomentV)
        If ForceNode1MagNotNeeded = False Then ExcludeMacros.Add(FieldVariableType.ForceNode1Mag)
        If MomentNode1MagNotNeeded = False Then ExcludeMacros.Add(FieldVariableType.MomentNode1Mag)
        If internalEnergyOutputNeeded = False Then ExcludeMacros.Add(FieldVariableType.InternalEnergy)
        If kineticEnergyOutputNeeded = False Then ExcludeMacros.Add(FieldVariableType.KineticEnergy)
        If timeStepOutputNeeded = False Then ExcludeMacros.Add(FieldVariableType.TimeStep)
        If stressNeeded = False Then ExcludeMacros.Add(FieldVariableType.StressUU)
        If stress11Needed = False Then ExcludeMacros.Add(FieldVariableType.Stress11)

        ' Custom engine text items are appended after all generated engine commands, in the order
        ' from SelectionPropertyCollection.Sort, so they come last before /END/ENGINE.
        For Each item As spRadiossCustomEngineInput In SelectionPropertyCollection.Sort(model.SelectionProperties.UnsuppressedItems(Of spRadiossCustomEngineInput))
            CustomText(item)
        Next item

    End Sub

    ''' <summary>
    ''' Writes the starter keywords in an order that later steps depend on. The omit list is known
    ''' before any block is added, and poses exist before elements. Parts register composite group
    ''' ids before named selection groups are numbered, and groups exist before the constraints,
    ''' contacts and loads that refer to them. /END closes the section after custom definitions.
    ''' </summary>
    Private Sub GenerateStarterOptions(ByVal model As ModelData,
                                       ByVal runName As String)
        ' Runs first, so every later AddStarterBlock call, including the one for /BEGIN, already
        ' honours the omit list.
        ModifyKeyword(model)

        ' Both arguments are Nothing. The returned list is indexed by element id throughout this
        ' class.
        Poses = model.ElementPoses(Nothing, Nothing)
        Dim errMesg As String
        ' Orientation problems are reported but do not stop writing.
        If model.OrientationErrorMessage(Poses, errMesg) = True Then
            ErrorMessages.Add(errMesg)
        End If

        ' /BEGIN holds the run name in a 100-character field and the version, then the output and
        ' input unit names (kg, m, s), each in a 20-character field with blank fields between.
        ' Both unit sets are declared the same.
        Dim block As StarterBlock
        block = New StarterBlock("/BEGIN")
        block.Add(StrField(runName, 10))
        block.Add(IntField(OrVersion)) '/vers
        block.Add(SkipFields(9))
        block.Add(StrField("kg", 2)) 'Output unit mass
        block.Add(StrField("m", 2)) 'length
        block.Add(StrField("s", 2)) 'time
        block.Add(SkipFields(4))
        block.Add(StrField("kg", 2)) 'input mass
        block.Add(StrField("m", 2)) 'length
        block.Add(StrField("s", 2)) 'time
        block.Add(SkipFields(4))
        AddStarterBlock(block)

        ' Written only if rotation output was requested in the engine commands; the flag goes in
        ' the seventh field after six blanks.
        If RotationOutput Then
            block = New StarterBlock("/IOFLAG")
            block.Add(SkipFields(6))
            block.Add(IntField(1)) 'rotational animation flag
            AddStarterBlock(block)
        End If

        ' Materials come before Parts because SetMatIds, called inside Materials, fills the
        ' Mat_Ids that Parts looks up.
        Nodes(model)
        Materials(model)
        Parts(model)

        ' Groups for every visible named selection are created here. This comes after Parts has
        ' registered composite group ids and before any caller of FindOrCreateGroup that uses the
        ' group counter.
        NamedSelections(model)

        InitialConditionsVelocity(model)

        Constraints(model) 'has to be after sets
        Velocity(model)

        Contact(model)
        ForceAndMoment(model)
        UniformPressure(model)
        Gravity(model)
        RayleighDamping(model)

        NodeSurfaceCoupling(model)
        ElasticSupport(model)
        CompressionOnlySupport(model)
        PointMass(model)

        ' A ruler line separates the generated keywords from the custom model text that follows.
        FileContents.AppendLine(FieldGuide)

        ' Custom text lands after all generated keywords and just before /END.
        CustomModelDefinition(model)

        block = New StarterBlock("/END")
        AddStarterBlock(block)
    End Sub

    ''' <summary>
    ''' Writes every model node with its mesh coordinates through NodeBlock, keeping the model's
    ''' node ids unchanged.
    ''' </summary>
    Private Sub Nodes(ByVal model As ModelData)
        NodeBlock(model.AllNodeIds, Function(nodeId As Integer) model.Mesh.Coordinates(nodeId))
    End Sub

    ''' <summary>
    ''' Writes one /NODE block for the given ids. The coordinate delegate lets the same code write
    ''' mesh nodes and extra nodes held in a dictionary. An empty sequence writes nothing at all,
    ''' not even the keyword.
    ''' </summary>
    Private Sub NodeBlock(ByVal nodeIds As IEnumerable(Of Integer),
                          ByVal coordinates As DelegateIntegerToVector)
        ' The sequence is walked once only to test for emptiness, since IEnumerable has no count.
        ' It is then walked again below to write the rows.
        Dim anyNodes As Boolean = False
        For Each n As Integer In nodeIds
            anyNodes = True
        Next
        If anyNodes = False Then
            Exit Sub
        End If

        Dim block As StarterBlock
        block = New StarterBlock("/NODE")
        ' Each row is a 10-character id, three 20-character reals and 30 blank characters, 100
        ' characters in all. The delegate is called once per coordinate.
        For Each nodeId As Integer In nodeIds
            block.Add(IntField(nodeId))
            block.Add(RealFieldAllowZero(coordinates(nodeId).X))
            block.Add(RealFieldAllowZero(coordinates(nodeId).Y))
            block.Add(RealFieldAllowZero(coordinates(nodeId).Z))
            block.Add(SkipFields(3))
        Next nodeId
        AddStarterBlock(block)
    End Sub

    ''' <summary>
    ''' Writes material keywords only for materials that have elements. Custom text materials are
    ''' written verbatim, elastic isotropic and orthotropic materials directly, and bilinear plastic
    ''' materials as a hardening function plus a tabulated plasticity law. Composites are left to
    ''' AddPartComposite and spring-like materials to their element properties. An unsupported
    ''' combination reports an error and stops the loop.
    ''' </summary>
    Private Sub Materials(ByVal model As ModelData)

        'assign how material names map to radioss ids
        SetMatIds(model)

        'Send only those materials assigned to something
        FileContents.AppendLine(FieldGuide)
        ' MaterialToElement decides which materials are in use, and True is passed through to it
        ' as given. Each material's id comes from Mat_Ids, which covers all materials by name.
        For Each mat As MaterialProperties In New MaterialToElement(model).MaterialsHavingElements(True).Keys
            Dim radmatId As Integer = Mat_Ids(mat.Name)
            If mat.GeometricType = MaterialTypeType.Composite Then
                'write plies in the part's method
            ElseIf mat.RadiossType = MaterialTypeType.RadiossCustom Then
                ' The keyword id is the material id, optionally followed by the unit id. For
                ' example, id 3 with unit 2 gives /MAT/<law>/3/2, and a unit id of 0 or less
                ' leaves the suffix off.
                Dim matKeyword As String = radmatId.ToString
                If mat.RadiossUnitId > 0 Then matKeyword += "/" + mat.RadiossUnitId.ToString
                Dim block As New StarterBlock("/MAT/" & mat.RadiossLawName, matKeyword)
                block.Add(StrField(Sanitize(mat.Name, 100), 10))
                ' Custom text is split on line feeds and any trailing carriage return is removed,
                ' so LF and CRLF text give the same lines. Each line must fit one 100-character
                ' field or StrField throws, which aborts the whole deck.
                Dim lines As String() = mat.RadiossCustomText.Split(vbLf)
                For Each line In lines
                    line = line.TrimEnd(vbCr)
                    block.Add(StrField(line, 10))
                Next
                ' True is passed as allowUnlistedKeyword; the omit list still applies to this
                ' block.
                AddStarterBlock(block, True)

                ' A custom material must carry no other mechanical, density, plastic, thermal,
                ' electromagnetic or piezoelectric type. The block is written before this check,
                ' so an error here comes with the custom block already in the output.
                If mat.MechanicalType <> MaterialTypeType.NoMechanicalType Or
                   mat.DensityType <> MaterialTypeType.NoDensityType Or
                   mat.PlasticType <> MaterialTypeType.NoPlasticType Or
                   mat.ThermalType <> MaterialTypeType.NoThermalType Or
                   mat.EMType <> MaterialTypeType.NoEMType Or
                   mat.PiezoElectricType <> MaterialTypeType.NoPiezoelectricType Then
                    ErrorMessages.Add("Invalid material type for " & mat.Name & ".")
                End If
            ElseIf mat.MechanicalType = MaterialTypeType.Spring Or
                   mat.MechanicalType = MaterialTypeType.Damper Or
                   mat.MechanicalType = MaterialTypeType.SixDofSpring Then
                'these are specified on their elements
                Continue For
            ElseIf mat.MechanicalType = MaterialTypeType.Isotropic And
                   mat.PlasticType = MaterialTypeType.NoPlasticType And
                   mat.DensityType = MaterialTypeType.SimpleDensity Then
                'isotropic
                Dim block As New StarterBlock("/MAT/ELAST", radmatId.ToString)
                ' Elastic record: sanitized name, density, eight blank fields, Young's modulus and
                ' Poisson ratio. Values are taken from MaterialProp as stored, without conversion.
                block.Add(StrField(Sanitize(mat.Name, 100), 10))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.FirstDensity)))
                block.Add(SkipFields(8))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.FirstMechanical)))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.PoissonRatio)))
                AddStarterBlock(block)
            ElseIf mat.MechanicalType = MaterialTypeType.Orthotropic And
                   mat.PlasticType = MaterialTypeType.NoPlasticType And
                   mat.DensityType = MaterialTypeType.SimpleDensity Then
                'shell ortho
                Dim block As New StarterBlock("/MAT/COMPSH", radmatId.ToString)
                ' Orthotropic shell record: density, moduli in U and V, in-plane Poisson ratio and
                ' the three shear moduli, with a 0 flag for the failure criterion and many blank
                ' fields as placeholders.
                block.Add(StrField(Sanitize(mat.Name, 100), 10))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.FirstDensity)))
                block.Add(SkipFields(8))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.YoungsModulusU)))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.YoungsModulusV)))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.PoissonRatioUV)))
                block.Add(IntField(0)) 'failure criterion not active
                block.Add(SkipFields(1))
                block.Add(RealFieldAllowZero(0.0))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.ShearModulusUV)))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.ShearModulusVW)))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.ShearModulusWU)))
                block.Add(SkipFields(4))
                block.Add(SkipFields(10)) 'Note. THese should be in the input, perhaps with a default if no input
                block.Add(SkipFields(10))
                block.Add(SkipFields(10))
                ' Failure stresses and strains are written as 1.0E+20 rather than left blank, so
                ' no limit comes from the material input.
                block.Add(RealFieldAllowZero(1.0E+20)) 'tension failure stress
                block.Add(RealFieldAllowZero(1.0E+20))
                block.Add(RealFieldAllowZero(1.0E+20))
                block.Add(RealFieldAllowZero(1.0E+20))
                block.Add(SkipFields(2))
                block.Add(RealFieldAllowZero(1.0E+20)) 'strain
                block.Add(RealFieldAllowZero(1.0E+20)) 'strain
                block.Add(SkipFields(6))
                block.Add(SkipFields(10))
                block.Add(SkipFields(10))
                AddStarterBlock(block)

            ElseIf mat.MechanicalType = MaterialTypeType.Isotropic And
                  (mat.PlasticType = MaterialTypeType.BilinearIsotropicHardening Or
                   mat.PlasticType = MaterialTypeType.BilinearKinematicHardening) And
                  mat.DensityType = MaterialTypeType.SimpleDensity Then
                'plastic bilinear 
                Dim funcId As Integer = GetOptionId()
                ' The hardening curve is a straight line of yield stress against plastic strain
                ' through (0, yield) and (1000, yield + 1000 × tangent modulus), so its slope
                ' equals the tangent modulus. For example, yield 250e6 with tangent modulus 1e9
                ' gives (0, 250e6) and (1000, 1.00025e12).
                Dim block As New StarterBlock("/FUNCT", funcId.ToString)
                block.Add(StrField(funcId.ToString, 10))
                block.Add(RealFieldAllowZero(0.0))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.FirstPlastic)))
                block.Add(SkipFields(6))
                block.Add(RealFieldAllowZero(1000.0)) 'units of strain
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.FirstPlastic) + 1000.0 * mat.Prop(MaterialProp.TangentModulus)))
                block.Add(SkipFields(6))
                AddStarterBlock(block)

                ' The plasticity law uses this material's id and points to the function above
                ' through funcId. The hardening field is 0.0 for isotropic and 1.0 for kinematic
                ' hardening.
                block = New StarterBlock("/MAT/PLAS_TAB", radmatId.ToString)
                block.Add(StrField(Sanitize(mat.Name, 100), 10))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.FirstDensity)))
                block.Add(SkipFields(8))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.FirstMechanical)))
                block.Add(RealFieldAllowZero(mat.Prop(MaterialProp.PoissonRatio)))
                block.Add(SkipFields(6))
                block.Add(IntField(1)) 'ISOTROPIC
                block.Add(SkipFields(1))
                ' Only the two bilinear types can reach this branch, so exactly one hardening
                ' value is written.
                Select Case mat.PlasticType
                    Case MaterialTypeType.BilinearIsotropicHardening
                        block.Add(RealFieldAllowZero(0.0))
                    Case MaterialTypeType.BilinearKinematicHardening
                        block.Add(RealFieldAllowZero(1.0))
                End Select
                block.Add(SkipFields(6))
                block.Add(SkipFields(10))
                block.Add(IntField(funcId))
                block.Add(SkipFields(9))
                block.Add(SkipFields(10))
                block.Add(RealFieldAllowZero(1.0))
                block.Add(SkipFields(8))
                AddStarterBlock(block)
            Else
                ' Exit For stops at the first unsupported material, so materials after it in the
                ' loop are not written at all.
                ErrorMessages.Add("Invalid material type for " & mat.Name & ".")
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each component with elements, sorts its elements by shape and kind into lists and
    ''' records each element's type in Reinterpretations. Each non-empty list then goes to the
    ''' matching AddPart method, which writes a part, its property and its elements. Components
    ''' without a material are reported and skipped.
    ''' </summary>
    Private Sub Parts(ByVal model As ModelData)
        Dim mte As New MaterialToElement(model)
        ' Components are walked by index because MaterialToElement keys its element lists by
        ' component index.
        For comp_i = 0 To model.Components.Count() - 1
            If mte.ElemIdsOfComponent(comp_i).Count > 0 Then
                Dim mc As Component = model.Components.Item(comp_i)
                Dim mat As MaterialProperties = mc.Material
                Dim matId As Integer
                ' A missing material is reported and the component skipped, so the 0 assigned to
                ' matId is never written.
                If mat IsNot Nothing Then
                    matId = Mat_Ids(mat.Name)
                Else
                    matId = 0
                    ErrorMessages.Add("No material for component " & mc.Name & ".")
                    Continue For
                End If
                ' One list per output part. A component that mixes shapes yields several parts;
                ' for example, quads and tets in one component give a shell part and a tet4 part.
                Dim partShells As New List(Of Integer)
                Dim partComposites As New List(Of Integer)
                Dim partTet4s As New List(Of Integer)
                Dim partPyr5s As New List(Of Integer)
                Dim partWedge6s As New List(Of Integer)
                Dim partHex8s As New List(Of Integer)
                Dim partTet10s As New List(Of Integer)
                Dim partHex20s As New List(Of Integer)
                Dim partSprings As New List(Of Integer)
                Dim partSprGenes As New List(Of Integer)
                Dim partTrusses As New List(Of Integer)
                Dim partBeamsWithU1Rotation As New List(Of Integer)
                Dim partBeamsWithSomeRCutoff As New List(Of Integer)

                For Each elem_id As Integer In mte.ElemIdsOfComponent(comp_i)
                    Dim elem As ElementWrapper = model.Element(elem_id)
                    Select Case elem.Shape
                        Case ShapeType.TRI3, ShapeType.QUAD4
                            ' Triangles and quads both become shells, but a composite material
                            ' sends them to the ply-based part instead of the plain shell part.
                            Reinterpretations.ElementTypes(elem_id) = ElementType.Shell
                            If mat.GeometricType = MaterialTypeType.Composite Then
                                partComposites.Add(elem_id)
                            Else
                                partShells.Add(elem_id)
                            End If
                        Case ShapeType.TET4
                            Reinterpretations.ElementTypes(elem_id) = ElementType.Continuum
                            partTet4s.Add(elem_id)
                        Case ShapeType.PYR5
                            Reinterpretations.ElementTypes(elem_id) = ElementType.Continuum
                            partPyr5s.Add(elem_id)
                        Case ShapeType.WEDGE6
                            Reinterpretations.ElementTypes(elem_id) = ElementType.Continuum
                            partWedge6s.Add(elem_id)
                        Case ShapeType.HEX8
                            Reinterpretations.ElementTypes(elem_id) = ElementType.Continuum
                            partHex8s.Add(elem_id)
                        Case ShapeType.TET10
                            Reinterpretations.ElementTypes(elem_id) = ElementType.Continuum
                            partTet10s.Add(elem_id)
                        ' MaxShape elements are collected into the list passed on as 20-node
                        ' bricks.
                        Case ShapeType.MaxShape
                            Reinterpretations.ElementTypes(elem_id) = ElementType.Continuum
                            partHex20s.Add(elem_id)
                        ' Line elements are tested in this order: six-degree spring, then spring
                        ' or damper material, then truss that is not tension-only, then beam.
                        ' Anything else throws, which the constructor turns into an error and
                        ' which ends generation.
                        Case ShapeType.LINE2
                            'due to model check, elements in a part must all be springs or dampers or all not
                            If elem.IsSixDofSpring Then
                                Reinterpretations.ElementTypes(elem_id) = ElementType.SixDofSpring
                                partSprGenes.Add(elem_id)
                            ElseIf elem.IsSpring Or
                                   mat.MechanicalType = MaterialTypeType.Damper Then
                                Reinterpretations.ElementTypes(elem_id) = ElementType.SpringDamperGap
                                partSprings.Add(elem_id)
                            ElseIf elem.IsTrussNotTensionOnly Then
                                Reinterpretations.ElementTypes(elem_id) = ElementType.Truss
                                partTrusses.Add(elem_id)
                            ElseIf elem.IsBeam Then
                                Reinterpretations.ElementTypes(elem_id) = ElementType.Beam
                                ' Beams with no released rotation can share one part. A beam with
                                ' any release needs its own property, because release flags live
                                ' on the property, so it goes to a separate list.
                                If Poses(elem_id).DofRelease(ElementPose.BeamLocalDofs.None) Then
                                    partBeamsWithU1Rotation.Add(elem_id)
                                Else
                                    partBeamsWithSomeRCutoff.Add(elem_id)
                                End If
                            Else
                                Throw New Exception("E458623")
                            End If
                        Case Else
                            ' Other shapes are reported and left out of every part, but generation
                            ' goes on.
                            ErrorMessages.Add("Invalid element shape " & ElementWrapper.ShapeName(elem.Shape) & ".")
                    End Select
                Next
                ' Part names add a shape suffix to the component name; composite, spring and
                ' six-degree spring parts use the plain component name.
                AddPartShell(model, partShells, mc.Name & " shell", mat, matId)
                AddPartComposite(model, partComposites, mc.Name, mat)
                ' The two trailing integers are passed straight into the solid property's element
                ' type and frame fields; bricks, tets and 20-node bricks each get their own pair.
                AddPartSolid(model, partTet4s, mc.Name + " tet4", "/TETRA4", mat, matId, 0, 1)
                AddPartSolid(model, partPyr5s, mc.Name + " pyr5", "/BRICK", mat, matId, 18, 2)
                AddPartSolid(model, partWedge6s, mc.Name + " wedge6", "/BRICK", mat, matId, 18, 2)
                AddPartSolid(model, partHex8s, mc.Name + " hex8", "/BRICK", mat, matId, 18, 2)
                AddPartSolid(model, partTet10s, mc.Name + " tet10", "/TETRA10", mat, matId, 0, 1)
                AddPartSolid(model, partHex20s, mc.Name + " hex20", "/BRIC20", mat, matId, 16, 1)
                AddPartSpringOrDamper(model, partSprings, mc.Name, mat)
                AddPartSprGene(model, partSprGenes, mc.Name, mat)
                AddPartTruss(model, partTrusses, mc.Name + " truss", mat, matId)
                AddPartBeam(model, partBeamsWithU1Rotation, mc.Name + " beam", mat, matId, Poses)
                ' One call per released beam, with the element id in the name (for example "Frame
                ' beam 42"), so each such beam gets its own part and property.
                For Each e_i As Integer In partBeamsWithSomeRCutoff
                    AddPartBeam(model, {e_i}, mc.Name + " beam " + e_i.ToString, mat, matId, Poses)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one shell part and its property under a shared option id, then the part's elements.
    ''' Thickness comes from the material's first geometric property; a non-plate material is
    ''' reported, but the part is still written.
    ''' </summary>
    Private Sub AddPartShell(ByVal model As ModelData,
                             ByVal elements As List(Of Integer),
                             ByVal partName As String,
                             ByVal material As MaterialProperties,
                             ByVal matId As Integer)
        ' An empty list writes nothing and draws no id.
        If elements.Count <= 0 Then Exit Sub

        'shell part
        If material.GeometricType <> MaterialTypeType.Plate Then
            ErrorMessages.Add("Thickness not specified for shell in material " & material.Name & ".")
        End If

        ' Part and property share one option id. The part's second field points to that property
        ' and its third to the material id.
        Dim ourOptionId As Integer = GetOptionId()
        FileContents.AppendLine(FieldGuide)
        Dim block As StarterBlock
        block = New StarterBlock("/PART", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(ourOptionId))
        block.Add(IntField(matId))
        AddStarterBlock(block)

        block = New StarterBlock("/PROP/SHELL", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(24)) 'single shell element
        block.Add(IntField(2)) 'membrane and bending
        block.Add(IntField(2)) 'membrane and bending
        block.Add(SkipFields(7))
        block.Add(SkipFields(10))
        block.Add(IntField(5)) 'reduced in-plane integration
        block.Add(SkipFields(1))
        ' Shell thickness: the material's first geometric value, written even when the material is
        ' not a plate.
        block.Add(RealFieldAllowZero(material.Prop(MaterialProp.FirstGeometric)))
        block.Add(SkipFields(3))
        block.Add(IntField(1)) 'shear factor computed
        block.Add(IntField(1)) 'stack number
        AddStarterBlock(block)

        ' Shapes are scanned so AddShellElements writes only the element keywords that will get
        ' rows.
        Dim hasQuad4 As Boolean = False
        Dim hasTri3 As Boolean = False
        For Each elem_id As Integer In elements
            Dim elem As ElementWrapper = model.Element(elem_id)
            If elem.Shape = ShapeType.TRI3 Then
                hasTri3 = True
            ElseIf elem.Shape = ShapeType.QUAD4 Then
                hasQuad4 = True
            End If
        Next
        AddShellElements(model, elements, ourOptionId, hasQuad4, hasTri3)
    End Sub

    ''' <summary>
    ''' Writes a ply-based shell part in this order: a placeholder material, a ply property holding
    ''' only a title, a stack listing the plies, one ply per layer tied to shell groups of this
    ''' part's quads and triangles, those groups, and the elements. Ply ids, integration point
    ''' counts and element sets are also recorded in Reinterpretations, keyed by ply id.
    ''' </summary>
    Private Sub AddPartComposite(ByVal model As ModelData,
                                 ByVal elements As List(Of Integer),
                                 ByVal partName As String,
                                 ByVal material As MaterialProperties)
        If elements.Count <= 0 Then Exit Sub

        'Dummy homogeneous material
        FileContents.AppendLine(FieldGuide)

        Dim ourOptionId As Integer = GetOptionId()
        ' The placeholder material gets a fresh id from GetNewMatId, which SetMatIds placed above
        ' all name-based ids, so it cannot clash with a real material.
        Dim ourMatId As Integer = GetNewMatId()
        Dim block As StarterBlock
        block = New StarterBlock("/PART", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(ourOptionId))
        block.Add(IntField(ourMatId))
        AddStarterBlock(block)
        block = New StarterBlock("/MAT/COMPSH", ourMatId.ToString)
        block.Add(StrField(ourMatId.ToString + " Dummy part material", 10))
        ' Every placeholder value goes through RealFieldPreventZero, so each one is written as
        ' 1E-30 rather than 0.
        block.Add(RealFieldPreventZero(0.0))
        block.Add(SkipFields(8))
        block.Add(RealFieldPreventZero(0.0)) 'youngs
        block.Add(RealFieldPreventZero(0.0)) 'youngs
        block.Add(SkipFields(2))
        block.Add(IntField(0)) 'disable failure
        block.Add(SkipFields(1))
        block.Add(RealFieldPreventZero(0.0)) 'ignored if only one element in the thickness and all same material
        block.Add(RealFieldPreventZero(0.0)) 'G
        block.Add(RealFieldPreventZero(0.0)) 'G
        block.Add(RealFieldPreventZero(0.0)) 'G
        block.Add(SkipFields(4))
        block.Add(SkipFields(10))
        block.Add(SkipFields(10))
        block.Add(SkipFields(10))
        block.Add(RealFieldPreventZero(0.0)) 'Eps
        block.Add(RealFieldPreventZero(0.0)) 'Eps
        block.Add(RealFieldPreventZero(0.0)) 'Eps
        block.Add(RealFieldPreventZero(0.0)) 'Eps
        block.Add(SkipFields(2))
        block.Add(RealFieldPreventZero(0.0)) 'Eps
        block.Add(RealFieldPreventZero(0.0)) 'Eps
        block.Add(SkipFields(6))
        block.Add(SkipFields(10))
        block.Add(SkipFields(10))
        AddStarterBlock(block)
        ' The ply property block carries only its title.
        block = New StarterBlock("/PROP/PCOMPP", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        AddStarterBlock(block)

        ' Sized NumberOfPlies + 1 and filled from index 1, matching the ply numbers passed to
        ' PlyMaterial, PlyThickness and PlyAnglePlyOrNot; index 0 stays 0.
        Dim plyOptionIds(material.NumberOfPlies) As Integer
        For plyNum As Integer = 1 To material.NumberOfPlies
            ' Ply ids are drawn before the stack id so the stack can list them. For example, with
            ' 3 plies and 10 as the next option id, the plies get 10, 11 and 12 and the stack gets
            ' 13.
            plyOptionIds(plyNum) = GetOptionId()
        Next

        'ns,u_1, ..,u_5,tali,detai,sidni,iout, _IT,DRILL_IT
        'ns,code_1,u_1,y_1, ...,code_5,u_5,y_5
        'ns,lay_1, ...,lay_5

        Dim stackId As Integer = GetOptionId()
        ' The stack header and the first five records stay blank apart from the element type field
        ' and the value in the last header field.
        block = New StarterBlock("/STACK", stackId.ToString())
        block.Add(StrField(stackId.ToString() + " " + partName, 10))
        block.Add(IntField(24)) 'single shell element
        block.Add(SkipFields(1))
        block.Add(SkipFields(1))
        block.Add(SkipFields(1))

        block.Add(SkipFields(6))
        block.Add(SkipFields(10))

        'skip all info in the first 5 records
        block.Add(SkipFields(2))
        block.Add(SkipFields(2))
        block.Add(SkipFields(1))
        block.Add(SkipFields(1))
        block.Add(SkipFields(1))
        block.Add(SkipFields(1))
        block.Add(SkipFields(2))
        block.Add(SkipFields(2))
        block.Add(SkipFields(2))
        block.Add(SkipFields(2))
        block.Add(SkipFields(1))
        block.Add(SkipFields(1))
        block.Add(SkipFields(1))
        block.Add(IntField(20))

        ' Each ply takes twenty fields in the stack: its id, then nineteen blanks.
        For plyNum As Integer = 1 To material.NumberOfPlies
            block.Add(IntField(plyOptionIds(plyNum)))
            block.Add(SkipFields(9))
            block.Add(SkipFields(10))
        Next
        AddStarterBlock(block)

        Dim hasQuad4 As Boolean = False
        Dim hasTri3 As Boolean = False
        For Each elem_id As Integer In elements
            If model.Mesh.Element(elem_id).Shape = ShapeType.QUAD4 Then
                hasQuad4 = True
            ElseIf model.Mesh.Element(elem_id).Shape = ShapeType.TRI3 Then
                hasTri3 = True
            End If
        Next

        ' Group ids are drawn only for shapes present. An absent shape keeps 0, and that 0 is also
        ' what each ply writes for it.
        Dim shellQuad4GroupId As Integer = 0
        If hasQuad4 Then shellQuad4GroupId = GetOptionId()

        Dim shellTri3GroupId As Integer = 0
        If hasTri3 Then shellTri3GroupId = GetOptionId()
        ' Both ids are registered even when 0. Group ids start at 1, so a registered 0 never
        ' blocks a named selection.
        CompositeGroupIds.Add(shellQuad4GroupId)
        CompositeGroupIds.Add(shellTri3GroupId)

        'Hopefully gap is not an issue. Doubtful for quad4 elements with large distortions
        Dim pointsPerSpan As Integer
        'number of integration points through the thickness including the final one only half
        Select Case material.NumberOfPlies
            ' Fewer points per ply as the ply count grows: 1 ply uses 9, 2 plies use 5, and more
            ' use 3. The middle point stored below is the ceiling of half: 5, 3 and 2
            ' respectively.
            Case 1
                pointsPerSpan = 9
            Case 2
                pointsPerSpan = 5
            Case Else
                pointsPerSpan = 3
        End Select

        For plyNum As Integer = 1 To material.NumberOfPlies
            Dim plyOptionId As Integer = plyOptionIds(plyNum)
            ' Keyed by ply option id. Every element of the part belongs to every ply, so each
            ' ply's set is the whole element list.
            Reinterpretations.PlyIdToMidIntPoint(plyOptionId) = Math.Ceiling(pointsPerSpan / 2.0)
            Reinterpretations.PlyIdToPlyNum(plyOptionId) = plyNum
            Reinterpretations.PlyIdToElemIds(plyOptionId) = New HashSet(Of Integer)
            For Each elemId As Integer In elements
                Reinterpretations.PlyIdToElemIds(plyOptionId).Add(elemId)
            Next
        Next

        ' Marks these elements as composite shells in Reinterpretations.
        For Each elem_id As Integer In elements
            Reinterpretations.CompositeShells.Add(elem_id)
        Next

        ' Each /PLY holds the ply material's id from Mat_Ids by name, its thickness, and its angle
        ' converted from radians to degrees. It then gives the quad and triangle group ids, tying
        ' the ply to this part's shells.
        For plyNum As Integer = 1 To material.NumberOfPlies
            Dim plyOptionId As Integer = plyOptionIds(plyNum)
            block = New StarterBlock("/PLY", plyOptionId.ToString())
            block.Add(StrField(plyOptionId.ToString + " Ply " + plyNum.ToString, 10))
            block.Add(IntField(Mat_Ids(material.PlyMaterial(plyNum).Name)))
            block.Add(RealFieldAllowZero(material.PlyThickness(plyNum)))
            block.Add(RealFieldAllowZero(CommonUtilities.RadToDeg(material.PlyAnglePlyOrNot(plyNum))))
            block.Add(IntField(shellQuad4GroupId))
            block.Add(IntField(shellTri3GroupId))
            block.Add(IntField(pointsPerSpan)) 'number of integration points in half of the element thickness
            block.Add(SkipFields(2))
            ' OrVersion is fixed at 2022, so the first branch runs. A value outside both cases
            ' would add no trailing fields.
            Select Case OrVersion
                Case 2022
                    block.Add(SkipFields(1))
                    block.Add(IntField(1))
                Case 2026
                    block.Add(SkipFields(10))
            End Select
            AddStarterBlock(block)
        Next

        ' Group blocks list only the matching shape, so each group id covers exactly the elements
        ' its ply field names.
        If hasQuad4 Then
            block = New StarterBlock("/GRSHEL/SHEL", CStr(shellQuad4GroupId))
            block.Add(StrField(shellQuad4GroupId.ToString(), 10))
            For Each elem_id As Integer In elements
                If model.Mesh.Element(elem_id).Shape = ShapeType.QUAD4 Then
                    block.Add(IntField(elem_id))
                End If
            Next
            AddStarterBlock(block)
        End If

        If hasTri3 Then
            block = New StarterBlock("/GRSH3N/SH3N", CStr(shellTri3GroupId))
            block.Add(StrField(shellTri3GroupId.ToString, 10))
            For Each elem_id As Integer In elements
                If model.Mesh.Element(elem_id).Shape = ShapeType.TRI3 Then
                    block.Add(IntField(elem_id))
                End If
            Next
            AddStarterBlock(block)
        End If

        ' Elements are written last under the part id, using the same angle logic as plain shells.
        AddShellElements(model, elements, ourOptionId, hasQuad4, hasTri3)
    End Sub

    ''' <summary>
    ''' Writes /SHELL rows for quads and /SH3N rows for triangles of one part, in list order. For
    ''' each element it finds the signed angle, about the element normal, from an in-plane reference
    ''' direction to the projected defining vector from Poses, and stores that angle in
    ''' Reinterpretations. The orientation field written is the angle measured from edge 1→2, in
    ''' degrees.
    ''' </summary>
    Private Sub AddShellElements(ByVal model As ModelData,
                                 ByVal elements As IEnumerable(Of Integer),
                                 ByVal part_id As Integer,
                                 ByVal hasQuad4 As Boolean,
                                 ByVal hasTri3 As Boolean)

        If hasQuad4 Then
            Dim block As New StarterBlock("/SHELL", part_id.ToString)
            For Each elem_id As Integer In elements
                Dim elem As ElementWrapper = model.Element(elem_id)
                If elem.Shape = ShapeType.QUAD4 Then
                    ' Edge midpoints: A lies on 1-2, B on 2-3, C on 3-4 and D on 4-1. J1 runs from
                    ' D to B and J2 from A to C, the quad's two midlines, and their cross product
                    ' gives the normal K1.
                    Dim midA As VectorDouble = elem.GetCoordinatesNonDeformed(1).Plus(elem.GetCoordinatesNonDeformed(2)).Times(0.5)
                    Dim midB As VectorDouble = elem.GetCoordinatesNonDeformed(2).Plus(elem.GetCoordinatesNonDeformed(3)).Times(0.5)
                    Dim midC As VectorDouble = elem.GetCoordinatesNonDeformed(3).Plus(elem.GetCoordinatesNonDeformed(4)).Times(0.5)
                    Dim midD As VectorDouble = elem.GetCoordinatesNonDeformed(4).Plus(elem.GetCoordinatesNonDeformed(1)).Times(0.5)
                    Dim J1 As VectorDouble = midB.Minus(midD).Normalized
                    Dim J2 As VectorDouble = midC.Minus(midA).Normalized
                    Dim K1 As VectorDouble = J1.Cross(J2).Normalized
                    Dim JnewY As VectorDouble = J1.Plus(J2).Normalized
                    Dim JnewZ As VectorDouble = New VectorDouble(1.0 / Math.Sqrt(2), -1.0 / Math.Sqrt(2), 0.0)
                    ' matCs is the midline bisector JnewY turned 45 degrees in the element plane.
                    ' With J1 = x, J2 = y and K1 = z, JnewY = (x+y)/√2 and K1×JnewY = (y−x)/√2,
                    ' and the product gives x. So for a rectangle it equals J1, and for a skewed
                    ' quad it lies symmetrically between the midlines.
                    Dim matCs As VectorDouble = LittleMatrix.FromColumnVectors(JnewY,
                                                                               K1.Cross(JnewY),
                                                                               K1).Times(JnewZ)


                    ' The defining vector comes from the element pose. (K1×d)×K1 removes its
                    ' normal part, so vt is its unit projection onto the element plane.
                    Dim defVector As VectorDouble = Poses(elem_id).ShellDefiningVector(elem.GetAllCoordinatesNonDeformed, elem.Shape)
                    Dim vt As VectorDouble = K1.Cross(defVector).Cross(K1).NormalizedReally()
                    ' atan2 of (normal · (a×b)) and (a · b) is the signed angle from a to b about
                    ' the normal; a positive value turns counterclockwise when seen from the
                    ' normal's side. The stored angle runs from matCs to vt.
                    Dim shellElemMatAngleRad As Double = Math.Atan2(K1.Dot(matCs.Cross(vt)),
                                                                    matCs.Dot(vt))
                    Reinterpretations.SetShellMaterialFromElementAngles(elem_id, shellElemMatAngleRad)

                    block.Add(IntField(elem_id))
                    For nLocal = 1 To 4
                        block.Add(IntField(elem(nLocal)))
                    Next
                    block.Add(SkipFields(1)) 'D, use default
                    ' The written angle instead starts from edge 1→2. For a rectangle with edge
                    ' 1-2 along x and a defining vector along y, vt = y and 90 is written.
                    Dim offsetV As VectorDouble = elem.GetCoordinatesNonDeformed(2).Minus(elem.GetCoordinatesNonDeformed(1)).Normalized
                    Dim shellElemOffsetMatAngleRad As Double = Math.Atan2(K1.Dot(offsetV.Cross(vt)),
                                                                          offsetV.Dot(vt))
                    block.Add(RealFieldAllowZero(CommonUtilities.RadToDeg(shellElemOffsetMatAngleRad)))
                    block.Add(SkipFields(2)) 'cDS, cDT
                End If
            Next
            AddStarterBlock(block)
        End If

        If hasTri3 Then
            Dim block As New StarterBlock("/SH3N", part_id.ToString)
            For Each elem_id As Integer In elements
                Dim elem As ElementWrapper = model.Element(elem_id)
                If elem.Shape = ShapeType.TRI3 Then
                    ' The triangle reference direction is edge 1→2, normalized. The normal is edge
                    ' 1→2 crossed with edge 1→3, so its sign follows the node order.
                    Dim v32 As VectorDouble = elem.GetCoordinatesNonDeformed(2).Minus(elem.GetCoordinatesNonDeformed(1)).Normalized
                    Dim defVector As VectorDouble = Poses(elem_id).ShellDefiningVector(elem.GetAllCoordinatesNonDeformed, elem.Shape)
                    Dim v31 As VectorDouble = elem.GetCoordinatesNonDeformed(3).Minus(elem.GetCoordinatesNonDeformed(1))
                    Dim k As VectorDouble = v32.Cross(v31).Normalized
                    Dim vt As VectorDouble = k.Cross(defVector).Cross(k).NormalizedReally()
                    Dim u As VectorDouble = v32

                    Dim shellElemMatAngleRad As Double = Math.Atan2(k.Dot(u.Cross(vt)),
                                                                    u.Dot(vt))

                    Reinterpretations.SetShellMaterialFromElementAngles(elem_id, shellElemMatAngleRad)
                    block.Add(IntField(elem_id))
                    For j = 1 To 3
                        block.Add(IntField(elem(j)))
                    Next
                    block.Add(SkipFields(2)) 'skip

                    ' Unlike quads, the stored and written angles are the same, because both are
                    ' measured from edge 1→2.
                    Dim offsetMatAngleRad = shellElemMatAngleRad

                    block.Add(RealFieldAllowZero(CommonUtilities.RadToDeg(offsetMatAngleRad)))
                    block.Add(SkipFields(2)) 'cds, cdt
                End If
            Next
            AddStarterBlock(block)
        End If
    End Sub

    ''' <summary>
    ''' Writes a solid part, its property with the given element type and frame values, and one row
    ''' per element under elementType. Pyramids and wedges are written as 8-node bricks by repeating
    ''' nodes.
    ''' </summary>
    Private Sub AddPartSolid(ByVal model As ModelData,
                             ByVal elements As List(Of Integer),
                             ByVal partName As String,
                             ByVal elementType As String,
                             ByVal material As MaterialProperties,
                             ByVal matId As Integer,
                             ByVal iSolid As Integer,
                             ByVal iFrame As Integer)
        If elements.Count <= 0 Then
            Exit Sub
        End If

        Dim ourOptionId As Integer = GetOptionId()
        FileContents.AppendLine(FieldGuide)
        Dim block As StarterBlock
        block = New StarterBlock("/PART", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(ourOptionId))
        block.Add(IntField(matId))
        AddStarterBlock(block)

        block = New StarterBlock("/PROP/SOLID", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(iSolid)) 'single element type
        block.Add(IntField(-1)) 'small strain formulation
        block.Add(SkipFields(1))
        block.Add(IntField(-1)) 'integration type
        block.Add(IntField(0))
        block.Add(IntField(0))
        block.Add(IntField(0))
        block.Add(IntField(iFrame))
        block.Add(RealFieldAllowZero(0.0))
        block.Add(SkipFields(10))
        block.Add(SkipFields(10))
        AddStarterBlock(block)

        ' The keyword passed in decides the element block, e.g. /BRICK for pyramids, wedges and
        ' hexes alike.
        block = New StarterBlock(elementType, ourOptionId.ToString)
        For Each elem_id As Integer In elements
            Dim elem As ElementWrapper = model.Element(elem_id)

            block.Add(IntField(elem_id))

            Select Case elem.Shape
                Case ShapeType.TET4
                    ' Tet4 nodes go out as 1, 2, 4, 3, swapping the last two and so reversing the
                    ' handedness of the node order; five blanks complete the row.
                    block.Add(IntField(elem(1)))
                    block.Add(IntField(elem(2)))
                    block.Add(IntField(elem(4)))
                    block.Add(IntField(elem(3)))
                    block.Add(SkipFields(5))
                ' Pyramids become collapsed bricks: base nodes 1 to 4, then the apex node 5
                ' written four times in all.
                Case ShapeType.PYR5
                    For n As Integer = 1 To 5
                        block.Add(IntField(elem(n)))
                    Next
                    block.Add(IntField(elem(5)))
                    block.Add(IntField(elem(5)))
                    block.Add(IntField(elem(5)))
                    block.Add(SkipFields(1))
                ' Wedges become bricks with 1, 2, 3, 1 on one face and 4, 5, 6, 4 on the other, so
                ' the fourth node of each face repeats its first.
                Case ShapeType.WEDGE6
                    block.Add(IntField(elem(1)))
                    block.Add(IntField(elem(2)))
                    block.Add(IntField(elem(3)))
                    block.Add(IntField(elem(1)))
                    block.Add(IntField(elem(4)))
                    block.Add(IntField(elem(5)))
                    block.Add(IntField(elem(6)))
                    block.Add(IntField(elem(4)))
                    block.Add(SkipFields(1))
                Case ShapeType.HEX8
                    For n As Integer = 1 To 8
                        block.Add(IntField(elem(n)))
                    Next
                    block.Add(SkipFields(1))
                ' Ten-node tets start after nine blank fields. Corners go 1, 2, 4, 3 as for tet4,
                ' and the six remaining nodes are written as 5, 9, 8, 7, 6, 10.
                Case ShapeType.TET10
                    block.Add(SkipFields(9))
                    block.Add(IntField(elem(1)))
                    block.Add(IntField(elem(2)))
                    block.Add(IntField(elem(4)))
                    block.Add(IntField(elem(3)))
                    block.Add(IntField(elem(5)))
                    block.Add(IntField(elem(9)))
                    block.Add(IntField(elem(8)))
                    block.Add(IntField(elem(7)))
                    block.Add(IntField(elem(6)))
                    block.Add(IntField(elem(10)))
                ' MaxShape rows: nodes 1 to 8, one blank, nodes 9 to 16, two blanks, nodes 17 to
                ' 20, then six blanks.
                Case ShapeType.MaxShape
                    For n As Integer = 1 To 8
                        block.Add(IntField(elem(n)))
                    Next
                    block.Add(SkipFields(1))
                    For n As Integer = 9 To 16
                        block.Add(IntField(elem(n)))
                    Next
                    block.Add(SkipFields(2))
                    For n As Integer = 17 To 20
                        block.Add(IntField(elem(n)))
                    Next
                    block.Add(SkipFields(6))
            End Select
        Next
        AddStarterBlock(block)
    End Sub

    ''' <summary>
    ''' Writes one spring part with material id 0, a spring property holding the mass plus either a
    ''' stiffness or a damping value, and a two-node row per element.
    ''' </summary>
    Private Sub AddPartSpringOrDamper(ByVal model As ModelData,
                                      ByVal elements As List(Of Integer),
                                      ByVal partName As String,
                                      ByVal material As MaterialProperties)
        If elements.Count <= 0 Then Exit Sub
        Dim matProp As Double

        Dim ourOptionId As Integer = GetOptionId()
        FileContents.AppendLine(FieldGuide)
        Dim block As StarterBlock
        block = New StarterBlock("/PART", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(ourOptionId))
        block.Add(IntField(0)) 'look at section for rhspring?
        AddStarterBlock(block)

        block = New StarterBlock("/PROP/SPRING", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(RealFieldAllowZero(material.Prop(MaterialProp.Mass))) 'mass
        block.Add(SkipFields(8))
        ' Only the field matching the material type gets a value: a spring writes 0 damping and a
        ' damper writes 0 stiffness.
        If material.MechanicalType = MaterialTypeType.Spring Then
            matProp = material.Prop(MaterialProp.SpringConstant)
        Else
            matProp = 0.0
        End If
        block.Add(RealFieldAllowZero(matProp))
        If material.MechanicalType = MaterialTypeType.Damper Then
            matProp = material.Prop(MaterialProp.DampingCoefficient)
        Else
            matProp = 0.0
        End If
        block.Add(RealFieldAllowZero(matProp))
        block.Add(SkipFields(6))
        block.Add(SkipFields(10))
        block.Add(SkipFields(10))
        AddStarterBlock(block)

        block = New StarterBlock("/SPRING", ourOptionId.ToString)
        For Each elem_id As Integer In elements
            Dim elem As ElementWrapper = model.Element(elem_id)
            block.Add(IntField(elem_id))
            For n As Integer = 1 To 2
                block.Add(IntField(elem(n)))
            Next
            ' Seven blanks after the id and two nodes complete the ten-field row.
            block.Add(SkipFields(7))
        Next
        AddStarterBlock(block)
    End Sub

    ''' <summary>
    ''' Like the spring part, but with the general spring property: mass, inertia, then six
    ''' stiffnesses for the three translations and three rotations.
    ''' </summary>
    Private Sub AddPartSprGene(ByVal model As ModelData,
                               ByVal elements As List(Of Integer),
                               ByVal partName As String,
                               ByVal material As MaterialProperties)
        If elements.Count <= 0 Then Exit Sub

        Dim ourOptionId As Integer = GetOptionId()
        FileContents.AppendLine(FieldGuide)
        Dim block As StarterBlock
        block = New StarterBlock("/PART", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(ourOptionId))
        block.Add(IntField(0)) 'look at section for rhspring?
        AddStarterBlock(block)

        block = New StarterBlock("/PROP/SPR_GENE", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(RealFieldAllowZero(material.Prop(MaterialProp.Mass))) 'mass

        block.Add(RealFieldAllowZero(material.Prop(MaterialProp.LastDensity))) 'inertia
        block.Add(SkipFields(6))
        ' Order is KU, KV, KW, KRU, KRV, KRW. Each value heads its own group of thirty fields: two
        ' for the value and 28 blanks.
        For Each matProp In {MaterialProp.KU, MaterialProp.KV, MaterialProp.KW, MaterialProp.KRU, MaterialProp.KRV, MaterialProp.KRW}
            block.Add(RealFieldAllowZero(material.Prop(matProp)))
            block.Add(SkipFields(8))
            block.Add(SkipFields(10))
            block.Add(SkipFields(10))
        Next
        block.Add(SkipFields(10))
        AddStarterBlock(block)

        block = New StarterBlock("/SPRING", ourOptionId.ToString)
        For Each elem_id As Integer In elements
            Dim elem As ElementWrapper = model.Element(elem_id)
            block.Add(IntField(elem_id))
            For n As Integer = 1 To 2
                block.Add(IntField(elem(n)))
            Next
            block.Add(SkipFields(7))
        Next
        AddStarterBlock(block)
    End Sub

    ''' <summary>
    ''' Writes a truss part, its property with the cross-section area, and two-node element rows.
    ''' </summary>
    Private Sub AddPartTruss(ByVal model As ModelData,
                             ByVal elements As List(Of Integer),
                             ByVal partName As String,
                             ByVal material As MaterialProperties,
                             ByVal matId As Integer)
        If elements.Count <= 0 Then Exit Sub

        Dim ourOptionId As Integer = GetOptionId()
        FileContents.AppendLine(FieldGuide)
        Dim block As StarterBlock
        block = New StarterBlock("/PART", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(ourOptionId))
        block.Add(IntField(matId))
        AddStarterBlock(block)

        block = New StarterBlock("/PROP/TRUSS", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        ' The area comes from CalcProp, not Prop, for the first geometric property.
        block.Add(RealFieldAllowZero(material.CalcProp(MaterialProp.FirstGeometric))) 'A
        block.Add(SkipFields(8))
        AddStarterBlock(block)

        block = New StarterBlock("/TRUSS", ourOptionId.ToString)
        For Each elem_id As Integer In elements
            Dim elem As ElementWrapper = model.Element(elem_id)
            block.Add(IntField(elem_id))
            For n As Integer = 1 To 2
                block.Add(IntField(elem(n)))
            Next
            block.Add(SkipFields(7))
        Next
        AddStarterBlock(block)
    End Sub

    ''' <summary>
    ''' Writes one beam part and property for the listed elements, then element rows that each add a
    ''' new orientation node. The property holds section values and rotation release flags taken
    ''' from the first element's pose. When the section's principal axes are turned from V by a
    ''' nonzero angle, principal moments replace the stored ones and each orientation vector is
    ''' turned by the same angle.
    ''' </summary>
    Private Sub AddPartBeam(ByVal model As ModelData,
                            ByVal elements As IList(Of Integer),
                            ByVal partName As String,
                            ByVal material As MaterialProperties,
                            ByVal matId As Integer,
                            ByVal poses As List(Of ElementPose))
        If elements.Count <= 0 Then Exit Sub


        Dim ourOptionId As Integer = GetOptionId()
        ' Part and property share one id.
        Dim propId As Integer = ourOptionId
        ' Orientation nodes collected here are written after /BEAM through NodeBlock.
        Dim extraNodeCoords As New Dictionary(Of Integer, VectorDouble)

        FileContents.AppendLine(FieldGuide)
        Dim block As StarterBlock
        block = New StarterBlock("/PART", ourOptionId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(IntField(propId))
        block.Add(IntField(matId))
        AddStarterBlock(block)

        ' A nonzero principal angle switches both moments of inertia to the principal section's
        ' IVV and IWW.
        Dim defAngleV As Double = BeamSection.PrincipalAngleFromV(material)
        Dim iy As Double = material.CalcProp(MaterialProp.SecondGeometric)
        Dim iz As Double = material.CalcProp(MaterialProp.ThirdGeometric)
        If defAngleV <> 0.0 Then
            With BeamSection.PrincipalSection(material)
                iy = .IVV
                iz = .IWW
            End With
        End If
        block = New StarterBlock("/PROP/BEAM", propId.ToString)
        block.Add(StrField(partName, 10))
        block.Add(SkipFields(10))
        block.Add(SkipFields(10))
        block.Add(RealFieldAllowZero(material.CalcProp(MaterialProp.FirstGeometric))) 'A
        block.Add(RealFieldAllowZero(iy)) 'I22
        block.Add(RealFieldAllowZero(iz)) 'I33,
        block.Add(RealFieldAllowZero(material.CalcProp(MaterialProp.FourthGeometric))) 'J

        block.Add(SkipFields(2)) ' {nsec 1}
        ' Release flags are read from the first element only. Parts sends any element with
        ' releases on its own, and the check below throws if a released pose comes with more than
        ' one element.
        Dim pose As ElementPose = poses(elements(0))
        If pose.DofRelease(ElementPose.BeamLocalDofs.None) = False And elements.Count > 1 Then
            Throw New Exception("E448762")
        End If

        Dim releaseRU1 As Boolean = pose.DofRelease(ElementPose.BeamLocalDofs.Node1RU)
        Dim releaseRV1 As Boolean = pose.DofRelease(ElementPose.BeamLocalDofs.Node1RV)
        Dim releaseRW1 As Boolean = pose.DofRelease(ElementPose.BeamLocalDofs.Node1RW)

        Dim releaseRU2 As Boolean = pose.DofRelease(ElementPose.BeamLocalDofs.Node2RU)
        Dim releaseRV2 As Boolean = pose.DofRelease(ElementPose.BeamLocalDofs.Node2RV)
        Dim releaseRW2 As Boolean = pose.DofRelease(ElementPose.BeamLocalDofs.Node2RW)

        ' For a turned section the V and W releases at each node must match, as the error text
        ' states. The flags are still written after the error is added.
        If defAngleV <> 0 Then
            'L-shape using V and W
            If releaseRV1 <> releaseRW1 OrElse
               releaseRV2 <> releaseRW2 Then
                ErrorMessages.Add("Beam element " + elements(0).ToString() +
                                  " has an axis-aligned L section and a rotation released about only one of V and W at a node." +
                                  " OpenRadioss can only release both of them together for this section.")
            End If
        End If

        ' The first three bits are node 1's U, V and W rotation releases, the last three node 2's.
        ' For example, releasing only V and W at node 2 gives "   000 011".
        block.Add(BitField6(releaseRU1, releaseRV1, releaseRW1,
                            releaseRU2, releaseRV2, releaseRW2))
        block.Add(SkipFields(9))
        AddStarterBlock(block)

        block = New StarterBlock("/BEAM", ourOptionId.ToString)
        For Each elem_id As Integer In elements
            Dim elem As ElementWrapper = model.Element(elem_id)
            block.Add(IntField(elem_id))
            For n As Integer = 1 To 2
                block.Add(IntField(elem(n)))
            Next
            ' beamV is the second row of the element's orientation matrix. With a principal angle
            ' θ it becomes cos θ·V + sin θ·W; for example, θ = 30° gives 0.866 V + 0.5 W.
            Dim mat As LittleMatrix =
                ElementMatrices.OrientationTransformMatrixLineNoOffset(elem, True, poses(elem_id))
            Dim beamV As VectorDouble = mat.RowVector(2)
            If defAngleV <> 0.0 Then
                beamV = beamV.Times(Math.Cos(defAngleV)).Plus(mat.RowVector(3).Times(Math.Sin(defAngleV)))
            End If
            ' The extra node sits one unit along beamV from node 1 and fills the row's third node
            ' field. Every element gets its own.
            Dim newNodeId As Integer = Me.NewNodeId()
            extraNodeCoords(newNodeId) = elem.GetCoordinatesNonDeformed(1).Plus(beamV)
            block.Add(IntField(newNodeId))
            block.Add(SkipFields(6))
        Next
        AddStarterBlock(block)
        NodeBlock(extraNodeCoords.Keys, Function(nodeId As Integer) extraNodeCoords(nodeId))
    End Sub

    ''' <summary>
    ''' Hands out consecutive ids after the model's nodes and counts them in NumExtraNodes. Callers
    ''' must also write each node through NodeBlock.
    ''' </summary>
    Private Function NewNodeId() As Integer
        Dim ans As Integer = NextExtraNodeId
        NextExtraNodeId += 1
        NumExtraNodes += 1
        Return ans
    End Function

    ''' <summary>
    ''' Hands out consecutive element ids after the model's elements and counts them in
    ''' Reinterpretations.NumExtraElements.
    ''' </summary>
    Private Function NewElemId() As Integer
        Dim ans As Integer = NextExtraElemId
        NextExtraElemId += 1
        Reinterpretations.NumExtraElements += 1
        Return ans
    End Function

    ''' <summary>
    ''' Creates groups for every visible named selection in sorted-name order, so group ids follow
    ''' that order. The first selection gets id 1 unless a composite group already holds it.
    ''' </summary>
    Private Sub NamedSelections(ByVal model As ModelData)
        ' Throws, ending generation, if any group id was handed out before this step.
        If NextGroupId <> 1 Then
            Throw New Exception("E438622")
        End If

        Dim selectionNames As IList(Of String) = model.NamedSelections.VisibleNamesSorted
        If selectionNames.Count > 0 Then
            ' A ruler line is written only when there are selections.
            FileContents.AppendLine(FieldGuide)
        End If
        For Each selectionName As String In selectionNames
            Dim selection As INamedSelection = model.NamedSelections.GetByName(selectionName)
            If selection.Hidden = False Then
                FindOrCreateGroup(selection, model)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the group id for a selection, writing its group blocks on first request and reusing
    ''' the cached id afterwards; Nothing returns 0. Node selections give a node group, and face
    ''' selections give line and surface segment groups. Element selections give brick, shell,
    ''' triangle, beam, truss and spring groups, all under one shared id.
    ''' </summary>
    Private Function FindOrCreateGroup(ByVal selection As INamedSelection,
                                       ByVal model As ModelData) As Integer
        If selection Is Nothing Then Return 0
        If NamedSelectionIds.ContainsKey(selection.Name) Then
            Return NamedSelectionIds(selection.Name)
        End If

        ' Steps past ids taken by composite shell groups; for example, if 1 and 2 are taken, the
        ' new group gets 3.
        Do While CompositeGroupIds.Contains(NextGroupId)
            NextGroupId += 1
        Loop
        ' A selection matching none of the three types writes no block, but still takes and caches
        ' an id.
        If selection.MatchesType(SelectionType.Nodes) Then
            Dim block As StarterBlock
            block = New StarterBlock("/GRNOD/NODE", NextGroupId.ToString)
            block.Add(StrField(Sanitize(selection.Name, 100), 10))
            For Each n As Integer In selection.NodesOrdered
                block.Add(IntField(n))
            Next
            AddStarterBlock(block)
        ElseIf selection.MatchesType(SelectionType.Faces) Then
            'this is used both for pressures and for nodes where a face type is given as a node highest-order element type.
            Dim lineBlock As New StarterBlock("/LINE/SEG", NextGroupId.ToString)
            lineBlock.Add(StrField(Sanitize(selection.Name, 100), 10))

            ' Both segment blocks use the same id, so a selection holding both edges and faces
            ' gets a line group and a surface group with the same number.
            Dim surfaceBlock As New StarterBlock("/SURF/SEG", NextGroupId.ToString)

            surfaceBlock.Add(StrField(Sanitize(selection.Name, 100), 10))
            For Each face As AFace In selection.Faces
                ' Face shape and node ids are taken from the element's own face, not from the
                ' selection entry.
                Dim face2 As FaceWrapper = model.Element(face.ElemID).Face(face.FaceID)
                Select Case face2.Shape
                    Case FaceShapeType.Line2
                        ' Each segment row is a blank field, the face's node ids, then blanks up
                        ' to ten fields: a 2-node edge gets seven blanks, a triangle six and a
                        ' quad five.
                        lineBlock.Add(SkipFields(1))
                        For Each n As Integer In face2.NodeIds0()
                            lineBlock.Add(IntField(n))
                        Next
                        lineBlock.Add(SkipFields(9 - face2.NumFaceNodes))
                    Case FaceShapeType.Tri3, FaceShapeType.Quad4
                        surfaceBlock.Add(SkipFields(1))
                        For Each n As Integer In face2.NodeIds0()
                            surfaceBlock.Add(IntField(n))
                        Next
                        surfaceBlock.Add(SkipFields(9 - face2.NumFaceNodes))
                    ' Six-node triangles are split into four 3-node segments: (1,2,6), (2,3,4) and
                    ' (6,4,5) at the corners, and (4,6,2) in the middle.
                    Case FaceShapeType.Tri6
                        surfaceBlock.Add(SkipFields(1))
                        surfaceBlock.Add(IntField(face2.NodeId(1)))
                        surfaceBlock.Add(IntField(face2.NodeId(2)))
                        surfaceBlock.Add(IntField(face2.NodeId(6)))
                        surfaceBlock.Add(SkipFields(6))
                        surfaceBlock.Add(SkipFields(1))
                        surfaceBlock.Add(IntField(face2.NodeId(2)))
                        surfaceBlock.Add(IntField(face2.NodeId(3)))
                        surfaceBlock.Add(IntField(face2.NodeId(4)))
                        surfaceBlock.Add(SkipFields(6))
                        surfaceBlock.Add(SkipFields(1))
                        surfaceBlock.Add(IntField(face2.NodeId(6)))
                        surfaceBlock.Add(IntField(face2.NodeId(4)))
                        surfaceBlock.Add(IntField(face2.NodeId(5)))
                        surfaceBlock.Add(SkipFields(6))
                        surfaceBlock.Add(SkipFields(1))
                        surfaceBlock.Add(IntField(face2.NodeId(4)))
                        surfaceBlock.Add(IntField(face2.NodeId(6)))
                        surfaceBlock.Add(IntField(face2.NodeId(2)))
                        surfaceBlock.Add(SkipFields(6))
                    Case Else
                        ' Other face shapes are reported; the rest of the selection is still
                        ' written.
                        ErrorMessages.Add("Invalid face selection """ + selection.Name + """. Only 2- 3-, 4- and 6-node faces are allowed.")
                End Select
            Next
            ' A segment block that received no rows is not written.
            If lineBlock.NumLines > 1 Then
                AddStarterBlock(lineBlock)
            End If
            If surfaceBlock.NumLines > 1 Then
                AddStarterBlock(surfaceBlock)
            End If
        ElseIf selection.MatchesType(SelectionType.Elements) Then
            Dim blockBrick As New StarterBlock("/GRBRIC/BRIC", NextGroupId.ToString)
            blockBrick.Add(StrField(Sanitize(selection.Name, 100), 10))
            Dim blockShell As New StarterBlock("/GRSHEL/SHEL", NextGroupId.ToString)
            blockShell.Add(StrField(Sanitize(selection.Name, 100), 10))
            Dim blockSH3N As New StarterBlock("/GRSH3N/SH3N", NextGroupId.ToString)
            blockSH3N.Add(StrField(Sanitize(selection.Name, 100), 10))
            Dim blockBeam As New StarterBlock("/GRBEAM/BEAM", NextGroupId.ToString)
            blockBeam.Add(StrField(Sanitize(selection.Name, 100), 10))
            Dim blockTrus As New StarterBlock("/GRTRUS/TRUS", NextGroupId.ToString)
            blockTrus.Add(StrField(Sanitize(selection.Name, 100), 10))
            Dim blockSprings As New StarterBlock("/GRSPRI/SPRI", NextGroupId.ToString)
            blockSprings.Add(StrField(Sanitize(selection.Name, 100), 10))
            ' Solid shapes, MaxShape included, go to the brick group. Line elements go to springs
            ' for springs, dampers and six-degree springs, else to trusses, else to beams; any
            ' other line element throws.
            For Each elem_id In selection.ElementsOrdered
                Dim elem As ElementWrapper = model.Element(elem_id)

                Select Case elem.Shape
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.WEDGE6, ShapeType.HEX8, ShapeType.MaxShape
                        blockBrick.Add(IntField(elem_id))
                    Case ShapeType.QUAD4
                        blockShell.Add(IntField(elem_id))
                    Case ShapeType.TRI3
                        blockSH3N.Add(IntField(elem_id))
                    Case ShapeType.LINE2
                        If elem.IsSpring Or
                           elem.MaterialNeverNone.MechanicalType = MaterialTypeType.Damper Or
                           elem.IsSixDofSpring Then
                            blockSprings.Add(IntField(elem_id))
                        ElseIf elem.Truss Then
                            blockTrus.Add(IntField(elem_id))
                        ElseIf elem.IsBeam Then
                            blockBeam.Add(IntField(elem_id))
                        Else
                            Throw New Exception("E458624")
                        End If
                    Case Else
                        ErrorMessages.Add("Invalid element shape " & ElementWrapper.ShapeName(elem.Shape) & ".")
                End Select
            Next
            ' Each element group is written only when its NumLines is above one, so an element
            ' kind the selection lacks adds no block.
            If blockBrick.NumLines > 1 Then AddStarterBlock(blockBrick)
            If blockShell.NumLines > 1 Then AddStarterBlock(blockShell)
            If blockSH3N.NumLines > 1 Then AddStarterBlock(blockSH3N)
            If blockBeam.NumLines > 1 Then AddStarterBlock(blockBeam)
            If blockTrus.NumLines > 1 Then AddStarterBlock(blockTrus)
            If blockSprings.NumLines > 1 Then AddStarterBlock(blockSprings)
        End If
        ' The id is cached before the counter moves on. One general option id is also consumed, so
        ' both counters advance for every group created here.
        NamedSelectionIds(selection.Name) = NextGroupId
        NextGroupId += 1
        GetOptionId()
        Return Me.NamedSelectionIds(selection.Name)
    End Function

    ''' <summary>
    ''' Checks each contact and writes either a tied interface (/INTER/TYPE2) for bonded tie and
    ''' bonded elastic types or a /INTER/TYPE24 interface for unilateral contact. Checks run in a
    ''' fixed order, and the first that fails reports an error and skips that contact.
    ''' </summary>
    Private Sub Contact(ByVal model As ModelData)
        'Slave and master surfaces. We create /INTER/TYPE2 or /INTER/TYPE24.
        For Each spContactInst As spContact In model.SelectionProperties.UnsuppressedItems(Of spContact)
            Dim slaveNsName As String = spContactInst.NsNameSlave
            Dim masterNsName As String = spContactInst.NsNameMaster

            Dim slaveNs As INamedSelection = model.NamedSelections.GetByName(slaveNsName)
            Dim masterNs As INamedSelection = model.NamedSelections.GetByName(masterNsName)
            ' The slave side may be empty only for unilateral self contact, so its validity is
            ' computed once and tested per branch.
            Dim slaveNsValid As Boolean = (slaveNs IsNot Nothing) AndAlso (slaveNs.Count > 0)


            ' Elastic types require automatic stiffness. This test comes first, so such a contact
            ' is rejected before its tolerance or surfaces are examined.
            If (spContactInst.GetContactType = spContact.ContactTypeType.BondedElastic Or
                spContactInst.GetContactType = spContact.ContactTypeType.UnilateralElastic) AndAlso
                Not spContactInst.AutomaticStiffness Then
                ErrorMessages.Add("Contact stiffness is User-defined. " +
                                    "It must be set to Automatic.")
            ElseIf (spContactInst.GetContactType = spContact.ContactTypeType.BondedTie Or spContactInst.GetContactType = spContact.ContactTypeType.BondedElastic) AndAlso (spContactInst.ToleranceType = spContact.ToleranceTypeType.UserDefined And spContactInst.PositionToleranceNative <= 0.0) Then
                ErrorMessages.Add("Contact position tolerance is invalid.")
            ElseIf masterNs Is Nothing OrElse masterNs.Count = 0 Then
                ErrorMessages.Add("A contact constraint has no faces in its master surface.")
            ElseIf (spContactInst.GetContactType = spContact.ContactTypeType.BondedTie OrElse
                spContactInst.GetContactType = spContact.ContactTypeType.BondedElastic) Then
                If spContactInst.SelfContact Then
                    ErrorMessages.Add("Self contact is only allowed with the unilateral type.")
                    Continue For
                End If
                If slaveNsValid = False Then
                    ErrorMessages.Add("A bonded contact constraint has no faces in its slave surface.")
                    Continue For
                End If

                FileContents.AppendLine(FieldGuide)
                TitleComment(spContactInst.DisplayName)

                ' Slave nodes go into a fresh node group from the general counter, not through
                ' FindOrCreateGroup, so the slave selection is converted to nodes each time.
                Dim slaveNodeBlockId = GetOptionId()
                Dim block As New StarterBlock("/GRNOD/NODE", slaveNodeBlockId.ToString)
                block.Add(StrField(slaveNodeBlockId.ToString, 10))
                For Each n As Integer In slaveNs.ToNodeSelection(model).NodesOrdered
                    block.Add(IntField(n))
                Next
                AddStarterBlock(block)

                ' The master side uses the cached named selection group; for a face selection that
                ' is its surface segment group.
                Dim masterNodeBlockId = FindOrCreateGroup(masterNs, model)


                Dim opt As Integer = GetOptionId()
                block = New StarterBlock("/INTER/TYPE2", opt.ToString)
                block.Add(StrField(opt.ToString, 10))
                block.Add(IntField(slaveNodeBlockId)) 'slave node set
                block.Add(IntField(masterNodeBlockId)) 'master node set
                block.Add(IntField(3)) 'leave tied
                Select Case spContactInst.GetContactType
                    Case spContact.ContactTypeType.BondedTie
                        block.Add(IntField(5)) 'type 14
                    Case spContact.ContactTypeType.BondedElastic
                        block.Add(IntField(25)) 'linear in compression and tension
                End Select
                block.Add(IntField(0)) 'offsets are initial gaps
                block.Add(IntField(0)) 'update coordinates
                block.Add(IntField(0)) 'abort if master not active
                block.Add(SkipFields(1))
                'contact distance
                Select Case spContactInst.ToleranceType
                    ' Search distance: Automatic writes 0, Infinite writes ten times the model's
                    ' longest dimension (a 2 m model gives 20), and UserDefined writes the
                    ' tolerance, never as an exact zero.
                    Case spContact.ToleranceTypeType.Automatic
                        block.Add(RealFieldAllowZero(0.0))
                    Case spContact.ToleranceTypeType.Infinite 'infinite
                        block.Add(RealFieldAllowZero(model.LongestDimension() * 10))
                    Case spContact.ToleranceTypeType.UserDefined 'user-defined
                        block.Add(RealFieldPreventZero(spContactInst.PositionToleranceNative))
                End Select
                ' Only bonded elastic contacts get the extra line with the stiffness factor.
                If spContactInst.GetContactType = spContact.ContactTypeType.BondedElastic Then
                    block.Add(RealFieldPreventZero(spContactInst.ComponentsByName("stiffnessfactor").NativeValue)) 'stifness factor
                    block.Add(RealFieldAllowZero(0.0)) 'offset=0
                    block.Add(SkipFields(2))
                    block.Add(IntField(4)) 'get selfcontacts
                    block.Add(SkipFields(3))
                End If
                AddStarterBlock(block)
            ElseIf spContactInst.GetContactType = spContact.ContactTypeType.UnilateralElastic Then
                FileContents.AppendLine(FieldGuide)
                TitleComment(spContactInst.DisplayName)

                Dim mainGroupId As Integer = FindOrCreateGroup(masterNs, model)

                Dim secondaryGroupId As Integer
                ' For self contact the secondary id is 0 and any slave faces are an error.
                ' Otherwise the slave selection must have items and gets its own group.
                If spContactInst.SelfContact Then
                    secondaryGroupId = 0 'secondary is the same as the primary surface
                    If slaveNsValid Then
                        ErrorMessages.Add("Slave faces are defined for self contact. There must be none.")
                        Continue For
                    End If
                Else
                    If slaveNsValid = False Then
                        ErrorMessages.Add("A contact constraint has no faces in its slave surface.")
                        Continue For
                    End If
                    secondaryGroupId = FindOrCreateGroup(slaveNs, model)
                End If


                ' Most fields are fixed. Only the two group ids, the stiffness factor and the
                ' static friction coefficient come from the contact.
                Dim opt As Integer = GetOptionId()
                Dim block As StarterBlock
                block = New StarterBlock("/INTER/TYPE24", opt.ToString)
                block.Add(StrField(opt.ToString, 10))
                block.Add(IntField(mainGroupId)) 'main (master) surface
                block.Add(IntField(secondaryGroupId)) 'secondary (slave) surface
                block.Add(IntField(4)) 'leave separate
                block.Add(SkipFields(2))
                block.Add(IntField(0)) 'ignore initial gap
                block.Add(SkipFields(1))
                block.Add(IntField(0)) 'unilateral contact
                block.Add(SkipFields(2))
                block.Add(IntField(0)) 'update coordinates
                block.Add(SkipFields(2))
                block.Add(IntField(0)) 'abort if master not active
                block.Add(RealFieldAllowZero(0.0)) 'default gap is length scale
                block.Add(RealFieldAllowZero(0.0)) 'gap min
                block.Add(RealFieldAllowZero(0.0)) 'gap max
                block.Add(RealFieldAllowZero(0.0)) 'gap scale factor
                block.Add(RealFieldAllowZero(0.0)) 'initial penetration percent
                block.Add(IntField(0)) 'abort if negative gap
                block.Add(IntField(0)) 'No friction specified
                block.Add(RealFieldAllowZero(0.0)) 'blank
                block.Add(SkipFields(2))
                block.Add(RealFieldPreventZero(spContactInst.ComponentsByName("stiffnessfactor").NativeValue)) 'type7 stiffness factor (0.05 default)
                block.Add(RealFieldAllowZero(spContactInst.FrictionCoefficientNative)) 'static
                block.Add(SkipFields(2)) 'kinetic, stop
                block.Add(RealFieldAllowZero(0.0)) 'viscosity
                block.Add(RealFieldAllowZero(0.0)) 'optional gap
                ' All three mask bits are off, written as seven spaces and "000".
                block.Add(BitField3(False, False, False)) 'xyzmask
                block.Add(SkipFields(2))
                block.Add(IntField(5)) 'check kinetic if curved, segment otherwise
                block.Add(RealFieldAllowZero(0.0)) 'curv max dist may need to be set
                block.Add(SkipFields(2))
                block.Add(RealFieldAllowZero(0.0)) 'inacti not sure what this is
                block.Add(IntField(0)) 'adding a penalty for main
                block.Add(IntField(0)) 'penetration check at node
                block.Add(RealFieldAllowZero(0.0)) 'memory optimization factor
                block.Add(SkipFields(1)) 'ismstr
                block.Add(IntField(0)) 'heat tfrict and htftmpadd
                block.Add(SkipFields(3))

                block.Add(IntField(0)) 'no self-impact
                AddStarterBlock(block)
            Else
                ErrorMessages.Add("Invalid contact type.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns each force and moment into concentrated loads. The load is evaluated at every time
    ''' point. Each node and degree of freedom that receives a value gets its own time function, a
    ''' one-node group and a /CLOAD in its X, Y, Z or XX, YY, ZZ direction. A force on 10 nodes with
    ''' X and Y parts thus writes 20 functions, 20 groups and 20 loads.
    ''' </summary>
    Private Sub ForceAndMoment(ByVal model As ModelData)
        Dim block As StarterBlock
        For Each loadInst As ISelectionProperty In model.SelectionProperties.UnsuppressedItems()
            If TypeOf loadInst Is spForce Or
               TypeOf loadInst Is spMoment Then
                FileContents.AppendLine(FieldGuide)
                TitleComment(loadInst.DisplayName)

                ' All named components feed TimePoints, so the sample times cover each component's
                ' own time dependence.
                Dim vectorComponents As New List(Of ILoadComponent)
                For Each s As String In loadInst.ComponentsByName.Labels
                    vectorComponents.Add(loadInst.ComponentsByName.Item(s))
                Next s

                Dim tp As New TimePoints(vectorComponents, model.TimeStepSettings.TimePeriod)
                Dim loadVec As New LoadableTimeVector(tp.Count)

                ' SetTimePoint selects the column that ApplyLoadsAtTime fills, so the vector ends
                ' up holding each node and dof value at every sample time.
                For tNum As Integer = 0 To tp.Count - 1
                    loadVec.SetTimePoint(tNum)
                    loadInst.ApplyLoadsAtTime(model, loadVec, tp.ByIndex(tNum), Nothing,
                                              Nothing, Poses)
                Next tNum

                For Each nAndD As NodeAndDof In loadVec.NodesAndDofs
                    Dim myInterpTable As New InterpolationTable(tp.Count)

                    For tNum As Integer = 0 To tp.Count - 1
                        ' Each row pairs a sample time with this node and dof's value at that
                        ' time.
                        myInterpTable.AddNextPair(tp.ByIndex(tNum), loadVec(nAndD, tNum))
                    Next

                    ' TimeFunct pads the table so the curve starts at 0 and reaches past the
                    ' period.
                    Dim timeFunctId As Integer = TimeFunct(myInterpTable, model.TimeStepSettings.TimePeriod)

                    Dim nodeId As Integer = GetOptionId()
                    block = New StarterBlock("/GRNOD/NODE", nodeId.ToString)
                    block.Add(StrField(nodeId.ToString, 10))
                    block.Add(IntField(nAndD.NodeId))
                    AddStarterBlock(block)

                    Dim cloadSetId As Integer = GetOptionId()
                    block = New StarterBlock("/CLOAD", cloadSetId.ToString)
                    block.Add(StrField(cloadSetId.ToString, 10))
                    block.Add(IntField(timeFunctId)) 'fct_ID
                    Dim dofDirection As String = DofDir(nAndD.Dof)
                    ' The direction text sits left-aligned in one 10-character field.
                    block.Add(StrField(dofDirection, 1))
                    block.Add(SkipFields(2)) 'iad 
                    block.Add(IntField(nodeId)) 'nset_ID
                    AddStarterBlock(block)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes a /PLOAD for each pressure on a face selection, with a time function for the value
    ''' and the selection's surface group. Pressures that vary with position and selections
    ''' containing point or line faces are rejected.
    ''' </summary>
    Private Sub UniformPressure(ByVal model As ModelData)
        For Each spPressureInst As spPressure In model.SelectionProperties.UnsuppressedItems(Of spPressure)
            Dim loadComp As ILoadComponent = spPressureInst.NormalPressureLoad.Component
            Dim timeFunctId As Integer
            Dim namedSelectionId As Integer

            ' Each pressure is written with a single time function, so a position-dependent value
            ' cannot be represented and is reported instead.
            If loadComp.DependsOnPosition Then
                ErrorMessages.Add("Pressure is a function of position.")
            ElseIf spPressureInst.GetNamedSelection IsNot Nothing Then
                Dim hasEdgeFace As Boolean = False
                ' A single point or line face anywhere in the selection rejects the whole
                ' pressure.
                For Each face As AFace In model.NamedSelections.FacesInSelection(spPressureInst.GetNamedSelection)
                    Select Case model.Element(face.ElemID).Face(face.FaceID).Shape
                        Case FaceShapeType.Point
                            hasEdgeFace = True
                        Case FaceShapeType.Line2
                            hasEdgeFace = True
                    End Select
                Next
                If hasEdgeFace Then
                    ErrorMessages.Add("Pressure on beam/truss or shell edge faces. Those are not supported with this solver.")
                    Continue For
                End If
                FileContents.AppendLine(FieldGuide)
                TitleComment(spPressureInst.DisplayName)
                Dim timePoints As TimePoints = New TimePoints(New ILoadComponent() {loadComp}, model.TimeStepSettings.TimePeriod)
                ' The function samples the pressure over the period. The group comes from
                ' FindOrCreateGroup, which for faces writes the surface segment group.
                timeFunctId = TimeFunct(model, loadComp)
                namedSelectionId = FindOrCreateGroup(spPressureInst.GetNamedSelection, model)

                Dim opt As Integer = GetOptionId()
                Dim block As New StarterBlock("/PLOAD", opt.ToString)
                block.Add(StrField(opt.ToString, 10))
                block.Add(IntField(namedSelectionId))
                block.Add(IntField(timeFunctId))
                block.Add(SkipFields(6))
                block.Add(RealFieldAllowZero(-1.0)) 'itype -1 means along the normal
                AddStarterBlock(block)
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each gravity item writes, per global axis, a time function from that axis's part of the
    ''' force-per-mass vector and a /GRAV along that axis. This gives three functions and three
    ''' blocks per item, even when a part is zero.
    ''' </summary>
    Private Sub Gravity(ByVal model As ModelData)

        For Each spGrav As spGravity In model.SelectionProperties.UnsuppressedItems(Of spGravity)
            FileContents.AppendLine(FieldGuide)
            TitleComment(spGrav.DisplayName)
            For Each dim0 As AxisType In CommonCode.AllAxes
                Dim funct As Integer = TimeFunct(model, spGrav.ForcePerMassLoadVector.Component(dim0))
                Dim block As StarterBlock
                Dim partId As Integer = GetOptionId()
                block = New StarterBlock("/GRAV", partId.ToString)
                block.Add(StrField(partId.ToString, 10))
                block.Add(IntField(funct))
                ' PadLeft right-aligns the axis name in ten characters before StrField checks its
                ' width, so "X" is written as nine spaces and X.
                block.Add(StrField(CommonCode.AxisName(dim0).PadLeft(10), 1))
                block.Add(SkipFields(8))
                AddStarterBlock(block)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes one node group and one /DAMP with alpha and beta for each damping item, and keeps the
    ''' largest beta across items in Reinterpretations. A node claimed by two items is an error that
    ''' ends all damping output.
    ''' </summary>
    Private Sub RayleighDamping(ByVal model As ModelData)
        ' Keys are nodes already damped by an earlier item; values are unused.
        Dim damped As New Dictionary(Of Integer, Integer)

        For Each spDamp As spRayleighDamping In model.SelectionProperties.UnsuppressedItems(Of spRayleighDamping)()
            FileContents.AppendLine(FieldGuide)
            TitleComment(spDamp.DisplayName)

            Dim block As StarterBlock

            Dim nodeSetId As Integer = GetOptionId()
            block = New StarterBlock("/GRNOD/NODE", nodeSetId.ToString)
            block.Add(StrField(nodeSetId.ToString, 10))

            Dim nodeIds As IList(Of Integer)
            ' The whole model uses every node id; otherwise the named selection's nodes are taken
            ' in order.
            If spDamp.ApplyToWholeModel Then
                nodeIds = model.AllNodeIds()
            Else
                nodeIds = model.NamedSelections.NodesInSelection(model, True, spDamp.GetNamedSelection).NodesOrdered
            End If
            For Each nid As Integer In nodeIds
                If damped.ContainsKey(nid) Then
                    ErrorMessages.Add("Node " & nid & " shared by multiple " + spRayleighDamping.DefaultNameShared + " items.")
                    ' Exit Sub leaves the current item's group and /DAMP, and every later item,
                    ' unwritten.
                    Exit Sub
                End If
                damped(nid) = 0
                block.Add(IntField(nid))
            Next
            AddStarterBlock(block)

            Dim dampOptionId As Integer = GetOptionId()
            block = New StarterBlock("/DAMP", dampOptionId.ToString)
            block.Add(StrField(dampOptionId.ToString, 10))
            block.Add(RealFieldAllowZero(spDamp.AlphaNative))
            block.Add(RealFieldAllowZero(spDamp.BetaNative))
            block.Add(IntField(nodeSetId))
            AddStarterBlock(block)
            ' Tracks the largest beta across every item written so far.
            Reinterpretations.MaxDampBeta = Math.Max(Reinterpretations.MaxDampBeta, spDamp.BetaNative)
        Next
    End Sub

    ''' <summary>
    ''' Writes couplings from a single main node to a surface. RBE2 splits slave nodes into those
    ''' tied in displacement and those tied in rotation and writes one coupling per set. RBE3 writes
    ''' a one-node group per weighted node and a single coupling whose weights come from
    ''' Rbe3FaceWeights.
    ''' </summary>
    Private Sub NodeSurfaceCoupling(ByVal model As ModelData)
        Dim block As StarterBlock

        For Each NodeSurfaceCouplingInstance As spNodeSurfaceCoupling In model.SelectionProperties.UnsuppressedItems(Of spNodeSurfaceCoupling)
            ' An invalid coupling reports an error and ends this step, so later couplings are not
            ' written.
            If NodeSurfaceCouplingInstance.Valid(model) = False Then
                ErrorMessages.Add(CommonUtilities.Capitalize(spNodeSurfaceCoupling.DefaultNameShared) + " is incorrect.")
                Exit Sub
            End If
            FileContents.AppendLine(FieldGuide)

            TitleComment(NodeSurfaceCouplingInstance.DisplayName)
            Dim master As Integer? = NodeSurfaceCouplingInstance.TheNodeId
            Select Case NodeSurfaceCouplingInstance.SubType
                Case spNodeSurfaceCoupling.CouplingType.RBE2
                    Dim lslDofs As Dictionary(Of Integer, spNodeSurfaceCoupling.SeveralDofs) = NodeSurfaceCouplingInstance.Rbe2SlaveNodeDofs(model)
                    Dim rbe2slaveLslNodesDis As New List(Of Integer)
                    Dim rbe2slaveLslNodesRot As New List(Of Integer)
                    For Each slaveId As Integer In lslDofs.Keys
                        ' SeveralDofs is tested as a flag set with And, so a node flagged for both
                        ' displacement and rotation lands in both lists.
                        If lslDofs(slaveId) And spNodeSurfaceCoupling.SeveralDofs.Displacement Then
                            rbe2slaveLslNodesDis.Add(slaveId)
                        End If
                        If lslDofs(slaveId) And spNodeSurfaceCoupling.SeveralDofs.Rotation Then
                            rbe2slaveLslNodesRot.Add(slaveId)
                        End If
                    Next
                    ' The displacement group and its coupling are written even when empty; the
                    ' rotation pair is written only when some node needs it.
                    Dim slavesOptionId As Integer = GetOptionId()
                    block = New StarterBlock("/GRNOD/NODE", slavesOptionId.ToString)
                    block.Add(StrField(slavesOptionId.ToString, 10))
                    For Each slaveId As Integer In rbe2slaveLslNodesDis
                        block.Add(IntField(slaveId))
                    Next
                    AddStarterBlock(block)

                    Dim rbe2OptionId As Integer = GetOptionId()
                    block = New StarterBlock("/RBE2", rbe2OptionId.ToString)
                    block.Add(StrField(rbe2OptionId.ToString, 10))
                    block.Add(IntField(master.Value)) 'main node
                    ' "   111 000" couples the three translations only; the second coupling uses "
                    ' 000 111" for rotations.
                    block.Add(BitField6(True, True, True, False, False, False))
                    block.Add(SkipFields(1))
                    block.Add(IntField(slavesOptionId))
                    AddStarterBlock(block)

                    If rbe2slaveLslNodesRot.Count > 0 Then
                        slavesOptionId = GetOptionId()
                        block = New StarterBlock("/GRNOD/NODE", slavesOptionId.ToString)
                        block.Add(StrField(slavesOptionId.ToString, 10))
                        For Each slaveId As Integer In rbe2slaveLslNodesRot
                            block.Add(IntField(slaveId))
                        Next
                        AddStarterBlock(block)

                        rbe2OptionId = GetOptionId()
                        block = New StarterBlock("/RBE2", rbe2OptionId.ToString)
                        block.Add(StrField(rbe2OptionId.ToString, 10))
                        block.Add(IntField(master.Value)) 'main node
                        block.Add(BitField6(False, False, False, True, True, True))
                        block.Add(SkipFields(1))
                        block.Add(IntField(slavesOptionId))
                        AddStarterBlock(block)
                    End If
                Case spNodeSurfaceCoupling.CouplingType.RBE3
                    ' Rbe3FaceWeights adds into this dictionary face after face, so a node shared
                    ' by several faces ends with the sum of its contributions.
                    Dim freeNodeAxisWeightedNode As New Dictionary(Of Integer, Double)
                    For Each faceAtnsName As AFace In NodeSurfaceCouplingInstance.SurfaceNamedSelection.Faces
                        Dim face As New FaceWrapper(model, faceAtnsName)
                        NodeSurfaceCouplingInstance.Rbe3FaceWeights(model, face, freeNodeAxisWeightedNode, Poses(faceAtnsName.ElemID))
                    Next
                    Dim slaveNodeSets As New Dictionary(Of Integer, Integer)
                    ' Each weighted node gets its own group, because every row of the coupling
                    ' refers to a node set id.
                    For Each nid As Integer In freeNodeAxisWeightedNode.Keys
                        slaveNodeSets(nid) = GetOptionId()
                        block = New StarterBlock("/GRNOD/NODE", slaveNodeSets(nid).ToString)
                        block.Add(StrField(slaveNodeSets(nid).ToString, 10))
                        block.Add(IntField(nid))
                        AddStarterBlock(block)
                    Next
                    Dim rbe3OptionId As Integer = GetOptionId()
                    block = New StarterBlock("/RBE3", rbe3OptionId.ToString)
                    block.Add(StrField(rbe3OptionId.ToString, 10))
                    block.Add(IntField(master.Value)) 'main node
                    block.Add(BitField6(True, True, True, True, True, True))
                    block.Add(IntField(freeNodeAxisWeightedNode.Count)) 'nodes
                    block.Add(IntField(2)) 'weighted average
                    block.Add(SkipFields(6))
                    ' One row per node: its weight, translational flags "   111 000", a blank and
                    ' that node's group id.
                    For Each nid As Integer In freeNodeAxisWeightedNode.Keys
                        block.Add(RealFieldAllowZero(freeNodeAxisWeightedNode(nid))) 'area
                        block.Add(BitField6(True, True, True, False, False, False))
                        block.Add(SkipFields(1))
                        block.Add(IntField(slaveNodeSets(nid))) 'node or node set
                        block.Add(SkipFields(5))
                    Next
                    AddStarterBlock(block)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Gets parallel per-contribution lists from each elastic support, in which nodes may repeat,
    ''' and passes them to SupportSprings with Nothing for tensile forces, so no one-sided function
    ''' is written.
    ''' </summary>
    Private Sub ElasticSupport(ByVal model As ModelData)
        For Each elasSupp As spElasticSupport In model.SelectionProperties.UnsuppressedItems(Of spElasticSupport)
            Dim nodeIds As List(Of Integer)
            Dim normalStiffnesses As List(Of Double)
            Dim tangentStiffnesses As List(Of Double)
            Dim normals, tangents As List(Of VectorDouble)
            Dim masses As List(Of Double)
            elasSupp.NodeStiffnesses(model, nodeIds, Poses, normalStiffnesses, tangentStiffnesses, normals, tangents, masses)
            SupportSprings(model, elasSupp.DisplayName, nodeIds, normalStiffnesses, tangentStiffnesses, normals, tangents, masses, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Only elastic compression-only supports are written. Each contribution gets zero tangential
    ''' stiffness and an arbitrary tangent orthogonal to its normal, and the tensile force list lets
    ''' SupportSprings build one-sided functions.
    ''' </summary>
    Private Sub CompressionOnlySupport(ByVal model As ModelData)
        For Each compressSupp As spCompressionOnlySupport In model.SelectionProperties.UnsuppressedItems(Of spCompressionOnlySupport)
            If compressSupp.Elastic Then
                Dim nodeIds As List(Of Integer)
                Dim normalStiffnesses, tensileForces As List(Of Double)
                Dim normals As List(Of VectorDouble)
                Dim masses As List(Of Double)
                compressSupp.NodeStiffnesses(model, Poses, nodeIds, normalStiffnesses, tensileForces, normals, masses)
                Dim tangentStiffnesses As New List(Of Double)
                Dim tangents As New List(Of VectorDouble)
                For Each normal In normals
                    tangentStiffnesses.Add(0.0)
                    tangents.Add(CommonUtilities.ArbitraryOrthogonalVector(normal))
                Next
                SupportSprings(model, compressSupp.DisplayName, nodeIds, normalStiffnesses,
                               tangentStiffnesses, normals, tangents, masses, tensileForces)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Ties supported nodes to ground through general springs. Contributions are summed per node,
    ''' and nodes with identical totals and directions share one skew and one spring property. Each
    ''' node is joined by a new spring element to a new node at the same place, and all new nodes
    ''' are fixed in all six degrees of freedom.
    ''' </summary>
    Private Sub SupportSprings(ByVal model As ModelData,
                               ByVal title As String,
                               ByVal nodeIds As List(Of Integer),
                               ByVal normalStiffnesses As List(Of Double),
                               ByVal tangentStiffnesses As List(Of Double),
                               ByVal normals As List(Of VectorDouble),
                               ByVal tangents As List(Of VectorDouble),
                               ByVal masses As List(Of Double),
                               ByVal tensileForces As List(Of Double))
        Dim block As StarterBlock
        Dim springNodeIds As New List(Of Integer)
        Dim accumulatedNormalStiffnesses As New Dictionary(Of Integer, Double)
        Dim accumulatedTangentStiffnesses As New Dictionary(Of Integer, Double)
        Dim accumulatedTensileForces As New Dictionary(Of Integer, Double)
        Dim accumulatedMasses As New Dictionary(Of Integer, Double)
        Dim elementNormals As New Dictionary(Of Integer, VectorDouble)
        Dim elementTangents As New Dictionary(Of Integer, VectorDouble)
        ' The lists are parallel, one entry per contribution. Normal and tangent come from a
        ' node's first contribution, while stiffness, tensile force and mass are summed; for
        ' example, node 7 listed with 100 and 50 ends with 150.
        For k = 0 To nodeIds.Count - 1
            Dim nodeId As Integer = nodeIds(k)
            If accumulatedNormalStiffnesses.ContainsKey(nodeId) = False Then
                springNodeIds.Add(nodeId)
                accumulatedNormalStiffnesses(nodeId) = 0.0
                accumulatedTangentStiffnesses(nodeId) = 0.0
                accumulatedTensileForces(nodeId) = 0.0
                accumulatedMasses(nodeId) = 0.0
                elementNormals(nodeId) = normals(k)
                elementTangents(nodeId) = tangents(k)
            End If
            accumulatedNormalStiffnesses(nodeId) += normalStiffnesses(k)
            accumulatedTangentStiffnesses(nodeId) += tangentStiffnesses(k)
            If tensileForces IsNot Nothing Then accumulatedTensileForces(nodeId) += tensileForces(k)
            accumulatedMasses(nodeId) += masses(k)
        Next

        'springs from each node to an auxilliary one and then rigid supports
        Dim nodeIdsToForceToZero As New List(Of String)
        Dim stiffsToForce As New Dictionary(Of String, List(Of Integer))
        For Each springNodeId In springNodeIds
            ' Nodes with no stiffness and no mass get no spring; a tensile force alone does not
            ' keep a node.
            If accumulatedNormalStiffnesses(springNodeId) = 0.0 And
               accumulatedTangentStiffnesses(springNodeId) = 0.0 And
               accumulatedMasses(springNodeId) = 0.0 Then
                Continue For
            End If
            Dim normal As VectorDouble = elementNormals(springNodeId)
            Dim tangent1 As VectorDouble = elementTangents(springNodeId)
            'printable identifier for the problem node (digits of node id and normal and tangent component values)
            Dim springLocalStiffnessText As String = ""
            Dim values() As Double = {accumulatedNormalStiffnesses(springNodeId),
                                      accumulatedTangentStiffnesses(springNodeId),
                                      accumulatedTensileForces(springNodeId),
                                      accumulatedMasses(springNodeId),
                                      normal.X, normal.Y, normal.Z, tangent1.X, tangent1.Y, tangent1.Z}
            ' The round-trip "R" format keeps distinct doubles distinct, so only nodes with
            ' exactly equal totals and directions share a key, and with it a property and a skew.
            For Each value In values
                springLocalStiffnessText += value.ToString("R") + " "
            Next

            ' nodeIdsToForceToZero keeps the keys in first-seen order, which fixes the order in
            ' which properties are written.
            If stiffsToForce.ContainsKey(springLocalStiffnessText) = False Then
                nodeIdsToForceToZero.Add(springLocalStiffnessText)
                stiffsToForce(springLocalStiffnessText) = New List(Of Integer)
            End If
            stiffsToForce(springLocalStiffnessText).Add(springNodeId)
        Next
        ' When no node qualifies, no ruler, title or block is written.
        If nodeIdsToForceToZero.Count = 0 Then Exit Sub

        FileContents.AppendLine(FieldGuide)
        TitleComment(title)
        Dim masterNodeToSlaveExtra As New Dictionary(Of Integer, VectorDouble)
        Dim admasNodeSets As New List(Of List(Of Integer))
        Dim admasStiffnesses As New List(Of Double)

        For Each springLocalStiffnessText As String In nodeIdsToForceToZero
            Dim springNodeIdsLocal As List(Of Integer) = stiffsToForce(springLocalStiffnessText)

            'rigid vectors
            Dim springNod1 As Integer = springNodeIdsLocal(0)
            Dim springNorm As VectorDouble = elementNormals(springNod1)
            Dim springTang1 As VectorDouble = elementTangents(springNod1)
            Dim springMass As Double = accumulatedMasses(springNod1)
            Dim springK As Double = accumulatedNormalStiffnesses(springNod1)
            Dim springKt As Double = accumulatedTangentStiffnesses(springNod1)
            ' springMinLength is twice the node's summed mass and goes into the property's mass
            ' field.
            Dim springMinLength As Double = 2.0 * springMass
            Dim tensileGapFunctId As Integer = 0

            ' The one-sided function is built only for compression-only supports with nonzero
            ' normal stiffness; 0 means no function.
            If tensileForces IsNot Nothing And springK <> 0.0 Then
                tensileGapFunctId = GapFunct(springK, accumulatedTensileForces(springNod1))
            End If

            ' One skew per shared key, with its origin at zero and its vectors taken from the
            ' tangent and from normal × tangent.
            Dim frameId As Integer = GetOptionId()
            Dim springYZ As VectorDouble = springNorm.Cross(springTang1)
            block = New StarterBlock("/SKEW/FIX", frameId.ToString())
            block.Add(StrField(frameId.ToString(), 10))
            block.Add(RealFieldAllowZero(0.0))
            block.Add(RealFieldAllowZero(0.0))
            block.Add(RealFieldAllowZero(0.0))
            block.Add(SkipFields(4))
            block.Add(RealFieldAllowZero(springTang1.X))
            block.Add(RealFieldAllowZero(springTang1.Y))
            block.Add(RealFieldAllowZero(springTang1.Z))
            block.Add(SkipFields(4))
            block.Add(RealFieldAllowZero(springYZ.X))
            block.Add(RealFieldAllowZero(springYZ.Y))
            block.Add(RealFieldAllowZero(springYZ.Z))
            AddStarterBlock(block)

            Dim propertyId As Integer = GetOptionId()
            Dim name As String = Sanitize(propertyId.ToString + " " + title, 100)
            block = New StarterBlock("/PART", propertyId.ToString)
            block.Add(StrField(name, 10))
            block.Add(IntField(propertyId))
            block.Add(IntField(0))
            AddStarterBlock(block)
            block = New StarterBlock("/PROP/SPR_GENE", propertyId.ToString)
            block.Add(StrField(name, 10))
            'mass minmum of the two is reduced
            block.Add(RealFieldAllowZero(springMinLength))
            block.Add(RealFieldAllowZero(1.0E-19)) 'miminum moment of inertia
            block.Add(IntField(frameId))
            block.Add(SkipFields(5))
            ' The normal stiffness heads the first thirty-field group. With a gap function it is
            ' followed by an offset, a scale of 1 and the function id; otherwise by blanks. Both
            ' branches fill thirty fields.
            block.Add(RealFieldAllowZero(springK))
            If tensileGapFunctId = 0 Then
                block.Add(SkipFields(8))
                block.Add(SkipFields(10))
                block.Add(SkipFields(10))
            Else
                block.Add(RealFieldAllowZero(0.0)) 'offset
                block.Add(RealFieldAllowZero(1)) 'scale on engdsp
                block.Add(SkipFields(4))
                block.Add(IntField(tensileGapFunctId)) 'one sided stiffness
                block.Add(IntField(0))
                block.Add(SkipFields(8))
                block.Add(SkipFields(4))
                block.Add(RealFieldAllowZero(1.0))
                block.Add(RealFieldAllowZero(1.0))
                block.Add(SkipFields(2))
            End If
            ' Five more thirty-field groups follow: the tangential stiffness twice, then three
            ' zeros, so rotations get no stiffness.
            Dim springStiff As Double() = {springKt, springKt, 0.0, 0.0, 0.0}
            For Each stiff As Double In springStiff
                block.Add(RealFieldAllowZero(stiff))
                block.Add(SkipFields(8))
                block.Add(SkipFields(10))
                block.Add(SkipFields(10))
            Next
            block.Add(SkipFields(10))
            AddStarterBlock(block)

            Dim springNodeIdsCut As New List(Of Integer)

            block = New StarterBlock("/SPRING", propertyId.ToString)
            ' Every node in the set gets a new floating node at its own coordinates and a new
            ' spring element numbered after the mesh's elements.
            For Each springNid As Integer In springNodeIdsLocal
                Dim floatingSupport As Integer = NewNodeId()
                masterNodeToSlaveExtra(floatingSupport) = model.Mesh.Coordinates(springNid)
                springNodeIdsCut.Add(floatingSupport)
                block.Add(IntField(NewElemId()))
                block.Add(IntField(springNid))
                block.Add(IntField(floatingSupport))
                block.Add(SkipFields(7))
            Next
            AddStarterBlock(block)

            ' Runs only for a negative springMinLength, that is a negative summed mass. The added
            ' mass recorded is −springMinLength; for example, a mass of −0.5 gives 1.0.
            If springMinLength < 0.0 Then
                admasNodeSets.Add(springNodeIdsCut)
                admasStiffnesses.Add(-2.0 * springMinLength / 2.0)
            End If
        Next

        ' New nodes are written after all spring blocks and then gathered into one group.
        NodeBlock(masterNodeToSlaveExtra.Keys, Function(nodeId As Integer) masterNodeToSlaveExtra(nodeId))

        Dim nodeGroupId As Integer = GetOptionId()
        block = New StarterBlock("/GRNOD/NODE", nodeGroupId.ToString)
        block.Add(StrField(nodeGroupId.ToString, 10))
        For Each nid In masterNodeToSlaveExtra.Keys
            block.Add(IntField(nid))
        Next
        AddStarterBlock(block)

        Dim zeroDisplacementsOptionId As Integer = GetOptionId()
        ' All six bits set fix every new node fully, so each spring acts between its model node
        ' and a fixed point.
        block = New StarterBlock("/BCS", zeroDisplacementsOptionId.ToString)
        block.Add(StrField(CurrentOptionTitle(), 10))
        block.Add(StrField(BitField6(True, True, True, True, True, True), 1))
        block.Add(IntField(0))
        block.Add(IntField(nodeGroupId))
        AddStarterBlock(block)

        'convert to systems of admas constraints
        For admasNum As Integer = 0 To admasNodeSets.Count - 1
            ' Each recorded node set gets its own group and an /ADMAS/0 block. The keyword id
            ' comes from GetOptionId, and CurrentOptionTitle repeats it as the title.
            Dim admasNodeSetId As Integer = GetOptionId()
            block = New StarterBlock("/GRNOD/NODE", admasNodeSetId.ToString)
            block.Add(StrField(admasNodeSetId.ToString, 10))
            For Each aNid As Integer In admasNodeSets(admasNum)
                block.Add(IntField(aNid))
            Next
            AddStarterBlock(block)

            block = New StarterBlock("/ADMAS/0", GetOptionId().ToString)
            block.Add(StrField(CurrentOptionTitle(), 10))
            block.Add(RealFieldAllowZero(admasStiffnesses(admasNum)))
            block.Add(IntField(admasNodeSetId))
            AddStarterBlock(block)
        Next
    End Sub

    ''' <summary>
    ''' Builds a force-against-gap /FUNCT for one-sided springs: a symmetric set of gap values g,
    ''' each paired with g × LinearGapModulus(−g, stiffness, tensileForce). With no tensile force
    ''' three points, −1, 0 and 1, are enough; otherwise 43 points are spread on a log scale around
    ''' a scale gap.
    ''' </summary>
    Private Function GapFunct(ByVal stiffness As Double,
                              ByVal tensileForce As Double) As Integer
        Dim gaps As New List(Of Double)
        If tensileForce = 0 Then
            'function of sign is needed with a gap function at 0=0
            gaps.AddRange({-1.0, 0.0, 1.0})
        Else
            ' Scale gap |F·π/k|: for example, F = 1000 and k = 1e6 give about 0.00314.
            Dim tensileGap As Double = Math.Abs(tensileForce * Math.PI / stiffness)
            ' Powers 12 down to −8, divided by 4, give multipliers from 10^3 down to 10^−2 in
            ' quarter decades: 21 negative points, then 0, then 21 mirrored positive points. With
            ' the gap above, values run from about ±3.14e−5 to ±3.14.
            For gapPower As Integer = 12 To -8 Step -1
                gaps.Add(-tensileGap * 10.0 ^ (gapPower / 4.0))
            Next
            gaps.Add(0)
            For gapPower As Integer = -8 To 12
                gaps.Add(tensileGap * 10.0 ^ (gapPower / 4.0))
            Next
        End If

        Dim gapFunctId As Integer = GetOptionId()
        Dim block As StarterBlock
        block = New StarterBlock("/FUNCT", gapFunctId.ToString)
        block.Add(StrField(gapFunctId.ToString, 10))
        For Each g As Double In gaps
            block.Add(RealFieldAllowZero(g))
            block.Add(RealFieldAllowZero(g * CommonUtilities.LinearGapModulus(-g, stiffness, tensileForce)))
            block.Add(SkipFields(6))
        Next
        AddStarterBlock(block)
        Return gapFunctId
    End Function

    ''' <summary>
    ''' Adds lumped mass per node through /ADMAS on the named selection's group, skipping items with
    ''' no target nodes. The group is created before the ruler, so any new group blocks appear above
    ''' it.
    ''' </summary>
    Private Sub PointMass(ByVal model As ModelData)
        For Each spMassInstance As spMass In model.SelectionProperties.UnsuppressedItems(Of spMass)
            If spMassInstance.NodesToApplyTo.Count = 0 Then Continue For

            Dim nsId As Integer = FindOrCreateGroup(spMassInstance.GetNamedSelection, model)
            FileContents.AppendLine(FieldGuide)
            TitleComment(spMassInstance.DisplayName)
            Dim block As New StarterBlock("/ADMAS/0", GetOptionId.ToString)
            block.Add(StrField(CurrentOptionTitle(), 10))
            block.Add(RealFieldAllowZero(spMassInstance.MassPerNode))
            block.Add(IntField(nsId))
            AddStarterBlock(block)
        Next
    End Sub

    ''' <summary>
    ''' Custom model text items are appended in the order from SelectionPropertyCollection.Sort.
    ''' </summary>
    Private Sub CustomModelDefinition(ByVal model As ModelData)
        For Each item As spRadiossCustomModelDefinition In SelectionPropertyCollection.Sort(model.SelectionProperties.UnsuppressedItems(Of spRadiossCustomModelDefinition))
            CustomText(item)
        Next item
    End Sub

    'Copy text from the text block object to output
    Private Sub CustomText(ByVal textBlock As SelectionPropertyExternalSolverText)
        ' Text is copied verbatim. A final CRLF is added only when the content ends with neither
        ' CR nor LF, so the next keyword starts on its own line.
        If textBlock IsNot Nothing AndAlso Not String.IsNullOrEmpty(textBlock.Content) Then
            FileContents.Append(textBlock.Content)
            If Not (textBlock.Content.EndsWith(vbCr) Or textBlock.Content.EndsWith(vbLf)) Then
                FileContents.Append(vbCrLf)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Samples a load component at the times TimePoints picks for the period, optionally at one
    ''' position, and writes them through the table overload.
    ''' </summary>
    Private Function TimeFunct(ByVal model As ModelData,
                               ByVal loadComponent As ILoadComponent,
                               Optional ByVal position As VectorDouble = Nothing) As Integer
        Dim totalTime As Double = model.TimeStepSettings.TimePeriod
        Dim tp As TimePoints = New TimePoints({loadComponent}, totalTime, position)
        Dim timeTable As New InterpolationTable(tp.Count)
        For Each t As Double In tp.GetAsList()
            timeTable.AddNextPair(t, loadComponent.NativeValue(t, position))
        Next
        Return TimeFunct(timeTable, totalTime)
    End Function

    ''' <summary>
    ''' Writes an interpolation table as /FUNCT rows of (time, value) and returns its option id. A
    ''' first time after 0 adds a leading row at 0 with the first value, and a last time before the
    ''' period adds a row at twice the period with the last value. For example, (1, 5) and (2, 7)
    ''' with period 4 become (0, 5), (1, 5), (2, 7), (8, 7).
    ''' </summary>
    Private Function TimeFunct(ByVal timeTable As InterpolationTable,
                               ByVal totalTime As Double) As Integer
        Dim timeFunctId As Integer = GetOptionId()
        Dim block As New StarterBlock("/FUNCT", timeFunctId.ToString)
        block.Add(StrField(timeFunctId.ToString, 10))
        ' A table whose first entry is at 0 gets no extra leading row.
        If timeTable(0) > 0.0 Then
            block.Add(RealFieldAllowZero(0.0))
            block.Add(RealFieldAllowZero(timeTable.Value(0)))
            block.Add(SkipFields(6))
        End If
        For Each row As Double() In timeTable
            block.Add(RealFieldAllowZero(row(0)))
            block.Add(RealFieldAllowZero(row(1)))
            block.Add(SkipFields(6))
        Next row
        ' A table reaching the period or beyond gets no trailing row.
        If timeTable(timeTable.Count() - 1) < totalTime Then
            block.Add(RealFieldAllowZero(totalTime * 2.0))
            block.Add(RealFieldAllowZero(timeTable.Value(timeTable.Count() - 1)))
            block.Add(SkipFields(6))
        End If
        AddStarterBlock(block)
        Return timeFunctId
    End Function

    ''' <summary>
    ''' Converts the model's constraints into skews, zero-value fixes and prescribed displacements.
    ''' ModelToInpConverter supplies the constraints, local frames, a map from node to frame index
    ''' and the time tables. Zero-value constraints become /BCS on one-node groups, and nonzero ones
    ''' become /IMPDISP driven by functions written from those tables.
    ''' </summary>
    Private Sub Constraints(ByVal model As ModelData)
        Dim block As StarterBlock

        Dim realConstraintsToConvert As List(Of ModelToInpConverter.ConstraintForExternalSolver) = Nothing
        Dim realTransformsToConvert As List(Of ModelToInpConverter.TransformAxes) = Nothing
        Dim nidNarrowThenRealTransformToEliminatedRealConstraintsNarrow As Dictionary(Of Integer, Integer) = Nothing
        Dim usedRealTimeTablesLines As List(Of InterpolationTable) = Nothing

        'real transforms and corresponding real constraints
        Dim problem As String = ModelToInpConverter.ConstraintsToTransformsAndConstraints(model,
                                                                                          realConstraintsToConvert,
                                                                                          realTransformsToConvert,
                                                                                          nidNarrowThenRealTransformToEliminatedRealConstraintsNarrow,
                                                                                          usedRealTimeTablesLines,
                                                                                          Poses)
        ' A conversion problem is reported and stops all constraint output.
        If problem <> "" Then
            ErrorMessages.Add(problem)
            Exit Sub
        End If

        If realConstraintsToConvert.Count > 0 Then
            FileContents.AppendLine(FieldGuide)
        End If

        ' Skew ids are kept in transform order, so the frame index from the node map picks the
        ' matching skew id.
        Dim localFrameOptionIdOfRealTransform As New List(Of Integer)
        For Each realTransform In realTransformsToConvert
            Dim realTransformOptionId = GetOptionId()
            block = New StarterBlock("/SKEW/FIX", realTransformOptionId.ToString)
            block.Add(StrField(realTransformOptionId.ToString, 10))
            block.Add(RealFieldAllowZero(0.0))
            block.Add(RealFieldAllowZero(0.0))
            block.Add(RealFieldAllowZero(0.0))
            block.Add(SkipFields(4))
            ' The skew takes the transform's B vector and then A × B, after a zero origin.
            block.Add(RealFieldAllowZero(realTransform.B.X))
            block.Add(RealFieldAllowZero(realTransform.B.Y))
            block.Add(RealFieldAllowZero(realTransform.B.Z))
            block.Add(SkipFields(4))
            Dim BCrossC As VectorDouble = realTransform.A.Cross(realTransform.B)
            block.Add(RealFieldAllowZero(BCrossC.X))
            block.Add(RealFieldAllowZero(BCrossC.Y))
            block.Add(RealFieldAllowZero(BCrossC.Z))
            AddStarterBlock(block)
            localFrameOptionIdOfRealTransform.Add(realTransformOptionId)
        Next realTransform

        Dim nullInpBlockBoundary As New InpBlockBoundary("")
        For Each SingleConstraint In realConstraintsToConvert

            ' Zero-value constraints come first, each as its own group and a /BCS fixing only that
            ' degree of freedom. For example, a DisplZ constraint gives "   001 000".
            If SingleConstraint.Value = 0.0 Then
                Dim nodeSetOptionId As Integer = GetOptionId()
                block = New StarterBlock("/GRNOD/NODE", nodeSetOptionId.ToString)
                block.Add(StrField(nodeSetOptionId.ToString, 10))
                block.Add(IntField(SingleConstraint.NodeId))
                AddStarterBlock(block)

                Dim bcsOptionId As Integer = GetOptionId()
                block = New StarterBlock("/BCS", bcsOptionId.ToString)
                block.Add(StrField(CurrentOptionTitle(), 10))
                ' Exactly one flag is true, the one matching this constraint's dof.
                Dim commonConstraintsBitfieldString As String = BitField6(SingleConstraint.Dof = PointLoad.PointLoadType.DisplX,
                                                                          SingleConstraint.Dof = PointLoad.PointLoadType.DisplY,
                                                                          SingleConstraint.Dof = PointLoad.PointLoadType.DisplZ,
                                                                          SingleConstraint.Dof = PointLoad.PointLoadType.RotX,
                                                                          SingleConstraint.Dof = PointLoad.PointLoadType.RotY,
                                                                          SingleConstraint.Dof = PointLoad.PointLoadType.RotZ)
                Dim realTransformEliminatedLocalFrameId As Integer
                block.Add(StrField(commonConstraintsBitfieldString, 1))
                Dim narrowNodeReferenceNumber As Integer
                ' Nodes present in the map use their transform's skew id; all others write 0.
                If nidNarrowThenRealTransformToEliminatedRealConstraintsNarrow.TryGetValue(SingleConstraint.NodeId,
                                                                                           narrowNodeReferenceNumber) Then
                    realTransformEliminatedLocalFrameId = localFrameOptionIdOfRealTransform(narrowNodeReferenceNumber)
                Else
                    realTransformEliminatedLocalFrameId = 0
                End If
                block.Add(IntField(realTransformEliminatedLocalFrameId))
                block.Add(IntField(nodeSetOptionId))
                AddStarterBlock(block)
            End If
        Next

        ' Functions for every used time table are written before any /IMPDISP, so their ids exist;
        ' TimeTableIndex picks from this list.
        Dim transformCurvesOptionId As New List(Of Integer)
        For Each serie In usedRealTimeTablesLines
            Dim timeFunctId As Integer = TimeFunct(serie, model.TimeStepSettings.TimePeriod)
            transformCurvesOptionId.Add(timeFunctId)
        Next

        For Each SingleConstraint In realConstraintsToConvert
            If SingleConstraint.Value <> 0.0 Then
                Dim nodeSetOptionId As Integer = GetOptionId()
                block = New StarterBlock("/GRNOD/NODE", nodeSetOptionId.ToString)
                block.Add(StrField(nodeSetOptionId.ToString, 10))
                block.Add(IntField(SingleConstraint.NodeId))
                AddStarterBlock(block)

                Dim constrainedDofOptionId As Integer = GetOptionId()
                block = New StarterBlock("/IMPDISP", constrainedDofOptionId.ToString)
                block.Add(StrField(CurrentOptionTitle(), 10))
                block.Add(IntField(transformCurvesOptionId(SingleConstraint.TimeTableIndex))) 'fct_ID
                Dim dofDirection As String = DofDir(SingleConstraint.Dof)
                block.Add(StrField(dofDirection, 1))
                Dim localFrameConstrainingOptionId As Integer
                Dim narrowNodeReferenceNumber As Integer
                If nidNarrowThenRealTransformToEliminatedRealConstraintsNarrow.TryGetValue(SingleConstraint.NodeId,
                                                                                           narrowNodeReferenceNumber) Then
                    localFrameConstrainingOptionId = localFrameOptionIdOfRealTransform(narrowNodeReferenceNumber)
                Else
                    localFrameConstrainingOptionId = 0
                End If
                block.Add(IntField(localFrameConstrainingOptionId)) 'iskew
                block.Add(IntField(0)) 'Isensor
                block.Add(IntField(nodeSetOptionId)) 'nset_ID
                block.Add(SkipFields(5)) 'blank
                block.Add(SkipFields(2)) 'not used , freinter
                ' The constraint's value is the multiplier on the function. It is nonzero in this
                ' branch, so PreventZero only changes values smaller than 1E-30.
                block.Add(RealFieldPreventZero(SingleConstraint.Value)) 'multiplier
                AddStarterBlock(block)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes prescribed velocities per node as /IMPVEL along the Y direction of a per-node skew
    ''' built from the velocity vector. The time function is chosen by how the value depends on
    ''' position and time.
    ''' </summary>
    Private Sub Velocity(ByVal model As ModelData)
        For Each spVelocity As spVelocity In model.SelectionProperties.UnsuppressedItems(Of spVelocity)
            Dim block As StarterBlock
            FileContents.AppendLine(FieldGuide)
            TitleComment(spVelocity.DisplayName)
            Dim velocityLoadComponent As ILoadComponent = spVelocity.ComponentsByName("value")
            ' Case 1, the same everywhere: one function from the component serves all nodes. Case
            ' 2, varying only with position: one constant curve of 1 is shared, and the node's
            ' value is the multiplier. Case 3, varying with both: each node gets its own function
            ' sampled at its position, with multiplier 1.
            Dim velSameAtAllPoints As Integer
            If Not velocityLoadComponent.DependsOnPosition Then
                velSameAtAllPoints = 1
            ElseIf Not velocityLoadComponent.DependsOnTime Then
                velSameAtAllPoints = 2
            Else
                velSameAtAllPoints = 3
            End If
            Dim timeFunctId As Integer
            If velSameAtAllPoints = 1 Then
                timeFunctId = TimeFunct(model, velocityLoadComponent)
            ElseIf velSameAtAllPoints = 2 Then
                timeFunctId = GetOptionId()
                block = New StarterBlock("/FUNCT", timeFunctId.ToString)
                block.Add(StrField(timeFunctId.ToString, 10))
                block.Add(RealFieldAllowZero(0.0))
                block.Add(RealFieldAllowZero(1.0))
                block.Add(SkipFields(6))
                block.Add(RealFieldAllowZero(1.0))
                block.Add(RealFieldAllowZero(1.0))
                AddStarterBlock(block)
            End If
            For Each n As Integer In spVelocity.NodesAppliedTo(model)

                Dim pos As VectorDouble = model.Mesh.Coordinates(n)
                If velSameAtAllPoints = 3 Then
                    timeFunctId = TimeFunct(model, velocityLoadComponent, pos)
                End If

                Dim velVal As New VectorDouble
                ' Direction parts are evaluated at the node, so the skew can differ from node to
                ' node.
                velVal.X = spVelocity.ComponentsByName("x").NativeValue(pos)
                velVal.Y = spVelocity.ComponentsByName("y").NativeValue(pos)
                velVal.Z = spVelocity.ComponentsByName("z").NativeValue(pos)
                ' The orthogonal vector completes the skew's second direction.
                Dim arbitraryVel As VectorDouble = CommonUtilities.ArbitraryOrthogonalVector(velVal)


                Dim frameId As Integer = GetOptionId()
                block = New StarterBlock("/SKEW/FIX", frameId.ToString)
                block.Add(StrField(frameId.ToString, 10))
                block.Add(RealFieldAllowZero(0.0))
                block.Add(RealFieldAllowZero(0.0))
                block.Add(RealFieldAllowZero(0.0))
                block.Add(SkipFields(4))
                block.Add(RealFieldAllowZero(velVal.X))
                block.Add(RealFieldAllowZero(velVal.Y))
                block.Add(RealFieldAllowZero(velVal.Z))
                block.Add(SkipFields(4))
                block.Add(RealFieldAllowZero(arbitraryVel.X))
                block.Add(RealFieldAllowZero(arbitraryVel.Y))
                block.Add(RealFieldAllowZero(arbitraryVel.Z))
                AddStarterBlock(block)

                Dim nodeSetNum As Integer = GetOptionId()
                block = New StarterBlock("/GRNOD/NODE", nodeSetNum.ToString)
                block.Add(StrField(nodeSetNum.ToString, 10))
                block.Add(IntField(n))
                AddStarterBlock(block)

                Dim factor As Double
                ' Only case 2 carries the value in the multiplier; the other cases carry it in the
                ' function and use 1.
                If velSameAtAllPoints = 2 Then factor = velocityLoadComponent.NativeValue(pos) Else factor = 1.0
                block = New StarterBlock("/IMPVEL", GetOptionId.ToString)
                block.Add(StrField(CurrentOptionTitle(), 10))
                block.Add(IntField(timeFunctId))
                block.Add(StrField(DofDir(PointLoad.PointLoadType.VelY), 1))
                block.Add(IntField(frameId))
                block.Add(IntField(0)) 'ISENSOR
                block.Add(IntField(nodeSetNum))
                block.Add(SkipFields(5))
                block.Add(SkipFields(2))
                block.Add(RealFieldPreventZero(factor))
                AddStarterBlock(block)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Combines initial-condition velocities with prescribed velocities evaluated at time 0. For
    ''' every node whose combined translational velocity is nonzero, it writes a one-node group and
    ''' an /INIVEL/TRA.
    ''' </summary>
    Private Sub InitialConditionsVelocity(ByVal model As ModelData)
        Dim gd As New GeneralDofKnower(model.NumNodes)

        'add common nodal dof
        For n As Integer = 1 To model.NumNodes
            ' Every node gets X, Y and Z velocity dofs so the combiner can evaluate any node.
            gd.AddDof(n, PointLoad.PointLoadType.VelX)
            gd.AddDof(n, PointLoad.PointLoadType.VelY)
            gd.AddDof(n, PointLoad.PointLoadType.VelZ)
        Next

        Dim rcc As New RotatedConstraintCombiner()
        For Each spVelocity As spVelocity In model.InitialConditions.SelectionProperties.UnsuppressedItems(Of spVelocity)
            spVelocity.ApplyRotatedVelocity(model, rcc)
        Next spVelocity
        ' Prescribed velocities are evaluated at t = 0 and added to the same combiner.
        For Each spVelocity As spVelocity In model.SelectionProperties.UnsuppressedItems(Of spVelocity)
            spVelocity.ApplyRotatedVelocityAtTime(model, rcc, 0.0)
        Next spVelocity

        Dim combinedVelocities As GlobalVector =
            rcc.EvaluateAll(gd, PointLoad.VectorDof.Vel, PointLoad.VectorDof.AngularVel)
        ' Sized NumberOfNodes + 1 and used from index 1.
        Dim sourceVelocities(gd.NumberOfNodes) As VectorDouble

        For n = 1 To gd.NumberOfNodes
            sourceVelocities(n).X = combinedVelocities.Value(n, PointLoad.PointLoadType.VelX)
            sourceVelocities(n).Y = combinedVelocities.Value(n, PointLoad.PointLoadType.VelY)
            sourceVelocities(n).Z = combinedVelocities.Value(n, PointLoad.PointLoadType.VelZ)
        Next
        ' Stays True until the first node with velocity, so the ruler line is written once, before
        ' the first velocity block.
        Dim someNonZeroConstraint As Boolean = True
        For n As Integer = 1 To gd.NumberOfNodes
            ' Only an exactly zero velocity is skipped.
            If sourceVelocities(n).MagnitudeSquared() <> 0.0 Then
                If someNonZeroConstraint Then
                    FileContents.AppendLine(FieldGuide)
                    someNonZeroConstraint = False
                End If
                'group
                Dim nodeSetNum As Integer = GetOptionId()
                Dim block As New StarterBlock("/GRNOD/NODE", nodeSetNum.ToString)
                block.Add(StrField(nodeSetNum.ToString, 10))
                block.Add(IntField(n))
                AddStarterBlock(block)
                'velocity
                block = New StarterBlock("/INIVEL/TRA", GetOptionId.ToString)
                block.Add(StrField(CurrentOptionTitle(), 10))
                block.Add(RealFieldAllowZero(combinedVelocities.Value(n, PointLoad.PointLoadType.VelX)))
                block.Add(RealFieldAllowZero(combinedVelocities.Value(n, PointLoad.PointLoadType.VelY)))
                block.Add(RealFieldAllowZero(combinedVelocities.Value(n, PointLoad.PointLoadType.VelZ)))
                block.Add(IntField(nodeSetNum))
                block.Add(SkipFields(3))
                AddStarterBlock(block)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Collects keywords to omit from the starter section; other actions are ignored here.
    ''' </summary>
    Private Sub ModifyKeyword(ByVal model As ModelData)
        For Each spRadmod As spRadiossModifyStarterKeyword In model.SelectionProperties.UnsuppressedItems(Of spRadiossModifyStarterKeyword)
            Select Case spRadmod.Action
                Case spRadiossModifyStarterKeyword.ModifyKeywordAction.Omit
                    OmitStarterKeywords(spRadmod.Keyword) = 0
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Maps a force, displacement or velocity dof to X, Y or Z, and a moment or rotation dof to XX,
    ''' YY or ZZ. Anything else throws, which ends generation through the constructor.
    ''' </summary>
    Private Function DofDir(ByVal dof As PointLoad.PointLoadType)
        Select Case dof
            Case PointLoad.PointLoadType.ForceX, PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.VelX
                Return "X"
            Case PointLoad.PointLoadType.ForceY, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.VelY
                Return "Y"
            Case PointLoad.PointLoadType.ForceZ, PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.VelZ
                Return "Z"
            Case PointLoad.PointLoadType.MomX, PointLoad.PointLoadType.RotX
                Return "XX"
            Case PointLoad.PointLoadType.MomY, PointLoad.PointLoadType.RotY
                Return "YY"
            Case PointLoad.PointLoadType.MomZ, PointLoad.PointLoadType.RotZ
                Return "ZZ"
            Case Else
                Throw New Exception("E592622")
        End Select
    End Function

    ''' <summary>
    ''' Ten-character flag field: seven spaces, then one digit per flag. For example, (True, False,
    ''' True) gives "       101".
    ''' </summary>
    Private Function BitField3(ByVal x As Boolean, ByVal y As Boolean, ByVal z As Boolean) As String
        Return "       " +
               If(x, "1", "0") +
               If(y, "1", "0") +
               If(z, "1", "0")
    End Function

    ''' <summary>
    ''' Ten-character field with two groups of three digits. For example, (True, True, True, False,
    ''' False, False) gives "   111 000".
    ''' </summary>
    Private Function BitField6(ByVal x1 As Boolean, ByVal y1 As Boolean, ByVal z1 As Boolean,
                               ByVal x2 As Boolean, ByVal y2 As Boolean, ByVal z2 As Boolean) As String
        Return "   " +
               If(x1, "1", "0") +
               If(y1, "1", "0") +
               If(z1, "1", "0") +
               " " +
               If(x2, "1", "0") +
               If(y2, "1", "0") +
               If(z2, "1", "0")
    End Function

    ''' <summary>
    ''' Returns the next value of the single counter shared by almost every keyword id.
    ''' </summary>
    Private Function GetOptionId() As Integer
        Dim ans As Integer = NextGeneralOptionId
        NextGeneralOptionId += 1
        Return ans
    End Function

    ''' <summary>
    ''' Used only for placeholder materials, after SetMatIds has raised the counter.
    ''' </summary>
    Private Function GetNewMatId() As Integer
        Dim ans As Integer = NextMatId
        NextMatId += 1
        Return ans
    End Function

    ''' <summary>
    ''' For example, three materials get ids 1 to 3 and NextMatId becomes 4.
    ''' </summary>
    Private Sub SetMatIds(ByVal model As ModelData)
        Mat_Ids = FindMatIds(model)
        For Each id As Integer In Mat_Ids.Values
            NextMatId = Math.Max(NextMatId, id + 1)
        Next
    End Sub

    ''' <summary>
    ''' Returns the last option id handed out, as text. Callers use it right after drawing an id, so
    ''' a block's title matches its id. Throws if no id has been drawn yet.
    ''' </summary>
    Private Function CurrentOptionTitle() As String
        If NextGeneralOptionId = 1 Then Throw New Exception("E448762")
        Return (NextGeneralOptionId - 1).ToString
    End Function

    ''' <summary>
    ''' Only truncates: "abcdef" with maxLength 4 becomes "abcd", and shorter strings come back
    ''' unchanged.
    ''' </summary>
    Public Shared Function Sanitize(ByVal value As String, ByVal maxLength As Integer) As String
        If value.Length > maxLength Then
            Return value.Substring(0, maxLength)
        Else
            Return value
        End If
    End Function

    'this is at left of field
    Private Shared Function StrField(ByVal value As String,
                                     ByVal numFields As Integer,
                                     Optional ByVal rightAlign As Boolean = False) As String
        ' A value fills numFields ten-character fields; for example, "kg" in 2 fields becomes "kg"
        ' and 18 spaces. Anything longer throws, ending generation.
        If value.Length > numFields * 10 Then
            Throw New Exception("String too long for field. """ + value + """")
        End If
        If rightAlign Then
            Return value.PadLeft(numFields * 10, " "c)
        Else
            Return value.PadRight(numFields * 10, " "c)
        End If
    End Function

    ''' <summary>
    ''' Right-aligned in ten characters. Magnitudes of 100000000 and above throw, while 99999999 and
    ''' −99999999 both fit.
    ''' </summary>
    Private Shared Function IntField(ByVal value As Integer) As String
        If Math.Abs(value) >= 100000000 Then
            Throw New Exception("Integer too big For field. " + value.ToString)
        End If
        Return value.ToString("D").PadLeft(10, " "c)
    End Function

    'in file format Kaaa is shown and interpreted as 0.0 at the same time
    Private Shared Function RealFieldPreventZero(ByVal value As Double) As String
        ' Magnitudes below 1E-30, including 0 and tiny negatives, become positive 1E-30, so the
        ' written text is never a plain zero.
        If Math.Abs(value) < 1.0E-30 Then value = 1.0E-30
        Return RealFieldAllowZero(value)
    End Function

    ''' <summary>
    ''' Up to 13 significant digits, right-aligned in 20 characters, which is two fields. For
    ''' example, 0.3 gives "0.3" and 2.1E+11 gives "210000000000".
    ''' </summary>
    Private Shared Function RealFieldAllowZero(ByVal value As Double) As String
        Return value.ToString("G13").PadLeft(20, " "c)
    End Function

    ''' <summary>
    ''' Blank text ten characters per field.
    ''' </summary>
    Private Shared Function SkipFields(ByVal numFields As Integer) As String
        Return New String(" "c, numFields * 10)
    End Function

    'assign how material names map to radioss ids
    Public Shared Function FindMatIds(ByVal model As ModelData) As Dictionary(Of String, Integer)
        ' Ids follow AllSorted order starting at 1; a repeated name would keep the later id.
        Dim matIds As New Dictionary(Of String, Integer)
        Dim nextMatId = 0
        For Each mat In model.Materials.AllSorted
            nextMatId += 1
            matIds(mat.Name) = nextMatId
        Next
        Return matIds
    End Function

    'skip keywords that are set to be omitted
    Private Sub AddStarterBlock(ByVal block As StarterBlock,
                                Optional ByVal allowUnlistedKeyword As Boolean = False)
        ' An omitted keyword's ids were already drawn, so numbering does not change with the omit
        ' list.
        If OmitStarterKeywords.ContainsKey(block.Keyword) Then
            Return
        End If
        FileContents.Append(block.GetBlock())
    End Sub

    'Draw a little ruler for readablility
    Private Sub TitleComment(ByVal name As String)
        ' Centers the name in a 100-character line of "#", with text clipped to 88 characters. "
        ' Load " (6 characters) is padded to 53 on the left, then to 100, giving 47 "#" on each
        ' side. An odd length first gets one "#" added so both sides stay equal.
        Dim total As Integer = 100
        Dim maxText As Integer = total - 12
        Dim fill As Char = "#"c

        'Make a safe string
        name = name.Substring(0, Math.Min(name.Length, maxText))

        'Pad with spaces at both sides
        name = " " + name + " "

        'Make the number of characters even
        If name.Length Mod 2 <> 0 Then
            name += fill
        End If

        'First pad left with # so that the text is at the center of the overall string
        name = name.PadLeft(total \ 2 + name.Length \ 2, fill)

        'Then pad right with #
        name = name.PadRight(total, fill)

        FileContents.AppendLine(name)
    End Sub

    ''' <summary>
    ''' Writes the buffer as UTF-8 without a byte order mark, replacing any existing file. It needs
    ''' the constructor to have passed the file name check, since FileContents is created only then.
    ''' </summary>
    Public Sub WriteFile()
        IO.File.WriteAllText(FileName, FileContents.ToString,
                             New System.Text.UTF8Encoding(False))
    End Sub

End Class
