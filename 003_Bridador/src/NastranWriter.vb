' Builds a MYSTRAN/Nastran input deck from a ModelData and writes it to one file. The constructor
' runs the generators in a fixed order: entry omissions, executive control, node points, the
' reference temperature, all bulk data generators, and last the case control, which reads the SPC,
' MPC, load and temperature set IDs that bulk data generation leaves in fields. Text goes into
' separate StringBuilders, and WriteFile joins executive control, case control, the bulk header,
' the GRID/SPOINT lines built from Points, and the remaining bulk entries. Shared counters hand
' out property and coordinate system IDs, extra element IDs and extra point IDs. Problems are
' gathered in ErrorMessages instead of stopping generation, and node, element and output mappings
' are recorded in Reinterpretations.
Imports System.IO
Imports System.Text

Class NastranWriter
    ''' <summary>
    ''' Target path, used only by WriteFile.
    ''' </summary>
    Private FileName As String
    ''' <summary>
    ''' Holds the generator banner, model comments, the SOL line and CEND; it is the first text
    ''' written to the file.
    ''' </summary>
    Private ExecutiveControlText As StringBuilder
    ''' <summary>
    ''' Stays Nothing until CaseControl runs, which is why WriteFile reads it with the
    ''' null-conditional operator.
    ''' </summary>
    Private CaseControlText As StringBuilder
    ''' <summary>
    ''' All points keyed by GID, both mesh grid points and generated scalar or grid points.
    ''' GridAndScalarPointsText turns them into GRID and SPOINT entries only at write time, so
    ''' points added late (scalar points for constraint equations, ground points for elastic
    ''' supports) still come out before the element entries.
    ''' </summary>
    Private Points As Dictionary(Of Integer, NastranPoint)
    ''' <summary>
    ''' Highest GID handed out so far; AddScalarPoint and AddGridPoint number new points from it.
    ''' After Nodes runs it equals the highest mesh node ID.
    ''' </summary>
    Private LastUsedGID As Integer = 0
    ''' <summary>
    ''' Receives only the bulk section banner and the literal PARAM POST line; WriteFile places it
    ''' before the point entries.
    ''' </summary>
    Private BulkdDataText1 As StringBuilder
    ''' <summary>
    ''' Default destination of AddEntry, so nearly every bulk entry, including the final ENDDATA,
    ''' lands here and is written after the point entries.
    ''' </summary>
    Private BulkdDataText2 As StringBuilder
    ''' <summary>
    ''' Generators add messages here and usually return early instead of throwing; only
    ''' SolverException is caught in the constructor.
    ''' </summary>
    Public ReadOnly ErrorMessages As New List(Of String)
    ''' <summary>
    ''' One counter shared by property IDs (PBUSH, PROD, PBAR, PSHELL, PCOMP, PSOLID) and coordinate
    ''' system IDs (CORD2R), so no two of these ever get the same number. Starts at 1.
    ''' </summary>
    Private NextGeneralId As Integer = 1
    ''' <summary>
    ''' Material name to MAT entry IDs: one ID for plain materials, one per ply in ply order for
    ''' composites. ElementsAndProperties looks materials up here, so Materials must run first.
    ''' </summary>
    Private MIDs As Dictionary(Of String, List(Of Integer))
    Private NextGroupId As Integer = 1
    ''' <summary>
    ''' Next ID for elements the writer creates (CELAS2, RBE2, RBE3, CONM2). Set in the constructor
    ''' past the model's element count so these never collide with model element IDs, which are
    ''' written unchanged.
    ''' </summary>
    Private NextNewElemId As Integer
    ''' <summary>
    ''' Per-element orientation data indexed by element ID, filled at the start of BulkData and used
    ''' by most generators after that.
    ''' </summary>
    Private Poses As List(Of ElementPose)
    ''' <summary>
    ''' Reference temperature from the first unsuppressed thermal stress property, or Nothing. MAT
    ''' and PCOMP entries write GetValueOrDefault, so they get 0 when it is Nothing, while TEMPD and
    ''' the TEMPERATURE(LOAD) request are written only when it has a value.
    ''' </summary>
    Private ReferenceTemperature As Double? = Nothing
    ''' <summary>
    ''' First temperature written for each node; later values for the same node are checked against
    ''' it.
    ''' </summary>
    Private NodeTemperatureConflictCheck As New Dictionary(Of Integer, Double)
    ''' <summary>
    ''' Set IDs handed from bulk data to case control; 0 means nothing of that kind was written.
    ''' Generators use fixed values: 1 for SPC, MPC and the combined LOAD, 2 for forces and other
    ''' loads, 3 for gravity, 4 for temperatures.
    ''' </summary>
    Private CaseControlSPC As Integer = 0
    Private CaseControlMPC As Integer = 0
    Private CaseControlLoad As Integer = 0
    Private SIDTemperature As Integer = 0
    Private SIDOtherLoads As Integer = 0
    Private SIDGrav As Integer = 0
    ''' <summary>
    ''' Collects the point number map, displacement and solid coordinate systems, shell material
    ''' angles, six DOF spring element IDs, elastic support points, excluded output macros and the
    ''' contact state flag set during generation.
    ''' </summary>
    Public Reinterpretations As NastranReinterpretations = New NastranReinterpretations
    ''' <summary>
    ''' Used as a set of bulk entry names to drop; values are ignored. AddEntry consults it for
    ''' every entry, including GRID and SPOINT.
    ''' </summary>
    Private OmitEntryNames As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Runs the whole generation. The order is required: omissions come first so AddEntry filters
    ''' every entry, Nodes fills Points before anything references a GID, the reference temperature
    ''' is read before Materials and Temperature use it, and CaseControl comes last because it reads
    ''' set IDs fixed during BulkData.
    ''' </summary>
    Public Sub New(fileName As String, model As ModelData, solutionObjects As SolutionObjectCollection)
        Me.FileName = fileName
        Reinterpretations.SetPointNumberMap(model.NumNodes)
        ' Example: a model with 500 elements gives generated elements IDs from 501 upward.
        NextNewElemId = model.NumElements + 1
        ' Used as a set of names; each value is the Integer default 0.
        AllowedEntryNamesLookup = New Dictionary(Of String, Integer)
        For Each entryName In AllowedEntryNames
            AllowedEntryNamesLookup(entryName) = Nothing
        Next

        ' The solver is switched to Mystran during generation and put back in the Finally block,
        ' even when an exception escapes.
        Dim SolverKeep = model.Solver
        Try
            model.Solver = SolverType.Mystran
            ModifyBulkDataEntry(model)
            ExecutiveControl(model)
            Nodes(model)
            ' When GetFirst yields Nothing, the null-conditional chain leaves ReferenceTemperature
            ' as Nothing and no temperature defaults are written.
            ReferenceTemperature = CommonCode.GetFirst(Of spThermalStress)(model.SelectionProperties.UnsuppressedItems(Of spThermalStress)())?.ReferenceTemperature.NativeValueTimeless
            BulkData(model)

            'Case control section...must come after BulkData because it depends on some BulkData variables
            CaseControl(model, solutionObjects)

        Catch ex As SolverException
            ' A SolverException ends generation at the step that threw; whatever text was already
            ' built stays in place and the message is kept.
            ErrorMessages.Add(ex.Message)

        Finally
            model.Solver = SolverKeep
        End Try

        For Each message In ErrorMessages

        Next
    End Sub

    ''' <summary>
    ''' Writes the banner, model comments prefixed with "$ " and wrapped at 80 characters, then
    ''' picks the solution sequence from the analysis type: 101 static, 103 normal modes, 105
    ''' buckling.
    ''' </summary>
    Private Sub ExecutiveControl(model As ModelData)
        ExecutiveControlText = New StringBuilder
        ExecutiveControlText.AppendLine("$ " & CommonUtilities.GeneratedBy() & " for Mystran")
        ExecutiveControlText.Append(spComment.GenerateAllComments(model, "$ ", 80))

        ExecutiveControlText.AppendLine("$-----------------------EXECUTIVE CONTROL SECTION-----------------------")
        Select Case model.AnalysisType
            Case AnalysisTypeType.Static3D
                ExecutiveControlText.AppendLine("SOL 101")
            Case AnalysisTypeType.Eigen3D
                ExecutiveControlText.AppendLine("SOL 103")
            Case AnalysisTypeType.Buckling3D
                ExecutiveControlText.AppendLine("SOL 105")
            Case Else
                ' An unsupported type records an error but still writes CEND, leaving the section
                ' with no SOL line.
                ErrorMessages.Add("Unsupported analysis type " & ModelData.AnalysisTypeName(model.AnalysisType) & ".")
        End Select
        ExecutiveControlText.AppendLine("CEND")
    End Sub

    ''' <summary>
    ''' Builds the case control section from the requested result fields and from the set IDs chosen
    ''' during BulkData. For buckling it writes two subcases: the first carries the static load and
    ''' temperature, the second carries METHOD = 1, which points at the EIGRL entry with SID 1
    ''' written in BulkData.
    ''' </summary>
    Private Sub CaseControl(model As ModelData, solutionObjects As SolutionObjectCollection)
        CaseControlText = New StringBuilder
        ExecutiveControlText.AppendLine("$-------------------------CASE CONTROL SECTION--------------------------")
        If model.AnalysisType = AnalysisTypeType.Eigen3D Then
            CaseControlText.AppendLine("METHOD = 1")
        End If

        Dim DoDisplacement As Boolean = False
        Dim DoStress As Boolean = False
        Dim DoStrain As Boolean = False
        Dim DoForce As Boolean = False
        Dim DoSPCForces As Boolean = False
        Dim DoMPCForces As Boolean = False
        ' Result fields the solver is asked to produce; each group of related field variables
        ' turns on one output request.
        Dim variables As List(Of FieldVariableType) = solutionObjects.MacrosForSolverToGenerate(model, False)
        For Each v In variables
            Select Case v
                Case FieldVariableType.DisplacementMag, FieldVariableType.RotationX
                    DoDisplacement = True
                Case FieldVariableType.ReactionForceMag, FieldVariableType.ReactionMomentMag
                    DoSPCForces = True
                    DoMPCForces = True
                Case FieldVariableType.StressXX, FieldVariableType.StressUU
                    DoStress = True
                Case FieldVariableType.StrainXX
                    DoStrain = True
                Case FieldVariableType.MomentPerLengthU, FieldVariableType.ForcePerLengthU, FieldVariableType.ForceNode1Mag, FieldVariableType.MomentNode1Mag
                    DoForce = True
                ' Contact state needs displacement output as well, so it sets the displacement
                ' request and the Reinterpretations flag together.
                Case FieldVariableType.ContactState
                    Reinterpretations.OutputContactState = True
                    DoDisplacement = True
            End Select
        Next
        If DoDisplacement Then CaseControlText.AppendLine("DISPLACEMENT = ALL")
        If DoSPCForces Then CaseControlText.AppendLine("SPCFORCES = ALL")
        If DoMPCForces Then CaseControlText.AppendLine("MPCFORCES = ALL")
        If DoStress Then CaseControlText.AppendLine("STRESS(CORNER) = ALL")
        If DoStrain Then CaseControlText.AppendLine("STRAIN(FIBER, CORNER) = ALL")
        If DoForce Then CaseControlText.AppendLine("FORCE(CORNER) = ALL")
        ' Every listed field variable not requested is excluded even when its output request is on
        ' through another member of its group. Example: requesting only DisplacementMag writes
        ' DISPLACEMENT = ALL but still adds RotationX to ExcludeMacros.
        For Each fvt In {FieldVariableType.DisplacementMag, FieldVariableType.RotationX,
                         FieldVariableType.ReactionForceMag, FieldVariableType.ReactionMomentMag,
                         FieldVariableType.StressXX, FieldVariableType.StressUU,
                         FieldVariableType.StrainXX,
                         FieldVariableType.ForcePerLengthU, FieldVariableType.MomentPerLengthU,
                         FieldVariableType.ForceNode1Mag, FieldVariableType.MomentNode1Mag}
            If Not variables.Contains(fvt) Then Reinterpretations.ExcludeMacros.Add(fvt)
        Next

        ' SPC and MPC selections are written before any SUBCASE line, so in buckling both subcases
        ' use them.
        If CaseControlSPC > 0 Then
            CaseControlText.AppendLine("SPC = " & CaseControlSPC)
        End If
        If CaseControlMPC > 0 Then
            CaseControlText.AppendLine("MPC = " & CaseControlMPC)
        End If

        If model.AnalysisType = AnalysisTypeType.Buckling3D Then
            CaseControlText.AppendLine("SUBCASE 1")
        End If
        If CaseControlLoad > 0 Then
            CaseControlText.AppendLine("LOAD = " & CaseControlLoad)
        End If
        ' TEMP entries on their own do not produce a request; a reference temperature is also
        ' needed.
        If (SIDTemperature > 0) AndAlso ReferenceTemperature.HasValue Then
            CaseControlText.AppendLine("TEMPERATURE(LOAD) = " & SIDTemperature)
        End If

        If model.AnalysisType = AnalysisTypeType.Buckling3D Then
            CaseControlText.AppendLine("SUBCASE 2")
            CaseControlText.AppendLine("METHOD = 1")
        End If

        ' User case control text is appended verbatim in sorted order, after the generated
        ' requests and before BEGIN BULK.
        For Each item As spNastranCustomCaseControl In SelectionPropertyCollection.Sort(model.SelectionProperties.UnsuppressedItems(Of spNastranCustomCaseControl)())
            CaseControlText.AppendLine(item.Content)
        Next

        CaseControlText.AppendLine("BEGIN BULK")
    End Sub

    ''' <summary>
    ''' Only the Omit action is handled here; naming the same entry twice leaves one key.
    ''' </summary>
    Private Sub ModifyBulkDataEntry(model As ModelData)
        For Each item In model.SelectionProperties.UnsuppressedItems(Of spNastranModifyBulkDataEntry)()
            Select Case item.Action
                Case spNastranModifyBulkDataEntry.ModifyBulkDataEntryAction.Omit
                    OmitEntryNames(item.EntryName) = Nothing
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Creates one grid point per mesh node with basic coordinates and displacement system 0.
    ''' Constraints may later change CID2 for rotated nodes.
    ''' </summary>
    Private Sub Nodes(model As ModelData)
        Points = New Dictionary(Of Integer, NastranPoint)
        For n = 1 To model.NumNodes
            Dim GID As Integer = NodeIdToGID(n)
            Points(GID) = New NastranPoint With {.IsScalarPoint = False, .CID2 = 0, .Coordinates = model.Mesh.Coordinates(n)}
            LastUsedGID = GID
        Next
    End Sub
    ''' <summary>
    ''' New scalar points follow the last used GID. Example: a 100-node mesh gives the first scalar
    ''' point GID 101 and the next generated point 102.
    ''' </summary>
    Private Function AddScalarPoint() As Integer
        Dim GID = LastUsedGID + 1
        Points(GID) = New NastranPoint With {.IsScalarPoint = True}
        LastUsedGID = GID
        Return GID
    End Function
    ''' <summary>
    ''' Adds an extra grid point after the last used GID; ElasticSupport uses it for a fully fixed
    ''' ground copy of a node.
    ''' </summary>
    Private Function AddGridPoint(coordinates As VectorDouble, CID2 As Integer) As Integer
        Dim GID = LastUsedGID + 1
        Points(GID) = New NastranPoint With {.IsScalarPoint = False, .CID2 = CID2, .Coordinates = coordinates}
        LastUsedGID = GID
        Return GID
    End Function


    ''' <summary>
    ''' Generates all bulk entries except the GRID/SPOINT block. The call order sets the order of
    ''' sections in the file and also carries dependencies: Materials fills MIDs before elements use
    ''' them, Constraints records rotated node systems before the MPC, spring and elastic support
    ''' code checks or applies them, and the load generators set the SIDs that the LOAD entry below
    ''' combines.
    ''' </summary>
    Private Sub BulkData(model As ModelData)
        BulkdDataText1 = New StringBuilder
        BulkdDataText2 = New StringBuilder
        Poses = model.ElementPoses(Nothing, Nothing)
        Dim msg As String = Nothing
        ' An orientation problem is recorded but generation continues.
        If model.OrientationErrorMessage(Poses, msg) Then ErrorMessages.Add(msg)

        BulkdDataText1.AppendLine("$---------------------------BULK DATA SECTION---------------------------")
        ' Written as a literal line straight to the header text, so it is not subject to omission
        ' by AddEntry.
        BulkdDataText1.AppendLine("PARAM, POST,-1")
        Dim param As New BdfEntry("PARAM")
        param.AddCharacterField("QUAD4TYP")
        param.AddCharacterField("MITC4+")
        AddEntry(param)

        ' For modal analysis adds artificial rotational mass scaled to one millionth of
        ' CharacteristicRotationalInertia.
        If model.AnalysisType = AnalysisTypeType.Eigen3D Then
            param = New BdfEntry("PARAM")
            param.AddCharacterField("ART_MASS")
            param.AddCharacterField("Y")
            param.AddRealField(0)
            param.AddRealField(0.000001 * CharacteristicRotationalInertia(model))
            AddEntry(param)
        End If

        If Not CommonCode.Galnelin Then ShellNormal(model)
        Materials(model)
        Constraints(model)
        PinnedSupport(model)
        ConstraintEquations(model)
        Contact(model)
        ElementsAndProperties(model)
        ForceAndMoment(model)
        Gravity(model)
        CentrifugalForce(model)
        Temperature(model)
        NodeSurfaceCoupling(model)
        ElasticSupport(model)
        Mass(model)
        RotationalInertia(model)
        BulkdDataText2.AppendLine(FieldGuide)

        ' EIGRL fields in order: SID, V1, V2, ND, MSGLVL, MAXSET, SHFSCL, NORM. SID 1 matches
        ' METHOD = 1 in case control, and buckling writes the shift point into the SHFSCL
        ' position.
        If (model.AnalysisType = AnalysisTypeType.Eigen3D) Or (model.AnalysisType = AnalysisTypeType.Buckling3D) Then
            Dim e As New BdfEntry("EIGRL")
            e.AddIntegerField(1) 'SID
            e.AddCharacterField("") 'V1
            e.AddCharacterField("") 'V2
            e.AddIntegerField(model.NumberOfModes) 'ND
            e.AddIntegerField(0) 'MSGLVL
            e.AddCharacterField("") 'MAXSET
            Select Case model.AnalysisType
                Case AnalysisTypeType.Eigen3D
                    e.AddCharacterField("") 'SHFSCL/FNORM
                Case AnalysisTypeType.Buckling3D
                    e.AddRealField(model.EigenShiftPoint)
            End Select
            e.AddCharacterField("MASS") 'NORM
            AddEntry(e)
        End If

        'combined OtherLoads and Grav
        Dim listSIDOtherLoads As New List(Of Integer)
        If SIDOtherLoads > 0 Then listSIDOtherLoads.Add(SIDOtherLoads)
        If SIDGrav > 0 Then listSIDOtherLoads.Add(SIDGrav)
        If listSIDOtherLoads.Count > 0 Then
            CaseControlLoad = 1
            Dim e As New BdfEntry("LOAD")
            e.IntegerField(2) = CaseControlLoad
            e.RealField(3) = 1
            For Each SID As Integer In listSIDOtherLoads
                e.AddRealField(1)
                e.AddIntegerField(SID)
            Next
            AddEntry(e)
        End If

        ' User bulk text is appended verbatim and bypasses AddEntry, so omissions do not apply to
        ' it.
        For Each item As spNastranCustomBulkData In SelectionPropertyCollection.Sort(model.SelectionProperties.UnsuppressedItems(Of spNastranCustomBulkData)())
            BulkdDataText2.AppendLine(item.Content)
        Next

        ' ENDDATA is the last entry in the main bulk text; because WriteFile puts the point block
        ' before that text, it is also the last entry of the file.
        Dim enddata As New BdfEntry("ENDDATA")
        AddEntry(enddata)
    End Sub

    ''' <summary>
    ''' Returns average nodal mass times the square of an average section length. The length
    ''' averages shell thickness and the square root of beam area over all shells and beams, and the
    ''' mass is total shell and beam mass divided by the number of distinct nodes they use. Example:
    ''' thicknesses 0.01 and 0.03 give 0.02, and mass 4 over 8 nodes gives 0.5, so the result is 0.5
    ''' × 0.0004 = 0.0002. With no shells or beams it returns 0.
    ''' </summary>
    Private Function CharacteristicRotationalInertia(model As ModelData) As Double
        Dim avgRA As Double = 0.0
        Dim count = 0
        For Each eid In model.AllRealElementIds
            Dim ele = model.Element(eid)
            If ele.IsShell Then
                avgRA += ele.MaterialNeverNone.CalcProp(MaterialProp.Thickness, False)
                count += 1
            ElseIf ele.IsBeam Then
                avgRA += Math.Sqrt(ele.MaterialNeverNone.CalcProp(MaterialProp.BeamArea, False))
                count += 1
            End If
        Next
        avgRA = If(count = 0, 0, avgRA / count)

        Dim totalMass As Double = 0.0
        ' A set, so a node shared by several elements counts once in the divisor.
        Dim counted = New HashSet(Of Integer)
        For Each eid In model.AllRealElementIds
            Dim elem = model.Element(eid)
            If elem.IsShell Or elem.IsBeam Then
                totalMass += model.ElementMass(eid, Poses(eid))
                ' Walks the element's nodes 1 through EType.
                For en = 1 To elem.EType
                    counted.Add(elem(en))
                Next
            End If
        Next
        Dim countedCount = counted.Count
        Dim avgmass = If(countedCount = 0, 0, totalMass / countedCount)

        Return avgmass * avgRA ^ 2
    End Function

    ''' <summary>
    ''' Writes one MAT entry per material that has elements and records the assigned IDs in MIDs.
    ''' Spring, six DOF spring and materials with no mechanical type (other than composites) get
    ''' neither a title nor an entry. Isotropic materials give MAT1, orthotropic plates MAT8,
    ''' orthotropic solids MAT9, and composites one MAT1 or MAT8 per distinct ply material.
    ''' </summary>
    Private Sub Materials(model As ModelData)
        MIDs = New Dictionary(Of String, List(Of Integer))

        Dim entry As BdfEntry
        Dim PlyNameToPlyMID As New Dictionary(Of String, Integer)
        Dim NextMaterialId As Integer = 0

        For Each mat In New MaterialToElement(model).MaterialsHavingElements(False).Keys
            ' A composite with no mechanical type of its own is not empty, because its plies carry
            ' the mechanical data.
            Dim EmptyMechanical As Boolean = mat.MechanicalType = MaterialTypeType.NoMechanicalType And Not mat.GeometricType = MaterialTypeType.Composite
            If Not (mat.MechanicalType = MaterialTypeType.Spring Or mat.MechanicalType = MaterialTypeType.SixDofSpring Or EmptyMechanical) Then
                BulkdDataText2.AppendLine(FieldGuide)
                TitleComment(mat.Name)
            End If

            If EmptyMechanical OrElse mat.MechanicalType = MaterialTypeType.Spring OrElse mat.MechanicalType = MaterialTypeType.SixDofSpring Then
                Continue For
            End If

            If mat.MechanicalType = MaterialTypeType.Isotropic Then
                entry = New BdfEntry("MAT1")
                NextMaterialId += 1
                MIDs(mat.Name) = New List(Of Integer)({NextMaterialId})
                entry.IntegerField(2) = NextMaterialId
                Dim E = mat.Prop(MaterialProp.FirstMechanical)
                Dim POI = mat.Prop(MaterialProp.PoissonRatio)
                entry.RealField(3) = E
                ' MAT1 shear modulus is derived from E and Poisson's ratio as G = E / (2(1 + ν)).
                ' Example: E = 200e9 and ν = 0.3 give G ≈ 76.9e9.
                entry.RealField(4) = E / (2 * (1 + POI))
                entry.RealField(5) = POI
                ' Only simple density is written; any other density type gives 0.
                entry.RealField(6) = If(mat.DensityType = MaterialTypeType.SimpleDensity, mat.Prop(MaterialProp.FirstDensity), 0)
                entry.RealField(7) = mat.Prop(MaterialProp.ThermalExpansionCoeff)
                entry.RealField(8) = ReferenceTemperature.GetValueOrDefault
                AddEntry(entry)

            ElseIf mat.MechanicalType = MaterialTypeType.Orthotropic And mat.GeometricType = MaterialTypeType.Plate Then
                entry = New BdfEntry("MAT8")
                NextMaterialId += 1
                MIDs(mat.Name) = New List(Of Integer)({NextMaterialId})
                entry.IntegerField(2) = NextMaterialId
                ' Fields are appended in order after the ID: E1, E2, ν12, G12, G1Z, G2Z, density,
                ' two expansion coefficients, reference temperature.
                entry.AddRealField(mat.Prop(MaterialProp.YoungsModulusU))
                entry.AddRealField(mat.Prop(MaterialProp.YoungsModulusV))
                entry.AddRealField(mat.Prop(MaterialProp.PoissonRatioUV))
                entry.AddRealField(mat.Prop(MaterialProp.ShearModulusUV))
                entry.AddRealField(mat.Prop(MaterialProp.ShearModulusWU))
                entry.AddRealField(mat.Prop(MaterialProp.ShearModulusVW))
                Dim dens = If(mat.DensityType = MaterialTypeType.SimpleDensity, mat.Prop(MaterialProp.FirstDensity), 0)
                entry.AddRealField(dens)
                entry.AddRealField(mat.Prop(MaterialProp.ThermalExpansionCoeffU))
                entry.AddRealField(mat.Prop(MaterialProp.ThermalExpansionCoeffV))
                entry.AddRealField(ReferenceTemperature.GetValueOrDefault)
                AddEntry(entry)

            ElseIf mat.MechanicalType = MaterialTypeType.Orthotropic And mat.GeometricType = MaterialTypeType.NoGeometricType Then
                entry = New BdfEntry("MAT9")
                NextMaterialId += 1
                MIDs(mat.Name) = New List(Of Integer)({NextMaterialId})
                entry.IntegerField(2) = NextMaterialId

                ' The 21 upper triangle terms of the 6×6 solid elasticity matrix are appended row
                ' by row, 1,1 through 6,6.
                Dim ema = mat.ElasticityTensorSolid
                entry.AddRealField(ema.Matrix(1, 1))
                entry.AddRealField(ema.Matrix(1, 2))
                entry.AddRealField(ema.Matrix(1, 3))
                entry.AddRealField(ema.Matrix(1, 4))
                entry.AddRealField(ema.Matrix(1, 5))
                entry.AddRealField(ema.Matrix(1, 6))
                entry.AddRealField(ema.Matrix(2, 2))
                entry.AddRealField(ema.Matrix(2, 3))
                entry.AddRealField(ema.Matrix(2, 4))
                entry.AddRealField(ema.Matrix(2, 5))
                entry.AddRealField(ema.Matrix(2, 6))
                entry.AddRealField(ema.Matrix(3, 3))
                entry.AddRealField(ema.Matrix(3, 4))
                entry.AddRealField(ema.Matrix(3, 5))
                entry.AddRealField(ema.Matrix(3, 6))
                entry.AddRealField(ema.Matrix(4, 4))
                entry.AddRealField(ema.Matrix(4, 5))
                entry.AddRealField(ema.Matrix(4, 6))
                entry.AddRealField(ema.Matrix(5, 5))
                entry.AddRealField(ema.Matrix(5, 6))
                entry.AddRealField(ema.Matrix(6, 6))
                Dim density = If(mat.DensityType = MaterialTypeType.SimpleDensity, mat.Prop(MaterialProp.FirstDensity), 0)
                entry.AddRealField(density)
                entry.AddRealField(mat.Prop(MaterialProp.ThermalExpansionCoeffU))
                entry.AddRealField(mat.Prop(MaterialProp.ThermalExpansionCoeffV))
                entry.AddRealField(mat.Prop(MaterialProp.ThermalExpansionCoeffW))
                entry.AddRealField(0) 'Thermal conductivity
                entry.AddRealField(0)
                entry.AddRealField(0)
                entry.AddRealField(ReferenceTemperature.GetValueOrDefault)
                entry.AddRealField(0) 'Heat generation
                AddEntry(entry)

            ElseIf mat.GeometricType = MaterialTypeType.Composite Then
                MIDs(mat.Name) = New List(Of Integer)
                For ply = 1 To mat.NumberOfPlies
                    Dim plyMat = mat.PlyMaterial(ply)

                    Dim PlyMID As Integer
                    If Not PlyNameToPlyMID.TryGetValue(plyMat.Name, PlyMID) Then
                        NextMaterialId += 1
                        PlyMID = NextMaterialId
                        PlyNameToPlyMID(plyMat.Name) = PlyMID
                        Dim density = If(plyMat.DensityType = MaterialTypeType.SimpleDensity, plyMat.Prop(MaterialProp.FirstDensity), 0)

                        If plyMat.MechanicalType = MaterialTypeType.Isotropic Then
                            entry = New BdfEntry("MAT1")
                            entry.IntegerField(2) = PlyMID
                            Dim E = plyMat.Prop(MaterialProp.FirstMechanical)
                            Dim POI = plyMat.Prop(MaterialProp.PoissonRatio)
                            entry.RealField(3) = E
                            entry.RealField(4) = E / (2 * (1 + POI))
                            entry.RealField(5) = POI
                            entry.RealField(6) = density
                            entry.RealField(7) = plyMat.Prop(MaterialProp.ThermalExpansionCoeff)
                            entry.RealField(8) = ReferenceTemperature.GetValueOrDefault
                            AddEntry(entry)

                        ElseIf plyMat.MechanicalType = MaterialTypeType.Orthotropic Then
                            ' Ply MAT8 entries set fields by position instead of appending.
                            entry = New BdfEntry("MAT8")
                            entry.IntegerField(2) = PlyMID
                            entry.RealField(3) = plyMat.Prop(MaterialProp.YoungsModulusU)
                            entry.RealField(4) = plyMat.Prop(MaterialProp.YoungsModulusV)
                            entry.RealField(5) = plyMat.Prop(MaterialProp.PoissonRatioUV)
                            entry.RealField(6) = plyMat.Prop(MaterialProp.ShearModulusUV)
                            entry.RealField(7) = plyMat.Prop(MaterialProp.ShearModulusWU)
                            entry.RealField(8) = plyMat.Prop(MaterialProp.ShearModulusVW)
                            entry.RealField(9) = density
                            entry.RealField(12) = plyMat.Prop(MaterialProp.ThermalExpansionCoeffU)
                            entry.RealField(13) = plyMat.Prop(MaterialProp.ThermalExpansionCoeffV)
                            entry.RealField(14) = ReferenceTemperature.GetValueOrDefault
                            AddEntry(entry)

                        Else
                            ErrorMessages.Add("Invalid material type for composite ply material " & plyMat.Name & ".")
                            ' Ends Materials entirely, so materials not yet processed get no MIDs
                            ' entry.
                            Exit Sub
                        End If
                    End If
                    MIDs(mat.Name).Add(PlyMID)
                Next

            Else
                ' Ends Materials entirely, as with an invalid ply.
                ErrorMessages.Add("Invalid material type for " & mat.Name & ".")
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each component that has elements, sorts its elements into categories (spring, six DOF
    ''' spring, truss, beam, shell by shape, solid by shape and orientation), then writes one
    ''' property and its element entries per category through the AddPart methods.
    ''' </summary>
    Private Sub ElementsAndProperties(model As ModelData)
        Dim ElementsOfComponent As New MaterialToElement(model)

        For component = 0 To model.Components.Count - 1
            If ElementsOfComponent.ElemIdsOfComponent(component).Count > 0 Then

                Dim ElementSets As New Dictionary(Of ElementCategory, List(Of Integer))

                BulkdDataText2.AppendLine(FieldGuide)

                TitleComment(model.Components.Name(component))

                Dim mat = model.Components.Item(component).Material
                Dim MIDlist As List(Of Integer) = Nothing
                If mat Is Nothing OrElse Not MIDs.TryGetValue(mat.Name, MIDlist) Then
                    ' A one-element array holds 0, so materials with no MAT entry (springs, or no
                    ' material at all) still give a usable MIDlist(0) of 0.
                    MIDlist = New List(Of Integer)(New Integer(0) {})
                End If

                For Each eid As Integer In ElementsOfComponent.ElemIdsOfComponent(component)
                    Dim elem = model.Element(eid)
                    Select Case elem.Shape
                        Case ShapeType.LINE2
                            If elem.IsSpring Then
                                Dim ect = New ElementCategory(ElementCategory.TypeGroupType.Spring, elem.Shape, Nothing, Nothing)
                                If Not ElementSets.ContainsKey(ect) Then ElementSets(ect) = New List(Of Integer)
                                ElementSets(ect).Add(eid)
                            ElseIf elem.IsSixDofSpring Then
                                Dim ect = New ElementCategory(ElementCategory.TypeGroupType.SixDofSpring, elem.Shape, Nothing, Nothing)
                                If Not ElementSets.ContainsKey(ect) Then ElementSets(ect) = New List(Of Integer)
                                ElementSets(ect).Add(eid)
                            ElseIf elem.IsTrussNotTensionOnly Then
                                Dim ect = New ElementCategory(ElementCategory.TypeGroupType.Truss, elem.Shape, Nothing, Nothing)
                                If Not ElementSets.ContainsKey(ect) Then ElementSets(ect) = New List(Of Integer)
                                ElementSets(ect).Add(eid)
                            ElseIf elem.IsBeam Then
                                Dim ect = New ElementCategory(ElementCategory.TypeGroupType.Beam, elem.Shape, Nothing, Nothing)
                                If Not ElementSets.ContainsKey(ect) Then ElementSets(ect) = New List(Of Integer)
                                ElementSets(ect).Add(eid)
                            Else
                                ErrorMessages.Add("Invalid element " & eid & ".")
                            End If
                        Case ShapeType.TRI3, ShapeType.QUAD4, ShapeType.QUAD8
                            Dim ect = New ElementCategory(ElementCategory.TypeGroupType.Shell, elem.Shape, Nothing, Nothing)
                            If Not ElementSets.ContainsKey(ect) Then ElementSets(ect) = New List(Of Integer)
                            ElementSets(ect).Add(eid)

                        ' Solids are also split by orientation, so all elements in one category
                        ' can share one material coordinate system and one PSOLID.
                        Case ShapeType.TET4, ShapeType.TET10,
                         ShapeType.WEDGE6, ShapeType.WEDGE15,
                         ShapeType.HEX8, ShapeType.MaxShape
                            Dim W = ElementMatrices.OrientationTransformMatrixSolid(Poses(eid))
                            Dim OrientationW, OrientationU As VectorDouble
                            ' The third and first columns of the orientation matrix, the element's
                            ' w and u axes, pass through TruncateDigits before forming the
                            ' category key; elements are grouped only when these processed values
                            ' are exactly equal.
                            OrientationW.X = CommonUtilities.TruncateDigits(W(1, 3))
                            OrientationW.Y = CommonUtilities.TruncateDigits(W(2, 3))
                            OrientationW.Z = CommonUtilities.TruncateDigits(W(3, 3))
                            OrientationU.X = CommonUtilities.TruncateDigits(W(1, 1))
                            OrientationU.Y = CommonUtilities.TruncateDigits(W(2, 1))
                            OrientationU.Z = CommonUtilities.TruncateDigits(W(3, 1))

                            Dim ect = New ElementCategory(ElementCategory.TypeGroupType.Solid, elem.Shape, OrientationW, OrientationU)
                            If Not ElementSets.ContainsKey(ect) Then ElementSets(ect) = New List(Of Integer)
                            ElementSets(ect).Add(eid)

                            Dim CoordinateSystem As ModelToInpConverter.TransformAxes
                            If CommonCode.Galnelin Then 'Only local X, Y, Z axes are supported in this mode.
                                CoordinateSystem.A = VectorDouble.UnitAxis(AxisType.X)
                                CoordinateSystem.B = VectorDouble.UnitAxis(AxisType.Y)
                            Else
                                CoordinateSystem.A = W.ColumnVector(1)
                                CoordinateSystem.B = W.ColumnVector(2)
                            End If
                            ' Records the axes of every solid element for later use with solid
                            ' results.
                            Reinterpretations.SetSolidCoordinateSystem(eid, CoordinateSystem)

                        Case Else
                            ErrorMessages.Add("Invalid element shape " & ElementWrapper.ShapeName(elem.Shape) & ".")

                    End Select ' elem.Shape
                Next 'eid each element in component

                ' Trusses, beams and solids take the first material ID; shells take the whole list
                ' because composites need one ID per ply.
                For Each ect In ElementSets.Keys
                    Select Case ect.TypeGroup
                        Case ElementCategory.TypeGroupType.Spring
                            AddPartSpring(model, ElementSets(ect), mat)

                        Case ElementCategory.TypeGroupType.SixDofSpring
                            AddPartSixDofSpring(model, ElementSets(ect), mat)

                        Case ElementCategory.TypeGroupType.Truss
                            AddPartTruss(model, ElementSets(ect), mat, MIDlist(0))

                        Case ElementCategory.TypeGroupType.Beam
                            AddPartBeam(model, ElementSets(ect), mat, MIDlist(0))

                        Case ElementCategory.TypeGroupType.Shell
                            AddPartShell(model, ElementSets(ect), mat, MIDlist)

                        Case ElementCategory.TypeGroupType.Solid
                            AddPartSolid(model, ElementSets(ect), MIDlist(0), ect.Shape, ect.OrientationW, ect.OrientationU)

                    End Select
                Next
            End If
        Next 'component
    End Sub 'ElementsAndProperties

    ''' <summary>
    ''' Writes one PBUSH with only the K stiffness for the spring group, then a CBUSH per element.
    ''' The orientation vector is an arbitrary vector perpendicular to the element axis, expressed
    ''' in node 1's displacement system.
    ''' </summary>
    Private Sub AddPartSpring(model As ModelData, elements As IList(Of Integer), material As MaterialProperties)
        If elements.Count > 0 Then
            Dim PID = GetGeneralId()

            Dim entry As New BdfEntry("PBUSH")
            entry.AddIntegerField(PID)
            entry.AddCharacterField("K")
            entry.AddRealField(material.Prop(MaterialProp.SpringConstant))
            AddEntry(entry)

            For Each eid As Integer In elements
                Dim elem = model.Element(eid)

                entry = New BdfEntry("CBUSH")
                entry.AddIntegerField(eid)
                entry.AddIntegerField(PID)
                For i = 1 To elem.EType
                    entry.AddIntegerField(NodeIdToGID(elem(i)))
                Next
                Dim w1 = CommonUtilities.ArbitraryOrthogonalVector(elem.GetCoordinatesNonDeformed(1, Nothing).Minus(elem.GetCoordinatesNonDeformed(2, Nothing)))
                ' A CBUSH orientation vector with a blank CID is read in the displacement system
                ' of the first grid, so the basic-frame vector is converted into that node's
                ' possibly rotated system.
                Dim x = Reinterpretations.TransformBasicToDisplacement(elem(1), w1)
                entry.AddRealField(x.X)
                entry.AddRealField(x.Y)
                entry.AddRealField(x.Z)
                entry.AddCharacterField("") 'Coordinate system for all elements is same.
                AddEntry(entry)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each six DOF spring keeps its own element ID on a zero-stiffness CELAS2, then gets six
    ''' CELAS2 springs with new IDs, one per matching component pair 1-1 through 6-6, with stiffness
    ''' KU, KV, KW, KRU, KRV, KRW. The new IDs are recorded per DOF in Reinterpretations. Components
    ''' are numbered in each node's displacement system.
    ''' </summary>
    Private Sub AddPartSixDofSpring(model As ModelData, elements As IList(Of Integer), material As MaterialProperties)
        For Each eid In elements
            Dim elem = model.Element(eid)
            Dim n1 = elem(1)
            Dim n2 = elem(2)

            ' A node flagged by the indexer on either end stops the method, so later springs in
            ' the group are not written at all.
            If Reinterpretations(n1) Or Reinterpretations(n2) Then
                ErrorMessages.Add("6 DOF spring element " & eid.ToString & " has nodes with rotated constraints. Any constraints on 6 DOF spring nodes must be aligned with the global axes.")
                Exit Sub
            End If

            ' Zero stiffness between component 1 of both nodes, so the model's own element ID
            ' still appears in the deck.
            Dim grounded As New BdfEntry("CELAS2")
            grounded.IntegerField(2) = eid
            grounded.RealField(3) = 0
            grounded.IntegerField(4) = NodeIdToGID(n1)
            grounded(5) = CStr(DofDir(PointLoad.PointLoadType.DisplX))
            grounded.IntegerField(6) = NodeIdToGID(n2)
            grounded(7) = CStr(DofDir(PointLoad.PointLoadType.DisplX))
            AddEntry(grounded)

            For dof = 1 To 6
                Dim eidNew = GetNewElementId()
                Dim propkey As MaterialProp
                Select Case dof
                    Case 1 : propkey = MaterialProp.KU
                    Case 2 : propkey = MaterialProp.KV
                    Case 3 : propkey = MaterialProp.KW
                    Case 4 : propkey = MaterialProp.KRU
                    Case 5 : propkey = MaterialProp.KRV
                    Case 6 : propkey = MaterialProp.KRW
                End Select

                Dim line As New BdfEntry("CELAS2")
                line.IntegerField(2) = eidNew
                line.RealField(3) = material.Prop(propkey)
                line.IntegerField(4) = NodeIdToGID(n1)
                line(5) = CStr(dof)
                line.IntegerField(6) = NodeIdToGID(n2)
                line(7) = CStr(dof)
                AddEntry(line)
                Reinterpretations.SixDofSpringEid(eid, dof) = eidNew
            Next
        Next
    End Sub

    ''' <summary>
    ''' One PROD with material ID and section area for the group, then one CROD per element listing
    ''' its nodes.
    ''' </summary>
    Private Sub AddPartTruss(model As ModelData, elements As IList(Of Integer), material As MaterialProperties, MID As Integer)
        If elements.Count > 0 Then
            Dim PID = GetGeneralId()

            Dim entry As New BdfEntry("PROD")
            entry.AddIntegerField(PID)
            entry.AddIntegerField(MID)
            entry.AddRealField(material.CalcProp(MaterialProp.BeamArea, False))
            AddEntry(entry)

            For Each eid As Integer In elements
                Dim elem = model.Element(eid)

                entry = New BdfEntry("CROD")
                entry.AddIntegerField(eid)
                entry.AddIntegerField(PID)
                For i = 1 To elem.EType
                    entry.AddIntegerField(NodeIdToGID(elem(i)))
                Next
                AddEntry(entry)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes one PBAR for the group when a material exists, then one CBAR per element. Without a
    ''' material the CBAR entries still refer to the PID, but no PBAR is written.
    ''' </summary>
    Private Sub AddPartBeam(model As ModelData, elements As IList(Of Integer), material As MaterialProperties, MID As Integer)
        If elements.Count > 0 Then
            Dim PID = GetGeneralId()

            If material IsNot Nothing Then

                Select Case material.GeometricType
                    Case MaterialTypeType.CSection
                        Dim Ca As Double = material.Prop(MaterialProp.Ca)
                        Dim Cb As Double = material.Prop(MaterialProp.Cb)
                        Dim Cd As Double = material.Prop(MaterialProp.Cd)
                        Dim Cc As Double = material.Prop(MaterialProp.Cc)
                    Case MaterialTypeType.TSection
                        Dim Ta As Double = material.Prop(MaterialProp.Ta)
                        Dim Tc As Double = material.Prop(MaterialProp.Tc)
                        Dim Td As Double = material.Prop(MaterialProp.Td)
                        Dim Te As Double = material.Prop(MaterialProp.Tc)
                        Dim Tb As Double = material.Prop(MaterialProp.Tb)
                    Case MaterialTypeType.ISection
                        Dim Ib As Double = material.Prop(MaterialProp.Ib)
                        Dim Id As Double = material.Prop(MaterialProp.Id)
                        Dim Ie As Double = material.Prop(MaterialProp.Id)
                        Dim Ia As Double = material.Prop(MaterialProp.Ia)
                        Dim Ic As Double = material.Prop(MaterialProp.Ic)
                        Dim [If] As Double = material.Prop(MaterialProp.Ia)
                    Case MaterialTypeType.RectangularBar
                        Dim Rectb As Double = material.Prop(MaterialProp.Rectb)
                        Dim Recta As Double = material.Prop(MaterialProp.Recta)
                    Case MaterialTypeType.RectangularTube
                        Dim Rectb As Double = material.Prop(MaterialProp.Rectb)
                        Dim Recta As Double = material.Prop(MaterialProp.Recta)
                        Dim RectThicknessb As Double = material.Prop(MaterialProp.RectThickness)
                        Dim RectThicknessa As Double = material.Prop(MaterialProp.RectThickness)
                    Case MaterialTypeType.CircularBar
                        Dim RoundR = material.Prop(MaterialProp.RoundOD) / 2
                    Case MaterialTypeType.CircularTube
                        Dim R2 = material.Prop(MaterialProp.RoundOD) / 2
                        Dim R1 = material.Prop(MaterialProp.RoundID) / 2
                End Select

                Dim entry As New BdfEntry("PBAR")
                entry.AddIntegerField(PID)
                entry.AddIntegerField(MID)
                ' Section area, two bending inertias and torsion constant come from CalcProp,
                ' followed by a 0.
                entry.AddRealField(material.CalcProp(MaterialProp.BeamArea, False))
                entry.AddRealField(material.CalcProp(MaterialProp.Ir1, False))
                entry.AddRealField(material.CalcProp(MaterialProp.Ir2, False))
                entry.AddRealField(material.CalcProp(MaterialProp.TorsionConstant, False))
                entry.AddRealField(0) 'J
                ' Only axis-aligned L sections write IVW from BeamSection, into field 24.
                If material.GeometricType = MaterialTypeType.LSectionAxisAligned Then
                    entry.RealField(24) = New BeamSection(material).IVW
                End If
                AddEntry(entry)
            End If

            For Each eid In elements
                Dim elem = model.Element(eid)
                Dim pose = Poses(eid)

                Dim entry = New BdfEntry("CBAR")
                entry.AddIntegerField(eid)
                entry.AddIntegerField(PID)
                For i = 1 To elem.EType
                    entry.AddIntegerField(NodeIdToGID(elem(i)))
                Next
                ' Row 2 of the line orientation matrix gives the beam's local v direction,
                ' converted into node 1's displacement system for the CBAR orientation vector.
                Dim w = ElementMatrices.OrientationTransformMatrixLine(elem, True, pose).RowVector(2)
                Dim x = Reinterpretations.TransformBasicToDisplacement(elem(1), w)
                entry.AddRealField(x.X)
                entry.AddRealField(x.Y)
                entry.AddRealField(x.Z)
                entry.AddCharacterField("") 'Coordinate system for all elements is same
                ' The pin flags and end offsets are written only when some DOF is released or
                ' either end offset is nonzero; otherwise the entry ends after the orientation
                ' fields.
                If (Not pose.DofRelease(ElementPose.BeamLocalDofs.None)) Or Not pose(1).IsZero Or Not pose(2).IsZero Then
                    ' MultiDofDir turns release flags into component digits. Example: released TU
                    ' and RW at node 1 give "16".
                    entry.AddCharacterField(MultiDofDir(pose.DofRelease(ElementPose.BeamLocalDofs.Node1TU),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node1TV),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node1TW),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node1RU),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node1RV),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node1RW)))

                    entry.AddCharacterField(MultiDofDir(pose.DofRelease(ElementPose.BeamLocalDofs.Node2TU),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node2TV),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node2TW),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node2RU),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node2RV),
                                                        pose.DofRelease(ElementPose.BeamLocalDofs.Node2RW)))
                    ' Each end offset goes into the displacement system of its own node.
                    Dim r1 = Reinterpretations.TransformBasicToDisplacement(elem(1), pose(1))
                    Dim r2 = Reinterpretations.TransformBasicToDisplacement(elem(2), pose(2))

                    entry.AddRealField(r1.X)
                    entry.AddRealField(r1.Y)
                    entry.AddRealField(r1.Z)

                    entry.AddRealField(r2.X)
                    entry.AddRealField(r2.Y)
                    entry.AddRealField(r2.Z)
                End If
                AddEntry(entry)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Writes one shell property for the group, PCOMP for composites or PSHELL for isotropic and
    ''' orthotropic materials, then a CTRIA3, CQUAD4 or CQUAD8 per element. Other material types, or
    ''' no material, give no property entry. TRI3 and QUAD4 orientation goes in the angle field,
    ''' while QUAD8 gets its own CORD2R.
    ''' </summary>
    Private Sub AddPartShell(model As ModelData, elements As List(Of Integer), material As MaterialProperties, MIDlist As List(Of Integer))
        If elements.Count > 0 Then
            Dim PID = GetGeneralId()

            If material?.GeometricType = MaterialTypeType.Composite Then
                ' PCOMP header after PID: Z0, NSM, SB and FT blank, then the reference temperature
                ' and two blanks. Each ply adds MID, thickness, angle in degrees and a blank.
                Dim entry As New BdfEntry("PCOMP")
                entry.AddIntegerField(PID)
                entry.AddCharacterField("")
                entry.AddCharacterField("")
                entry.AddCharacterField("")
                entry.AddCharacterField("")
                entry.AddRealField(ReferenceTemperature.GetValueOrDefault)
                entry.AddCharacterField("")
                entry.AddCharacterField("")
                For ply = 1 To material.NumberOfPliesCompositeOrNot
                    ' The composite's MIDlist holds one ID per ply in ply order, as built in
                    ' Materials.
                    entry.AddIntegerField(MIDlist(ply - 1))
                    entry.AddRealField(material.ThickNessPlyOrNot(ply))
                    entry.AddRealField(CommonUtilities.RadToDeg(material.PlyAnglePlyOrNot(ply)))
                    entry.AddCharacterField("")
                Next
                AddEntry(entry)

            ElseIf (material?.MechanicalType = MaterialTypeType.Isotropic) OrElse (material?.MechanicalType = MaterialTypeType.Orthotropic) Then
                ' The same material ID is used for membrane, bending and transverse shear;
                ' thickness comes from the first geometric property.
                Dim entry As New BdfEntry("PSHELL")
                entry.AddIntegerField(PID)
                entry.AddIntegerField(MIDlist(0)) 'MID1.  Also used for bending properties. Nastran will temper the bending stiffness appropriately for the material type.
                entry.AddRealField(material.Prop(MaterialProp.FirstGeometric))
                entry.AddIntegerField(MIDlist(0)) 'MID2.
                entry.AddCharacterField("") 'T/I3.  Blank means default.
                entry.AddIntegerField(MIDlist(0)) 'MID3.
                entry.AddCharacterField("") 'TS/T.  Blank sets 5/6, probalby more correct than 1.0
                entry.AddRealField(0)
                AddEntry(entry)
            End If

            For Each eid As Integer In elements
                Dim elem = model.Element(eid)

                Dim CTYP As String
                Select Case elem.Shape
                    Case ShapeType.TRI3 : CTYP = "CTRIA3"
                    Case ShapeType.QUAD4 : CTYP = "CQUAD4"
                    Case ShapeType.QUAD8 : CTYP = "CQUAD8"
                End Select

                Dim entry = New BdfEntry(CTYP)
                entry.AddIntegerField(eid)
                entry.AddIntegerField(PID)
                Select Case elem.Shape
                    Case ShapeType.TRI3, ShapeType.QUAD4
                        For i = 1 To elem.EType
                            entry.AddIntegerField(NodeIdToGID(elem(i)))
                        Next

                    Case ShapeType.QUAD8

                        ' Corners are in positions 1, 3, 5 and 7 and midsides in 2, 4, 6 and 8;
                        ' CQUAD8 lists the four corners first, then the four midsides.
                        entry.AddIntegerField(NodeIdToGID(elem(1)))
                        entry.AddIntegerField(NodeIdToGID(elem(3)))
                        entry.AddIntegerField(NodeIdToGID(elem(5)))
                        entry.AddIntegerField(NodeIdToGID(elem(7)))
                        entry.AddIntegerField(NodeIdToGID(elem(2)))
                        entry.AddIntegerField(NodeIdToGID(elem(4)))
                        entry.AddIntegerField(NodeIdToGID(elem(6)))
                        entry.AddIntegerField(NodeIdToGID(elem(8)))
                        entry.AddCharacterField("") 'T1
                        entry.AddCharacterField("") 'T2
                        entry.AddCharacterField("") 'T3
                        entry.AddCharacterField("") 'T4
                End Select

                ' The pose supplies the in-plane reference direction for this element's material
                ' axes.
                Dim NormalVector = Poses(eid).ShellDefiningVector(elem.GetAllCoordinatesNonDeformed(Nothing), elem.Shape)

                Dim AngleBdf As Double
                Dim ThetasRad(4) As Double
                Select Case elem.Shape
                    Case ShapeType.TRI3, ShapeType.QUAD4
                        ' For flat elements w1 is the unit edge from the first to the second
                        ' corner, the edge from which the element angle field is measured.
                        Dim w1 = elem.GetCoordinatesNonDeformed(elem.QuadraticNode(2), Nothing).Minus(elem.GetCoordinatesNonDeformed(elem.QuadraticNode(1), Nothing)).Normalized

                        Dim v1, v2 As VectorDouble
                        If elem.Shape = ShapeType.QUAD4 Then
                            v1 = elem.GetCoordinatesNonDeformed(4, Nothing).Minus(elem.GetCoordinatesNonDeformed(2, Nothing))
                            v2 = elem.GetCoordinatesNonDeformed(3, Nothing).Minus(elem.GetCoordinatesNonDeformed(1, Nothing))
                        End If

                        Dim w3 As VectorDouble
                        Select Case elem.Shape
                            Case ShapeType.TRI3
                                Dim u1 = elem.GetCoordinatesNonDeformed(3, Nothing).Minus(elem.GetCoordinatesNonDeformed(1, Nothing))
                                w3 = (w1.Cross(u1)).Normalized
                            Case ShapeType.QUAD4
                                ' The normal w3 comes from the edges for TRI3 and from the
                                ' diagonals for QUAD4.
                                w3 = (v2.Cross(v1)).Normalized
                        End Select

                        ' Projects the pose vector onto the element plane; AngleBdf is then the
                        ' signed angle from the edge direction a1 to that projection about the
                        ' normal. Example: a projection 30° from edge 1-2 gives 30°, written in
                        ' degrees below.
                        Dim v3 = (w3.Cross(NormalVector)).Cross(w3).NormalizedReally
                        Dim a1 = ((w1.Minus(w3.Times(w1.Dot(w3)))).Normalized)
                        AngleBdf = Math.Atan2(w3.Dot(a1.Cross(v3)), a1.Dot(v3))

                        Dim angleD As Double
                        Dim a2 As VectorDouble
                        Select Case elem.Shape
                            Case ShapeType.TRI3
                                ' For TRI3, a2 is edge 1->2. For QUAD4, a2 is the normalized
                                ' difference of the two diagonals; in Galnelin mode a2 is a1
                                ' itself, which makes angleD zero.
                                a2 = w1
                            Case ShapeType.QUAD4
                                If CommonCode.Galnelin Then
                                    a2 = a1
                                Else
                                    a2 = (v2.Normalized.Minus(v1.Normalized)).Normalized
                                End If
                        End Select

                        ' For TRI3, w1 already lies in the plane, so a1 equals w1 and angleD is
                        ' zero.
                        angleD = Math.Atan2(w3.Dot(a1.Cross(a2)), a1.Dot(a2))

                        ' Every slot, element-wide and all four corners, gets the same angle of
                        ' the material axis relative to a2.
                        For isn = 0 To 4
                            ThetasRad(isn) = AngleBdf - angleD
                        Next

                    ' For QUAD8 the element-wide slot is 0 and each corner gets its own angle,
                    ' measured in the curved shell's tangent plane at that corner.
                    Case ShapeType.QUAD8
                        ThetasRad(0) = 0
                        For isn = 1 To 4
                            Dim cs = CurvedShell.Create(elem, Poses(eid), Nothing)
                            Dim nodalnumber = elem.QuadraticNode(isn)
                            Dim s, r As Double
                            cs.RsAtNode(nodalnumber, s, r)

                            'at each corner node, acquire normal vector at the node
                            Dim wn = cs.NormalAtRS(s, r)

                            'project the normal vector onto the bdf reference system
                            Dim w3 = (wn.Cross(NormalVector)).Cross(wn).NormalizedReally

                            'extract the local bdf axes at node isn
                            Dim basis = cs.CovariantBasis(s, r, 0)

                            Dim ustar1 As VectorDouble = basis(1).Normalized
                            Dim ustar2 As VectorDouble = basis(2).Normalized

                            'average
                            Dim ustar = (ustar1.Plus(ustar2)).Normalized

                            ' Builds a tangent frame from the averaged covariant direction and the
                            ' normal; multiplying by (1/√2, −1/√2, 0) gives (ustar − wn×ustar)/√2,
                            ' ustar turned 45° about the normal.
                            Dim w1 = LittleMatrix.FromColumnVectors(ustar, wn.Cross(ustar), wn).Times(New VectorDouble(1 / Math.Sqrt(2), -1 / Math.Sqrt(2), 0))

                            Dim Theta = Math.Atan2(wn.Dot(w1.Cross(w3)), w1.Dot(w3))

                            ThetasRad(isn) = Theta
                        Next
                        AngleBdf = 0
                End Select 'Select Case elem.Shape

                ' QUAD8 elements each take a new coordinate system ID from the shared counter and
                ' write it in the orientation field instead of an angle.
                Dim onGeneralPurposeCoordinateSystem As Boolean = elem.Shape = ShapeType.QUAD8 'Mystran currently only supports orientation of elements via a general purpose coordinate system (such as #1 in Mystran output), not via angle

                Dim NewCid As Integer
                If onGeneralPurposeCoordinateSystem Then
                    NewCid = GetGeneralId()
                    entry.AddIntegerField(NewCid)
                Else
                    entry.AddRealField(CommonUtilities.RadToDeg(AngleBdf))
                End If

                ' Composite shells are left out because their ply angles already sit in PCOMP.
                If material IsNot Nothing AndAlso material.GeometricType <> MaterialTypeType.Composite Then
                    Reinterpretations.SetShellMaterialFromElementAngles(eid, ThetasRad)
                End If
                ' Zero offset for the field after the orientation.
                entry.AddRealField(0)
                AddEntry(entry)

                If onGeneralPurposeCoordinateSystem Then
                    ' Written after its element. CORD2R uses A as origin, B on the local z axis
                    ' and C in the x-z plane, so z is an arbitrary vector perpendicular to the
                    ' pose vector and x runs along the pose vector.
                    entry = New BdfEntry("CORD2R")
                    entry.AddIntegerField(NewCid)
                    entry.AddIntegerField(0) 'reference cordinate system is global Cartesian
                    entry.AddRealField(0) 'A1
                    entry.AddRealField(0) 'A2
                    entry.AddRealField(0) 'A3
                    Dim w1 = CommonUtilities.ArbitraryOrthogonalVector(NormalVector)
                    entry.AddRealField(w1.X) 'B1
                    entry.AddRealField(w1.Y) 'B2
                    entry.AddRealField(w1.Z) 'B3
                    entry.AddRealField(NormalVector.X) 'C1
                    entry.AddRealField(NormalVector.Y) 'C2
                    entry.AddRealField(NormalVector.Z) 'C3
                    AddEntry(entry)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes an optional CORD2R for the group's orientation, one PSOLID and an element entry per
    ''' solid listing all EType nodes. Linear and quadratic shapes share CTETRA, CPENTA and CHEXA
    ''' and differ only in node count.
    ''' </summary>
    Private Sub AddPartSolid(model As ModelData, elements As List(Of Integer), MID As Integer, shape As ShapeType, orientationW As VectorDouble, orientationU As VectorDouble)
        If elements.Count > 0 Then

            Dim CID As Integer
            ' Exact comparisons work because the values were processed by TruncateDigits when the
            ' category was built; only u along +X with w along +Z falls back to system 0.
            If (orientationW.X = 0 And orientationW.Y = 0 And orientationW.Z > 0 And orientationU.X > 0 And orientationU.Y = 0 And orientationU.Z = 0) Then
                'Orientation of absolute is default, so don't need a line for it.
                CID = 0
            Else
                'Node coordinates are output to the bulk data in global coordinates. However we create a rotated coordinate system to define the orientation of the solid necessary for its local orthotropic properties.
                CID = GetGeneralId()
                ' B along w makes w the local z axis, and C along u puts u in the x-z plane, so
                ' the local x axis follows u.
                Dim cordEntry = New BdfEntry("CORD2R")
                cordEntry.AddIntegerField(CID)
                cordEntry.AddIntegerField(0) 'reference coordinate system is global Cartesian
                cordEntry.AddRealField(0) 'A1
                cordEntry.AddRealField(0) 'A2
                cordEntry.AddRealField(0) 'A3
                cordEntry.AddRealField(orientationW.X) 'B1
                cordEntry.AddRealField(orientationW.Y) 'B2
                cordEntry.AddRealField(orientationW.Z) 'B3
                cordEntry.AddRealField(orientationU.X) 'C1
                cordEntry.AddRealField(orientationU.Y) 'C2
                cordEntry.AddRealField(orientationU.Z) 'C3
                AddEntry(cordEntry)
            End If

            ' The PID is drawn after the CORD2R ID, so both come from the shared counter.
            Dim PID = GetGeneralId()

            Dim PintegrationOrderOption As String
            Dim PstressCalcLocationsOption As String
            Dim CardName As String
            ' Only WEDGE6, WEDGE15 and the HEX20 case set the integration and last option strings;
            ' TET4, TET10 and HEX8 leave them blank.
            Select Case shape
                Case ShapeType.TET4
                    PintegrationOrderOption = ""
                    PstressCalcLocationsOption = ""
                    CardName = "CTETRA"
                Case ShapeType.TET10
                    PintegrationOrderOption = ""
                    PstressCalcLocationsOption = ""
                    CardName = "CTETRA"
                Case ShapeType.WEDGE6
                    PintegrationOrderOption = "2"
                    PstressCalcLocationsOption = "1"
                    CardName = "CPENTA"
                Case ShapeType.WEDGE15
                    PintegrationOrderOption = "3"
                    PstressCalcLocationsOption = "1"
                    CardName = "CPENTA"
                Case ShapeType.HEX8
                    PintegrationOrderOption = ""
                    PstressCalcLocationsOption = ""
                    CardName = "CHEXA"
                Case ShapeType.MaxShape 'HEX20 represented by MaxShape.
                    PintegrationOrderOption = "3"
                    PstressCalcLocationsOption = "1"
                    CardName = "CHEXA"
            End Select

            Dim entry = New BdfEntry("PSOLID")
            entry.AddIntegerField(PID)
            entry.AddIntegerField(MID)
            ' The group's coordinate system, or 0, goes into the material coordinate field.
            entry.AddIntegerField(CID)
            entry.AddCharacterField(PintegrationOrderOption)
            entry.AddCharacterField("") 'BLANK = STRESS or STESES calculated at Gauss points; or =GRID for stresses calculated at grid points
            entry.AddCharacterField(PstressCalcLocationsOption)
            AddEntry(entry)

            For Each eid As Integer In elements
                Dim elem = model.Element(eid)

                Dim entry2 = New BdfEntry(CardName)
                entry2.AddIntegerField(eid) 'EID
                entry2.AddIntegerField(PID) 'PID
                For i = 1 To elem.EType
                    entry2.AddIntegerField(NodeIdToGID(elem(i)))
                Next
                AddEntry(entry2)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Converts model constraints into SPC entries with set ID 1 and writes one CORD2R per rotated
    ''' axis set. Nodes that use a set get that CORD2R as their GRID displacement system, so
    ''' constrained components act along rotated axes. Conversion errors or any time-dependent
    ''' constraint table stop the method before anything is written.
    ''' </summary>
    Private Sub Constraints(model As ModelData)
        Dim constraintList As List(Of ModelToInpConverter.ConstraintForExternalSolver)
        Dim transforms As List(Of ModelToInpConverter.TransformAxes)
        Dim nodeCs As Dictionary(Of Integer, Integer)
        Dim displacements As List(Of InterpolationTable) = Nothing

        Dim msg = ModelToInpConverter.ConstraintsToTransformsAndConstraints(model, constraintList, transforms, nodeCs, displacements, Poses)
        If msg <> "" Then
            ErrorMessages.Add(msg)
            Exit Sub
        End If

        For Each d In displacements
            ' A table with more than one entry is taken as time-dependent; only constant
            ' constraints can be written.
            If d.Count > 1 Then
                ErrorMessages.Add("Time dependent constraint exists.")
                Exit Sub
            End If
        Next

        If constraintList.Count > 0 Then
            BulkdDataText2.AppendLine(FieldGuide)
        End If

        Dim TransformGeneralIdList = New List(Of Integer)
        For Each t In transforms
            Dim entry As BdfEntry
            Dim tid = GetGeneralId()
            entry = New BdfEntry("CORD2R")
            entry.AddIntegerField(tid)
            entry.AddIntegerField(0) 'reference coordinate system is global Cartesian
            entry.AddRealField(0) 'A1
            entry.AddRealField(0) 'A2
            entry.AddRealField(0) 'A3
            ' The CORD2R puts z along A×B and A in the x-z plane, so local x follows A, z follows
            ' A×B, and y completes the right-handed set.
            Dim w3 = t.A.Cross(t.B)
            entry.AddRealField(w3.X) 'B1
            entry.AddRealField(w3.Y) 'B2
            entry.AddRealField(w3.Z) 'B3
            entry.AddRealField(t.A.X)
            entry.AddRealField(t.A.Y)
            entry.AddRealField(t.A.Z)
            AddEntry(entry)
            TransformGeneralIdList.Add(tid)
        Next
        ' nodeCs maps node ID to an index into transforms, which is also the index into
        ' TransformGeneralIdList. Example: index 0 got CORD2R ID 5, so every node mapped to 0 gets
        ' CD 5. The assignment changes the stored point in place, which needs NastranPoint to be a
        ' class.
        For Each n In nodeCs.Keys
            Points(NodeIdToGID(n)).CID2 = TransformGeneralIdList(nodeCs(n))
        Next
        For Each nId In nodeCs.Keys
            ' The same mapping is recorded so other generators can convert vectors into each
            ' node's displacement system.
            Reinterpretations.SetDisplacementCoordinateSystem(nId, transforms(nodeCs(nId)))
        Next

        For Each c In constraintList
            CaseControlSPC = 1
            Dim entry As New BdfEntry("SPC")
            entry.AddIntegerField(CaseControlSPC) 'SID
            entry.AddIntegerField(NodeIdToGID(c.NodeId)) 'G
            ' Component numbers 1–6 are in the node's displacement system, which may be rotated by
            ' the CORD2R above.
            entry.AddIntegerField(DofDir(c.Dof)) 'C
            entry.AddRealField(c.Value) 'D1
            AddEntry(entry)
        Next
    End Sub

    ''' <summary>
    ''' A pinned support on exactly one node fixes its translations with SPC "123". Any other
    ''' selection becomes MPCs from GenerateMpcs, and nodes flagged by the Reinterpretations indexer
    ''' in those MPCs are reported. Reporting stops the method, so later pinned supports are not
    ''' written.
    ''' </summary>
    Private Sub PinnedSupport(model As ModelData)
        For Each spinned In model.SelectionProperties.UnsuppressedItems(Of spPinnedSupport)()
            Dim ns As INamedSelection = spinned.GetNamedSelection
            If ns Is Nothing Then Continue For

            If ns.MatchesType(SelectionType.Nodes) AndAlso ns.Count = 1 Then
                Dim n = CommonCode.GetFirst(CType(ns, IEnumerable(Of Integer)))

                CaseControlSPC = 1
                Dim entry As New BdfEntry("SPC")
                entry.AddIntegerField(CaseControlSPC) 'SID
                entry.AddIntegerField(NodeIdToGID(n)) 'G
                entry.AddCharacterField("123") 'C
                entry.AddRealField(0) 'D1
                AddEntry(entry)
            Else
                Dim ImpossibleConstraints As New Dictionary(Of Integer, Integer) 'Keys are the node Ids, values ignored.
                Dim blankMpcList As New List(Of InpBlockEquation)
                ' Each MPC lists the condensed term first, then retained terms. Two blank fields
                ' go before every second retained term so each node, component and coefficient
                ' triple lines up with the MPC field layout; the third term overall starts on the
                ' continuation line.
                For Each mpc In spinned.GenerateMpcs(model, Poses)
                    CaseControlMPC = 1
                    Dim entry As New BdfEntry("MPC")
                    entry.AddIntegerField(CaseControlMPC) 'SID
                    entry.AddIntegerField(NodeIdToGID(mpc.CondensedTerm.NodeId)) 'G1
                    entry.AddIntegerField(DofDir(mpc.CondensedTerm.Dof)) 'C1
                    entry.AddRealField(mpc.CondensedTerm.Value) 'D1
                    Dim skipNodeDof As Boolean = False
                    For Each nd In mpc.RetainedTerms
                        If skipNodeDof Then
                            entry.AddCharacterField("") 'Gi
                            entry.AddCharacterField("") 'Ci
                        End If
                        entry.AddIntegerField(NodeIdToGID(nd.NodeId))
                        entry.AddIntegerField(DofDir(nd.Dof))
                        entry.AddRealField(nd.Value)
                        skipNodeDof = Not skipNodeDof
                    Next
                    AddEntry(entry)

                    Dim MpcFollowers As New List(Of NodeDofValue)
                    MpcFollowers.Add(mpc.CondensedTerm)
                    MpcFollowers.AddRange(mpc.RetainedTerms)
                    For Each ndv In MpcFollowers
                        If Reinterpretations(ndv.NodeId) Then ImpossibleConstraints(ndv.NodeId) = Nothing
                    Next
                Next

                If ImpossibleConstraints.Count > 0 Then
                    ErrorMessages.Add(CommonUtilities.Capitalize(spinned.DefaultName) & " is not compatible with constraints on nodes " & CommonUtilities.GenerateCompactList(ImpossibleConstraints.Keys, 100))
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes each constraint equation as one MPC with set ID 1, after converting node IDs to GIDs.
    ''' A nonzero constant is handled with a scalar point: the point is fixed by SPC at the constant
    ''' and enters the equation with coefficient −1. Example: a·u = 0.5 becomes a·u − s = 0 with s
    ''' held at 0.5. An invalid DOF or a flagged node stops the whole method, so later equations are
    ''' not written.
    ''' </summary>
    Private Sub ConstraintEquations(model As ModelData)
        If spConstraintEquation.ValidityAnalysisType(model.AnalysisType, SolverType.Mystran) Then
            For Each scons In model.SelectionProperties.UnsuppressedItems(Of spConstraintEquation)()
                Dim ImpossibleConstraints As New Dictionary(Of Integer, Integer) 'Keys are the node Ids, values ignored.
                Dim Lines = scons.TermsNative
                Dim NewTerms As New List(Of NodeDofValue)
                For Each t In Lines
                    NewTerms.Add(New NodeDofValue(NodeIdToGID(t.NodeId), t.Dof, t.Value))
                Next
                For Each t In NewTerms
                    If Not (t.Dof = PointLoad.PointLoadType.DisplX Or t.Dof = PointLoad.PointLoadType.DisplY Or t.Dof = PointLoad.PointLoadType.DisplZ Or
                        t.Dof = PointLoad.PointLoadType.RotX Or t.Dof = PointLoad.PointLoadType.RotY Or t.Dof = PointLoad.PointLoadType.RotZ) Then

                        ' DofDir would throw for these DOFs, so they are rejected here with a
                        ' readable message first.
                        ErrorMessages.Add("Invalid DOF (" & PointLoad.TypeToShortTypeName(t.Dof) & ") in " & spConstraintEquation.DefaultNameShared & ".")
                        Exit Sub
                    End If

                    If Reinterpretations(t.NodeId) Then ImpossibleConstraints(t.NodeId) = Nothing
                Next

                If ImpossibleConstraints.Count > 0 Then
                    ErrorMessages.Add(CommonUtilities.Capitalize(scons.DefaultName) & " is not compatible with constraints on nodes " & CommonUtilities.GenerateCompactList(ImpossibleConstraints.Keys, 100))
                    Exit Sub
                End If

                If scons.ConstantValue <> 0 Then
                    Dim gid = AddScalarPoint()
                    CaseControlSPC = 1
                    Dim entry As New BdfEntry("SPC")
                    entry.AddIntegerField(CaseControlSPC) 'SID
                    entry.AddIntegerField(gid) 'G
                    entry.AddIntegerField(DofDir(PointLoad.PointLoadType.DisplX)) 'C
                    entry.AddRealField(scons.ConstantValue) 'D1
                    AddEntry(entry)
                    NewTerms.Add(New NodeDofValue(gid, PointLoad.PointLoadType.DisplX, -1))
                End If

                CaseControlMPC = 1
                Dim entry2 As New BdfEntry("MPC")
                entry2.AddIntegerField(CaseControlMPC) 'SID
                ' skipped starts true but firsttime stops a blank before the first term, so blank
                ' pairs appear before the third, fifth and later terms, the same layout as the
                ' pinned support MPCs.
                Dim skipped As Boolean = True
                Dim firsttime As Boolean = True
                For Each nd In NewTerms
                    If skipped And Not firsttime Then
                        entry2.AddCharacterField("") 'Gi
                        entry2.AddCharacterField("") 'Ci
                    End If
                    entry2.AddIntegerField(nd.NodeId)
                    entry2.AddIntegerField(DofDir(nd.Dof))
                    entry2.AddRealField(nd.Value)
                    skipped = Not skipped
                    firsttime = False
                Next
                AddEntry(entry2)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only bonded, non-self contact is accepted; any other contact stops the method. Each bonded
    ''' contact becomes MPCs with set ID 1, skipping MPCs on electric potential and dropping
    ''' near-zero retained coefficients.
    ''' </summary>
    Private Sub Contact(model As ModelData)
        For Each scont In model.SelectionProperties.UnsuppressedItems(Of spContact)()
            If scont.GetContactType <> spContact.ContactTypeType.BondedNormal Or scont.SelfContact Then
                ErrorMessages.Add("Only bonded " & spContact.DefaultNameShared & " with constraint equations is allowed.")
                Exit Sub
            End If

            Dim ImpossibleConstraints As New Dictionary(Of Integer, Integer) 'Keys are the node Ids, values ignored.
            BulkdDataText2.AppendLine(FieldGuide)
            TitleComment(scont.DisplayName)
            For Each mpc In scont.GenerateMpcs(model, Reinterpretations.ContactStates)
                If mpc.CondensedTerm.Dof <> PointLoad.PointLoadType.ElectricPotential Then
                    Dim mx As Double = 0
                    For Each nd In mpc.RetainedTerms
                        mx = Math.Max(mx, Math.Abs(nd.Value))
                    Next
                    Dim safe As New List(Of NodeDofValue)
                    For Each nd In mpc.RetainedTerms
                        ' The threshold is relative to the largest retained coefficient. Example:
                        ' coefficients 1.0, 0.5 and 3e-13 give a cutoff of 1e-12, so the third
                        ' term is dropped. When all coefficients are zero, none is kept.
                        If Math.Abs(nd.Value) > 0.000000000001 * mx Then
                            safe.Add(nd)
                        End If
                    Next
                    CaseControlMPC = 1
                    Dim entry2 As New BdfEntry("MPC")
                    entry2.AddIntegerField(CaseControlMPC) 'SID
                    entry2.AddIntegerField(NodeIdToGID(mpc.CondensedTerm.NodeId)) 'G1
                    entry2.AddIntegerField(DofDir(mpc.CondensedTerm.Dof)) 'C1
                    entry2.AddRealField(mpc.CondensedTerm.Value) 'D1
                    Dim skipped As Boolean = False
                    For Each nd In safe
                        If skipped Then
                            entry2.AddCharacterField("") 'Gi
                            entry2.AddCharacterField("") 'Ci
                        End If
                        entry2.AddIntegerField(NodeIdToGID(nd.NodeId))
                        entry2.AddIntegerField(DofDir(nd.Dof))
                        entry2.AddRealField(nd.Value)
                        skipped = Not skipped
                    Next
                    AddEntry(entry2)
                    ' Only terms that were written are checked against the node flags.
                    Dim AllOfMpc As New List(Of NodeDofValue)()
                    AllOfMpc.Add(mpc.CondensedTerm)
                    AllOfMpc.AddRange(safe)
                    For Each ndv In AllOfMpc
                        If Reinterpretations(ndv.NodeId) Then ImpossibleConstraints(ndv.NodeId) = Nothing
                    Next
                End If
            Next
            If ImpossibleConstraints.Count > 0 Then
                ErrorMessages.Add(CommonUtilities.Capitalize(scont.DefaultName) & " is not compatible with constraints on nodes " & CommonUtilities.GenerateCompactList(ImpossibleConstraints.Keys, 100))
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns forces, moments and pressure-type loads into FORCE and MOMENT entries at the nodes,
    ''' all with set ID 2. A pressure that is uniform in position and whose first named selection
    ''' has only 2D shell faces can instead be written as PLOAD2 or PLOAD4 per face when the
    ''' matching export option is on; PLOAD2 wins when both are on.
    ''' </summary>
    Private Sub ForceAndMoment(Model As ModelData)
        For Each item In Model.SelectionProperties.UnsuppressedItems
            Dim PLOAD2 As Boolean = False
            If CommonCode.NastranOptions.PLOAD2 Then
                If TypeOf item Is spPressure AndAlso Not CType(item, spPressure).NormalPressureLoad.Component.DependsOnPosition Then
                    Dim ns = CommonCode.GetFirst(item.NamedSelections)
                    Dim Has3D As Boolean = False
                    For Each f In ns.Faces
                        If Not Model.Element(f.ElemID).IsShell OrElse Not Model.Element(f.ElemID).Face(f.FaceID).Is2D Then
                            Has3D = True
                        End If
                    Next
                    If Not Has3D Then PLOAD2 = True
                End If
            End If

            Dim PLOAD4 As Boolean = False
            If CommonCode.NastranOptions.PLOAD4 Then
                If TypeOf item Is spPressure AndAlso Not CType(item, spPressure).NormalPressureLoad.Component.DependsOnPosition Then
                    Dim ns = CommonCode.GetFirst(item.NamedSelections)
                    Dim Has3D As Boolean = False
                    For Each f In ns.Faces
                        If Not Model.Element(f.ElemID).IsShell OrElse Not Model.Element(f.ElemID).Face(f.FaceID).Is2D Then
                            Has3D = True
                        End If
                    Next
                    If Not Has3D Then PLOAD4 = True
                End If
            End If

            If PLOAD2 Then
                Dim pressure As Double = CType(item, spPressure).NormalPressureLoad.NativeValueTimeless
                Dim ns = CommonCode.GetFirst(item.NamedSelections)
                For Each f In ns.Faces
                    Dim entry As BdfEntry
                    SIDOtherLoads = 2
                    entry = New BdfEntry("PLOAD2")
                    entry.AddIntegerField(SIDOtherLoads)
                    ' Face 5 gets the negated pressure and face 6 the pressure as given; the face
                    ' must be one of these because only 2D shell faces pass the check above.
                    If f.FaceID = 5 Then
                        entry.AddRealField(-pressure)
                    ElseIf f.FaceID = 6 Then
                        entry.AddRealField(pressure)
                    Else
                        Throw New Exception("E550972")
                    End If
                    entry.AddIntegerField(f.ElemID)
                    AddEntry(entry)
                Next

            ElseIf PLOAD4 Then
                Dim pressure As Double = CType(item, spPressure).NormalPressureLoad.NativeValueTimeless
                Dim ns = CommonCode.GetFirst(item.NamedSelections)
                For Each f In ns.Faces
                    Dim entry As BdfEntry
                    SIDOtherLoads = 2
                    entry = New BdfEntry("PLOAD4")
                    entry.AddIntegerField(SIDOtherLoads)
                    entry.AddIntegerField(f.ElemID)
                    If f.FaceID = 5 Then
                        entry.AddRealField(-pressure)
                    ElseIf f.FaceID = 6 Then
                        entry.AddRealField(pressure)
                    Else
                        Throw New Exception("E550972")
                    End If
                    AddEntry(entry)
                Next

            ElseIf TypeOf item Is spForce Or TypeOf item Is spMoment Or TypeOf item Is spPressure Or TypeOf item Is spLinePressure Or TypeOf item Is spHydrostaticPressure Or TypeOf item Is spTraction Then
                BulkdDataText2.AppendLine(FieldGuide)
                TitleComment(item.DisplayName)
                ' ApplyLoads spreads the load to nodal forces and moments at time index 0;
                ' all-zero vectors are skipped.
                Dim nodalLoads As New LoadableTimeVector(1, Nothing) 'Holds both forces and moments
                item.ApplyLoads(Model, nodalLoads, Nothing, Nothing, Poses)

                For Each node In nodalLoads.Nodes
                    Dim force As New VectorDouble(nodalLoads(New NodeAndDof(node, PointLoad.PointLoadType.ForceX), 0),
                                                  nodalLoads(New NodeAndDof(node, PointLoad.PointLoadType.ForceY), 0),
                                                  nodalLoads(New NodeAndDof(node, PointLoad.PointLoadType.ForceZ), 0))

                    If Not force.IsZero Then
                        SIDOtherLoads = 2
                        Dim entry = New BdfEntry("FORCE")
                        entry.AddIntegerField(SIDOtherLoads) 'SID
                        entry.AddIntegerField(NodeIdToGID(node)) 'G
                        ' CID 0 and scale 1, so the three components are the load in basic axes.
                        entry.AddIntegerField(0)
                        entry.AddRealField(1) 'f
                        entry.AddRealField(force.X) 'N1
                        entry.AddRealField(force.Y) 'N2
                        entry.AddRealField(force.Z) 'N3
                        AddEntry(entry)
                    End If

                    Dim mom As New VectorDouble(nodalLoads(New NodeAndDof(node, PointLoad.PointLoadType.MomX), 0),
                                                nodalLoads(New NodeAndDof(node, PointLoad.PointLoadType.MomY), 0),
                                                nodalLoads(New NodeAndDof(node, PointLoad.PointLoadType.MomZ), 0))

                    If Not mom.IsZero Then
                        SIDOtherLoads = 2
                        Dim entry = New BdfEntry("MOMENT")
                        entry.AddIntegerField(SIDOtherLoads) 'SID
                        entry.AddIntegerField(NodeIdToGID(node)) 'G
                        entry.AddIntegerField(0)
                        entry.AddRealField(1) 'f
                        entry.AddRealField(mom.X) 'N1
                        entry.AddRealField(mom.Y) 'N2
                        entry.AddRealField(mom.Z) 'N3
                        AddEntry(entry)
                    End If
                Next
            End If
        Next 'item each selection property
    End Sub

    ''' <summary>
    ''' Adds the vectors of all gravity items into one GRAV with set ID 3, with a title comment for
    ''' each item. VectorDouble is a structure, so Nothing starts the sum at the zero vector.
    ''' </summary>
    Private Sub Gravity(model As ModelData)
        Dim gravityVector As VectorDouble = Nothing
        Dim found As Boolean = False
        For Each gravityItem In model.SelectionProperties.UnsuppressedItems(Of spGravity)()
            If Not found Then BulkdDataText2.AppendLine(FieldGuide)
            found = True
            TitleComment(gravityItem.DisplayName)
            gravityVector = gravityVector.Plus(gravityItem.GetVectorTimeless)
        Next
        If found Then
            SIDGrav = 3 'Gravitational loads.
            Dim entry As New BdfEntry("GRAV")
            entry.AddIntegerField(SIDGrav) 'SID
            entry.AddIntegerField(0)
            entry.AddRealField(1) 'f
            entry.AddRealField(gravityVector.X) 'N1
            entry.AddRealField(gravityVector.Y) 'N2
            entry.AddRealField(gravityVector.Z) 'N3
            AddEntry(entry)
        End If
    End Sub
    ''' <summary>
    ''' Allows at most one centrifugal load, written as RFORCE with set ID 2 about the origin in
    ''' basic axes.
    ''' </summary>
    Private Sub CentrifugalForce(model As ModelData)
        If model.SelectionProperties.UnsuppressedItems(Of spCentrifugal)().Count > 1 Then
            ErrorMessages.Add("More than one centrifugal force is not allowed.")
            Exit Sub
        End If

        For Each centrifugal In model.SelectionProperties.UnsuppressedItems(Of spCentrifugal)()
            BulkdDataText2.AppendLine(FieldGuide)
            TitleComment(centrifugal.DisplayName)
            SIDOtherLoads = 2

            Dim entry As New BdfEntry("RFORCE")
            entry.IntegerField(2) = SIDOtherLoads 'SID
            entry.IntegerField(3) = 0
            entry.IntegerField(4) = 0
            ' RFORCE takes its rate in revolutions per unit time, so angular velocity is divided
            ' by 2π. Example: 2π rad/s gives 1.0.
            entry.RealField(5) = centrifugal.AngularVelocityMagnitude.NativeValue / (2 * Math.PI)
            Dim axis = VectorDouble.UnitAxis(centrifugal.Axis)
            entry.RealField(6) = axis.X
            entry.RealField(7) = axis.Y
            entry.RealField(8) = axis.Z
            AddEntry(entry)
        Next
    End Sub

    ''' <summary>
    ''' For mechanical models only, writes TEMP entries (set 4) from position-based temperature
    ''' loads that do not depend on time and from node temperatures, then TEMPD with the reference
    ''' temperature as the default for nodes without TEMP.
    ''' </summary>
    Private Sub Temperature(model As ModelData)
        If model.IsMechanical Then
            For Each sp In model.SelectionProperties.UnsuppressedItems(Of spTemperature)()
                If sp.GetNamedSelection IsNot Nothing AndAlso Not sp.TemperatureLoad.Component.DependsOnTime Then
                    BulkdDataText2.AppendLine(FieldGuide)
                    TitleComment(sp.DisplayName)
                    For Each nodeAndPosition In sp.NodesAndPositionsToUse(model, Poses)
                        Dim t = sp.TemperatureLoad.Component.NativeValue(nodeAndPosition.Position)
                        ' Only the first temperature seen for a node is written, so the
                        ' spTemperature items, in their order, take precedence over node
                        ' temperatures.
                        If TemperatureConflictCheck(nodeAndPosition.NodeId, t) Then
                            SIDTemperature = 4
                            Dim entry1 As New BdfEntry("TEMP")
                            entry1.AddIntegerField(SIDTemperature) 'SID
                            entry1.AddIntegerField(NodeIdToGID(nodeAndPosition.NodeId)) 'G
                            entry1.AddRealField(t) 'T
                            AddEntry(entry1)
                        End If
                    Next
                End If
            Next
            For Each snt In model.SelectionProperties.UnsuppressedItems(Of spNodeTemperature)()
                BulkdDataText2.AppendLine(FieldGuide)
                TitleComment(snt.DisplayName)
                For Each nid In snt.NodeListExisting(model.NumNodes)
                    Dim t = snt.NativeValue(nid)
                    If TemperatureConflictCheck(nid, t) Then
                        SIDTemperature = 4
                        Dim entry2 As New BdfEntry("TEMP")
                        entry2.AddIntegerField(SIDTemperature) 'SID
                        entry2.AddIntegerField(NodeIdToGID(nid)) 'G
                        entry2.AddRealField(t) 'T
                        AddEntry(entry2)
                    End If
                Next
            Next

            If ReferenceTemperature.HasValue Then
                BulkdDataText2.AppendLine(FieldGuide)
                SIDTemperature = 4
                Dim entry As New BdfEntry("TEMPD")
                entry.AddIntegerField(SIDTemperature) 'SID
                entry.AddRealField(ReferenceTemperature.Value) 'Tau
                AddEntry(entry)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True and stores the value the first time a node is seen. Later calls return False; a
    ''' different value also records an error naming both values, while an equal value is skipped
    ''' without a message.
    ''' </summary>
    Private Function TemperatureConflictCheck(nodeid As Integer, temperature As Double) As Boolean
        If NodeTemperatureConflictCheck.ContainsKey(nodeid) Then
            Dim other = NodeTemperatureConflictCheck(nodeid)
            If other <> temperature Then
                Dim otherString = other & " K"
                Dim thisString = temperature & " K"
                Dim msg = "Conflicting temperatures on node " & nodeid.ToString & ": " & thisString & " and " & otherString & "."
                ErrorMessages.Add(msg)
            End If
            Return False
        Else
            NodeTemperatureConflictCheck(nodeid) = temperature
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes RBE2 or RBE3 entries for each node-to-surface coupling, using new element IDs. An
    ''' invalid coupling stops the method, so later couplings are not written.
    ''' </summary>
    Private Sub NodeSurfaceCoupling(model As ModelData)
        Dim NodeDofs = New Dictionary(Of Integer, Integer)
        For Each snsc In model.SelectionProperties.UnsuppressedItems(Of spNodeSurfaceCoupling)()
            If snsc.Valid(model) = False Then
                ErrorMessages.Add(CommonUtilities.Capitalize(spNodeSurfaceCoupling.DefaultNameShared) & " is incorrect.")
                Exit Sub
            End If
            BulkdDataText2.AppendLine(FieldGuide)
            TitleComment(snsc.DisplayName)
            Dim nid = snsc.TheNodeId
            Select Case snsc.SubType
                Case spNodeSurfaceCoupling.CouplingType.RBE2
                    Dim sdofs = snsc.Rbe2SlaveNodeDofs(model)
                    Dim DisplacementNodeList As New List(Of Integer)
                    Dim RotationNodeList As New List(Of Integer)
                    For Each t In sdofs.Keys
                        ' Dependent nodes are split by the flags they carry: displacement-coupled
                        ' nodes join the translational RBE2, rotation-coupled nodes the rotational
                        ' one.
                        If (sdofs(t) And spNodeSurfaceCoupling.SeveralDofs.Displacement) <> 0 Then DisplacementNodeList.Add(t)
                        If (sdofs(t) And spNodeSurfaceCoupling.SeveralDofs.Rotation) <> 0 Then RotationNodeList.Add(t)
                    Next

                    ' The translational RBE2 is always written with components 123; the rotational
                    ' one with 456 only when some node needs it.
                    Dim entryTrans As New BdfEntry("RBE2")
                    entryTrans.AddIntegerField(GetNewElementId()) 'EID
                    entryTrans.AddIntegerField(NodeIdToGID(nid.Value)) 'GN
                    entryTrans.AddCharacterField("123") 'CM
                    For Each n In DisplacementNodeList
                        entryTrans.AddIntegerField(NodeIdToGID(n)) 'GMi
                    Next
                    AddEntry(entryTrans)
                    If RotationNodeList.Count > 0 Then
                        Dim entryRot As New BdfEntry("RBE2")
                        entryRot.AddIntegerField(GetNewElementId()) 'EID
                        entryRot.AddIntegerField(NodeIdToGID(nid.Value)) 'GN
                        entryRot.AddCharacterField("456") 'CM
                        For Each n In RotationNodeList
                            entryRot.AddIntegerField(NodeIdToGID(n)) 'GMi
                        Next
                        AddEntry(entryRot)
                    End If
                Case spNodeSurfaceCoupling.CouplingType.RBE3
                    ' Weights from all faces are added into one dictionary, so a node shared by
                    ' several faces appears once with its summed weight.
                    Dim weights = New Dictionary(Of Integer, Double)
                    For Each ss In snsc.SurfaceNamedSelection.Faces
                        Dim face = New FaceWrapper(model, ss)
                        snsc.Rbe3FaceWeights(model, face, weights, Poses(ss.ElemID))
                    Next

                    Dim entry As New BdfEntry("RBE3")
                    entry.AddIntegerField(GetNewElementId()) 'EID
                    entry.AddCharacterField("") 'None in our implementation
                    entry.AddIntegerField(NodeIdToGID(nid.Value)) 'GN
                    ' The reference node uses all six components, and each weighted node
                    ' contributes its translations 123.
                    entry.AddCharacterField("123456") 'CM
                    For Each slnid In weights.Keys
                        entry.AddRealField(weights(slnid))
                        entry.AddCharacterField("123") 'CMi
                        entry.AddIntegerField(NodeIdToGID(slnid)) 'GMi
                    Next
                    AddEntry(entry)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Each elastic support is turned into a 3×3 stiffness matrix per node, applied through springs
    ''' to a new, fully fixed copy of the node. xstiffness acts along the local direction from locs,
    ''' ystiffness across it, and contributions for the same node are summed.
    ''' </summary>
    Private Sub ElasticSupport(model As ModelData)
        For Each ses In model.SelectionProperties.UnsuppressedItems(Of spElasticSupport)()
            Dim nindices As List(Of Integer)
            Dim xstiffness, ystiffness As List(Of Double)
            Dim locs As List(Of VectorDouble), ws As List(Of VectorDouble)
            ses.NodeStiffnesses(model, nindices, Poses, xstiffness, ystiffness, locs, ws, Nothing)

            Dim nodeIdList As New List(Of Integer)
            Dim kstxx = New Dictionary(Of Integer, Double)
            Dim kstyy = New Dictionary(Of Integer, Double)
            Dim localCoordinatesForNode = New Dictionary(Of Integer, VectorDouble)
            Dim maxst As Double = 0
            For n = 0 To nindices.Count - 1
                Dim nid = nindices(n)
                If Not kstxx.ContainsKey(nid) Then
                    nodeIdList.Add(nid)
                    kstxx(nid) = 0
                    kstyy(nid) = 0
                    localCoordinatesForNode(nid) = locs(n) 'Should depend on the node. Rotated constraints not allowed for this spring feature.
                End If
                kstxx(nid) += xstiffness(n)
                kstyy(nid) += ystiffness(n)
                maxst = Math.Max(maxst, Math.Abs(xstiffness(n)))
                maxst = Math.Max(maxst, Math.Abs(ystiffness(n)))
            Next

            ' Matrix terms below 1e-12 of the largest single contribution are set to zero.
            Dim stiffnessCutoff = 1.0E-12 * maxst

            BulkdDataText2.AppendLine(FieldGuide)
            TitleComment(ses.DisplayName)
            For Each nid In nodeIdList
                ' The direction is converted into the node's displacement system, because spring
                ' components are numbered in that system.
                Dim disp = Reinterpretations.TransformBasicToDisplacement(nid, localCoordinatesForNode(nid))
                Dim dofDirs = New Double() {0, disp.X, disp.Y, disp.Z}
                Dim sts As Double(,) = New Double(3, 3) {} 'Ignoring 0 index. Index from 1
                Dim containsOver As Boolean = False
                For dof1 = 1 To 3
                    For dof2 = 1 To 3
                        ' Builds K = kyy·I + (kxx − kyy)·d·dᵀ. Example: d = (0, 0, 1), kxx = 100
                        ' and kyy = 10 give diagonal 10, 10, 100.
                        Dim st As Double = (kstxx(nid) - kstyy(nid)) * dofDirs(dof1) * dofDirs(dof2)
                        If dof1 = dof2 Then st += kstyy(nid)
                        If Math.Abs(st) > stiffnessCutoff Then
                            sts(dof1, dof2) = st
                            containsOver = True
                        Else
                            sts(dof1, dof2) = 0
                        End If
                    Next
                Next

                If containsOver Then
                    Dim nGid = NodeIdToGID(nid)
                    ' The ground copy keeps the node's coordinates and displacement system, so
                    ' component numbers mean the same axes at both ends.
                    Dim nGidNew = AddGridPoint(Points(nGid).Coordinates, Points(nGid).CID2)
                    Reinterpretations.SetElasticSupportPoint(nGidNew, nid)

                    CaseControlSPC = 1
                    Dim e = New BdfEntry("SPC")
                    e.AddIntegerField(CaseControlSPC)
                    e.AddIntegerField(nGidNew)
                    e.AddCharacterField("123456")
                    e.AddRealField(0)
                    AddEntry(e)

                    ' Each ground spring adds K(a,b) only to the node's (a,a) term because the
                    ' copy is fixed. Each node-to-node spring with −K(a,b) adds −K(a,b) to (a,a)
                    ' and (b,b) and +K(a,b) to (a,b). Summed, the node gets exactly K,
                    ' off-diagonal terms included.
                    For dofa = 1 To 3
                        For dofb = 1 To 3
                            AddElasticSupportSpring(sts(dofa, dofb), nGid, dofa, nGidNew, dofb)
                        Next
                        For dofb = dofa + 1 To 3
                            AddElasticSupportSpring(-sts(dofa, dofb), nGid, dofa, nGid, dofb)
                        Next
                    Next
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Zero stiffness writes nothing, so terms removed by the cutoff make no spring.
    ''' </summary>
    Private Sub AddElasticSupportSpring(stiffness As Double, GID1 As Integer, component1 As Integer, GID2 As Integer, component2 As Integer)
        If stiffness = 0.0 Then Exit Sub

        Dim e = New BdfEntry("CELAS2")
        e.IntegerField(2) = GetNewElementId()
        e.RealField(3) = stiffness
        e.IntegerField(4) = GID1
        e.IntegerField(5) = component1
        e.IntegerField(6) = GID2
        e.IntegerField(7) = component2
        AddEntry(e)
    End Sub

    ''' <summary>
    ''' Writes one CONM2 per node of each mass item, with the per-node mass and a new element ID.
    ''' </summary>
    Private Sub Mass(model As ModelData)
        For Each m In model.SelectionProperties.UnsuppressedItems(Of spMass)()
            BulkdDataText2.AppendLine(FieldGuide)
            TitleComment(m.DisplayName)
            For Each nid In m.NodesToApplyTo()
                Dim e = New BdfEntry("CONM2")
                e.AddIntegerField(GetNewElementId())
                e.AddIntegerField(NodeIdToGID(nid))
                e.AddIntegerField(0)
                e.AddRealField(m.MassPerNode)
                AddEntry(e)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes a CONM2 carrying only the three diagonal inertia terms in the I11, I22 and I33
    ''' positions; the mass field is left unset. Items without a single node are skipped.
    ''' </summary>
    Private Sub RotationalInertia(model As ModelData)
        For Each ri In model.SelectionProperties.UnsuppressedItems(Of spRotationalInertia)()
            BulkdDataText2.AppendLine(FieldGuide)
            TitleComment(ri.DisplayName)
            Dim nid = ri.OnlyNodeId
            If nid.HasValue Then
                Dim e = New BdfEntry("CONM2")
                e.IntegerField(2) = GetNewElementId()
                e.IntegerField(3) = NodeIdToGID(nid.Value)
                e.IntegerField(4) = 0
                Dim m = ri.InertiaTensorDiagonal
                e.RealField(12) = m.X
                e.RealField(14) = m.Y
                e.RealField(17) = m.Z
                AddEntry(e)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one SNORM per node from the preset direction. It is skipped in Galnelin mode.
    ''' </summary>
    Private Sub ShellNormal(model As ModelData)
        ' No preset writes nothing; otherwise each node gets the preset normal at its coordinates,
        ' in system 0.
        If model.ShellNormalPreset <> ShellNormalPresetType.None Then
            For n = 1 To model.NumNodes
                Dim snvector = CurvedShell.NormalPreset(model.Mesh.Coordinates(n), model.ShellNormalPreset)

                Dim e = New BdfEntry("SNORM")
                e.IntegerField(2) = NodeIdToGID(n)
                e.IntegerField(3) = 0
                e.RealField(4) = snvector.X
                e.RealField(5) = snvector.Y
                e.RealField(6) = snvector.Z
                AddEntry(e)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps translation and rotation DOFs to Nastran component numbers 1–6 and throws for anything
    ''' else, so callers that could pass other DOFs check first.
    ''' </summary>
    Private Function DofDir(dof As PointLoad.PointLoadType) As Integer
        Select Case dof
            Case PointLoad.PointLoadType.DisplX : Return 1
            Case PointLoad.PointLoadType.DisplY : Return 2
            Case PointLoad.PointLoadType.DisplZ : Return 3
            Case PointLoad.PointLoadType.RotX : Return 4
            Case PointLoad.PointLoadType.RotY : Return 5
            Case PointLoad.PointLoadType.RotZ : Return 6
            Case Else : Throw New Exception("E792624")
        End Select
    End Function
    ''' <summary>
    ''' Concatenates the digits of the set flags in ascending order; with no flags it returns an
    ''' empty string.
    ''' </summary>
    Private Function MultiDofDir(ux As Boolean, uy As Boolean, uz As Boolean, rx As Boolean, ry As Boolean, rz As Boolean) As String
        Dim s = ""
        If ux Then s &= "1"
        If uy Then s &= "2"
        If uz Then s &= "3"
        If rx Then s &= "4"
        If ry Then s &= "5"
        If rz Then s &= "6"

        Return s
    End Function

    ''' <summary>
    ''' Returns the current ID and advances the shared property and coordinate system counter.
    ''' </summary>
    Private Function GetGeneralId() As Integer
        Dim tid = NextGeneralId
        NextGeneralId += 1
        Return tid
    End Function
    ''' <summary>
    ''' Returns the current ID and advances the generated element counter.
    ''' </summary>
    Private Function GetNewElementId() As Integer
        Dim tid = NextNewElemId
        NextNewElemId += 1
        Return tid
    End Function

    ''' <summary>
    ''' Drops omitted entry names silently, then appends the formatted entry to the main bulk text
    ''' or, when given, to another builder such as the point block's.
    ''' </summary>
    Private Sub AddEntry(entry As BdfEntry, Optional target As StringBuilder = Nothing)
        If OmitEntryNames.ContainsKey(entry.EntryName) Then
            Return
        End If

        Dim s As String = entry.Complete
        If target Is Nothing Then
            BulkdDataText2.Append(s)
        Else
            target.Append(s)
        End If
    End Sub
    ''' <summary>
    ''' Centers the name, cut to 68 characters and padded with one space each side, in an
    ''' 80-character line of '$'. Example: "Steel" becomes " Steel " (7 characters), gets a '$' to
    ''' make 8, is left-padded to 44 and right-padded to 80, giving 36 '$' on each side.
    ''' </summary>
    Private Sub TitleComment(name As String)
        Dim length As Integer = 80
        Dim maxLengthName As Integer = 68
        Dim fill As Char = "$"c

        name = name.Substring(0, Math.Min(name.Length, maxLengthName))
        name = " " & name & " "
        If name.Length Mod 2 <> 0 Then name = name & fill
        name = name.PadLeft(length \ 2 + name.Length \ 2, fill)
        name = name.PadRight(length, fill)
        BulkdDataText2.AppendLine(name)
    End Sub

    ''' <summary>
    ''' Reset clears both flags, so a new instance starts with both pressure entry forms off.
    ''' </summary>
    Public Class ExportOptions
        Public PLOAD2 As Boolean
        Public PLOAD4 As Boolean
        Public Sub New()
            Reset()
        End Sub
        Public Sub Reset()
            PLOAD2 = False
            PLOAD4 = False
        End Sub
    End Class

    Private Function FieldGuide() As String
        Return FieldGuideSmall
    End Function
    ''' <summary>
    ''' An 80-character ruler marking ten 8-character fields, written before each section of the
    ''' main bulk text.
    ''' </summary>
    Public Shared ReadOnly FieldGuideSmall As String = "$--1---><--2---><--3---><--4---><--5---><--6---><--7---><--8---><--9---><--10-->"

    ''' <summary>
    ''' Joins the sections in deck order and writes the file as UTF-8 without a byte order mark. It
    ''' depends on the constructor having built the sections; the point block is generated now from
    ''' Points.
    ''' </summary>
    Public Sub WriteFile()
        Dim outputer As New StringBuilder
        outputer.Append(ExecutiveControlText.ToString)
        outputer.Append(CaseControlText?.ToString)
        outputer.Append(BulkdDataText1.ToString)
        outputer.Append(GridAndScalarPointsText)
        outputer.Append(BulkdDataText2.ToString)
        File.WriteAllText(FileName, outputer.ToString, New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' Public list of entry names; the constructor copies it into AllowedEntryNamesLookup.
    ''' </summary>
    Public Shared AllowedEntryNames() As String = {
        "CBAR", "CBUSH", "CELAS2", "CHEXA", "CONM2", "CORD2R", "CPENTA", "CQUAD4", "CQUAD8", "CROD", "CTETRA", "CTRIA3",
        "EIGRL", "ENDDATA", "FORCE", "GRAV", "GRID", "LOAD", "MAT1", "MAT8", "MAT9", "MOMENT", "MPC", "PARAM", "PBAR", "PBUSH",
        "PCOMP", "PLOAD2", "PLOAD4", "PROD", "PSHELL", "PSOLID", "RBE2", "RBE3", "RFORCE", "SPC", "SPOINT", "TEMP", "TEMPD"}
    Private ExcludedEntryNames() As String = {"SNORM"}
    Private AllowedEntryNamesLookup As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Writes a GRID for each grid point with basic coordinates (CP 0) and CD set to its
    ''' displacement system, then every scalar point as an SPOINT after all grids. Both go through
    ''' AddEntry, so omissions apply.
    ''' </summary>
    Private Function GridAndScalarPointsText() As String
        Dim sb As New StringBuilder
        Dim foundSPOINT As Boolean = False
        Dim PointIds As IList(Of Integer) = New List(Of Integer)
        For Each p In Points.Keys
            PointIds.Add(p)
        Next
        For Each point In PointIds
            If Points(point).IsScalarPoint Then
                foundSPOINT = True
                Continue For
            End If

            Dim entry = New BdfEntry("GRID")
            entry.AddIntegerField(point)
            entry.AddIntegerField(0) 'CP
            entry.AddRealField(Points(point).Coordinates.X) 'X1
            entry.AddRealField(Points(point).Coordinates.Y) 'X2
            entry.AddRealField(Points(point).Coordinates.Z) 'X3
            entry.AddIntegerField(Points(point).CID2) 'CD
            AddEntry(entry, sb)
        Next

        If foundSPOINT Then
            For Each point In PointIds
                If Points(point).IsScalarPoint Then
                    Dim entry = New BdfEntry("SPOINT")
                    entry.AddIntegerField(point) 'G1
                    AddEntry(entry, sb)
                End If
            Next
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Mesh node IDs are used directly as GIDs. Every node-to-GID conversion goes through here,
    ''' while generated points are numbered from LastUsedGID.
    ''' </summary>
    Private Function NodeIdToGID(nodeId As Integer) As Integer
        Return nodeId
    End Function

    ''' <summary>
    ''' CID2 becomes the GRID CD field; Coordinates are basic. Scalar points use neither.
    ''' </summary>
    Private Class NastranPoint
        Public IsScalarPoint As Boolean 'If false, it is a grid point.
        Public Coordinates As VectorDouble
        Public CID2 As Integer = 0
    End Class

    ''' <summary>
    ''' Grouping key for elements in one component. Orientation fields are zero except for solids.
    ''' </summary>
    Private Structure ElementCategory
        Enum TypeGroupType
            Spring
            SixDofSpring
            Truss
            Beam
            Shell
            Solid
        End Enum
        Dim TypeGroup As TypeGroupType
        Dim Shape As ShapeType
        Dim OrientationW As VectorDouble
        Dim OrientationU As VectorDouble
        Public Sub New(typeGroup As TypeGroupType, shape As ShapeType, orientationW As VectorDouble, orientationU As VectorDouble)
            Me.TypeGroup = typeGroup
            Me.Shape = shape
            Me.OrientationW = orientationW
            Me.OrientationU = orientationU
        End Sub
        ''' <summary>
        ''' Shape is left out of the hash but compared in Equals, so categories differing only in
        ''' shape share a hash and stay separate keys.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return TypeGroup.GetHashCode() Xor OrientationW.X.GetHashCode() Xor
                OrientationW.Y.GetHashCode() Xor OrientationW.Z.GetHashCode() Xor
                OrientationU.X.GetHashCode() Xor OrientationU.Y.GetHashCode() Xor
                OrientationU.Z.GetHashCode()
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is ElementCategory Then
                Dim o = CType(obj, ElementCategory)
                Return o.TypeGroup = TypeGroup And o.Shape = Shape And OrientationW.Equals(o.OrientationW) And OrientationU.Equals(o.OrientationU)
            Else
                Return False
            End If
        End Function
    End Structure

End Class
