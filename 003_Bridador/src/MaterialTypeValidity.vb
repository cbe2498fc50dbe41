''' <summary>
''' Decides whether a material type code may be assigned, and whether it counts as useful, for a
''' given analysis type, solver, element shape, truss flag and ply flag. On the first call to
''' Allowed or Useful, five per-solver initializers fill one shared dictionary. They use helpers
''' that expand a shape family into one key per shape and truss value, storing True for useful and
''' False for accepted but ignored. Allowed reports whether a key exists, and Useful reports its
''' stored value; both first try a settings-gated CCX beam shortcut. UsefulForAll and UsefulForAny
''' apply Useful over each shape in use.
''' </summary>
Friend Class MaterialTypeValidity

    ''' <summary>
    ''' Dictionary key made of six fields. The dictionary finds entries through GetHashCode below
    ''' and the field-by-field Equals inherited from ValueType, so two keys built from the same six
    ''' values match. A ply key ignores shape and truss: both constructors store ShapeType.None and
    ''' False for them when Ply is True. Every ply lookup for a material, analysis and solver
    ''' therefore lands on the single entry written by PlyUseful or PlyIgnored.
    ''' </summary>
    Private Structure CompoundKey
        ''' <summary>
        ''' Stored as the enum, but both constructors take an Integer so initializers can pass bare
        ''' codes such as 14. CType does not check that the code is a defined member.
        ''' </summary>
        Private ReadOnly MaterialType As MaterialTypeType
        Private ReadOnly AnalysisType As AnalysisTypeType
        Private ReadOnly Shape As ShapeType
        Private ReadOnly Solver As SolverType
        Private ReadOnly Truss As Boolean
        Private ReadOnly Ply As Boolean
        ''' <summary>
        ''' Element-shape constructor. With Ply left False, the shape and truss flag are kept as
        ''' given. Example: New CompoundKey(14, Static3D, TRI3, Internal, True, True) stores None
        ''' and False, so it equals the key PlyUseful(14, Static3D, Internal) stored, whatever shape
        ''' and truss the caller held.
        ''' </summary>
        Public Sub New(materialType As Integer, analysisType As AnalysisTypeType, shape As ShapeType, solver As SolverType, truss As Boolean, Optional Ply As Boolean = False)
            Me.MaterialType = CType(materialType, MaterialTypeType)
            Me.AnalysisType = analysisType
            Me.Solver = solver
            Me.Ply = Ply
            ' Normalizing here lets Allowed and Useful pass the caller's real shape and truss for
            ' a ply and still hit the one ply entry.
            If Ply Then
                Me.Shape = ShapeType.None
                Me.Truss = False
            Else
                Me.Shape = shape
                Me.Truss = truss
            End If
        End Sub

        ''' <summary>
        ''' Ply-only constructor used by PlyUseful and PlyIgnored. It has no shape or truss
        ''' parameters, so a False Ply, which would need a shape to key an element entry, is
        ''' rejected with exception E982224.
        ''' </summary>
        Public Sub New(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType, Ply As Boolean)
            If Not Ply Then Throw New Exception("E982224")
            Me.MaterialType = CType(materialType, MaterialTypeType)
            Me.AnalysisType = analysisType
            Me.Solver = solver
            Me.Ply = Ply
            Me.Shape = ShapeType.None
            Me.Truss = False
        End Sub

        ''' <summary>
        ''' Hashes all six fields together through a value tuple, so keys that compare equal also
        ''' hash equally and dictionary lookups land in the right bucket.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return (MaterialType, AnalysisType, Shape, Solver, Truss, Ply).GetHashCode()

        End Function

    End Structure

    ''' <summary>
    ''' Built lazily by the first Allowed or Useful call and never rebuilt. Settings read by the
    ''' initializers, CommonCode.Allow2DBeamAndTruss and My.Settings.BeamTruss2D, therefore count
    ''' only as they stood at that moment. True marks a useful combination and False one that is
    ''' accepted but ignored; a missing key is neither.
    ''' </summary>
    Private Shared AllowedAndUseful As Dictionary(Of CompoundKey, Boolean)

    ''' <summary>
    ''' Returns True when the combination has any entry, useful or ignored, so a key stored as False
    ''' still counts as allowed. The CCX beam shortcut is checked before the table is even built.
    ''' Example: material 36 on Internal, Static3D, TET4, non-truss is stored False by
    ''' SolidElementsIgnored, so Allowed returns True while Useful returns False.
    ''' </summary>
    Public Shared Function Allowed(materialType As MaterialTypeType, analysisType As AnalysisTypeType, solver As SolverType, shape As ShapeType, truss As Boolean, ply As Boolean, Optional model As ModelData = Nothing) As Boolean
        If ExtraCCXBeamSection(materialType, analysisType, solver, shape, truss, ply, model) Then Return True
        ' The check runs on every call. The field is assigned before the initializers so the
        ' helpers, which write through AllowedAndUseful, have a dictionary to fill. Each
        ' initializer uses its own solver constant, so their keys never collide and their order
        ' does not matter to CheckAndSet. A new initializer must go here and in Useful, since
        ' whichever of the two runs first builds the only table.
        If AllowedAndUseful Is Nothing Then
            AllowedAndUseful = New Dictionary(Of CompoundKey, Boolean)
            InitializeInternal()
            InitializeCCX()
            InitializeRadioss()
            InitializeNastran()
            InitializeCodeAster()
        End If
        ' The key carries the caller's shape and truss; for a ply the constructor discards them,
        ' so any shape passed with ply True still finds the ply entry.
        Return AllowedAndUseful.ContainsKey(New CompoundKey(materialType, analysisType, shape, solver, truss, ply))
    End Function

    ''' <summary>
    ''' True only when every condition holds: solver CCX, shape LINE2, not truss, not ply, a
    ''' material code accepted by ExtraCCXBeamSectionSupported, one of six 3D analysis types, and
    ''' the ExtraCCXBeamFeatures setting on. Unlike the table, this setting is read on every call,
    ''' so changing it takes effect at once. Example: material 9, Static3D, CCX, LINE2, non-truss is
    ''' true here. With the setting off, the table lookup finds no such key, because InitializeCCX
    ''' registers 9 on LINE2 only as truss.
    ''' </summary>
    Private Shared Function ExtraCCXBeamSection(materialType As MaterialTypeType, analysisType As AnalysisTypeType, solver As SolverType, shape As ShapeType, truss As Boolean, ply As Boolean, model As ModelData) As Boolean
        ' The six analysis types are the ones InitializeCCX's first line-element loop covers. The
        ' shortcut therefore opens non-truss LINE2 only for codes that loop already registers for
        ' truss use.
        Return solver = SolverType.CCX AndAlso shape = ShapeType.LINE2 AndAlso
            Not truss AndAlso Not ply AndAlso ExtraCCXBeamSectionSupported(materialType) AndAlso (analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D) AndAlso My.Settings.ExtraCCXBeamFeatures
    End Function

    ''' <summary>
    ''' Tests the integer value of the code: 3 to 7 and 9 to 11 pass, and everything else fails.
    ''' Example: 8 gives False, but InitializeCCX already registers 8 on LINE2 for non-truss. Code
    ''' 12 gives False and stays truss-only on LINE2.
    ''' </summary>
    Private Shared Function ExtraCCXBeamSectionSupported(geometricType As MaterialTypeType) As Boolean
        Select Case CInt(geometricType)
            Case 3 To 7, 9 To 11
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns False at the first shape, truss and ply combination among the dictionary's keys that
    ''' Useful rejects, and True otherwise. An empty dictionary gives True. The analysis type,
    ''' solver and model checked come from CommonCode.Project.ModelerModel.
    ''' </summary>
    Public Shared Function UsefulForAll(materialType As MaterialTypeType, analysisType As AnalysisTypeType, solver As SolverType, shapeAndTrussUsingIt As Dictionary(Of MaterialProperties.ShapeAndTrussOrPly, Integer)) As Boolean
        For Each shapeAndTruss As MaterialProperties.ShapeAndTrussOrPly In shapeAndTrussUsingIt.Keys
            ' Building the table here on first use has the same effect as a direct Useful call.
            If Not Useful(materialType, CommonCode.Project.ModelerModel.AnalysisType, CommonCode.Project.ModelerModel.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, CommonCode.Project.ModelerModel) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Counterpart of UsefulForAll: True at the first useful combination, False when none is useful
    ''' or the dictionary is empty.
    ''' </summary>
    Public Shared Function UsefulForAny(materialType As MaterialTypeType, analysisType As AnalysisTypeType, solver As SolverType, shapeAndTrussUsingIt As Dictionary(Of MaterialProperties.ShapeAndTrussOrPly, Integer)) As Boolean
        For Each shapeAndTruss As MaterialProperties.ShapeAndTrussOrPly In shapeAndTrussUsingIt.Keys
            If Useful(materialType, CommonCode.Project.ModelerModel.AnalysisType, CommonCode.Project.ModelerModel.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, CommonCode.Project.ModelerModel) Then Return True
        Next
        Return False
    End Function

