Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports Bridador.CComponent
Imports Bridador.CollectionFunctions
Imports Bridador.CommonCode
Imports Bridador.CommonUtilities
Imports Bridador.RadiossInterface
Imports Bridador.SelectionPropertyClasses


Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' Per-model field variable group; it is cleared to Nothing near the end of ReadLimlFile once
    ''' results have been read.
    ''' </summary>
    Private _FieldVariableGroup As IFieldVariableGroup

    ''' <summary>
    ''' Reads one model, and optionally its solution, from a positioned XPath iterator. Each section
    ''' is entered with MoveToChild and left with MoveToParent, so the iterator sits on the same
    ''' parent node before every section. The order is required: analysis settings come first
    ''' because later readers take AnalysisType and Solver; materials come before elements; elements
    ''' come before components, named selections and selection properties; result data is read last.
    ''' Most legacy-format differences are reported through FileReadError and then converted, so
    ''' reading carries on after such messages.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal fileFormatVersion As Integer, ByVal CreateFieldMacrosFromFieldVariables As DelegateFieldVariableTypes, ByVal v33Strain As V33StrainConverter.Meaning, ByVal solutionLoadCaseName As String)
        ' Set only when a legacy 2D modal or buckling type is converted to its 3D type. It
        ' triggers the Z flattening and the extra constraints added after the coupled DOFs are
        ' read.
        Dim ConvertV20ToEigen3DWithSpringConstraint As Boolean = False
        If xpiter.Current.MoveToChild("analysis", "") Then
            ' SetAnalysisTypeByCode returns False for codes it does not accept. Each retired code
            ' then gets its own message. Only the V20 and B21 branches choose a replacement type;
            ' the other branches set no analysis type here.
            If Not SetAnalysisTypeByCode(xpiter.Current.GetAttribute("type", "")) Then
                If xpiter.Current.GetAttribute("type", "") = "F22" Then
                    FileReadError("Error: Fluid Non-Newtonian, Conduit Cross-Section analysis type is no longer available. Please use Bridador version 2 or below.")
                ElseIf xpiter.Current.GetAttribute("type", "") = "V22" Then
                    FileReadError("Error: ""Modal Vibration 2D Transverse Vibration of Membrane"" analysis type is no longer available. Please use " & AnalysisTypeName(AnalysisTypeType.Eigen3D) & " with shell elements and thermal stress instead.")
                ElseIf xpiter.Current.GetAttribute("type", "") = "F20" Then
                    FileReadError("Error: ""Fluid Potential Flow 2D"" analysis type is no longer available. Please use Bridador version 5 or below.")
                ElseIf xpiter.Current.GetAttribute("type", "") = "F30" Then
                    FileReadError("Error: ""Fluid Potential Flow 3D"" analysis type is no longer available. Please use Bridador version 5 or below.")
                ElseIf xpiter.Current.GetAttribute("type", "") = "E24" Then
                    FileReadError("Error: ""Magnetostatic 2D"" analysis type is no longer available. Please use Bridador version 5 or below.")
                ElseIf xpiter.Current.GetAttribute("type", "") = "N20" Then
                    FileReadError("Error: ""Fluid 2D"" analysis type is no longer available. Please use Bridador version 17 or below.")
                ElseIf xpiter.Current.GetAttribute("type", "") = "NA0" Then
                    FileReadError("Error: ""Fluid Axisymmetric"" analysis type is no longer available. Please use Bridador version 17 or below.")
                ElseIf xpiter.Current.GetAttribute("type", "") = "V20" Then
                    FileReadError("Error: ""Modal Vibration 2D"" analysis type is no longer available. It will be converted to " & AnalysisTypeName(AnalysisTypeType.Eigen3D) & " (3D) with additional constraints for displacement in Z and rotation about X and Y.")
                    ConvertV20ToEigen3DWithSpringConstraint = True
                    AnalysisType = AnalysisTypeType.Eigen3D
                ElseIf xpiter.Current.GetAttribute("type", "") = "B21" Then
                    FileReadError("Error: ""Buckling 2D"" analysis type is no longer available. It will be converted to " & AnalysisTypeName(AnalysisTypeType.Buckling3D) & " (3D) with additional constraints for displacement in Z and rotation about X and Y.")
                    ConvertV20ToEigen3DWithSpringConstraint = True
                    AnalysisType = AnalysisTypeType.Buckling3D
                Else
                    FileReadError("Invalid analysis type '" & xpiter.Current.GetAttribute("type", "") & "'")
                End If
            End If
            Dim invalidSolver As Boolean = False
            ' An empty solver attribute means the internal solver. "femaster" is read as CCX with
            ' the Femaster flag set. "nastran" is accepted, as Mystran, only when
            ' fileFormatVersion is 29 or 30. Any other value sets invalidSolver.
            Select Case xpiter.Current.GetAttribute("solver", "")
                Case ""
                    Solver = SolverType.Internal
                Case "ccx"
                    Solver = SolverType.CCX
                Case "radioss"
                    Solver = SolverType.Radioss
                Case "nastran"
                    If (fileFormatVersion = 29) Or (fileFormatVersion = 30) Then
                        Solver = SolverType.Mystran
                    Else
                        invalidSolver = True
                    End If
                Case "mystran"
                    Solver = SolverType.Mystran
                Case "femaster"
                    Solver = SolverType.CCX
                    Femaster = True
                Case "code_aster"
                    Solver = SolverType.CodeAster
                Case Else
                    invalidSolver = True
            End Select
            If invalidSolver Then
                FileReadError("Invalid solver '" & xpiter.Current.GetAttribute("solver", "") & "'")
            End If
            TimeStepSettings.RequestedTimeStepSize.FromLimlFileString(xpiter.Current.GetAttribute("stepsize", ""))
            ' When timeperiod is absent, the period is rebuilt as step size times step count. For
            ' example, a stepsize of 0.01 and timesteps of 200 give a period of 2 in native units.
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("timeperiod", "")) Then
                TimeStepSettings.TimePeriodWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("timeperiod", ""))
            Else
                TimeStepSettings.TimePeriodWithUnit.NativeValue = TimeStepSettings.RequestedTimeStepSize.NativeValue * CommonUtilities.ValInt(xpiter.Current.GetAttribute("timesteps", ""))
            End If
            TimeStepSettings.AutomaticIncrementation = WordToBool(xpiter.Current.GetAttribute("automatictimestepping", ""))
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("minstepsize", "")) Then
                ' Min and max step sizes get a fresh time-typed ValueWithUnit only when the
                ' attribute is present, so an absent attribute leaves the existing setting
                ' untouched.
                TimeStepSettings.MinTimeStep = New ValueWithUnit(QuantityType.Time)
                TimeStepSettings.MinTimeStep.FromLimlFileString(xpiter.Current.GetAttribute("minstepsize", ""))
            End If
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("maxstepsize", "")) Then
                TimeStepSettings.MaxTimeStep = New ValueWithUnit(QuantityType.Time)
                TimeStepSettings.MaxTimeStep.FromLimlFileString(xpiter.Current.GetAttribute("maxstepsize", ""))
            End If
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("keepeverynthtimestep", "")) Then
                TimeStepSettings.KeepEveryNthTimeStep = CommonUtilities.ValInt(xpiter.Current.GetAttribute("keepeverynthtimestep", ""))
            End If
            'also load decimationnumber for old files
            Dim DecimOld As Object = CommonUtilities.ValInt(xpiter.Current.GetAttribute("decimationnumber", ""))
            ' The old decimation number converts only if it exceeds 1 and KeepEveryNthTimeStep is
            ' still at its default, so an explicit keepeverynthtimestep takes precedence. For
            ' example, 100 requested steps with a decimation number of 11 gives Ceiling(100 / 10)
            ' = 10.
            If DecimOld > 1 AndAlso TimeStepSettings.KeepEveryNthTimeStep = TimeStepSettingsClass.KeepEveryNthTimeStepDefaultValue Then
                TimeStepSettings.KeepEveryNthTimeStep = CInt(System.Math.Ceiling(NumberOfTimeStepsRequested / (DecimOld - 1)))
                ' The conversion message is suppressed when reading a solution, but the conversion
                ' itself still applies.
                If Not IsSolution Then FileReadError("'Decimation number of time steps' is no longer available. It will be converted to 'Keep solution every " & TimeStepSettings.KeepEveryNthTimeStep & " time steps'.")
            End If
            Dim tol As Double = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("tol", ""))
            ConvergenceTolerance = tol
            ' For fileFormatVersion 25 and earlier, a non-zero tolerance on Static3D is reset to 0
            ' and reported. The message shows both the stored value and the new value.
            If fileFormatVersion <= 25 AndAlso AnalysisType = AnalysisTypeType.Static3D And tol <> 0 Then
                ConvergenceTolerance = 0
                FileReadError("Convergence tolerance will be changed from " & tol & " to the default (" & ConvergenceTolerance & ").")
            End If
            If CommonUtilities.ValDbl(xpiter.Current.GetAttribute("relax", "")) <> 0 Then
                FileReadError("Relaxation factor is no longer available. It will be ignored.")
            End If
            NumberOfModes = CommonUtilities.ValInt(xpiter.Current.GetAttribute("maxmode", ""))
            EigenShiftPoint = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("shift", ""))
            ' A True ModalResponse already on the model is never cleared by the file; the
            ' attribute can only switch it on.
            If ModalResponse = False Then ModalResponse = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("modesuperposition", ""))
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("x_shellnormalpreset", "") Then
            ShellNormalPreset = CommonUtilities.ValInt(xpiter.Current.Value)
            xpiter.Current.MoveToParent()
        End If
        ' Called after the analysis block so that it sees the AnalysisType and Solver just set,
        ' including any converted type.
        TimeStepSettings.ReadLimlFileSettings(xpiter, fileFormatVersion, AnalysisType, Solver)

        Dim nid As Integer
        ' Tracks which node ids were seen so that gaps can be reported. It starts with room for
        ' ids up to 50000.
        Dim NodeIdFound(50000) As Boolean
        If xpiter.Current.MoveToChild("node", "") Then
            Do
                nid = CommonUtilities.ValInt(xpiter.Current.GetAttribute("nid", ""))
                Dim coord As New VectorDouble(CommonUtilities.ValDbl(xpiter.Current.GetAttribute("x", "")), _
                                             CommonUtilities.ValDbl(xpiter.Current.GetAttribute("y", "")), _
                                             CommonUtilities.ValDbl(xpiter.Current.GetAttribute("z", "")))
                AddNode(nid, coord)
                ' Growing to twice the id keeps the number of ReDim Preserve copies small. For
                ' example, an id of 60000 resizes the array to hold ids up to 120000.
                If nid > UBound(NodeIdFound) Then
                    ' grow exponentially so ReDim Preserve stays relatively efficient
                    ReDim Preserve NodeIdFound(nid * 2)
                End If
                NodeIdFound(nid) = True
            Loop While xpiter.Current.MoveToNext("node", "")
            xpiter.Current.MoveToParent()
        End If
        ' Every id from 1 to NumNodes must have been read; each id not seen produces its own error
        ' message.
        For i = 1 To NumNodes
            If NodeIdFound(i) = False Then
                FileReadError("Node " & i & " is missing. Node numbers must be sequential.")
            End If
        Next i
        ' With And, the first two tests are both evaluated, but AndAlso means ZeroZ() is only
        ' called for solutions with fileFormatVersion 9 or earlier.
        If fileFormatVersion <= 9 And IsSolution AndAlso ZeroZ() Then FileReadError("One or more nodes in the solution has a non-zero Z coordinate. They will all be set to zero.")

        Dim SpringNeedsConverting As New List(Of MaterialProperties)
        Dim FoundSpringDamperProperty As New List(Of MaterialProperties)
        Dim FoundSpringPretensionProperty As New Dictionary(Of String, ValueWithUnit)
        ' The material reader fills the three collections passed in. These record spring-damper
        ' materials needing a split, the matching damper properties by position, and spring
        ' pretension values keyed by material name; they are consumed after elements and
        ' components are read.
        Materials.ReadLimlFile(xpiter, AnalysisType, Solver, SpringNeedsConverting, FoundSpringDamperProperty, fileFormatVersion, FoundSpringPretensionProperty, IsSolution)
        If SpringNeedsConverting.Count > 0 Then
            FileReadError("Spring-damper elements with both spring and damper properties will be converted into separate spring and damper elements.")
        End If

        'Must add elements as part of file reading
        Dim RotatedElements As New List(Of Integer)
        Dim FoundQuad9 As Boolean = False
        If xpiter.Current.MoveToChild("elset", "") Then
            Do
                If xpiter.Current.MoveToChild("elem", "") Then
                    Dim eid As Integer
                    Do
                        eid = CommonUtilities.ValInt(xpiter.Current.GetAttribute("eid", ""))
                        'Add any new elements including any intermediates
                        For IntermeTemp As Integer = NumElements + 1 To eid
                            Mesh.AddElement()
                        Next

                        Dim shapeName As String = xpiter.Current.GetAttribute("shape", "")
                        ' The shape is compared case-insensitively after trimming. Quad9 is stored
                        ' as QUAD8 and reported once after all elements are read.
                        If shapeName.ToLower.Trim = "quad9" Then
                            FoundQuad9 = True
                            ElementShape(eid) = ShapeType.QUAD8
                        Else
                            ElementShape(eid) = ElementWrapper.ShapeByName(shapeName)
                        End If
                        ' The nodes attribute is split on single spaces, and the first EType
                        ' tokens are taken in order. The attribute must therefore hold at least
                        ' that many node ids.
                        Dim BreakUps As String() = Split(xpiter.Current.GetAttribute("nodes", ""), " ")
                        For i = 1 To Mesh.Element(eid).EType
                            Mesh.ElementNodeQuick(eid, i) = CommonUtilities.ValInt(BreakUps(i - 1))
                        Next i
                        If xpiter.Current.GetAttribute("truss", "").Trim.ToLower = BoolToWord(True) Then
                            Element(eid).Truss = True
                        Else
                            Element(eid).Truss = False
                        End If
                        Dim ts As String = xpiter.Current.GetAttribute("shelloffset", "")
                        If ts <> "" Then
                            Element(eid).ShellOffsetWithUnit.FromLimlFileString(ts)
                        End If

                        'orientation vectors etc.
                        Dim ux As String = xpiter.Current.GetAttribute("orientationux", "")
                        Dim uy As String = xpiter.Current.GetAttribute("orientationuy", "")
                        Dim uz As String = xpiter.Current.GetAttribute("orientationuz", "")
                        Dim vx As String = xpiter.Current.GetAttribute("orientationvx", "")
                        Dim vy As String = xpiter.Current.GetAttribute("orientationvy", "")
                        Dim vz As String = xpiter.Current.GetAttribute("orientationvz", "")
                        Dim MainOption As OrientationType
                        ' The orientation is chosen by priority: the rotated flag first, then both
                        ' U and V components present, then U only, then V only. Otherwise the
                        ' default orientation is used.
                        If xpiter.Current.GetAttribute("rotated", "").Trim.ToLower = BoolToWord(True) Then
                            'Create the default orientation as per requested
                            MainOption = OrientationType.DefaultWay
                            RotatedElements.Add(eid)
                        ElseIf (ux <> "" Or uy <> "" Or uz <> "") And (vx <> "" Or vy <> "" Or vz <> "") Then
                            MainOption = OrientationType.VectorUV
                        ElseIf ux <> "" Or uy <> "" Or uz <> "" Then
                            MainOption = OrientationType.VectorU
                        ElseIf vx <> "" Or vy <> "" Or vz <> "" Then
                            MainOption = OrientationType.VectorV
                        Else
                            MainOption = OrientationType.DefaultWay
                        End If

                        ' Only components present in the file are assigned; any missing component
                        ' keeps the value given by the VectorDouble constructor.
                        Dim OptionalVectorU As New VectorDouble
                        If ux <> "" Then OptionalVectorU.X = CommonUtilities.ValDbl(ux)
                        If uy <> "" Then OptionalVectorU.Y = CommonUtilities.ValDbl(uy)
                        If uz <> "" Then OptionalVectorU.Z = CommonUtilities.ValDbl(uz)

                        Dim OptionalVectorV As New VectorDouble
                        If vx <> "" Then OptionalVectorV.X = CommonUtilities.ValDbl(vx)
                        If vy <> "" Then OptionalVectorV.Y = CommonUtilities.ValDbl(vy)
                        If vz <> "" Then OptionalVectorV.Z = CommonUtilities.ValDbl(vz)

                        Dim sAngle As String = xpiter.Current.GetAttribute("angle", "")
                        Dim OptionalAngle As New ValueWithUnit(QuantityType.Angle)
                        If sAngle <> "" Then OptionalAngle.FromLimlFileString(sAngle)

                        Mesh.Element(eid).SetPerElementOrientation(MainOption, OptionalVectorU, OptionalVectorV, OptionalAngle)

                        ' The bad attribute is only read for fileFormatVersion 9 and later.
                        ' Earlier files leave TopologyError as it was.
                        If fileFormatVersion >= 9 Then
                            Mesh.Element(eid).TopologyError = WordToBool(xpiter.Current.GetAttribute("bad", ""))
                        End If
                    Loop While xpiter.Current.MoveToNext("elem", "")
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("elset", "")
            xpiter.Current.MoveToParent()
        End If

        If RotatedElements.Count > 0 Then
            FileReadError("Some elements have the 2nd orientation option set. This is no longer available and can be replaced by using Mesh tools -> Invert, changing the material's section properties, or using a 3D analysis type. They are elements numbered: " & CommonUtilities.GenerateCompactList(RotatedElements, 20))
        End If

        If FoundQuad9 Then
            FileReadError("Quad9 elements are no longer available. They will be converted to quad8.")
        End If

        'Make sure there isn't a gap. Only do this for the original model, not the solution (when Bridador crashes, the results may be readable even if they are not necessarily correct. So it's useful to ignore gaps)
        If IsSolution = False Then
            ' This scan covers every id up to NumElements. Any element whose shape is still
            ' UNKNOWN came from a gap in the file's numbering.
            For i = 1 To NumElements
                If Mesh.Element(i).Shape = ShapeType.UNKNOWN Then
                    FileReadError("Element " & i & " is missing. Element numbers must be sequential.")
                End If
            Next i
        End If

        ' Components are read after every element exists, so element-to-component assignment can
        ' refer to valid ids.
        Components.ReadLimlFile(xpiter, Me, fileFormatVersion)

        Select Case AnalysisType
            Case AnalysisTypeType.MinCode, AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D
                ' This applies only to model files of fileFormatVersion 8 or earlier using CCX. A
                ' non-truss 3-node line element whose material geometry is not a circular tube
                ' triggers one notice, whatever the number of such elements.
                If fileFormatVersion <= 8 And IsSolution = False And Solver = SolverType.CCX Then
                    Dim HasBadQuad4 As Boolean = False
                    For i = 1 To NumElements
                        With Element(i)
                            If .Shape = ShapeType.LINE3 AndAlso .Truss = False AndAlso .MaterialNeverNone.GeometricType <> MaterialTypeType.CircularTube Then
                                HasBadQuad4 = True
                            End If
                        End With
                    Next i
                    If HasBadQuad4 Then
                        FileReadError("3-node beam elements will be exported to CCX as B32R instead of B32 unless overridden by " & spCCXCustomElementType.DefaultNameShared & " .")
                    End If
                End If
        End Select

        ' For old internal-solver models, each shell is checked for curvature relative to its
        ' thickness. The half thickness is |offset| + thickness/2. For example, a thickness of
        ' 0.02 and no offset give 0.01; with an inverse radius of 2 the product is 0.02, which
        ' exceeds 0.01, so the element is listed.
        If fileFormatVersion <= 15 AndAlso Not IsSolution AndAlso (Solver = SolverType.Internal) Then
            Dim FoundShells As New List(Of Integer)
            For i = 1 To NumElements
                Dim Elem As ElementWrapper = Element(i)
                If Elem.IsShell Then
                    Dim HalfThickness As Double = System.Math.Abs(Elem.PerElementShellOffset) + Elem.MaterialNeverNone.CalcProp(MaterialProp.Thickness) / 2
                    Dim InverseRadiusOfCurvature As Double = InverseRadiusOfCurvatureApprox(Elem)
                    If HalfThickness * InverseRadiusOfCurvature > 0.01 Then
                        FoundShells.Add(i)
                    End If
                End If
            Next i
            If FoundShells.Count > 0 Then
                FileReadError("Curved shell elements with large thickness or shell offset have different geometry in this version of Bridador compared to the version this file was created with. Check that loads and stiffness are still as intended. Affected elements include " & CommonUtilities.GenerateCompactList(FoundShells, 20) & ".")
            End If
        End If

        ' Named selections are read before the spring conversion and selection properties, which
        ' both add to or refer to them.
        NamedSelections.ReadLimlFile(xpiter)

        'add components forced by springs
        Dim CidNow As Integer = Components.Count - 1
        For i1 = 0 To SpringNeedsConverting.Count - 1
            For ic = 0 To CidNow
                ' Reference equality ties each material needing conversion to the components using
                ' it. A new component with the same name receives the damper property at the same
                ' list index.
                If SpringNeedsConverting(i1) Is Components.Item(ic).Material Then

                    'Create a new component that only has the spring property
                    Dim NewComponentId As Integer = Components.Add(Components.Name(ic))
                    Components.Material(NewComponentId) = FoundSpringDamperProperty(i1)

                    'Apply to suitable elements
                    Dim ElementsToBeDuplicated As New List(Of Integer)
                    ' Ids are collected first and duplicated afterwards, so the newly appended
                    ' elements are never scanned.
                    For i3 = 1 To NumElements
                        If Mesh.Element(i3).ComponentId = ic Then
                            ElementsToBeDuplicated.Add(i3)
                        End If
                    Next i3

                    'Do the duplication
                    For Each Item In ElementsToBeDuplicated
                        ' Each duplicate goes to the new damper component, while the original
                        ' element stays on the spring component.
                        Dim NewElementId As Integer = AddDuplicateElement(Item)
                        'Assign to the new component rather than the old
                        Mesh.Element(NewElementId).ComponentId = NewComponentId
                    Next
                End If
            Next ic
        Next i1

        'Add any required spring preload selection properties
        Dim AddedSpringPreloadTooSmallWarning As Boolean = False
        ' For every pretension material, each 2-node line element using it gets its own pretension
        ' selection property on its first face. The offset is the unoffset length minus the stored
        ' value: for example, a length of 1.0 and a stored value of 0.9 give 0.1.
        For Each item In FoundSpringPretensionProperty.Keys
            For i As Integer = 1 To NumElements
                With Element(i)
                    If .MaterialNeverNone().Name = item AndAlso .Shape = ShapeType.LINE2 Then
                        Dim LenOffset As Double = .LengthNonOffset - FoundSpringPretensionProperty(item).NativeValue
                        Dim NewSel As New spPretensionSection(NamedSelections, Configurations, New AFace(i, 1), LenOffset)
                        'add the spring preload selection property
                        SelectionProperties.Add(NewSel)
                        'Change units to the correct unit that the length was saved in
                        Dim u As New UnitSystem
                        ' The unit system carries only the unit the pretension was saved in.
                        ' ChangeUnits then shows the new property in that unit.
                        u(QuantityType.First) = FoundSpringPretensionProperty(item).Unit
                        NewSel.ChangeUnits(u, True)
                        ' Set whenever a property is added, and used only to decide whether to
                        ' report the conversion for model files.
                        AddedSpringPreloadTooSmallWarning = True
                    End If
                End With
            Next i
        Next item
        If AddedSpringPreloadTooSmallWarning = True And IsSolution = False Then
            FileReadError("Spring preload is no longer a material property. It will be converted to the equivalent " & spPretensionSection.DefaultNameShared & ".")
        End If

        SelectionProperties.ReadLimlFile(xpiter, NamedSelections, Me, Configurations, fileFormatVersion)
        ' v12 bug collected spCCXCustomModelDefinition, spCCXCustomStepContents, spCCXModifyKeyword and spCCXDontGenerateStep into the same keyword
        ' now separate them out as best as possible
        If fileFormatVersion <= 12 _
            AndAlso spCCXNoExtraContactStep.ValidityAnalysisType(AnalysisType, Solver) _
            AndAlso spCCXNoExtraContactStep.HasPrerequisites(Me) _
            AndAlso (SelectionProperties.AllItems(Of spCCXCustomModelDefinition).Count > 0 _
                Or SelectionProperties.AllItems(Of spCCXCustomStepContents).Count > 0 _
                Or SelectionProperties.AllItems(Of spCCXModifyKeyword).Count > 0 _
                Or SelectionProperties.AllItems(Of spCCXDontGenerateStep).Count > 0) _
            Then SelectionProperties.Add(New spCCXNoExtraContactStep(Configurations))

        ' loadcase based selection properties are only valid for static analysis types
        ' placed after spCCXNoExtraContactStep to optimize it out when spCCXNoExtraContactStep isn't valid
        SelectionProperties.ReadLimlFileLoadcases(xpiter, NamedSelections, Me, Configurations, fileFormatVersion)

        ' Initial conditions are read after selection properties and named selections, which are
        ' passed in, and use NumNodes for node-based data.
        InitialConditions.ReadLimlFile(xpiter, NamedSelections, NumNodes, Configurations, Me, fileFormatVersion)

        ' Coupled DOFs exist only as a temporary collection. They are converted straight into
        ' constraint-equation selection properties.
        Dim tmpCoupledDofCollection As New CoupledDofCollection
        tmpCoupledDofCollection.ReadLimlFile(xpiter)
        tmpCoupledDofCollection.ConvertToConstraintEquations(SelectionProperties, NamedSelections, Configurations)
        ' For converted 2D types, every node is flattened to Z = 0. Three selections each
        ' containing all elements then receive zero rotation about X, zero rotation about Y and
        ' zero displacement in Z. Together these hold the model in its plane.
        If ConvertV20ToEigen3DWithSpringConstraint Then
            For i = 1 To NumNodes
                Mesh.Z(i) = 0
            Next i

            Dim Z0, Z1, Z2 As ElementSelection
            Z0 = NamedSelections.AddElementSelection("", False)
            NamedSelections.SetDirect(spDisplacement.DefaultNameShared, Z0)
            For i = 1 To NumElements
                NamedSelections.AddElement(Me, Z0, i)
            Next i
            SelectionProperties.Add(New spNodeRotation(Z0, VectorDouble.UnitAxis(AxisType.X), 0, Configurations))

            Z1 = NamedSelections.AddElementSelection("", False)
            NamedSelections.SetDirect(spDisplacement.DefaultNameShared, Z1)
            For i = 1 To NumElements
                NamedSelections.AddElement(Me, Z1, i)
            Next i
            SelectionProperties.Add(New spNodeRotation(Z1, VectorDouble.UnitAxis(AxisType.Y), 0, Configurations))

            Z2 = NamedSelections.AddElementSelection("", False)
            NamedSelections.SetDirect(spDisplacement.DefaultNameShared, Z2)
            For i = 1 To NumElements
                NamedSelections.AddElement(Me, Z2, i)
            Next i
            SelectionProperties.Add(New spDisplacement(Z2, VectorDouble.UnitAxis(AxisType.Z), 0, Configurations))
        End If

        If AnalysisType = AnalysisTypeType.MinCode Then
            InvalidateHasElectrostaticBCs() 'required for 32-bit version to release the subgeom cache (which may include voltage BCs)
            Dim FoundElectrostatics As Boolean = False
            ' Any single element with electrostatics is enough to trigger the single
            ' unavailability message.
            For Each iElem In AllRealElementIds()
                If Element(iElem).HasElectrostatics() Then FoundElectrostatics = True
            Next iElem

            If FoundElectrostatics Then
                FileReadError("Electrostatics are no longer available with Static 2D. Please change the analysis type to Static 3D, convert the 2D elements to solids using Mesh tools -> Extrude and re-apply boundary conditions.")
            End If
        End If

        ' Models of fileFormatVersion 35 and earlier have their shell offsets turned into
        ' selection properties. This runs after element offsets and selection properties are both
        ' loaded.
        If fileFormatVersion <= 35 Then
            ConvertShellOffsetsToSelectionProperties()
        End If

        If IsSolution Then

            'Begin reading the solution.

            If xpiter.Current.MoveToChild("results", "") Then
                ' Runs before any field data is read. The result readers below depend on the
                ' mesh's maximum node count per element.
                SetMaxElementNodes()

                ' A true error attribute means the solve did not finish. The warning is stored and
                ' results are still read.
                If WordToBool(xpiter.Current.GetAttribute("error", "")) Then
                    SolutionWarnings.Add("Solve incomplete. Solution may be incorrect.")
                End If
                If xpiter.Current.MoveToChild("warning", "") Then
                    Do
                        ' Each warning node's string value is kept as one solution warning, in
                        ' file order.
                        SolutionWarnings.Add(xpiter.Current.ToString())
                    Loop While xpiter.Current.MoveToNext("warning", "")
                    xpiter.Current.MoveToParent()
                End If

                Me.SolverMessages = SolverMessageData.ReadLimlFile(xpiter)

                Dim UsualFieldCollection As Dictionary(Of FieldVariableType, Integer())
                Dim GarbageCollectionOnly As Dictionary(Of FieldVariableType, Integer())
                ' Produces the two id collections that the main FieldVariables read consumes. The
                ' load-case read below passes Nothing for both instead.
                SolutionVariableCollection.ReadNodeAndElementIds(xpiter, fileFormatVersion, v33Strain, UsualFieldCollection, GarbageCollectionOnly)

                FieldVariables.ReadLimlFile(xpiter, Mesh, CreateFieldMacrosFromFieldVariables, Me.Is2D Or Me.IsAxisymmetric, fileFormatVersion, Solver, v33Strain, Components, UsualFieldCollection, GarbageCollectionOnly)

                ' For fileFormatVersion 30 and earlier with a requested load case, only the
                ' loadcase node whose name matches is read. Exit Do stops after the first match.
                ' MoveToParent still returns from that node to the results node.
                If (String.IsNullOrEmpty(solutionLoadCaseName) = False) And (fileFormatVersion <= 30) Then
                    If xpiter.Current.MoveToChild("loadcase", "") Then
                        Do
                            If xpiter.Current.GetAttribute("name", "") = solutionLoadCaseName Then
                                FieldVariables.ReadLimlFile(xpiter, Mesh, CreateFieldMacrosFromFieldVariables, Me.Is2D Or Me.IsAxisymmetric, fileFormatVersion, Solver, v33Strain, Components, Nothing, Nothing)
                                Exit Do
                            End If
                        Loop While xpiter.Current.MoveToNext("loadcase", "")
                        xpiter.Current.MoveToParent()
                    End If
                End If

                ' Time steps and modes are read from the same results node after the static
                ' fields, using the same mesh and component context.
                TimeSteps.ReadLimlFile(xpiter, Mesh, CreateFieldMacrosFromFieldVariables, Me.Is2D Or Me.IsAxisymmetric, fileFormatVersion, Solver, v33Strain, Components)
                Modes.ReadLimlFile(xpiter, Mesh, CreateFieldMacrosFromFieldVariables, Me.Is2D Or Me.IsAxisymmetric, fileFormatVersion, Solver, v33Strain, Components)

                ' Runs only after every field source has been read, so the extremes cover static,
                ' load-case, time-step and mode data.
                GenerateMaxAndMin()

                ' Leaves the results node so the iterator is back on the model node when the
                ' method returns.
                xpiter.Current.MoveToParent()
            End If
        End If

        _FieldVariableGroup = Nothing

        If IsSolution Then

            SetDefaultDeformVariables() 'Set as default complex if data has any modes. Do this after FieldGroups defined.
            ' The amplitude default is applied after the deform variables are chosen, and only for
            ' solutions.
            SetDefaultDeformAmplitude(False)

        End If


    End Sub

End Class
