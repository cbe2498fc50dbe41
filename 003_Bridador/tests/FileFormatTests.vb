''' <summary>
''' Reading and writing model files through the program's own open and save code, and a CalculiX
''' solve of a model the program writes.
''' </summary>
<Collection("Program")>
Public Class FileFormatTests

    ' Steel beam along X, 1 m long with a 0.1 m square section, made of hex8 elements.
    Private Const YoungsModulus As Double = 200000000000.0
    Private Const Length As Double = 1.0
    Private Const Side As Double = 0.1

    Private Shared Function DataFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    Private Shared Function Meters() As UnitSystem
        Dim units As New UnitSystem
        units(QuantityType.First) = UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.First)
        Return units
    End Function

    ''' <summary>
    ''' A cantilever of nx × 2 × 2 hex8 elements in a new project: steel, fixed at x = 0 and loaded
    ''' with 1 kN down at x = L. Returns the node ids indexed (i, j, k). A fixed support holds
    ''' picked nodes only where they have rotational DOFs, so the solid is held by its end faces
    ''' (hex8 face 6: nodes 4, 1, 5, 8).
    ''' </summary>
    Private Shared Function Cantilever(nx As Integer) As Integer(,,)
        Global.Bridador.CommonCode.Project = New ProjectClass
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.AnalysisType = AnalysisTypeType.Static3D
        Dim n(nx, 2, 2) As Integer
        Dim rootFaces As FaceSelection = model.NamedSelections.AddFaceSelection("root")
        For k = 0 To 2
            For j = 0 To 2
                For i = 0 To nx
                    n(i, j, k) = model.AddNode(i * Length / nx, j * Side / 2, k * Side / 2)
                Next
            Next
        Next
        For k = 0 To 1
            For j = 0 To 1
                For i = 0 To nx - 1
                    Dim id As Integer = model.AddElement(ShapeType.HEX8, n(i, j, k), n(i + 1, j, k), n(i + 1, j + 1, k), n(i, j + 1, k),
                                     n(i, j, k + 1), n(i + 1, j, k + 1), n(i + 1, j + 1, k + 1), n(i, j + 1, k + 1))
                    If i = 0 Then model.NamedSelections.AddFace(rootFaces, New AFace(id, 6))
                Next
            Next
        Next
        Dim steel As MaterialProperties = model.Materials.Add("steel")
        steel.MechanicalType = MaterialTypeType.Isotropic
        steel.Prop(MaterialProp.YoungsModulus) = YoungsModulus
        steel.Prop(MaterialProp.PoissonRatio) = 0.3
        model.Components.Material(0) = steel

        Dim tip = model.NamedSelections.AddNodeSelection("tip")
        For j = 0 To 2
            For k = 0 To 2
                model.NamedSelections.AddNode(model, tip, n(nx, j, k))
            Next
        Next
        model.SelectionProperties.Add(New spFixedSupport(rootFaces, model.Configurations))
        model.SelectionProperties.Add(New spForce(tip, New VectorDouble(0, 0, -1000), model.Configurations))
        Return n
    End Function

    Private Shared Function WriteInp(fileName As String) As InpModel
        Dim project = Global.Bridador.CommonCode.Project
        Dim inp As InpModel = (New ModelToInpConverter).Convert(project.ModelerModel, project.SolutionObjects, Nothing, Nothing)
        Assert.Empty(inp.ToInpErrors.Where(Function(e) Not e.Warning))
        inp.ToInpFile().WriteInpFile(fileName)
        Return inp
    End Function

    ''' <summary>
    ''' A model saved as .inp and opened again keeps its nodes, elements, material, load and
    ''' support.
    ''' </summary>
    <Fact>
    Public Sub InpFileRoundTripKeepsModel()
        Dim nodes = Cantilever(4)
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "bridador_roundtrip.inp")
        WriteInp(fileName)

        Dim model As ModelData = New ProjectClass(fileName, True, Meters()).ModelerModel

        Assert.Equal(45, model.NumNodes)
        Assert.Equal(16, model.NumElements)
        Assert.Equal(AnalysisTypeType.Static3D, model.AnalysisType)
        Assert.Equal(YoungsModulus, model.Element(1).MaterialNeverNone.Prop(MaterialProp.YoungsModulus))
        Dim forceZ As Double = model.SelectionProperties.AllItems(Of spForce).Sum(Function(f) f.ForceLoadVector(AxisType.Z).NativeValue())
        Assert.Equal(-1000.0, forceZ, 6)
        Dim supported As New HashSet(Of Integer)
        For Each d In model.SelectionProperties.AllItems(Of spDisplacement)
            supported.UnionWith(model.NamedSelections.NodesInSelection(model, False, d.GetNamedSelection))
        Next
        Assert.Equal(9, supported.Count)
        Assert.All(supported, Sub(n) Assert.Equal(0.0, model.Mesh.X(n)))
    End Sub

    ''' <summary>
    ''' A Universal file with eight nodes and one hex8 opens as a unit cube.
    ''' </summary>
    <Fact>
    Public Sub UnvFileOpensAsHex()
        Dim model As ModelData = New ProjectClass(DataFile("cube.unv"), True, Meters()).ModelerModel

        Assert.Equal(8, model.NumNodes)
        Assert.Equal(1, model.NumElements)
        Assert.Equal(ShapeType.HEX8, model.Element(1).Shape)
        Assert.Equal(1.0, model.Mesh.X(7))
        Assert.Equal(1.0, model.Mesh.Z(7))
    End Sub

    ''' <summary>
    ''' The same Universal file ending with an empty line, as editors often save it, opens the same.
    ''' </summary>
    <Fact>
    Public Sub UnvFileEndingWithAnEmptyLineOpens()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "bridador_cube_blank_end.unv")
        File.WriteAllText(fileName, File.ReadAllText(DataFile("cube.unv")) & vbLf)

        Dim model As ModelData = New ProjectClass(fileName, True, Meters()).ModelerModel

        Assert.Equal(8, model.NumNodes)
        Assert.Equal(ShapeType.HEX8, Assert.Single(model.AllRealElementIds().Select(Function(id) model.Element(id).Shape)))
    End Sub

    ''' <summary>
    ''' An ASCII STL of a tetrahedron's four faces opens as four triangles sharing four corners.
    ''' </summary>
    <Fact>
    Public Sub StlFileOpensAsSharedTriangles()
        Dim model As ModelData = New ProjectClass(DataFile("tetra.stl"), True, Meters()).ModelerModel

        Assert.Equal(4, model.NumElements)
        Assert.Equal(4, model.NumNodes)
        Assert.Equal(ShapeType.TRI3, model.Element(1).Shape)
    End Sub

    ''' <summary>
    ''' A binary PLY whose header lines end in CR LF, as Windows programs write it: one triangle on
    ''' three vertices.
    ''' </summary>
    <Fact>
    Public Sub BinaryPlyWithCrLfHeaderOpensAsATriangle()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "bridador_crlf.ply")
        Using writer As New BinaryWriter(File.Create(fileName))
            writer.Write(Text.Encoding.ASCII.GetBytes("ply" & vbCrLf & "format binary_little_endian 1.0" & vbCrLf & "element vertex 3" & vbCrLf &
                "property float x" & vbCrLf & "property float y" & vbCrLf & "property float z" & vbCrLf & "element face 1" & vbCrLf &
                "property list uchar int vertex_indices" & vbCrLf & "end_header" & vbCrLf))
            For Each v In {0.0F, 0.0F, 0.0F, 1.0F, 0.0F, 0.0F, 0.0F, 1.0F, 0.0F}
                writer.Write(v)
            Next
            writer.Write(CByte(3))
            For Each i In {0, 1, 2}
                writer.Write(i)
            Next
        End Using

        Dim model As ModelData = New ProjectClass(fileName, True, Meters()).ModelerModel

        Assert.Equal(3, model.NumNodes)
        Assert.Equal(1, model.NumElements)
        Assert.Equal(ShapeType.TRI3, model.Element(1).Shape)
        Assert.Equal(1.0, model.Mesh.X(2))
        Assert.Equal(1.0, model.Mesh.Y(3))
    End Sub

    ''' <summary>
    ''' A CalculiX results file of a unit cube stretched by 0.1 along Z (E = 1000, ν = 0) opens as
    ''' the project's solution.
    ''' </summary>
    <Fact>
    Public Sub FrdFileOpensAsTheSolution()
        Dim solution As ModelData = New ProjectClass(DataFile("cube.frd"), True, Meters()).ActiveSolutionModel

        Assert.Equal(8, solution.NumNodes)
        Dim results As SolutionVariableCollection = solution.FieldVariableGroup.ActiveFieldVariables
        Assert.Equal(0.1, results.NodeValue(FieldVariableType.DisplacementZ, 7), 6)
        Assert.Equal(100.0, results.NodeValue(FieldVariableType.StressZZ, 7), 1)
    End Sub

    ''' <summary>
    ''' The same cube with the displacement's "ALL" entity, which is not in the data lines, listed
    ''' before D1 to D3: the three values still go to displacements X, Y and Z.
    ''' </summary>
    <Fact>
    Public Sub FrdComponentsAfterAnAbsentOneKeepTheirVariables()
        Dim lines As List(Of String) = File.ReadAllLines(DataFile("cube.frd")).ToList()
        Dim all As Integer = lines.FindIndex(Function(line) line.StartsWith(" -5  ALL"))
        Dim allLine As String = lines(all)
        lines.RemoveAt(all)
        lines.Insert(lines.FindIndex(Function(line) line.StartsWith(" -5  D1")), allLine)
        Dim fileName As String = TempFile("bridador_absent_entity.frd", lines.ToArray())

        Dim results As SolutionVariableCollection = New ProjectClass(fileName, True, Meters()).ActiveSolutionModel.FieldVariableGroup.ActiveFieldVariables

        Assert.Equal(0.1, results.NodeValue(FieldVariableType.DisplacementZ, 7), 6)
    End Sub

    ''' <summary>
    ''' CalculiX solves the cantilever as the program writes it, and the .frd results read back give
    ''' the beam-theory tip deflection P·L³/(3·E·I) = 0.2 mm within 5 %.
    ''' </summary>
    <Fact>
    Public Sub CalculixCantileverTipDeflection()
        Dim nodes = Cantilever(10)
        Dim directory As String = Path.Combine(Path.GetTempPath(), "bridador_ccx")
        IO.Directory.CreateDirectory(directory)
        Dim inp = WriteInp(Path.Combine(directory, "cantilever.inp"))
        File.Delete(Path.Combine(directory, "cantilever.frd"))

        RunCcx(directory, "cantilever")

        Dim solution As ModelData = FrdFile.Read(Path.Combine(directory, "cantilever.frd"), inp.Reinterpretations)
        Dim results As SolutionVariableCollection = solution.FieldVariables
        If solution.TimeSteps.Count > 0 Then results = solution.TimeSteps.FieldVariables(solution.TimeSteps.TimeStepIds().Last())
        Dim secondMoment As Double = Side ^ 4 / 12
        Dim expected As Double = -1000 * Length ^ 3 / (3 * YoungsModulus * secondMoment)
        Assert.InRange(results.NodeValue(FieldVariableType.DisplacementZ, nodes(10, 1, 1)) / expected, 0.95, 1.05)
    End Sub

    ''' <summary>Runs CalculiX on job.inp in the folder; it must end without error.</summary>
    Private Shared Sub RunCcx(directory As String, job As String)
        Using ccx As New Process
            ' The solver path as the program ships it: other tests change the user's setting.
            ccx.StartInfo.FileName = CStr(Global.Bridador.My.Settings.Properties("CCXSolverPath").DefaultValue)
            ccx.StartInfo.Arguments = job
            ccx.StartInfo.WorkingDirectory = directory
            ccx.StartInfo.UseShellExecute = False
            ccx.StartInfo.RedirectStandardOutput = True
            ccx.Start()
            Dim output As String = ccx.StandardOutput.ReadToEnd()
            ccx.WaitForExit()
            Assert.True(ccx.ExitCode = 0, output)
        End Using
    End Sub

    <Fact>
    Public Sub RenvonixAssemblyOpensWithItsPartsInPlace()
        Global.Bridador.My.Settings.RenvonixDirectory = DialogTests.RenvonixStandIn()
        Dim parts = New ProjectClass(DataFile("two.ad_asm"), True, Meters()).Geometry.CadGeometries()
        Assert.Equal({"Box 1", "Box 2"}, parts.Select(Function(part) part.OccurrenceInfo.OccurrenceName))
        ' The second box is moved 20 mm along x; the transform holds the translation in metres.
        Assert.Equal(0.0, parts(0).OccurrenceInfo.Transform(4, 1), 9)
        Assert.Equal(0.02, parts(1).OccurrenceInfo.Transform(4, 1), 9)
    End Sub

    ''' <summary>
    ''' An initial displacement of 2 mm along X at the cantilever's tip is written to CalculiX as
    ''' that value on DOF 1 of each tip node.
    ''' </summary>
    <Fact>
    Public Sub CalculixInitialDisplacementKeepsItsValue()
        Dim nodes = Cantilever(2)
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.AnalysisType = AnalysisTypeType.DynResp3D
        model.Solver = SolverType.CCX
        model.InitialConditions.SelectionProperties.Add(New spDisplacement(model.NamedSelections.GetByName("tip"), New VectorDouble(1, 0, 0), 0.002, model.Configurations))
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "bridador_initial.inp")

        WriteInp(fileName)

        Dim lines As String() = File.ReadAllLines(fileName)
        Assert.Contains("*INITIAL CONDITIONS,TYPE=DISPLACEMENT", lines)
        Assert.Contains(nodes(2, 1, 1) & ",1,0.002", lines)
    End Sub

    ''' <summary>
    ''' A centrifugal load whose angular velocity grows as 10·t rad/s is written to CalculiX as
    ''' CENTRIF 1 scaled by an amplitude of the squared angular velocity: 100 at t = 1 s.
    ''' </summary>
    <Fact>
    Public Sub CalculixTimeDependentCentrifugalAmplitudeIsSquared()
        Cantilever(2)
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.Solver = SolverType.CCX
        model.TimeStepSettings.TimePeriodWithUnit.NativeValue = 1
        Dim xpiter = New System.Xml.XPath.XPathDocument(New StringReader("<centrifugal><angularvelocity><z unit=""rad/s"" timeunit=""s"">10*t</z></angularvelocity></centrifugal>")).CreateNavigator().Select("centrifugal")
        xpiter.MoveNext()
        model.SelectionProperties.Add(New spCentrifugal(xpiter, model.Configurations))
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "bridador_centrifugal.inp")

        WriteInp(fileName)

        Dim lines As String() = File.ReadAllLines(fileName)
        Assert.Contains("1,100", lines)
    End Sub

    ''' <summary>
    ''' A hex8 in a 3D static analysis is written to CalculiX as the incompatible-mode type only
    ''' while the model's incompatible-mode option is on.
    ''' </summary>
    <Fact>
    Public Sub CalculixHex8TypeFollowsTheIncompatibleModeOption()
        Dim inp As New InpModel
        For Each incompatible In {True, False}
            Dim type = inp.ChooseElementType(AnalysisTypeType.Static3D, ShapeType.HEX8, False, False, False, False, False, False, False, False, incompatible)
            Assert.Equal(If(incompatible, "C3D8I", "C3D8"), type.ToString())
        Next
    End Sub

    ''' <summary>
    ''' One 1 m × 0.1 m quad8 steel shell, 2 mm thick, in a new project for code_aster (nonlinear
    ''' 3D); returns its .comm text after the properties are added by addProperties.
    ''' </summary>
    Private Shared Function CodeAsterShellComm(name As String, addProperties As Action(Of ModelData, Integer())) As String
        Global.Bridador.CommonCode.Project = New ProjectClass
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.AnalysisType = AnalysisTypeType.Nonlinear3D
        Dim mw As New Api.Application(True)
        Dim n As Integer() = {model.AddNode(0, 0, 0), model.AddNode(0.5, 0, 0), model.AddNode(1, 0, 0), model.AddNode(1, 0.05, 0),
                              model.AddNode(1, 0.1, 0), model.AddNode(0.5, 0.1, 0), model.AddNode(0, 0.1, 0), model.AddNode(0, 0.05, 0)}
        mw.new_element("quad8", n)
        Dim steel As String = mw.new_material("steel")
        mw.set_material_type(steel, "mechanical", "isotropic")
        mw.set_material_property(steel, "youngsmodulus", YoungsModulus)
        mw.set_material_property(steel, "poissonratio", 0.3)
        mw.set_material_type(steel, "geometric", "plate")
        mw.set_material_property(steel, "thickness", 0.002)
        mw.set_material(mw.components()(0), steel)
        addProperties(model, n)
        Dim fileName As String = Path.Combine(Path.GetTempPath(), name)
        CodeAsterStudyFiles.Write(model, Global.Bridador.CommonCode.Project.SolutionObjects, fileName)
        Return File.ReadAllText(fileName)
    End Function

    ''' <summary>
    ''' With thermal stress and 100 degrees on a node, every temperature the code_aster study
    ''' refers to is a field made by CREA_CHAMP, and one holds 100 on that node's group.
    ''' </summary>
    <Fact>
    Public Sub CodeAsterTemperaturesAreFields()
        Dim text As String = CodeAsterShellComm("bridador_temperature.comm",
            Sub(model, n)
                Dim hot = model.NamedSelections.AddNodeSelection("hot")
                model.NamedSelections.AddNode(model, hot, n(2))
                model.SelectionProperties.Add(New spThermalStress(model.Configurations))
                model.SelectionProperties.Add(New spTemperature(hot, 100, model.Configurations))
            End Sub)

        Dim references = System.Text.RegularExpressions.Regex.Matches(text, "CHAM_GD=(.*?), INST=")
        Assert.NotEmpty(references)
        For Each reference As System.Text.RegularExpressions.Match In references
            Assert.Contains(vbLf & reference.Groups(1).Value & " = CREA_CHAMP(", text)
        Next
        Assert.Contains("_F(GROUP_NO='temp_1', NOM_CMP=('TEMP', 'TEMP_MIL', 'TEMP_INF', 'TEMP_SUP'), VALE=(100, 100, 100, 100)),", text)
    End Sub

    ''' <summary>
    ''' A 1 s time period with outputs every 0.5 s from 0 gives code_aster the step times 0, 0.5
    ''' and 1, each once.
    ''' </summary>
    <Fact>
    Public Sub CodeAsterStepTimesStartWithOneZero()
        Dim text As String = CodeAsterShellComm("bridador_times.comm",
            Sub(model, n)
                With model.TimeStepSettings
                    .TimePeriodWithUnit.NativeValue = 1
                    .AutomaticIncrementation = True
                    .OutputTimes = TimeStepSettingsClass.OutputTimesType.Regular
                    .RegularTimePointsIncrement.NativeValue = 0.5
                End With
            End Sub)

        Assert.Contains("times = DEFI_LIST_REEL(" & vbLf & "    VALE=(" & vbLf & "        0, 0.5, 1," & vbLf, text.Replace(vbCr, ""))
    End Sub

    ''' <summary>
    ''' A 1 kN force on the two beam elements of a 1 m steel bar is written to code_aster as a
    ''' distributed beam force on one group of both elements.
    ''' </summary>
    <Fact>
    Public Sub CodeAsterBeamForceIsWrittenOnItsElements()
        Global.Bridador.CommonCode.Project = New ProjectClass
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.AnalysisType = AnalysisTypeType.Nonlinear3D
        Dim mw As New Api.Application(True)
        Dim n As Integer() = {model.AddNode(0, 0, 0), model.AddNode(0.5, 0, 0), model.AddNode(1, 0, 0)}
        Dim beams = model.NamedSelections.AddElementSelection("beams")
        model.NamedSelections.AddElement(model, beams, mw.new_element("line2", {n(0), n(1)}))
        model.NamedSelections.AddElement(model, beams, mw.new_element("line2", {n(1), n(2)}))
        Dim steel As String = mw.new_material("steel")
        mw.set_material_type(steel, "mechanical", "isotropic")
        mw.set_material_property(steel, "youngsmodulus", YoungsModulus)
        mw.set_material_property(steel, "poissonratio", 0.3)
        mw.set_material_type(steel, "geometric", "rectbar")
        mw.set_material_property(steel, "recta", Side)
        mw.set_material_property(steel, "rectb", Side)
        mw.set_material(mw.components()(0), steel)
        Dim root = model.NamedSelections.AddNodeSelection("root")
        model.NamedSelections.AddNode(model, root, n(0))
        model.SelectionProperties.Add(New spFixedSupport(root, model.Configurations))
        model.SelectionProperties.Add(New spForce(beams, New VectorDouble(0, 0, -1000), model.Configurations))
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "bridador_beamforce.comm")

        CodeAsterStudyFiles.Write(model, Global.Bridador.CommonCode.Project.SolutionObjects, fileName)

        ' 1 kN over the 1 m of beam is 1000 N per metre on each element.
        Assert.Contains("    FORCE_POUTRE=_F(GROUP_MA='lforce_1_1', FZ=-1000),", File.ReadAllText(fileName))
    End Sub

    ''' <summary>
    ''' A picture opened without dialogs, as a script's open() does, stays in the project and is
    ''' saved with it.
    ''' </summary>
    <Fact>
    Public Sub PictureOpenedSilentlyIsKept()
        Dim picture As String = Path.Combine(Path.GetTempPath(), "bridador_picture.png")
        Using bitmap As New Bitmap(4, 2)
            bitmap.Save(picture, Imaging.ImageFormat.Png)
        End Using
        Dim project As New ProjectClass(picture, True, Meters())
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "bridador_picture.liml")
        project.SaveLimlFile(fileName, False, New SlowThreadBgw())

        Assert.Single(Xml.Linq.XDocument.Load(fileName).Root.Descendants("image"))
    End Sub

    Private Shared Function TempFile(name As String, ParamArray lines() As String) As String
        Dim fileName As String = Path.Combine(Path.GetTempPath(), name)
        File.WriteAllLines(fileName, lines)
        Return fileName
    End Function

    Private Shared ReadOnly Tri6Msh As String() = {
        "$MeshFormat", "2.2 0 8", "$EndMeshFormat",
        "$Nodes", "6", "1 0 0 0", "2 1 0 0", "3 0 1 0", "4 0.5 0 0", "5 0.5 0.5 0", "6 0 0.5 0", "$EndNodes",
        "$Elements", "1", "1 9 2 1 1 1 2 3 4 5 6", "$EndElements"}

    ''' <summary>
    ''' Gmsh element-node values of a 6-node triangle, each equal to its node's number, land on
    ''' those nodes although Gmsh lists the corners before the midsides.
    ''' </summary>
    <Fact>
    Public Sub GmshElementNodeValuesLandOnTheirNodes()
        Dim fileName = TempFile("bridador_tri6.msh", Tri6Msh.Concat({
            "$ElementNodeData", "1", """T""", "1", "0.0", "3", "0", "1", "1", "1 6 1 2 3 4 5 6", "$EndElementNodeData"}).ToArray())

        Dim solution As ModelData = New ProjectClass(fileName, True, Meters()).ActiveSolutionModel

        Dim t = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable("T")
        For j = 1 To 6
            Assert.Equal(CDbl(solution.Element(1).Node(j)), solution.TimeSteps.ElementValue(0, t, 1, j))
        Next
    End Sub

    ''' <summary>
    ''' Gmsh node data with a fourth integer tag (the partition, as Gmsh writes it for partitioned
    ''' meshes) opens with every value on its node.
    ''' </summary>
    <Fact>
    Public Sub GmshNodeDataWithFourIntegerTagsOpens()
        Dim fileName = TempFile("bridador_tags.msh", Tri6Msh.Concat({
            "$NodeData", "1", """U""", "1", "0.0", "4", "0", "1", "6", "0", "1 10", "2 20", "3 30", "4 40", "5 50", "6 60", "$EndNodeData"}).ToArray())

        Dim solution As ModelData = New ProjectClass(fileName, True, Meters()).ActiveSolutionModel

        Dim u = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable("U")
        For n = 1 To 6
            Assert.Equal(10.0 * n, solution.TimeSteps(0, u, n))
        Next
    End Sub

    ''' <summary>
    ''' A pressure on face 1, the square base, of a C3D5 pyramid named by its element set is put on
    ''' the base.
    ''' </summary>
    <Fact>
    Public Sub InpPyramidPressureIsOnItsBase()
        Dim fileName = TempFile("bridador_pyramid.inp",
            "*NODE", "1,0,0,0", "2,1,0,0", "3,1,1,0", "4,0,1,0", "5,0.5,0.5,1",
            "*ELEMENT,TYPE=C3D5,ELSET=E", "1,1,2,3,4,5",
            "*MATERIAL,NAME=M", "*ELASTIC", "2e11,0.3", "*SOLID SECTION,ELSET=E,MATERIAL=M",
            "*STEP", "*STATIC", "*DLOAD", "E,P1,1000", "*END STEP")

        Dim model As ModelData = New ProjectClass(fileName, True, Meters()).ModelerModel

        Dim pressure = model.SelectionProperties.AllItems(Of spPressure).Single()
        Assert.Equal({New AFace(1, 5)}, pressure.GetNamedSelection.Faces())
    End Sub

    ''' <summary>
    ''' An orthotropic shell in the YZ plane facing -X, with no orientation given, gets its first
    ''' material direction in its plane.
    ''' </summary>
    <Fact>
    Public Sub InpOrthotropicShellFacingMinusXGetsInPlaneDirection()
        Dim fileName = TempFile("bridador_shell.inp",
            "*NODE", "1,0,0,0", "2,0,0,1", "3,0,1,1", "4,0,1,0",
            "*ELEMENT,TYPE=S4,ELSET=E", "1,1,2,3,4",
            "*MATERIAL,NAME=M", "*ELASTIC,TYPE=ENGINEERING CONSTANTS", "1e11,1e10,1e10,0.3,0.3,0.3,5e9,5e9", "5e9",
            "*SHELL SECTION,ELSET=E,MATERIAL=M", "0.01")

        Dim model As ModelData = New ProjectClass(fileName, True, Meters()).ModelerModel

        Dim normal = model.Element(1).Face(5).NormalApprox(Nothing)
        Assert.Equal(-1.0, normal.X, 6)
        Assert.Equal(0.0, model.Element(1).PerElementOrientation.VectorU.Dot(normal), 6)
    End Sub

    ''' <summary>
    ''' A cylindrical orientation, which the reader does not take, leaves the solid's orientation
    ''' at its default instead of setting zero directions.
    ''' </summary>
    <Fact>
    Public Sub InpCylindricalOrientationLeavesSolidDefault()
        Dim fileName = TempFile("bridador_cylindrical.inp",
            "*NODE", "1,0,0,0", "2,1,0,0", "3,0,1,0", "4,0,0,1",
            "*ELEMENT,TYPE=C3D4,ELSET=E", "1,1,2,3,4",
            "*MATERIAL,NAME=M", "*ELASTIC", "2e11,0.3",
            "*ORIENTATION,NAME=OR,SYSTEM=CYLINDRICAL", "0,0,0,0,0,1",
            "*SOLID SECTION,ELSET=E,MATERIAL=M,ORIENTATION=OR")

        Dim model As ModelData = New ProjectClass(fileName, True, Meters()).ModelerModel

        Assert.Equal(OrientationType.DefaultWay, model.Element(1).PerElementOrientation.OrientationWay)
    End Sub

    ''' <summary>
    ''' *NCOPY with SHIFT and MULTIPLE=2 steps each copy on by the shift from the one before: a
    ''' square copied twice 1 up gives two hex8 layers, 2 high.
    ''' </summary>
    <Fact>
    Public Sub InpNcopyStepsEachCopyByTheShift()
        Dim fileName = TempFile("bridador_ncopy.inp",
            "*NODE,NSET=N", "1,0,0,0", "2,1,0,0", "3,1,1,0", "4,0,1,0",
            "*NCOPY,CHANGENUMBER=4,OLDSET=N,SHIFT,MULTIPLE=2", "0,0,1",
            "*ELEMENT,TYPE=C3D8,ELSET=E", "1,1,2,3,4,5,6,7,8", "2,5,6,7,8,9,10,11,12")

        Dim model As ModelData = New ProjectClass(fileName, True, Meters()).ModelerModel

        Assert.Equal({0.0, 1.0, 2.0}, model.AllNodeIds().Select(Function(n) model.Mesh.Z(n)).Distinct().OrderBy(Function(z) z))
    End Sub

    ''' A 13-node pyramid, its base fixed and 1 kN down on its apex, is written as the degenerate
    ''' 20-node hex CalculiX takes (apex on the top corners and top edges, the apex-edge mid-side
    ''' nodes on the vertical edges), and CalculiX solves it.
    ''' </summary>
    <Fact>
    Public Sub CalculixSolvesA13NodePyramid()
        Global.Bridador.CommonCode.Project = New ProjectClass
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.AnalysisType = AnalysisTypeType.Static3D
        Dim corners = {New VectorDouble(0, 0, 0), New VectorDouble(Side, 0, 0), New VectorDouble(Side, Side, 0), New VectorDouble(0, Side, 0), New VectorDouble(Side / 2, Side / 2, Side)}
        Dim links As New List(Of Integer)
        For Each c In corners
            links.Add(model.AddNode(c.X, c.Y, c.Z))
        Next
        ' Mid-side nodes of the base edges, then of the edges to the apex.
        Dim edges = {{0, 1}, {1, 2}, {2, 3}, {3, 0}, {0, 4}, {1, 4}, {2, 4}, {3, 4}}
        For e = 0 To 7
            links.Add(model.AddNode((corners(edges(e, 0)).X + corners(edges(e, 1)).X) / 2, (corners(edges(e, 0)).Y + corners(edges(e, 1)).Y) / 2, (corners(edges(e, 0)).Z + corners(edges(e, 1)).Z) / 2))
        Next
        Dim id As Integer = model.AddElement(ShapeType.PYR13, links.ToArray())
        Dim steel As MaterialProperties = model.Materials.Add("steel")
        steel.MechanicalType = MaterialTypeType.Isotropic
        steel.Prop(MaterialProp.YoungsModulus) = YoungsModulus
        steel.Prop(MaterialProp.PoissonRatio) = 0.3
        model.Components.Material(0) = steel
        Dim base As FaceSelection = model.NamedSelections.AddFaceSelection("base")
        model.NamedSelections.AddFace(base, New AFace(id, 5))
        Dim apex = model.NamedSelections.AddNodeSelection("apex")
        model.NamedSelections.AddNode(model, apex, links(4))
        model.SelectionProperties.Add(New spFixedSupport(base, model.Configurations))
        model.SelectionProperties.Add(New spForce(apex, New VectorDouble(0, 0, -1000), model.Configurations))
        Dim directory As String = Path.Combine(Path.GetTempPath(), "bridador_ccx")
        IO.Directory.CreateDirectory(directory)
        WriteInp(Path.Combine(directory, "pyramid.inp"))

        RunCcx(directory, "pyramid")
    End Sub

    ''' <summary>
    ''' An old file whose analysis keeps one decimated time step (decimationnumber 1) opens.
    ''' </summary>
    <Fact>
    Public Sub OldFileWithOneDecimatedTimeStepOpens()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "bridador_decimation.liml")
        File.WriteAllText(fileName, File.ReadAllText(DataFile("cantilever.liml")).Replace("<analysis type=""S30"" />", "<analysis type=""S30"" decimationnumber=""1"" />"))

        Dim model As ModelData = New ProjectClass(fileName, True, Meters()).ModelerModel

        Assert.Equal(4, model.NumElements)
    End Sub

    ''' <summary>
    ''' Removing the results from a solved file written without indentation, with the solutions of
    ''' two configurations, keeps both solutions under the root.
    ''' </summary>
    <Fact>
    Public Sub RemoveSolutionKeepsTheSolutionsApart()
        Dim doc = Xml.Linq.XDocument.Load(DataFile("cantilever_solved.liml"))
        doc.Root.Add(New Xml.Linq.XElement(doc.Root.Element("solution")))
        Dim solved As String = Path.Combine(Path.GetTempPath(), "bridador_two_solutions.liml")
        doc.Save(solved, Xml.Linq.SaveOptions.DisableFormatting)
        Dim cleared As String = Path.Combine(Path.GetTempPath(), "bridador_cleared.liml")

        CommonCode.RemoveSolution(solved, cleared)

        Dim root = Xml.Linq.XDocument.Load(cleared).Root
        Assert.Equal(2, root.Elements("solution").Count())
        Assert.Empty(root.Descendants("results"))
    End Sub

End Class