#Region "Useful"

    ''' <summary>
    ''' Returns the stored flag, so ignored entries and missing keys both give False. Before the
    ''' lookup it tries, in order, the CCX beam shortcut, a placeholder rule driven by material code
    ''' 2, and a CCX rule for four placeholder types; the first that holds returns True. Ply
    ''' defaults to False, so element callers may leave it out.
    ''' </summary>
    Public Shared Function Useful(materialType As MaterialTypeType, analysisType As AnalysisTypeType, solver As SolverType, shape As ShapeType, truss As Boolean, Optional ply As Boolean = False, Optional model As ModelData = Nothing) As Boolean
        If ExtraCCXBeamSection(materialType, analysisType, solver, shape, truss, ply, model) Then Return True
        If AllowedAndUseful Is Nothing Then
            AllowedAndUseful = New Dictionary(Of CompoundKey, Boolean)
            InitializeInternal()
            InitializeCCX()
            InitializeRadioss()
            InitializeNastran()
            InitializeCodeAster()
        End If
        ' Looks up the same combination under material code 2. TryGetValue leaves False when no
        ' such key exists, so the rule below fires only where an initializer registered code 2 as
        ' useful. Those cases are Internal plane shapes in Static3D, Eigen3D and DynResp3D,
        ' Mystran ones in Static3D, Eigen3D and Buckling3D, CCX TRI6 and QUAD8 in six 3D types,
        ' and Radioss plane shapes in NonlinearDynResp3D.
        Dim noMaterialTypeUsed As Boolean
        AllowedAndUseful.TryGetValue(New CompoundKey(2, analysisType, shape, solver, truss, ply), noMaterialTypeUsed)
        ' Example: Internal, Static3D, QUAD4, non-truss with NoThermalType. The code-2 key holds
        ' True, so NoThermalType is useful there without an entry of its own. The same call with
        ' TET4 finds no code-2 key and falls through to the later checks.
        If noMaterialTypeUsed Then
            Select Case materialType
                Case MaterialTypeType.NoMechanicalType, MaterialTypeType.NoDensityType, MaterialTypeType.NoPlasticType, MaterialTypeType.NoThermalType, MaterialTypeType.NoEMType, MaterialTypeType.NoFailureType, MaterialTypeType.NoPiezoelectricType, MaterialTypeType.NoCcxMaterialType, MaterialTypeType.NoRadiossMaterialType
                    Return True
            End Select
        End If
        ' For CCX these four placeholder types count as useful for every analysis type and shape.
        ' Allowed has no matching rule and answers from the table alone.
        If solver = SolverType.CCX And (materialType = MaterialTypeType.NoMechanicalType Or materialType = MaterialTypeType.NoDensityType Or materialType = MaterialTypeType.NoPlasticType Or materialType = MaterialTypeType.NoThermalType) Then
            Return True
        End If
        ' Final lookup. A missing key leaves the False default, so only an explicit True entry
        ' answers yes.
        Dim answer As Boolean
        AllowedAndUseful.TryGetValue(New CompoundKey(materialType, analysisType, shape, solver, truss, ply), answer)
        Return answer
    End Function

    ''' <summary>
    ''' Registers the Internal solver's combinations. Each helper writes through CheckAndSet, which
    ''' throws on a key already present, so a given code, shape family and analysis type can be
    ''' registered only once in the whole routine. Adding an analysis type to a later loop that an
    ''' earlier call already covers for the same code and family stops initialization. Blocks gated
    ''' on CommonCode.Allow2DBeamAndTruss and My.Settings.BeamTruss2D are decided once, when the
    ''' table is built.
    ''' </summary>
    Private Shared Sub InitializeInternal()
        Const solver = SolverType.Internal

        Dim analysisType = AnalysisTypeType.MinCode
        ' Do...Loop While runs the body before testing, then steps the enum by one until it passes
        ' 16. Code 0 thus becomes a useful ply for every analysis code from MinCode through 16.
        ' The For Each loops below reuse this same analysisType variable.
        Do
            PlyUseful(0, analysisType, solver)
            analysisType += 1
        Loop While analysisType <= 16

        ' For MinCode, code 0 is useful on line shapes and code 1 on plane shapes. The 2D beam and
        ' truss codes join only when the next condition holds.
        LineElementsUseful(0, AnalysisTypeType.MinCode, solver)
        ' Both flags must be True. With either off, codes 3, 4 and 7 to 12 have no MinCode line
        ' entry, and Allowed returns False for them.
        If CommonCode.Allow2DBeamAndTruss And My.Settings.BeamTruss2D Then
            LineElementsUseful(3, AnalysisTypeType.MinCode, solver)
            LineElementsUseful(4, AnalysisTypeType.MinCode, solver)
            LineElementsUseful(7, AnalysisTypeType.MinCode, solver)
            LineElementsUseful(8, AnalysisTypeType.MinCode, solver)
            LineElementsUseful(9, AnalysisTypeType.MinCode, solver)
            LineElementsUseful(10, AnalysisTypeType.MinCode, solver)
            LineElementsUseful(11, AnalysisTypeType.MinCode, solver)
            LineElementsUseful(12, AnalysisTypeType.MinCode, solver)
        End If
        PlaneElementsUseful(1, AnalysisTypeType.MinCode, solver)

        ' StaticAxi and DynRespAxi register code 0 on plane shapes, where MinCode and DynResp2D
        ' register code 1.
        PlaneElementsUseful(0, AnalysisTypeType.StaticAxi, solver)

        PlaneElementsUseful(0, AnalysisTypeType.DynRespAxi, solver)

        ' Single-type loop. DynResp2D gets code 0 on lines, code 12 on lines only when the 2D beam
        ' flags are on, and code 1 on planes.
        For Each analysisType In {AnalysisTypeType.DynResp2D}
            LineElementsUseful(0, analysisType, solver)
            If CommonCode.Allow2DBeamAndTruss And My.Settings.BeamTruss2D Then
                LineElementsUseful(12, analysisType, solver)
            End If
            PlaneElementsUseful(1, analysisType, solver)
        Next

        ' Eight 3D types share one pattern: line codes 3 to 12, plane code 1 and solid code 0 are
        ' useful, while solid codes 1 and 3 to 12 are accepted but ignored. Example: code 5 on
        ' HEX8 for Static3D is stored False, so Allowed gives True and Useful gives False.
        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.DCCurrent3D}
            ' Code 0 on line shapes is left out for the two thermal types. In ThermalSteady3D or
            ' ThermalTransient3D it therefore has no line entry and is not allowed.
            If analysisType <> AnalysisTypeType.ThermalSteady3D And analysisType <> AnalysisTypeType.ThermalTransient3D Then
                LineElementsUseful(0, analysisType, solver)
            End If
            LineElementsUseful(3, analysisType, solver)
            LineElementsUseful(4, analysisType, solver)
            LineElementsUseful(5, analysisType, solver)
            LineElementsUseful(6, analysisType, solver)
            LineElementsUseful(7, analysisType, solver)
            LineElementsUseful(8, analysisType, solver)
            LineElementsUseful(9, analysisType, solver)
            LineElementsUseful(10, analysisType, solver)
            LineElementsUseful(11, analysisType, solver)
            LineElementsUseful(12, analysisType, solver)
            PlaneElementsUseful(1, analysisType, solver)
            SolidElementsUseful(0, analysisType, solver)
            SolidElementsIgnored(1, analysisType, solver)
            SolidElementsIgnored(3, analysisType, solver)
            SolidElementsIgnored(4, analysisType, solver)
            SolidElementsIgnored(5, analysisType, solver)
            SolidElementsIgnored(6, analysisType, solver)
            SolidElementsIgnored(7, analysisType, solver)
            SolidElementsIgnored(8, analysisType, solver)
            SolidElementsIgnored(9, analysisType, solver)
            SolidElementsIgnored(10, analysisType, solver)
            SolidElementsIgnored(11, analysisType, solver)
            SolidElementsIgnored(12, analysisType, solver)
        Next

        ' Acoustic 2D reverses the plane pattern: code 0 is useful and code 1 is ignored.
        PlaneElementsUseful(0, AnalysisTypeType.HelmholtzAcoustic2D, solver)
        PlaneElementsIgnored(1, AnalysisTypeType.HelmholtzAcoustic2D, solver)

        ' Code 2 on plane shapes. These are the Internal keys that Useful's placeholder rule
        ' reads.
        PlaneElementsUseful(2, AnalysisTypeType.Static3D, solver)
        PlaneElementsUseful(2, AnalysisTypeType.Eigen3D, solver)
        PlaneElementsUseful(2, AnalysisTypeType.DynResp3D, solver)
        SolidElementsUseful(0, AnalysisTypeType.HelmholtzAcoustic3D, solver)

        ' Ply entries. Code 13 is useful for the two thermal types and DCCurrent3D. Codes 14 and
        ' 15 are useful for Static3D, Eigen3D and DynResp3D and ignored for those three other
        ' types. Other analysis types have no ply key for 14 or 15, so Allowed returns False
        ' there.
        PlyUseful(13, AnalysisTypeType.ThermalSteady3D, solver)
        PlyUseful(13, AnalysisTypeType.ThermalTransient3D, solver)
        PlyUseful(13, AnalysisTypeType.DCCurrent3D, solver)
        PlyUseful(14, AnalysisTypeType.Static3D, solver)
        PlyUseful(14, AnalysisTypeType.Eigen3D, solver)
        PlyUseful(14, AnalysisTypeType.DynResp3D, solver)
        PlyIgnored(14, AnalysisTypeType.ThermalSteady3D, solver)
        PlyIgnored(14, AnalysisTypeType.ThermalTransient3D, solver)
        PlyIgnored(14, AnalysisTypeType.DCCurrent3D, solver)

        PlyUseful(15, AnalysisTypeType.Static3D, solver)
        PlyUseful(15, AnalysisTypeType.Eigen3D, solver)
        PlyUseful(15, AnalysisTypeType.DynResp3D, solver)
        PlyIgnored(15, AnalysisTypeType.ThermalSteady3D, solver)
        PlyIgnored(15, AnalysisTypeType.ThermalTransient3D, solver)
        PlyIgnored(15, AnalysisTypeType.DCCurrent3D, solver)

        ' Line code 14 for MinCode exists only with the 2D beam flags. Codes 17, on LINE2 only,
        ' and 19, ignored on both line shapes, do not depend on those flags.
        If CommonCode.Allow2DBeamAndTruss And My.Settings.BeamTruss2D Then
            LineElementsUseful(14, AnalysisTypeType.MinCode, solver)
        End If
        ShapeElementsUseful(17, AnalysisTypeType.MinCode, solver, ShapeType.LINE2)
        LineElementsIgnored(19, AnalysisTypeType.MinCode, solver)
        PlaneElementsUseful(14, AnalysisTypeType.MinCode, solver)
        PlaneElementsUseful(15, AnalysisTypeType.MinCode, solver)

        PlaneElementsUseful(14, AnalysisTypeType.StaticAxi, solver)

        LineElementsUseful(14, AnalysisTypeType.Static3D, solver)
        ShapeElementsUseful(17, AnalysisTypeType.Static3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(18, AnalysisTypeType.Static3D, solver, ShapeType.LINE2)
        LineElementsIgnored(19, AnalysisTypeType.Static3D, solver)

        ShapeElementsUseful(22, AnalysisTypeType.Static3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(23, AnalysisTypeType.Static3D, solver, ShapeType.LINE2)

        PlaneElementsUseful(14, AnalysisTypeType.Static3D, solver)
        PlaneElementsUseful(15, AnalysisTypeType.Static3D, solver)

        ' The thermal loop below also registers solid 13 but leaves Static3D out of its list, so
        ' no key repeats.
        SolidElementsUseful(13, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(14, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(15, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(16, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(21, AnalysisTypeType.Static3D, solver)

        ' Eigen3D takes 14, 15, 17 and 18, but not 19, 22, 23 or solid 13, 16 and 21. Those have
        ' no Eigen3D key, so they are not allowed there.
        LineElementsUseful(14, AnalysisTypeType.Eigen3D, solver)
        ShapeElementsUseful(17, AnalysisTypeType.Eigen3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(18, AnalysisTypeType.Eigen3D, solver, ShapeType.LINE2)

        PlaneElementsUseful(14, AnalysisTypeType.Eigen3D, solver)
        PlaneElementsUseful(15, AnalysisTypeType.Eigen3D, solver)

        SolidElementsUseful(14, AnalysisTypeType.Eigen3D, solver)
        SolidElementsUseful(15, AnalysisTypeType.Eigen3D, solver)

        ' DynResp2D line code 14 depends on the 2D beam flags; 17 and 19 on LINE2 do not. Here 19
        ' is useful, whereas in MinCode and Static3D it is stored as ignored.
        If CommonCode.Allow2DBeamAndTruss And My.Settings.BeamTruss2D Then
            LineElementsUseful(14, AnalysisTypeType.DynResp2D, solver)
        End If
        ShapeElementsUseful(17, AnalysisTypeType.DynResp2D, solver, ShapeType.LINE2)
        ShapeElementsUseful(19, AnalysisTypeType.DynResp2D, solver, ShapeType.LINE2)

        PlaneElementsUseful(14, AnalysisTypeType.DynResp2D, solver)

        PlaneElementsUseful(14, AnalysisTypeType.DynRespAxi, solver)

        ' Among the Internal 3D types, DynResp3D is the only one where 17, 18 and 19 on LINE2 are
        ' all useful.
        LineElementsUseful(14, AnalysisTypeType.DynResp3D, solver)
        ShapeElementsUseful(17, AnalysisTypeType.DynResp3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(18, AnalysisTypeType.DynResp3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(19, AnalysisTypeType.DynResp3D, solver, ShapeType.LINE2)

        PlaneElementsUseful(14, AnalysisTypeType.DynResp3D, solver)
        PlaneElementsUseful(15, AnalysisTypeType.DynResp3D, solver)

        SolidElementsUseful(14, AnalysisTypeType.DynResp3D, solver)
        SolidElementsUseful(15, AnalysisTypeType.DynResp3D, solver)

        ' The two thermal types and DCCurrent3D make 13 the useful code on every family and store
        ' 14, 15, 16 and 21 as ignored. Line shapes get an ignored entry only for 14, so 15 on a
        ' line element is not allowed here.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.DCCurrent3D}
            LineElementsUseful(13, analysisType, solver)
            LineElementsIgnored(14, analysisType, solver)
            PlaneElementsUseful(13, analysisType, solver)
            PlaneElementsIgnored(14, analysisType, solver)
            PlaneElementsIgnored(15, analysisType, solver)
            SolidElementsUseful(13, analysisType, solver)
            SolidElementsIgnored(14, analysisType, solver)
            SolidElementsIgnored(15, analysisType, solver)
            SolidElementsIgnored(16, analysisType, solver)
            SolidElementsIgnored(21, analysisType, solver)
        Next

        PlaneElementsUseful(14, AnalysisTypeType.HelmholtzAcoustic2D, solver)

        SolidElementsUseful(14, AnalysisTypeType.HelmholtzAcoustic3D, solver)

        ' Buckling3D ignores 19 and matches Static3D except that 22, 23 and solid 13, 16 and 21
        ' have no key.
        LineElementsIgnored(19, AnalysisTypeType.Buckling3D, solver)
        LineElementsUseful(14, AnalysisTypeType.Buckling3D, solver)
        ShapeElementsUseful(17, AnalysisTypeType.Buckling3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(18, AnalysisTypeType.Buckling3D, solver, ShapeType.LINE2)
        PlaneElementsUseful(14, AnalysisTypeType.Buckling3D, solver)
        PlaneElementsUseful(15, AnalysisTypeType.Buckling3D, solver)
        SolidElementsUseful(14, AnalysisTypeType.Buckling3D, solver)
        SolidElementsUseful(15, AnalysisTypeType.Buckling3D, solver)

        LineElementsUseful(14, AnalysisTypeType.Nonlinear3D, solver)
        ShapeElementsUseful(17, AnalysisTypeType.Nonlinear3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(22, AnalysisTypeType.Nonlinear3D, solver, ShapeType.LINE2)
        PlaneElementsUseful(14, AnalysisTypeType.Nonlinear3D, solver)
        SolidElementsUseful(14, AnalysisTypeType.Nonlinear3D, solver)

        ' Codes 26 and 27 are both useful on every family for the static, buckling, nonlinear and
        ' acoustic types.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D}
            PlyUseful(26, analysisType, solver)
            LineElementsUseful(26, analysisType, solver)
            PlaneElementsUseful(26, analysisType, solver)
            SolidElementsUseful(26, analysisType, solver)

            PlyUseful(27, analysisType, solver)
            LineElementsUseful(27, analysisType, solver)
            PlaneElementsUseful(27, analysisType, solver)
            SolidElementsUseful(27, analysisType, solver)
        Next

        ' Eigen3D and the dynamic types take 26 on lines only, so 26 on ply, plane or solid has no
        ' key there. The next loop adds 27 on every family and includes ThermalTransient3D, which
        ' gets no 26 entry at all.
        For Each analysisType In {AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D}
            LineElementsUseful(26, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(27, analysisType, solver)
            LineElementsUseful(27, analysisType, solver)
            PlaneElementsUseful(27, analysisType, solver)
            SolidElementsUseful(27, analysisType, solver)
        Next

        ' Steady thermal and DCCurrent3D reverse the pattern: 26 is useful and 27 is stored
        ' ignored on every family.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.DCCurrent3D}
            PlyUseful(26, analysisType, solver)
            LineElementsUseful(26, analysisType, solver)
            PlaneElementsUseful(26, analysisType, solver)
            SolidElementsUseful(26, analysisType, solver)
            PlyIgnored(27, analysisType, solver)
            LineElementsIgnored(27, analysisType, solver)
            PlaneElementsIgnored(27, analysisType, solver)
            SolidElementsIgnored(27, analysisType, solver)
        Next

        ' Code 29 is useful on all families for all fourteen types in this list.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.ThermalSteady3D,
                AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.DCCurrent3D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D,
                AnalysisTypeType.Buckling3D}
            PlyUseful(29, analysisType, solver)
            LineElementsUseful(29, analysisType, solver)
            PlaneElementsUseful(29, analysisType, solver)
            SolidElementsUseful(29, analysisType, solver)
        Next

        ' In the thermal types 36, 37 and 38 are useful, but line shapes get only 36 and 37. Code
        ' 38 on LINE2 or LINE3 is therefore not allowed.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(36, analysisType, solver)
            PlyUseful(38, analysisType, solver)
            PlyUseful(37, analysisType, solver)
            LineElementsUseful(36, analysisType, solver)
            LineElementsUseful(37, analysisType, solver)
            PlaneElementsUseful(36, analysisType, solver)
            PlaneElementsUseful(38, analysisType, solver)
            PlaneElementsUseful(37, analysisType, solver)
            SolidElementsUseful(36, analysisType, solver)
            SolidElementsUseful(38, analysisType, solver)
            SolidElementsUseful(37, analysisType, solver)
        Next

        ' The other Internal types make 35 useful and store 36 to 38 as ignored, again with no
        ' line entry for 38. Example: Allowed(38, Static3D, Internal, LINE2, False, False) finds
        ' no key and returns False, while the same call with TET4 finds an ignored entry and
        ' returns True.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.DCCurrent3D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D}
            PlyUseful(35, analysisType, solver)
            PlyIgnored(36, analysisType, solver)
            PlyIgnored(38, analysisType, solver)
            PlyIgnored(37, analysisType, solver)
            LineElementsUseful(35, analysisType, solver)
            LineElementsIgnored(36, analysisType, solver)
            LineElementsIgnored(37, analysisType, solver)
            PlaneElementsUseful(35, analysisType, solver)
            PlaneElementsIgnored(36, analysisType, solver)
            PlaneElementsIgnored(38, analysisType, solver)
            PlaneElementsIgnored(37, analysisType, solver)
            SolidElementsUseful(35, analysisType, solver)
            SolidElementsIgnored(36, analysisType, solver)
            SolidElementsIgnored(38, analysisType, solver)
            SolidElementsIgnored(37, analysisType, solver)
        Next

        ' MinCode gets 39 on ply, line and plane only. Static3D adds solid 39 and the solid-only
        ' codes 40, 41 and 43.
        PlyUseful(39, AnalysisTypeType.MinCode, solver)
        LineElementsUseful(39, AnalysisTypeType.MinCode, solver)
        PlaneElementsUseful(39, AnalysisTypeType.MinCode, solver)

        PlyUseful(39, AnalysisTypeType.Static3D, solver)
        LineElementsUseful(39, AnalysisTypeType.Static3D, solver)
        PlaneElementsUseful(39, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(39, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(40, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(41, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(43, AnalysisTypeType.Static3D, solver)

        ' DCCurrent3D is the only Internal type with 40, 41 and 42 useful. Its line entries are
        ' 40, 44 and 42, not 41.
        PlyUseful(40, AnalysisTypeType.DCCurrent3D, solver)
        PlyUseful(41, AnalysisTypeType.DCCurrent3D, solver)
        PlyUseful(42, AnalysisTypeType.DCCurrent3D, solver)
        LineElementsUseful(40, AnalysisTypeType.DCCurrent3D, solver)
        LineElementsUseful(44, AnalysisTypeType.DCCurrent3D, solver)
        LineElementsUseful(42, AnalysisTypeType.DCCurrent3D, solver)
        PlaneElementsUseful(40, AnalysisTypeType.DCCurrent3D, solver)
        PlaneElementsUseful(41, AnalysisTypeType.DCCurrent3D, solver)
        PlaneElementsUseful(42, AnalysisTypeType.DCCurrent3D, solver)
        SolidElementsUseful(40, AnalysisTypeType.DCCurrent3D, solver)
        SolidElementsUseful(41, AnalysisTypeType.DCCurrent3D, solver)
        SolidElementsUseful(42, AnalysisTypeType.DCCurrent3D, solver)

        ' The remaining types keep 39 and ignore 40 to 44, with line shapes ignoring only 40, 44
        ' and 42. Static3D and DCCurrent3D already hold 39 keys, and repeating them here would
        ' make CheckAndSet throw. MinCode gets no ignored entries, so 40 to 44 are simply not
        ' allowed for it.
        For Each analysisType In {AnalysisTypeType.StaticAxi, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D}
            PlyUseful(39, analysisType, solver)
            PlyIgnored(40, analysisType, solver)
            PlyIgnored(41, analysisType, solver)
            PlyIgnored(43, analysisType, solver)
            PlyIgnored(44, analysisType, solver)
            PlyIgnored(42, analysisType, solver)
            LineElementsUseful(39, analysisType, solver)
            LineElementsIgnored(40, analysisType, solver)
            LineElementsIgnored(44, analysisType, solver)
            LineElementsIgnored(42, analysisType, solver)
            PlaneElementsUseful(39, analysisType, solver)
            PlaneElementsIgnored(40, analysisType, solver)
            PlaneElementsIgnored(41, analysisType, solver)
            PlaneElementsIgnored(43, analysisType, solver)
            PlaneElementsIgnored(44, analysisType, solver)
            PlaneElementsIgnored(42, analysisType, solver)
            SolidElementsUseful(39, analysisType, solver)
            SolidElementsIgnored(40, analysisType, solver)
            SolidElementsIgnored(41, analysisType, solver)
            SolidElementsIgnored(43, analysisType, solver)
            SolidElementsIgnored(44, analysisType, solver)
            SolidElementsIgnored(42, analysisType, solver)
        Next

        ' Code 45 is useful everywhere, while 46 and 47 vary. These three 3D types take 46 on ply,
        ' plane and solid, and 47 on ply and plane.
        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Nonlinear3D}
            PlyUseful(45, analysisType, solver)
            PlyUseful(46, analysisType, solver)
            PlyUseful(47, analysisType, solver)
            LineElementsUseful(45, analysisType, solver)
            PlaneElementsUseful(45, analysisType, solver)
            PlaneElementsUseful(46, analysisType, solver)
            PlaneElementsUseful(47, analysisType, solver)
            SolidElementsUseful(45, analysisType, solver)
            SolidElementsUseful(46, analysisType, solver)
        Next

        ' MinCode, the axisymmetric types and DynResp2D take 45 plus plane 46 only. Other uses of
        ' 46, and all of 47, have no key for them.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi}
            PlyUseful(45, analysisType, solver)
            LineElementsUseful(45, analysisType, solver)
            PlaneElementsUseful(45, analysisType, solver)
            PlaneElementsUseful(46, analysisType, solver)
            SolidElementsUseful(45, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.Eigen3D, AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.DCCurrent3D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.Buckling3D}
            PlyUseful(45, analysisType, solver)
            PlyIgnored(46, analysisType, solver)
            PlyIgnored(47, analysisType, solver)
            LineElementsUseful(45, analysisType, solver)
            LineElementsIgnored(47, analysisType, solver)
            PlaneElementsUseful(45, analysisType, solver)
            PlaneElementsIgnored(46, analysisType, solver)
            PlaneElementsIgnored(47, analysisType, solver)
            SolidElementsUseful(45, analysisType, solver)
            SolidElementsIgnored(46, analysisType, solver)
            SolidElementsIgnored(47, analysisType, solver)
        Next

        ' Static3D gets 48 on all families plus the solid-only codes 49 and 50. The next loop
        ' covers the other thirteen types and leaves Static3D out, since repeating it would throw.
        PlyUseful(48, AnalysisTypeType.Static3D, solver)
        LineElementsUseful(48, AnalysisTypeType.Static3D, solver)
        PlaneElementsUseful(48, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(48, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(49, AnalysisTypeType.Static3D, solver)
        SolidElementsUseful(50, AnalysisTypeType.Static3D, solver)

        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.DCCurrent3D,
                 AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D}
            PlyUseful(48, analysisType, solver)
            LineElementsUseful(48, analysisType, solver)
            PlaneElementsUseful(48, analysisType, solver)
            SolidElementsUseful(48, analysisType, solver)
        Next

        ' Codes 51 and 53 are useful on every family for all fourteen Internal types.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D,
                 AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D,
                AnalysisTypeType.Nonlinear3D, AnalysisTypeType.Eigen3D,
                AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.DCCurrent3D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.Buckling3D}
            PlyUseful(51, analysisType, solver)
            LineElementsUseful(51, analysisType, solver)
            PlaneElementsUseful(51, analysisType, solver)
            SolidElementsUseful(51, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.DCCurrent3D,
                AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.Buckling3D}
            PlyUseful(53, analysisType, solver)
            LineElementsUseful(53, analysisType, solver)
            PlaneElementsUseful(53, analysisType, solver)
            SolidElementsUseful(53, analysisType, solver)
        Next


    End Sub

    ''' <summary>
    ''' Registers the CCX combinations, all keyed by SolverType.CCX. NonlinearDynResp3D joins the 3D
    ''' lists, while DCCurrent3D and the acoustic types have no CCX keys. For the thermal types,
    ''' line materials are mostly registered on LINE3 alone through ShapeElementsUseful, and the
    ''' closing 51, 52 and 53 loops give them both line shapes.
    ''' </summary>
    Private Shared Sub InitializeCCX()
        Const solver = SolverType.CCX
        ' Code 0 is a useful ply for every analysis code from MinCode through 16, as for Internal.
        Dim analysisType = AnalysisTypeType.MinCode
        Do
            PlyUseful(0, analysisType, solver)
            analysisType += 1
        Loop While analysisType <= 16

        LineElementsUseful(0, AnalysisTypeType.MinCode, solver)
        PlaneElementsUseful(1, AnalysisTypeType.MinCode, solver)

        PlaneElementsUseful(0, AnalysisTypeType.StaticAxi, solver)

        ' Line materials are set key by key rather than through LineElementsUseful. Code 0 is on
        ' LINE2 for both truss values. Codes 3 to 7 and 12 are truss-only on LINE2 and LINE3, code
        ' 8 is on both shapes either way, and 9 to 11 are truss-only on LINE2 but either way on
        ' LINE3. The five-argument constructor leaves Ply False. Non-truss LINE2 for 3 to 7 and 9
        ' to 11 comes only from the ExtraCCXBeamSection shortcut.
        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.NonlinearDynResp3D}
            CheckAndSet(New CompoundKey(0, analysisType, ShapeType.LINE2, solver, False), True)
            CheckAndSet(New CompoundKey(0, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(3, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(3, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(4, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(4, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(5, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(5, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(6, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(6, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(7, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(7, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(8, analysisType, ShapeType.LINE2, solver, False), True)
            CheckAndSet(New CompoundKey(8, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(8, analysisType, ShapeType.LINE3, solver, False), True)
            CheckAndSet(New CompoundKey(8, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(9, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(9, analysisType, ShapeType.LINE3, solver, False), True)
            CheckAndSet(New CompoundKey(9, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(10, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(10, analysisType, ShapeType.LINE3, solver, False), True)
            CheckAndSet(New CompoundKey(10, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(11, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(11, analysisType, ShapeType.LINE3, solver, False), True)
            CheckAndSet(New CompoundKey(11, analysisType, ShapeType.LINE3, solver, True), True)
            CheckAndSet(New CompoundKey(12, analysisType, ShapeType.LINE2, solver, True), True)
            CheckAndSet(New CompoundKey(12, analysisType, ShapeType.LINE3, solver, True), True)
            PlaneElementsUseful(1, analysisType, solver)
            ' Code 2 is set only on TRI6 and QUAD8, so Useful's placeholder rule applies to those
            ' shapes and not to TRI3 or QUAD4.
            ShapeElementsUseful(2, analysisType, solver, ShapeType.TRI6)
            ShapeElementsUseful(2, analysisType, solver, ShapeType.QUAD8)
            SolidElementsUseful(0, analysisType, solver)
            SolidElementsIgnored(1, analysisType, solver)
            SolidElementsIgnored(3, analysisType, solver)
            SolidElementsIgnored(4, analysisType, solver)
            SolidElementsIgnored(5, analysisType, solver)
            SolidElementsIgnored(6, analysisType, solver)
            SolidElementsIgnored(7, analysisType, solver)
            SolidElementsIgnored(8, analysisType, solver)
            SolidElementsIgnored(9, analysisType, solver)
            SolidElementsIgnored(10, analysisType, solver)
            SolidElementsIgnored(11, analysisType, solver)
            SolidElementsIgnored(12, analysisType, solver)
        Next

        ' DynResp2D and DynRespAxi take the same codes that MinCode and StaticAxi got above.
        LineElementsUseful(0, AnalysisTypeType.DynResp2D, solver)
        PlaneElementsUseful(1, AnalysisTypeType.DynResp2D, solver)
        PlaneElementsUseful(0, AnalysisTypeType.DynRespAxi, solver)

        ' The thermal types register code 0 on LINE3 only, so a LINE2 thermal element with code 0
        ' is not allowed. Solid code 1 is stored ignored.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            ShapeElementsUseful(0, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(1, analysisType, solver)
            SolidElementsUseful(0, analysisType, solver)
            SolidElementsIgnored(1, analysisType, solver)
        Next

        ' Code 19 is ignored for these four types but useful on LINE2 for DynResp2D, DynResp3D and
        ' NonlinearDynResp3D. Eigen3D has no 19 key.
        LineElementsIgnored(19, AnalysisTypeType.MinCode, solver)
        LineElementsIgnored(19, AnalysisTypeType.Static3D, solver)
        LineElementsIgnored(19, AnalysisTypeType.Nonlinear3D, solver)
        LineElementsIgnored(19, AnalysisTypeType.Buckling3D, solver)

        ' MinCode and DynResp2D take plane 14 and 15 and LINE2 17. The axisymmetric types take
        ' only plane 14.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.DynResp2D}
            PlaneElementsUseful(14, analysisType, solver)
            PlaneElementsUseful(15, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.DynResp2D}
            ShapeElementsUseful(17, analysisType, solver, ShapeType.LINE2)
        Next


        ShapeElementsUseful(19, AnalysisTypeType.DynResp2D, solver, ShapeType.LINE2)

        For Each analysisType In {AnalysisTypeType.StaticAxi, AnalysisTypeType.DynRespAxi}
            PlaneElementsUseful(14, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(14, analysisType, solver)
            PlyUseful(15, analysisType, solver)
            LineElementsUseful(14, analysisType, solver)
            ShapeElementsUseful(17, analysisType, solver, ShapeType.LINE2)
            ShapeElementsUseful(18, analysisType, solver, ShapeType.LINE2)
            PlaneElementsUseful(14, analysisType, solver)
            PlaneElementsUseful(15, analysisType, solver)
            SolidElementsUseful(14, analysisType, solver)
            SolidElementsUseful(15, analysisType, solver)
            SolidElementsUseful(16, analysisType, solver)
            SolidElementsUseful(21, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.DynResp3D, AnalysisTypeType.NonlinearDynResp3D}
            ShapeElementsUseful(19, analysisType, solver, ShapeType.LINE2)
        Next

        For Each analysisType In {AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D}
            ShapeElementsUseful(23, analysisType, solver, ShapeType.LINE2)
            LineElementsUseful(24, analysisType, solver)
            LineElementsUseful(25, analysisType, solver)
            PlaneElementsUseful(24, analysisType, solver)
            PlaneElementsUseful(25, analysisType, solver)
            SolidElementsUseful(24, analysisType, solver)
            SolidElementsUseful(25, analysisType, solver)
        Next

        ' In the thermal types 13 is useful, on LINE3 for lines. Codes 14, 15, 16, 21, 24 and 25
        ' are ignored where registered. None of them has a line entry, so Allowed rejects them on
        ' line shapes.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(13, analysisType, solver)
            PlyIgnored(14, analysisType, solver)
            PlyIgnored(15, analysisType, solver)
            ShapeElementsUseful(13, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(13, analysisType, solver)
            PlaneElementsIgnored(14, analysisType, solver)
            PlaneElementsIgnored(15, analysisType, solver)
            PlaneElementsIgnored(24, analysisType, solver)
            PlaneElementsIgnored(25, analysisType, solver)
            SolidElementsUseful(13, analysisType, solver)
            SolidElementsIgnored(14, analysisType, solver)
            SolidElementsIgnored(15, analysisType, solver)
            SolidElementsIgnored(16, analysisType, solver)
            SolidElementsIgnored(21, analysisType, solver)
            SolidElementsIgnored(24, analysisType, solver)
            SolidElementsIgnored(25, analysisType, solver)
        Next

        ' Codes 26 and 27 are both useful on every family for the static, buckling and nonlinear
        ' types.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D}
            PlyUseful(26, analysisType, solver)
            LineElementsUseful(26, analysisType, solver)
            PlaneElementsUseful(26, analysisType, solver)
            SolidElementsUseful(26, analysisType, solver)
            PlyUseful(27, analysisType, solver)
            LineElementsUseful(27, analysisType, solver)
            PlaneElementsUseful(27, analysisType, solver)
            SolidElementsUseful(27, analysisType, solver)
        Next

        ' Eigen3D and the dynamic types take 26 on LINE2 only and 27 on every family. Code 26 on
        ' LINE3, plane or solid has no key here.
        For Each analysisType In {AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(27, analysisType, solver)
            ShapeElementsUseful(26, analysisType, solver, ShapeType.LINE2)
            LineElementsUseful(27, analysisType, solver)
            PlaneElementsUseful(27, analysisType, solver)
            SolidElementsUseful(27, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.ThermalTransient3D}
            PlyUseful(27, analysisType, solver)
            ShapeElementsUseful(26, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(27, analysisType, solver)
            SolidElementsUseful(27, analysisType, solver)
        Next

        ' Steady thermal makes 26 useful on ply, LINE3, plane and solid, and stores 27 as ignored
        ' on ply, plane and solid.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D}
            PlyUseful(26, analysisType, solver)
            ShapeElementsUseful(26, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(26, analysisType, solver)
            SolidElementsUseful(26, analysisType, solver)
            PlyIgnored(27, analysisType, solver)
            PlaneElementsIgnored(27, analysisType, solver)
            SolidElementsIgnored(27, analysisType, solver)
        Next

        ' Code 29 is useful everywhere for the ten non-thermal types. A thermal loop further down
        ' adds it with line shapes limited to LINE3.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D}
            PlyUseful(29, analysisType, solver)
            LineElementsUseful(29, analysisType, solver)
            PlaneElementsUseful(29, analysisType, solver)
            SolidElementsUseful(29, analysisType, solver)
        Next

        ' Codes 30 to 34 are useful only for the nonlinear types. The thermal types store them
        ' ignored on plane and solid shapes, and every other type has no key for them.
        For Each analysisType In {AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D}
            LineElementsUseful(30, analysisType, solver)
            LineElementsUseful(31, analysisType, solver)
            LineElementsUseful(32, analysisType, solver)
            LineElementsUseful(33, analysisType, solver)
            LineElementsUseful(34, analysisType, solver)
            PlaneElementsUseful(30, analysisType, solver)
            PlaneElementsUseful(31, analysisType, solver)
            PlaneElementsUseful(32, analysisType, solver)
            PlaneElementsUseful(33, analysisType, solver)
            PlaneElementsUseful(34, analysisType, solver)
            SolidElementsUseful(30, analysisType, solver)
            SolidElementsUseful(31, analysisType, solver)
            SolidElementsUseful(32, analysisType, solver)
            SolidElementsUseful(33, analysisType, solver)
            SolidElementsUseful(34, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(29, analysisType, solver)
            ShapeElementsUseful(29, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(29, analysisType, solver)
            PlaneElementsIgnored(30, analysisType, solver)
            PlaneElementsIgnored(31, analysisType, solver)
            PlaneElementsIgnored(32, analysisType, solver)
            PlaneElementsIgnored(33, analysisType, solver)
            PlaneElementsIgnored(34, analysisType, solver)
            SolidElementsUseful(29, analysisType, solver)
            SolidElementsIgnored(30, analysisType, solver)
            SolidElementsIgnored(31, analysisType, solver)
            SolidElementsIgnored(32, analysisType, solver)
            SolidElementsIgnored(33, analysisType, solver)
            SolidElementsIgnored(34, analysisType, solver)
        Next

        ' Thermal 36 to 38 are useful on ply, plane and solid, while line shapes get only 36 and
        ' only on LINE3.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(36, analysisType, solver)
            PlyUseful(38, analysisType, solver)
            PlyUseful(37, analysisType, solver)
            ShapeElementsUseful(36, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(36, analysisType, solver)
            PlaneElementsUseful(38, analysisType, solver)
            PlaneElementsUseful(37, analysisType, solver)
            SolidElementsUseful(36, analysisType, solver)
            SolidElementsUseful(38, analysisType, solver)
            SolidElementsUseful(37, analysisType, solver)
        Next

        ' The non-thermal types make 35 useful and store 36 to 38 as ignored, with no line key for
        ' 38.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(35, analysisType, solver)
            PlyIgnored(36, analysisType, solver)
            PlyIgnored(38, analysisType, solver)
            PlyIgnored(37, analysisType, solver)
            LineElementsUseful(35, analysisType, solver)
            LineElementsIgnored(36, analysisType, solver)
            LineElementsIgnored(37, analysisType, solver)
            PlaneElementsUseful(35, analysisType, solver)
            PlaneElementsIgnored(36, analysisType, solver)
            PlaneElementsIgnored(38, analysisType, solver)
            PlaneElementsIgnored(37, analysisType, solver)
            SolidElementsUseful(35, analysisType, solver)
            SolidElementsIgnored(36, analysisType, solver)
            SolidElementsIgnored(38, analysisType, solver)
            SolidElementsIgnored(37, analysisType, solver)
        Next

        ' Code 39 is useful with 40 to 43 ignored, and 48 is useful with solid 49 and 50 ignored.
        ' Line shapes ignore 40, 42 and 44. Code 44 appears only on lines, and 41 and 43 never do.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.Static3D, AnalysisTypeType.StaticAxi, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D,
                AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(39, analysisType, solver)
            PlyIgnored(40, analysisType, solver)
            PlyIgnored(42, analysisType, solver)
            PlyIgnored(41, analysisType, solver)
            PlyIgnored(43, analysisType, solver)
            LineElementsUseful(39, analysisType, solver)
            LineElementsIgnored(40, analysisType, solver)
            LineElementsIgnored(42, analysisType, solver)
            LineElementsIgnored(44, analysisType, solver)
            PlaneElementsUseful(39, analysisType, solver)
            PlaneElementsIgnored(40, analysisType, solver)
            PlaneElementsIgnored(42, analysisType, solver)
            PlaneElementsIgnored(41, analysisType, solver)
            PlaneElementsIgnored(43, analysisType, solver)
            SolidElementsUseful(39, analysisType, solver)
            SolidElementsIgnored(40, analysisType, solver)
            SolidElementsIgnored(42, analysisType, solver)
            SolidElementsIgnored(41, analysisType, solver)
            SolidElementsIgnored(43, analysisType, solver)
            PlyUseful(48, analysisType, solver)
            LineElementsUseful(48, analysisType, solver)
            PlaneElementsUseful(48, analysisType, solver)
            SolidElementsUseful(48, analysisType, solver)
            SolidElementsIgnored(49, analysisType, solver)
            SolidElementsIgnored(50, analysisType, solver)
        Next

        ' Thermal form of the block above: line codes 39 and 48 are registered only on LINE3, and
        ' no line ignores are stored.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(39, analysisType, solver)
            PlyIgnored(40, analysisType, solver)
            PlyIgnored(42, analysisType, solver)
            PlyIgnored(41, analysisType, solver)
            PlyIgnored(43, analysisType, solver)
            ShapeElementsUseful(39, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(39, analysisType, solver)
            PlaneElementsIgnored(40, analysisType, solver)
            PlaneElementsIgnored(42, analysisType, solver)
            PlaneElementsIgnored(41, analysisType, solver)
            PlaneElementsIgnored(43, analysisType, solver)
            SolidElementsUseful(39, analysisType, solver)
            SolidElementsIgnored(40, analysisType, solver)
            SolidElementsIgnored(42, analysisType, solver)
            SolidElementsIgnored(41, analysisType, solver)
            SolidElementsIgnored(43, analysisType, solver)
            PlyUseful(48, analysisType, solver)
            ShapeElementsUseful(48, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(48, analysisType, solver)
            SolidElementsUseful(48, analysisType, solver)
            SolidElementsIgnored(49, analysisType, solver)
            SolidElementsIgnored(50, analysisType, solver)
        Next

        ' Code 45 is useful for these eight types; 46 and 47 have no keys for them.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.Static3D, AnalysisTypeType.StaticAxi, AnalysisTypeType.DynResp2D,
                AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(45, analysisType, solver)
            LineElementsUseful(45, analysisType, solver)
            PlaneElementsUseful(45, analysisType, solver)
            SolidElementsUseful(45, analysisType, solver)
        Next

        ' Eigen3D and Buckling3D store 46 and 47 as ignored on every family.
        For Each analysisType In {AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D}
            PlyUseful(45, analysisType, solver)
            PlyIgnored(46, analysisType, solver)
            PlyIgnored(47, analysisType, solver)
            LineElementsUseful(45, analysisType, solver)
            LineElementsIgnored(46, analysisType, solver)
            LineElementsIgnored(47, analysisType, solver)
            PlaneElementsUseful(45, analysisType, solver)
            PlaneElementsIgnored(46, analysisType, solver)
            PlaneElementsIgnored(47, analysisType, solver)
            SolidElementsUseful(45, analysisType, solver)
            SolidElementsIgnored(46, analysisType, solver)
            SolidElementsIgnored(47, analysisType, solver)
        Next

        ' In the thermal types, 45 is useful on LINE3 only for lines, and 46 and 47 have no line
        ' entry.
        For Each analysisType In {AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(45, analysisType, solver)
            PlyIgnored(46, analysisType, solver)
            PlyIgnored(47, analysisType, solver)
            ShapeElementsUseful(45, analysisType, solver, ShapeType.LINE3)
            PlaneElementsUseful(45, analysisType, solver)
            PlaneElementsIgnored(46, analysisType, solver)
            PlaneElementsIgnored(47, analysisType, solver)
            SolidElementsUseful(45, analysisType, solver)
            SolidElementsIgnored(46, analysisType, solver)
            SolidElementsIgnored(47, analysisType, solver)
        Next

        ' Codes 51 and 52 are useful on every family for all twelve CCX types, with 52 having no
        ' ply key. Here the thermal types get both LINE2 and LINE3.
        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.DynResp2D,
                 AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D,
                 AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(51, analysisType, solver)
            LineElementsUseful(51, analysisType, solver)
            PlaneElementsUseful(51, analysisType, solver)
            SolidElementsUseful(51, analysisType, solver)
            LineElementsUseful(52, analysisType, solver)
            PlaneElementsUseful(52, analysisType, solver)
            SolidElementsUseful(52, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.DynResp2D,
                 AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D,
                 AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D}
            PlyUseful(53, analysisType, solver)
            LineElementsUseful(53, analysisType, solver)
            PlaneElementsUseful(53, analysisType, solver)
            SolidElementsUseful(53, analysisType, solver)
        Next

    End Sub

    ''' <summary>
    ''' Registers Radioss keys, all for NonlinearDynResp3D. For any other analysis type the table
    ''' holds no Radioss key and neither shortcut in Useful applies, so Allowed and Useful return
    ''' False.
    ''' </summary>
    Private Shared Sub InitializeRadioss()
        Const solver = SolverType.Radioss

        ' Code 0 is on ply, line and solid, codes 1 and 2 on planes, and codes 3 to 12 on lines.
        ' Code 2 here feeds Useful's placeholder rule.
        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(0, analysisType, solver)
            LineElementsUseful(0, analysisType, solver)
            PlaneElementsUseful(1, analysisType, solver)
            PlaneElementsUseful(2, analysisType, solver)
            SolidElementsUseful(0, analysisType, solver)
            LineElementsUseful(3, analysisType, solver)
            LineElementsUseful(4, analysisType, solver)
            LineElementsUseful(5, analysisType, solver)
            LineElementsUseful(6, analysisType, solver)
            LineElementsUseful(7, analysisType, solver)
            LineElementsUseful(8, analysisType, solver)
            LineElementsUseful(9, analysisType, solver)
            LineElementsUseful(10, analysisType, solver)
            LineElementsUseful(11, analysisType, solver)
            LineElementsUseful(12, analysisType, solver)
        Next

        ' Codes 13 and 14 are on all three element families, 14 and 15 are plies, and 17, 18 and
        ' 19 are on LINE2. Code 15 has no element key.
        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            LineElementsUseful(13, analysisType, solver)
            PlaneElementsUseful(13, analysisType, solver)
            SolidElementsUseful(13, analysisType, solver)
            PlyUseful(14, analysisType, solver)
            LineElementsUseful(14, analysisType, solver)
            PlaneElementsUseful(14, analysisType, solver)
            SolidElementsUseful(14, analysisType, solver)
            PlyUseful(15, analysisType, solver)
            ShapeElementsUseful(17, analysisType, solver, ShapeType.LINE2)
            ShapeElementsUseful(19, analysisType, solver, ShapeType.LINE2)
            ShapeElementsUseful(18, analysisType, solver, ShapeType.LINE2)
        Next

        ' Code 26 is on elements only, 27 everywhere, and 28 on lines alone.
        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            LineElementsUseful(26, analysisType, solver)
            PlaneElementsUseful(26, analysisType, solver)
            SolidElementsUseful(26, analysisType, solver)
            PlyUseful(27, analysisType, solver)
            LineElementsUseful(27, analysisType, solver)
            PlaneElementsUseful(27, analysisType, solver)
            SolidElementsUseful(27, analysisType, solver)
            LineElementsUseful(28, analysisType, solver)
        Next

        ' Code 29 is everywhere, while 30 and 31 are on plane and solid shapes only.
        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(29, analysisType, solver)
            LineElementsUseful(29, analysisType, solver)
            PlaneElementsUseful(29, analysisType, solver)
            SolidElementsUseful(29, analysisType, solver)
            PlaneElementsUseful(30, analysisType, solver)
            SolidElementsUseful(30, analysisType, solver)
            PlaneElementsUseful(31, analysisType, solver)
            SolidElementsUseful(31, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(35, analysisType, solver)
            LineElementsUseful(35, analysisType, solver)
            PlaneElementsUseful(35, analysisType, solver)
            SolidElementsUseful(35, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(39, analysisType, solver)
            LineElementsUseful(39, analysisType, solver)
            PlaneElementsUseful(39, analysisType, solver)
            SolidElementsUseful(39, analysisType, solver)
            PlyUseful(48, analysisType, solver)
            LineElementsUseful(48, analysisType, solver)
            PlaneElementsUseful(48, analysisType, solver)
            SolidElementsUseful(48, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(45, analysisType, solver)
            LineElementsUseful(45, analysisType, solver)
            PlaneElementsUseful(45, analysisType, solver)
            SolidElementsUseful(45, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(51, analysisType, solver)
            LineElementsUseful(51, analysisType, solver)
            PlaneElementsUseful(51, analysisType, solver)
            SolidElementsUseful(51, analysisType, solver)
        Next

        ' Code 53 is on all families, and 54 is on elements without a ply key.
        For Each analysisType In {AnalysisTypeType.NonlinearDynResp3D}
            PlyUseful(53, analysisType, solver)
            LineElementsUseful(53, analysisType, solver)
            PlaneElementsUseful(53, analysisType, solver)
            SolidElementsUseful(53, analysisType, solver)
            LineElementsUseful(54, analysisType, solver)
            PlaneElementsUseful(54, analysisType, solver)
            SolidElementsUseful(54, analysisType, solver)
        Next

    End Sub

    ''' <summary>
    ''' Stores every key under SolverType.Mystran, so a lookup must pass that value to find them.
    ''' Only Static3D, Eigen3D and Buckling3D get the element-specific codes; the two opening loops
    ''' cover every analysis code.
    ''' </summary>
    Private Shared Sub InitializeNastran()
        'Used for both Mystran and Nastran.
        Const solver = SolverType.Mystran


        'Material attributes valid for all analyses.
        Dim analysisType = AnalysisTypeType.MinCode
        ' The loop visits every analysis code from MinCode through 16, making codes 29, 35, 39,
        ' 45, 48, 51 and 53 useful on each family. Any later call for one of these codes, families
        ' and analysis codes would throw in CheckAndSet.
        Do
            PlyUseful(29, analysisType, solver)
            LineElementsUseful(29, analysisType, solver)
            PlaneElementsUseful(29, analysisType, solver)
            SolidElementsUseful(29, analysisType, solver)

            PlyUseful(35, analysisType, solver)
            LineElementsUseful(35, analysisType, solver)
            PlaneElementsUseful(35, analysisType, solver)
            SolidElementsUseful(35, analysisType, solver)

            PlyUseful(39, analysisType, solver)
            LineElementsUseful(39, analysisType, solver)
            PlaneElementsUseful(39, analysisType, solver)
            SolidElementsUseful(39, analysisType, solver)

            PlyUseful(45, analysisType, solver)
            LineElementsUseful(45, analysisType, solver)
            PlaneElementsUseful(45, analysisType, solver)
            SolidElementsUseful(45, analysisType, solver)

            PlyUseful(48, analysisType, solver)
            LineElementsUseful(48, analysisType, solver)
            PlaneElementsUseful(48, analysisType, solver)
            SolidElementsUseful(48, analysisType, solver)

            PlyUseful(51, analysisType, solver)
            LineElementsUseful(51, analysisType, solver)
            PlaneElementsUseful(51, analysisType, solver)
            SolidElementsUseful(51, analysisType, solver)

            PlyUseful(53, analysisType, solver)
            LineElementsUseful(53, analysisType, solver)
            PlaneElementsUseful(53, analysisType, solver)
            SolidElementsUseful(53, analysisType, solver)

            analysisType += 1
        Loop While analysisType <= 16


        ' Resets the counter, which the first loop left past 16, so the second pass starts again
        ' at MinCode.
        analysisType = AnalysisTypeType.MinCode
        Do
            LineElementsUseful(0, analysisType, solver)
            PlyUseful(0, analysisType, solver)
            analysisType += 1
        Loop While analysisType <= 16

        ' Line codes 3 to 12 and plane code 1 apply to these three types only; the next two loops
        ' add solid 0 and plane 2 for them.
        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D}
            LineElementsUseful(3, analysisType, solver)
            LineElementsUseful(4, analysisType, solver)
            LineElementsUseful(5, analysisType, solver)
            LineElementsUseful(6, analysisType, solver)
            LineElementsUseful(7, analysisType, solver)
            LineElementsUseful(8, analysisType, solver)
            LineElementsUseful(9, analysisType, solver)
            LineElementsUseful(10, analysisType, solver)
            LineElementsUseful(11, analysisType, solver)
            LineElementsUseful(12, analysisType, solver)
            PlaneElementsUseful(1, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D}
            SolidElementsUseful(0, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D}
            PlaneElementsUseful(2, analysisType, solver)
        Next

        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D}
            PlyUseful(14, analysisType, solver)
            LineElementsUseful(14, analysisType, solver)
            PlaneElementsUseful(14, analysisType, solver)
            SolidElementsUseful(14, analysisType, solver)
            PlyUseful(15, analysisType, solver)
            PlaneElementsUseful(15, analysisType, solver)
            SolidElementsUseful(15, analysisType, solver)
        Next

        ' Code 17 is on LINE2 for Static3D and Eigen3D, and 18 for all three types.
        ShapeElementsUseful(17, AnalysisTypeType.Static3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(17, AnalysisTypeType.Eigen3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(18, AnalysisTypeType.Static3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(18, AnalysisTypeType.Eigen3D, solver, ShapeType.LINE2)
        ShapeElementsUseful(18, AnalysisTypeType.Buckling3D, solver, ShapeType.LINE2)

        ' Codes 26 and 27 are useful on every family for the same three types.
        For Each analysisType In {AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D}
            PlyUseful(26, analysisType, solver)
            LineElementsUseful(26, analysisType, solver)
            PlaneElementsUseful(26, analysisType, solver)
            SolidElementsUseful(26, analysisType, solver)
            PlyUseful(27, analysisType, solver)
            LineElementsUseful(27, analysisType, solver)
            PlaneElementsUseful(27, analysisType, solver)
            SolidElementsUseful(27, analysisType, solver)
        Next

    End Sub

    ''' <summary>
    ''' Registers keys for SolverType.CodeAster, all for Nonlinear3D, passing named enum members
    ''' instead of bare codes. The first list becomes useful on LINE2 for both truss values and the
    ''' second on TRI6 and QUAD8. Members that appear in both lists use different shapes there, so
    ''' no key repeats. A member listed twice within one array would throw.
    ''' </summary>
    Private Shared Sub InitializeCodeAster()
        Const solver = SolverType.CodeAster

        Dim geometricTypesForTruss = {MaterialTypeType.NoPlasticType, MaterialTypeType.NoThermalType, MaterialTypeType.NoEMType, MaterialTypeType.NoFailureType, MaterialTypeType.NoPiezoelectricType, MaterialTypeType.NoCcxMaterialType, MaterialTypeType.NoRadiossMaterialType, MaterialTypeType.CSection, MaterialTypeType.TSection, MaterialTypeType.LSection, MaterialTypeType.LSectionAxisAligned, MaterialTypeType.ISection, MaterialTypeType.RectangularBar, MaterialTypeType.RectangularTube, MaterialTypeType.CircularBar, MaterialTypeType.CircularTube, MaterialTypeType.UniformGeneralSection, MaterialTypeType.Isotropic, MaterialTypeType.NoGeometricType, MaterialTypeType.Spring, MaterialTypeType.SixDofSpring, MaterialTypeType.Gap, MaterialTypeType.TensionOnly, MaterialTypeType.NoDensityType, MaterialTypeType.SimpleDensity}
        For Each analysisType In {AnalysisTypeType.Nonlinear3D}
            For Each geometricType In geometricTypesForTruss
                ' CheckAndSet is called directly because LineElementsUseful would also add LINE3.
                CheckAndSet(New CompoundKey(geometricType, analysisType, ShapeType.LINE2, solver, False), True)
                CheckAndSet(New CompoundKey(geometricType, analysisType, ShapeType.LINE2, solver, True), True)
            Next
        Next

        ' ShapeElementsUseful adds both truss values for each shape, giving four keys per member.
        Dim geometricTypes = {MaterialTypeType.NoPlasticType, MaterialTypeType.BilinearIsotropicHardening, MaterialTypeType.BilinearKinematicHardening, MaterialTypeType.NoThermalType, MaterialTypeType.NoEMType, MaterialTypeType.NoFailureType, MaterialTypeType.NoPiezoelectricType, MaterialTypeType.NoCcxMaterialType, MaterialTypeType.NoRadiossMaterialType, MaterialTypeType.Plate, MaterialTypeType.Isotropic, MaterialTypeType.NoDensityType, MaterialTypeType.SimpleDensity}
        For Each analysisType In {AnalysisTypeType.Nonlinear3D}
            For Each geometricType In geometricTypes
                ShapeElementsUseful(geometricType, analysisType, solver, ShapeType.TRI6)
                ShapeElementsUseful(geometricType, analysisType, solver, ShapeType.QUAD8)
            Next
        Next

    End Sub

    ''' <summary>
    ''' The only writer of the table. A key already present raises exception E973234 instead of
    ''' being overwritten, so a repeat in any initializer surfaces on the first Allowed or Useful
    ''' call. AllowedAndUseful is assigned before the initializers run, so after such an exception
    ''' the field keeps the entries added so far and later calls do not rebuild it.
    ''' </summary>
    Private Shared Sub CheckAndSet(key As CompoundKey, value As Boolean)
        If AllowedAndUseful.ContainsKey(key) Then Throw New Exception("E973234")
        AllowedAndUseful(key) = value
    End Sub

    ''' <summary>
    ''' Stores False for LINE2 and LINE3, four keys per call. Allowed then accepts the code on any
    ''' line element, and Useful rejects it.
    ''' </summary>
    Private Shared Sub LineElementsIgnored(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        ' Both truss values are registered so an element lookup matches whatever truss flag the
        ' caller passes.
        For Each truss In {True, False}
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.LINE2, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.LINE3, solver, truss), False)
        Next
    End Sub

    ''' <summary>
    ''' Eight False keys: TRI3, TRI6, QUAD4 and QUAD8, each with both truss values.
    ''' </summary>
    Private Shared Sub PlaneElementsIgnored(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        For Each truss In {True, False}
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.TRI3, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.TRI6, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.QUAD4, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.QUAD8, solver, truss), False)
        Next
    End Sub

    ''' <summary>
    ''' Sixteen False keys: the seven solid shapes named here plus MaxShape, each with both truss
    ''' values.
    ''' </summary>
    Private Shared Sub SolidElementsIgnored(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        For Each truss In {True, False}
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.TET4, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.TET10, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.PYR5, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.PYR13, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.WEDGE6, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.WEDGE15, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.HEX8, solver, truss), False)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.MaxShape, solver, truss), False)
        Next
    End Sub

    ''' <summary>
    ''' One False key per call; the ply constructor leaves no shape or truss in it.
    ''' </summary>
    Private Shared Sub PlyIgnored(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        CheckAndSet(New CompoundKey(materialType, analysisType, solver, True), False)
    End Sub

    ''' <summary>
    ''' True counterpart of LineElementsIgnored, adding four keys.
    ''' </summary>
    Private Shared Sub LineElementsUseful(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        For Each truss In {True, False}
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.LINE2, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.LINE3, solver, truss), True)
        Next
    End Sub

    ''' <summary>
    ''' Eight True keys covering the four plane shapes with both truss values.
    ''' </summary>
    Private Shared Sub PlaneElementsUseful(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        For Each truss In {True, False}
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.TRI3, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.TRI6, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.QUAD4, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.QUAD8, solver, truss), True)
        Next
    End Sub

    ''' <summary>
    ''' Sixteen True keys covering the same shapes as SolidElementsIgnored.
    ''' </summary>
    Private Shared Sub SolidElementsUseful(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        For Each truss In {True, False}
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.TET4, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.TET10, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.PYR5, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.PYR13, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.WEDGE6, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.WEDGE15, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.HEX8, solver, truss), True)
            CheckAndSet(New CompoundKey(materialType, analysisType, ShapeType.MaxShape, solver, truss), True)
        Next
    End Sub

    ''' <summary>
    ''' Only the given shape, with both truss values: two keys. It serves codes limited to LINE2, to
    ''' LINE3, or to TRI6 and QUAD8.
    ''' </summary>
    Private Shared Sub ShapeElementsUseful(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType, shape As ShapeType)
        For Each truss In {True, False}
            CheckAndSet(New CompoundKey(materialType, analysisType, shape, solver, truss), True)
        Next
    End Sub

    ''' <summary>
    ''' One True key through the ply constructor. It matches any Allowed or Useful call with ply
    ''' True for that code, analysis type and solver.
    ''' </summary>
    Private Shared Sub PlyUseful(materialType As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        CheckAndSet(New CompoundKey(materialType, analysisType, solver, True), True)
    End Sub


#End Region

End Class
