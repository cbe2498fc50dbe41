''' <summary>
''' The internal solver through ModelData.Solve, called as frmSolver calls it, on small block
''' models of hex8 elements built through the scripting API.
''' </summary>
<Collection("Program")>
Public Class SolverTests

    ' Steel beam along X, 1 m long with a 0.1 m square section.
    Private Const YoungsModulus As Double = 200000000000.0
    Private Const Density As Double = 7850
    Private Const Length As Double = 1.0
    Private Const Side As Double = 0.1
    Private Const SecondMoment As Double = Side ^ 4 / 12

    ''' <summary>The elements of the last block at its i = 0 end.</summary>
    Private Shared RootElements As New List(Of Integer)

    ''' <summary>Node ids of a block of nx × ny × nz hex8 elements, indexed (i, j, k) along X, Y, Z.</summary>
    Private Shared Function Block(mw As Api.Application, nx As Integer, ny As Integer, nz As Integer) As Integer(,,)
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        Dim n(nx, ny, nz) As Integer
        For k = 0 To nz
            For j = 0 To ny
                For i = 0 To nx
                    n(i, j, k) = model.AddNode(i * Length / nx, j * Side / ny, k * Side / nz)
                Next
            Next
        Next
        RootElements.Clear()
        For k = 0 To nz - 1
            For j = 0 To ny - 1
                For i = 0 To nx - 1
                    Dim id As Integer = mw.new_element("hex8", {n(i, j, k), n(i + 1, j, k), n(i + 1, j + 1, k), n(i, j + 1, k),
                                            n(i, j, k + 1), n(i + 1, j, k + 1), n(i + 1, j + 1, k + 1), n(i, j + 1, k + 1)})
                    If i = 0 Then RootElements.Add(id)
                Next
            Next
        Next
        Return n
    End Function

    Private Shared Function NewModel(analysisType As AnalysisTypeType, nx As Integer, ByRef nodes As Integer(,,)) As Api.Application
        Global.Bridador.CommonCode.Project = New ProjectClass
        Global.Bridador.CommonCode.Project.ModelerModel.AnalysisType = analysisType
        Dim mw As New Api.Application(True)
        nodes = Block(mw, nx, 2, 2)
        Dim steel As String = mw.new_material("steel")
        mw.set_material_type(steel, "mechanical", "isotropic")
        mw.set_material_property(steel, "youngsmodulus", YoungsModulus)
        mw.set_material_property(steel, "poissonratio", 0.3)
        mw.set_material_type(steel, "density", "simple")
        mw.set_material_property(steel, "density", Density)
        mw.set_material_type(steel, "thermal", "isotropic")
        mw.set_material_property(steel, "thermalconductivity", 50.0)
        mw.set_material(mw.components()(0), steel)
        Return mw
    End Function

    ''' <summary>The nodes at one end of the block, i = 0 or i = nx.</summary>
    Private Shared Function EndSelection(mw As Api.Application, nodes As Integer(,,), i As Integer, name As String) As INamedSelection
        Dim selection As String = mw.new_node_selection(name)
        For j = 0 To nodes.GetUpperBound(1)
            For k = 0 To nodes.GetUpperBound(2)
                mw.add_to_named_selection(selection, nodes(i, j, k))
            Next
        Next
        Return Global.Bridador.CommonCode.Project.ModelerModel.NamedSelections.GetByName(selection)
    End Function

    ''' <summary>
    ''' The faces at the i = 0 end (hex8 face 6: nodes 4, 1, 5, 8). A fixed support holds picked
    ''' nodes only where they have rotational DOFs, so solids are held by their faces.
    ''' </summary>
    Private Shared Function RootFaceSelection(mw As Api.Application) As INamedSelection
        Dim selection As String = mw.new_face_selection("root")
        For Each id In RootElements
            mw.add_to_named_selection(selection, New Api.FaceId(id, 6))
        Next
        Return Global.Bridador.CommonCode.Project.ModelerModel.NamedSelections.GetByName(selection)
    End Function

    Private Shared Sub AddProperty(p As ISelectionProperty)
        Global.Bridador.CommonCode.Project.ModelerModel.SelectionProperties.Add(p)
    End Sub

    Private Shared Function Configurations() As IConfigurationCollection
        Return Global.Bridador.CommonCode.Project.ModelerModel.Configurations
    End Function

    ''' <summary>Solves a solution copy of the modeler model, as frmSolver does; messages collects the log.</summary>
    Private Shared Function Solve(messages As List(Of String), ByRef solved As Boolean) As ModelData
        Dim project = Global.Bridador.CommonCode.Project
        Dim solving As New ModelData(project.ModelerModel, True, False)
        Dim worker As New System.ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        AddHandler worker.ProgressChanged, Sub(sender, e) messages.Add(CType(e.UserState, SolverProgressMessage).Text)
        solved = solving.Solve(New SolverProgressWindow(worker), project.SolutionObjects, project.UserPathify(), "")
        Return solving
    End Function

    ''' <summary>
    ''' 1 kN down at the free end of a 10-element cantilever: beam theory gives P·L³/(3·E·I) = 0.2 mm;
    ''' the mesh, with shear, stays within 5 %.
    ''' </summary>
    <Fact>
    Public Sub CantileverTipDeflectionMatchesBeamTheory()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Static3D, 10, nodes)
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))
        AddProperty(New spForce(EndSelection(mw, nodes, 10, "tip"), New VectorDouble(0, 0, -1000), Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Dim expected As Double = -1000 * Length ^ 3 / (3 * YoungsModulus * SecondMoment)
        Dim tip As Double = solution.FieldVariables.NodeValue(FieldVariableType.DisplacementZ, nodes(10, 1, 1))
        Assert.InRange(tip / expected, 0.95, 1.05)
    End Sub

    ''' <summary>
    ''' 1 N down along the free edge of a 1 m × 0.1 m × 2 mm steel strip (ν = 0) of two QUAD8
    ''' shells clamped at x = 0: beam theory gives P·L³/(3·E·I) = 25 mm. With the strains tied
    ''' (MITC8) the shells stay within 2 %; interpolated directly they lock in shear (−6 %).
    ''' </summary>
    <Fact>
    Public Sub Quad8ShellCantileverTipDeflectionMatchesBeamTheory()
        Const nx As Integer = 2, thickness As Double = 0.002
        Global.Bridador.CommonCode.Project = New ProjectClass
        Global.Bridador.CommonCode.Project.ModelerModel.AnalysisType = AnalysisTypeType.Static3D
        Dim mw As New Api.Application(True)
        ' Nodes on a (2·nx + 1) × 3 grid, without the element centres.
        Dim n(2 * nx, 2) As Integer
        For i = 0 To 2 * nx
            For j = 0 To 2
                If i Mod 2 = 0 Or j <> 1 Then n(i, j) = Global.Bridador.CommonCode.Project.ModelerModel.AddNode(i * Length / (2 * nx), j * Side / 2, 0)
            Next
        Next
        Dim first As Integer = mw.new_element("quad8", {n(0, 0), n(1, 0), n(2, 0), n(2, 1), n(2, 2), n(1, 2), n(0, 2), n(0, 1)})
        For i = 2 To 2 * nx - 2 Step 2
            mw.new_element("quad8", {n(i, 0), n(i + 1, 0), n(i + 2, 0), n(i + 2, 1), n(i + 2, 2), n(i + 1, 2), n(i, 2), n(i, 1)})
        Next
        Dim steel As String = mw.new_material("steel")
        mw.set_material_type(steel, "mechanical", "isotropic")
        mw.set_material_property(steel, "youngsmodulus", YoungsModulus)
        mw.set_material_property(steel, "poissonratio", 0.0)
        mw.set_material_type(steel, "geometric", "plate")
        mw.set_material_property(steel, "thickness", thickness)
        mw.set_material(mw.components()(0), steel)
        ' The first element's face 4 is its edge at x = 0 (a fixed support holds shells by faces).
        Dim root As String = mw.new_face_selection("root"), tip As String = mw.new_node_selection("tip")
        mw.add_to_named_selection(root, New Api.FaceId(first, 4))
        For j = 0 To 2
            mw.add_to_named_selection(tip, n(2 * nx, j))
        Next
        Dim selections = Global.Bridador.CommonCode.Project.ModelerModel.NamedSelections
        AddProperty(New spFixedSupport(selections.GetByName(root), Configurations()))
        AddProperty(New spForce(selections.GetByName(tip), New VectorDouble(0, 0, -1), Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Dim expected As Double = -1 * Length ^ 3 / (3 * YoungsModulus * Side * thickness ^ 3 / 12)
        Dim deflection As Double = 0
        For j = 0 To 2
            deflection += solution.FieldVariables.NodeValue(FieldVariableType.DisplacementZ, n(2 * nx, j)) / 3
        Next
        Assert.InRange(deflection / expected, 0.98, 1.02)
    End Sub

    ''' <summary>
    ''' First bending mode of the free cantilever: (1.875² / 2π)·√(E·I / (ρ·A·L⁴)) ≈ 81.5 Hz.
    ''' </summary>
    <Fact>
    Public Sub CantileverFirstFrequencyMatchesBeamTheory()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Eigen3D, 10, nodes)
        Global.Bridador.CommonCode.Project.ModelerModel.NumberOfModes = 3
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Dim expected As Double = 1.8751 ^ 2 / (2 * Math.PI) * Math.Sqrt(YoungsModulus * SecondMoment / (Density * Side * Side * Length ^ 4))
        Assert.InRange(solution.Modes.NativeFrequency(1).Value / expected, 0.95, 1.05)
    End Sub

    ''' <summary>
    ''' The cantilever as five beam elements of a 0.1 m square bar: among its first five modes the
    ''' torsion mode (≈ 720 Hz, after two pairs of bending modes) shows a twist angle at the tip.
    ''' </summary>
    <Fact>
    Public Sub BeamModesShowTheirTwistAngle()
        Global.Bridador.CommonCode.Project = New ProjectClass
        Dim project = Global.Bridador.CommonCode.Project
        project.ModelerModel.AnalysisType = AnalysisTypeType.Eigen3D
        project.ModelerModel.NumberOfModes = 5
        Dim mw As New Api.Application(True)
        Dim n(5) As Integer
        For i = 0 To 5
            n(i) = project.ModelerModel.AddNode(i * Length / 5, 0, 0)
        Next
        Dim tip As Integer
        For i = 0 To 4
            tip = mw.new_element("line2", {n(i), n(i + 1)})
        Next
        Dim steel As String = mw.new_material("steel")
        mw.set_material_type(steel, "mechanical", "isotropic")
        mw.set_material_property(steel, "youngsmodulus", YoungsModulus)
        mw.set_material_property(steel, "poissonratio", 0.3)
        mw.set_material_type(steel, "density", "simple")
        mw.set_material_property(steel, "density", Density)
        mw.set_material_type(steel, "geometric", "rectbar")
        mw.set_material_property(steel, "recta", Side)
        mw.set_material_property(steel, "rectb", Side)
        mw.set_material(mw.components()(0), steel)
        Dim root As String = mw.new_node_selection("root")
        mw.add_to_named_selection(root, n(0))
        AddProperty(New spFixedSupport(project.ModelerModel.NamedSelections.GetByName(root), Configurations()))
        Dim twist = project.SolutionObjects.AddMacro(FieldVariableType.TwistAngle, False)

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)
        Assert.True(solved, String.Join(vbLf, messages))
        solution.GenerateFieldVariables(twist)

        Assert.Contains(solution.Modes.ModesNumbers, Function(mode) Math.Abs(If(solution.Modes.FieldVariables(mode).ElementValueNullable(FieldVariableType.TwistAngle, tip, 2), 0.0)) > 0.001)
    End Sub

    ''' <summary>
    ''' 0 °C at one end and 100 °C at the other of a bar with no other heat flow: the temperature
    ''' rises linearly along it at every node.
    ''' </summary>
    <Fact>
    Public Sub SteadyThermalBarHasLinearTemperature()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.ThermalSteady3D, 5, nodes)
        AddProperty(New spTemperature(EndSelection(mw, nodes, 0, "cold"), 0.0, Configurations()))
        AddProperty(New spTemperature(EndSelection(mw, nodes, 5, "hot"), 100.0, Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        For i = 0 To 5
            Assert.Equal(100.0 * i / 5, solution.FieldVariables.NodeValue(FieldVariableType.Temperature, nodes(i, 1, 2)), 6)
        Next
    End Sub

    ''' <summary>
    ''' The steel bar (ρ·c·V = 39 250 J/K) heated throughout by a heat flow rising from 0 to 1 kW over
    ''' 1 s, in four steps: it takes up ∫Q dt = 500 J, so it warms evenly by 500 / 39 250 K.
    ''' </summary>
    <Fact>
    Public Sub TransientBarTakesUpTheHeatOfARisingHeatFlow()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.ThermalTransient3D, 1, nodes)
        mw.set_material_property("steel", "specificheat", 500.0)
        Dim settings = Global.Bridador.CommonCode.Project.ModelerModel.TimeStepSettings
        settings.TimePeriodWithUnit.NativeValue = 1
        settings.RequestedTimeStepSize.NativeValue = 0.25
        Dim bar As String = mw.new_element_selection("bar")
        For id = 1 To Global.Bridador.CommonCode.Project.ModelerModel.NumElements
            mw.add_to_named_selection(bar, id)
        Next
        Dim heat As New spHeatFlow(Global.Bridador.CommonCode.Project.ModelerModel.NamedSelections.GetByName(bar), 0, Configurations())
        heat.ComponentsByName.Item("value") = New LoadComponentTimeList(heat.ComponentsByName.Item("value"), {New List(Of Double)({0, 0}), New List(Of Double)({1, 1000})})
        AddProperty(heat)

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Dim expected As Double = 500 / (Density * 500 * Length * Side * Side)
        Assert.Equal(expected, solution.TimeSteps(4, FieldVariableType.Temperature, nodes(0, 0, 0)), 9)
        Assert.Equal(expected, solution.TimeSteps(4, FieldVariableType.Temperature, nodes(1, 1, 1)), 9)
    End Sub

    ''' <summary>
    ''' A loaded model with no supports can move freely: the solve fails with the solver's
    ''' "underconstrained" error and the log ends with "Failed".
    ''' </summary>
    <Fact>
    Public Sub ModelWithoutSupportsReportsUnderconstrained()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Static3D, 2, nodes)
        AddProperty(New spForce(EndSelection(mw, nodes, 2, "tip"), New VectorDouble(0, 0, -1000), Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Solve(messages, solved)

        Assert.False(solved)
        Assert.Contains(messages, Function(m) m IsNot Nothing AndAlso m.StartsWith("Error:") AndAlso m.Contains("underconstrained"))
        Assert.Equal("Failed", messages.Last())
    End Sub

    ''' <summary>
    ''' The internal solver finds buckling factors about the shift point, so a Buckling 3D model left at
    ''' the default shift of zero reports it on its analysis node.
    ''' </summary>
    <Fact>
    Public Sub BucklingWithZeroShiftPointReportsIt()
        Dim nodes As Integer(,,) = Nothing
        NewModel(AnalysisTypeType.Buckling3D, 2, nodes)
        Dim project = Global.Bridador.CommonCode.Project

        Dim analysis = project.ModelerModel.ManagerTreeNodes(project).OfType(Of ManagerCustomTreeNode).First(Function(n) n.Text.StartsWith("Analysis"))

        Assert.Contains(analysis.ErrorMessages, Function(m) m.Severity = ErrorSeverity.Fatal AndAlso m.Message.StartsWith("Shift point is zero."))
    End Sub

    ''' <summary>
    ''' A solution handed to the project as frmSolver hands it (which generates its field variables and
    ''' extremes) fails no debug assertion, which would stall the program for minutes.
    ''' </summary>
    <Fact>
    Public Sub DynamicResponseSolutionGeneratesItsResults()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.DynResp3D, 2, nodes)
        Dim settings = Global.Bridador.CommonCode.Project.ModelerModel.TimeStepSettings
        settings.TimePeriodWithUnit.NativeValue = 0.002
        settings.RequestedTimeStepSize.NativeValue = 0.0005
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))
        AddProperty(New spForce(EndSelection(mw, nodes, 2, "tip"), New VectorDouble(0, 0, -1000), Configurations()))
        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)
        Assert.True(solved, String.Join(vbLf, messages))
        Dim project = Global.Bridador.CommonCode.Project
        Dim failures As New StringWriter, listener As New System.Diagnostics.TextWriterTraceListener(failures)
        System.Diagnostics.Trace.Listeners.Add(listener)

        Try
            project(project.Configurations.Configurations(0), True) = solution
        Finally
            System.Diagnostics.Trace.Listeners.Remove(listener)
        End Try

        Assert.Equal("", failures.ToString())
    End Sub

    ''' <summary>
    ''' An impedance at one end of a fluid column held at 0 Pa at the other makes the acoustic solve
    ''' complex; its solution, with the pressure modulus, is handed to the project as frmSolver hands it.
    ''' </summary>
    <Fact>
    Public Sub ComplexAcousticSolutionIsHandedToTheProject()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.HelmholtzAcoustic3D, 4, nodes)
        Global.Bridador.CommonCode.Project.ModelerModel.NumberOfModes = 1
        mw.set_material_property("steel", "speedofsound", 340.0)
        AddProperty(New spFluidPressure(EndSelection(mw, nodes, 4, "open"), 0.0, Configurations()))
        AddProperty(New spImpedance(RootFaceSelection(mw), 4080.0, 0.0, Configurations()))
        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)
        Assert.True(solved, String.Join(vbLf, messages))

        Dim project = Global.Bridador.CommonCode.Project
        project(project.Configurations.Configurations(0), True) = solution

        Assert.Same(solution, project.Configurations.Configurations(0).SolutionModel)
    End Sub

    ''' <summary>
    ''' A displacement constraint along (0.6, 0.8, 0) on the tip of the cantilever, pushed along −Y:
    ''' the tip nodes keep 0.6·ux + 0.8·uy = 0 and still move.
    ''' </summary>
    <Fact>
    Public Sub SlantedDisplacementConstraintHoldsItsDirection()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Static3D, 2, nodes)
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))
        Dim tip = EndSelection(mw, nodes, 2, "tip")
        AddProperty(New spDisplacement(tip, New VectorDouble(0.6, 0.8, 0), 0, Configurations()))
        AddProperty(New spForce(tip, New VectorDouble(0, -1000, 0), Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Dim ux As Double = solution.FieldVariables.NodeValue(FieldVariableType.DisplacementX, nodes(2, 1, 1))
        Dim uy As Double = solution.FieldVariables.NodeValue(FieldVariableType.DisplacementY, nodes(2, 1, 1))
        Assert.True(uy < -0.0000001, uy.ToString)
        Assert.Equal(0, 0.6 * ux + 0.8 * uy, 12)
    End Sub

    ''' <summary>
    ''' 0.6 mm along (0.6, 0.8, 0) and 0 along Y on the same tip nodes: together they move the tip
    ''' 1 mm along X and hold it in Y.
    ''' </summary>
    <Fact>
    Public Sub SlantedAndAxialDisplacementsOnOneNodeBothHold()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Static3D, 2, nodes)
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))
        Dim tip = EndSelection(mw, nodes, 2, "tip")
        AddProperty(New spDisplacement(tip, New VectorDouble(0.6, 0.8, 0), 0.0006, Configurations()))
        AddProperty(New spDisplacement(tip, New VectorDouble(0, 1, 0), 0, Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Assert.Equal(0.001, solution.FieldVariables.NodeValue(FieldVariableType.DisplacementX, nodes(2, 1, 1)), 12)
        Assert.Equal(0, solution.FieldVariables.NodeValue(FieldVariableType.DisplacementY, nodes(2, 1, 1)), 12)
    End Sub

    ''' <summary>F·L/(E·π·(r₂²−r₁²)): 1 kN stretching the steel tube of AxisymmetricTube, 1.45e-8 m.</summary>
    Private Const TubeStretch As Double = 1000 * Length / (YoungsModulus * Math.PI * (0.6 ^ 2 - 0.5 ^ 2))

    ''' <summary>
    ''' A steel tube r 0.5–0.6 m, 1 m long along Y, as one axisymmetric quad4 (ν = 0): its root
    ''' edge fixed and 1 kN along the axis on its tip edge. Returns a tip node.
    ''' </summary>
    Private Shared Function AxisymmetricTube(analysisType As AnalysisTypeType) As Integer
        Global.Bridador.CommonCode.Project = New ProjectClass
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.AnalysisType = analysisType
        Dim mw As New Api.Application(True)
        Dim tip As Integer = model.AddNode(0.6, Length, 0)
        Dim id As Integer = mw.new_element("quad4", {model.AddNode(0.5, 0, 0), model.AddNode(0.6, 0, 0), tip, model.AddNode(0.5, Length, 0)})
        Dim steel As String = mw.new_material("steel")
        mw.set_material_type(steel, "mechanical", "isotropic")
        mw.set_material_property(steel, "youngsmodulus", YoungsModulus)
        mw.set_material_property(steel, "poissonratio", 0.0)
        mw.set_material_type(steel, "density", "simple")
        mw.set_material_property(steel, "density", Density)
        mw.set_material(mw.components()(0), steel)
        Dim root As String = mw.new_face_selection("root"), top As String = mw.new_face_selection("top")
        mw.add_to_named_selection(root, New Api.FaceId(id, 1))
        mw.add_to_named_selection(top, New Api.FaceId(id, 3))
        AddProperty(New spFixedSupport(model.NamedSelections.GetByName(root), Configurations()))
        AddProperty(New spForce(model.NamedSelections.GetByName(top), New VectorDouble(0, 1000, 0), Configurations()))
        Return tip
    End Function

    ''' <summary>The axisymmetric tube stretches as a rod: stiffness per radian, as the loads.</summary>
    <Fact>
    Public Sub AxisymmetricTubeStretchesAsARod()
        Dim tip = AxisymmetricTube(AnalysisTypeType.StaticAxi)

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Assert.InRange(solution.FieldVariables.NodeValue(FieldVariableType.DisplacementY, tip) / TubeStretch, 0.99, 1.01)
    End Sub

    ''' <summary>
    ''' Under the step load the one-element tube swings as TubeStretch·(1 − cos ωt) with
    ''' ω² = 3·E/(ρ·L²) (consistent mass, per radian as the stiffness): half a period on, the tip
    ''' is at twice the static stretch.
    ''' </summary>
    <Fact>
    Public Sub AxisymmetricTubeSwingsToTwiceItsStretch()
        Dim tip = AxisymmetricTube(AnalysisTypeType.DynRespAxi)
        Dim halfPeriod As Double = Math.PI * Math.Sqrt(Density * Length ^ 2 / (3 * YoungsModulus))
        Dim settings = Global.Bridador.CommonCode.Project.ModelerModel.TimeStepSettings
        settings.RequestedTimeStepSize.NativeValue = halfPeriod / 50
        settings.TimePeriodWithUnit.NativeValue = halfPeriod

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Dim last As Integer = solution.TimeSteps.NearistTimeStep(halfPeriod)
        Assert.InRange(solution.TimeSteps(last, FieldVariableType.DisplacementY, tip) / (2 * TubeStretch), 0.98, 1.02)
    End Sub

    ''' <summary>
    ''' Nonlinear static 3D is left to the external solvers (AnalysisTypeValidity): the internal
    ''' solver says so and solves nothing.
    ''' </summary>
    <Fact>
    Public Sub NonlinearStaticIsNotSolvedByTheInternalSolver()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Nonlinear3D, 1, nodes)
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Solve(messages, solved)

        Assert.False(solved)
        Assert.Contains("Error: Nonlinear static 3D is not solved by the internal solver.", messages)
    End Sub

    ''' <summary>
    ''' A table that saves a CSV file after solving holds the displacement magnitude, which the
    ''' solve derives from the components before it writes the save-on-solve outputs.
    ''' </summary>
    <Fact>
    Public Sub SaveOnSolveTableHoldsTheDerivedMagnitude()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Static3D, 2, nodes)
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))
        AddProperty(New spForce(EndSelection(mw, nodes, 2, "tip"), New VectorDouble(0, 0, -1000), Configurations()))
        Dim project = Global.Bridador.CommonCode.Project
        project.SolutionObjects.AddMacro(FieldVariableType.DisplacementMag, False)
        Dim table As New Table(project.Configurations)
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "BridadorTable" & Guid.NewGuid().ToString("N") & ".csv")
        table.Options.SaveOnSolveFileName = fileName
        table.Options.AddComponent(mw.components()(0))
        table.Options.AddFieldVariable(FieldVariableType.DisplacementMag, New UnitClass(QuantityType.First))
        project.SolutionObjects.Rename(table, "Table")
        project.SolutionObjects.AddObject(table)

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Dim tip As Integer = nodes(2, 1, 1)
        Dim row As String = File.ReadAllLines(fileName).Single(Function(line) line.StartsWith(tip & ","))
        Dim expected As Double = Math.Sqrt(solution.FieldVariables.NodeValue(FieldVariableType.DisplacementX, tip) ^ 2 +
                                           solution.FieldVariables.NodeValue(FieldVariableType.DisplacementY, tip) ^ 2 +
                                           solution.FieldVariables.NodeValue(FieldVariableType.DisplacementZ, tip) ^ 2)
        Assert.Equal(expected, Double.Parse(row.Split(","c)(1), Globalization.CultureInfo.InvariantCulture), 12)
    End Sub

    ''' <summary>
    ''' A stress linearization line through the depth of the cantilever at mid-span lists its
    ''' membrane plus bending stress along the beam (local y along X) at the two ends under its
    ''' tree node: beam theory gives ±M·c/I = ±500 N·m · 0.05 m / I = ±3.0 MPa (the mesh ±3.05 MPa).
    ''' </summary>
    <Fact>
    Public Sub StressLinearizationNodeShowsMembranePlusBending()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Static3D, 4, nodes)
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))
        AddProperty(New spForce(EndSelection(mw, nodes, 4, "tip"), New VectorDouble(0, 0, -1000), Configurations()))
        Dim project = Global.Bridador.CommonCode.Project
        project.SolutionObjects.AddMacro(FieldVariableType.StressXX, False)
        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)
        Assert.True(solved, String.Join(vbLf, messages))

        Dim line As New StressLinearizationForModel(project.Configurations) With {
            .FirstPoint = New VectorDouble(0.5, 0.05, 0), .LastPoint = New VectorDouble(0.5, 0.05, 0.1), .LocalYDirection = New VectorDouble(1, 0, 0)}
        line.StressVariableIds(New StressLinearizationForModel.StressVariableId(FieldVariableType.StressYY, StressLinearizationForModel.LinearizationType.MembranePlusBending)) = 0
        Dim node = line.ManagerTreeNode(solution)

        Assert.Matches("^stress YY solids membrane \+ bending <-3(\.0\d)?×10⁶ Pa, 3(\.0\d)?×10⁶ Pa>$", Assert.Single(node.Nodes.Cast(Of TreeNode)()).Text)
    End Sub

    ''' <summary>
    ''' A solved cantilever's result shown as contours: the colour key's range slider spans the key,
    ''' 25 pixels wide and 20 per colour plus 8 above and below at 96 DPI.
    ''' </summary>
    <Fact>
    Public Sub ColourKeySliderSpansTheKeyOfAResult()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Static3D, 2, nodes)
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))
        AddProperty(New spForce(EndSelection(mw, nodes, 2, "tip"), New VectorDouble(0, 0, -1000), Configurations()))
        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)
        Dim project = Global.Bridador.CommonCode.Project
        project.SolutionModel(project.Configurations.ActiveConfiguration, True) = solution
        project.SolutionObjects.ActiveItem = project.SolutionObjects.TypeItems(Of ISolutionVariableMacro)().First(Function(m) m.ActiveMaxAndMin(solution.FieldVariableGroup.ActiveFieldVariablesSummary) IsNot Nothing)

        Dim main = Global.Bridador.My.MyProject.Forms.frmMain
        main.UpdateColorKeyRangeAdjuster(project.DisplayInfo, project.ActiveSolutionModel)

        Assert.Equal(New Size(25, 20 * project.DisplayInfo.NumberOfColors - 1 + 16), main.ColorKeyRangeAdjuster.Size)
    End Sub

    ''' <summary>
    ''' A quarter of a ring (4 segments about Z, held at its base) solved for 2 modes per nodal
    ''' diameter: each of the 3 diameters keeps its own frequencies, stored after those of the
    ''' diameters before it, as its mode shapes are.
    ''' </summary>
    <Fact>
    Public Sub CyclicSymmetryKeepsTheFrequenciesOfEveryNodalDiameter()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Eigen3D, 1, nodes)
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.NumberOfModes = 2
        ' The block bent into a quarter ring: i runs out from radius 1, j round 90° and k up.
        For i = 0 To 1
            For j = 0 To 2
                For k = 0 To 2
                    Dim angle As Double = j * Math.PI / 4
                    model.Mesh.X(nodes(i, j, k)) = (1 + 0.1 * i) * Math.Cos(angle)
                    model.Mesh.Y(nodes(i, j, k)) = (1 + 0.1 * i) * Math.Sin(angle)
                    model.Mesh.Z(nodes(i, j, k)) = 0.05 * k
                Next
            Next
        Next
        Dim master As String = mw.new_node_selection("master"), slave As String = mw.new_node_selection("slave")
        For i = 0 To 1
            For k = 0 To 2
                mw.add_to_named_selection(master, nodes(i, 0, k))
                mw.add_to_named_selection(slave, nodes(i, 2, k))
            Next
        Next
        ' The elements at the base (k = 0) are 1 and 2; hex8 face 1 (nodes 1, 4, 3, 2) is their bottom.
        Dim base As String = mw.new_face_selection("base")
        mw.add_to_named_selection(base, New Api.FaceId(1, 1))
        mw.add_to_named_selection(base, New Api.FaceId(2, 1))
        AddProperty(New spFixedSupport(model.NamedSelections.GetByName(base), Configurations()))
        ' The cyclic symmetry as a saved model holds it: about Z (3), 4 segments.
        Dim cyclic As New Xml.XPath.XPathDocument(New StringReader($"<cyclicsymmetry axis=""3"" segments=""4"" selectionmaster=""{master}"" selectionslave=""{slave}""/>"))
        Dim iterator = cyclic.CreateNavigator().Select("cyclicsymmetry")
        iterator.MoveNext()
        AddProperty(New spCyclicSymmetry(iterator, model.NamedSelections, Configurations()))
        ' The master-slave pairs are made here, as the CalculiX export makes them: the internal
        ' solve does not make them itself.
        model.CyclicSymmetryInitialiseForSolver()

        Dim messages As New List(Of String), solved As Boolean
        Dim solution = Solve(messages, solved)

        Assert.True(solved, String.Join(vbLf, messages))
        Dim frequencies = Enumerable.Range(1, 6).Select(Function(mode) solution.Modes.NativeFrequency(mode)).ToList()
        Assert.All(frequencies, Sub(f) Assert.True(f.HasValue AndAlso f.Value > 0))
        Assert.NotEqual(frequencies(0), frequencies(4))
    End Sub

    ''' A unit square of one plane-stress quad4, its bottom edge fixed and 1 N along X on its top
    ''' edge, shears alike when orthotropic (Eu = Ev = 1000, νuv = 0, Guv = 500) and when isotropic
    ''' (E = 1000, ν = 0, so G = 500).
    ''' </summary>
    <Fact>
    Public Sub OrthotropicPlaneStressShearsAsItsIsotropicTwin()
        Dim ux(1) As Double
        For Each orthotropic In {False, True}
            Global.Bridador.CommonCode.Project = New ProjectClass
            Dim model = Global.Bridador.CommonCode.Project.ModelerModel
            model.AnalysisType = AnalysisTypeType.Static2D
            Dim mw As New Api.Application(True)
            Dim tip As Integer = model.AddNode(1, 1, 0)
            Dim id As Integer = mw.new_element("quad4", {model.AddNode(0, 0, 0), model.AddNode(1, 0, 0), tip, model.AddNode(0, 1, 0)})
            Dim plate As String = mw.new_material("plate")
            If orthotropic Then
                mw.set_material_type(plate, "mechanical", "orthotropic")
                mw.set_material_property(plate, "youngsmodulusu", 1000.0)
                mw.set_material_property(plate, "youngsmodulusv", 1000.0)
                mw.set_material_property(plate, "poissonratiouv", 0.0)
                mw.set_material_property(plate, "shearmodulusuv", 500.0)
            Else
                mw.set_material_type(plate, "mechanical", "isotropic")
                mw.set_material_property(plate, "youngsmodulus", 1000.0)
                mw.set_material_property(plate, "poissonratio", 0.0)
            End If
            mw.set_material_type(plate, "geometric", "plate")
            mw.set_material_property(plate, "thickness", 0.1)
            mw.set_material(mw.components()(0), plate)
            Dim root As String = mw.new_face_selection("root"), top As String = mw.new_face_selection("top")
            mw.add_to_named_selection(root, New Api.FaceId(id, 1))
            mw.add_to_named_selection(top, New Api.FaceId(id, 3))
            AddProperty(New spFixedSupport(model.NamedSelections.GetByName(root), Configurations()))
            AddProperty(New spForce(model.NamedSelections.GetByName(top), New VectorDouble(1, 0, 0), Configurations()))

            Dim messages As New List(Of String), solved As Boolean
            Dim solution = Solve(messages, solved)

            Assert.True(solved, String.Join(vbLf, messages))
            ux(If(orthotropic, 1, 0)) = solution.FieldVariables.NodeValue(FieldVariableType.DisplacementX, tip)
        Next
        Assert.True(ux(0) > 0, ux(0).ToString)
        Assert.Equal(1.0, ux(1) / ux(0), 9)
    End Sub

    ''' <summary>
    ''' A *DISTRIBUTING node-surface coupling (kept from a saved model) on the tip of a cantilever
    ''' stops the internal static solve with an error naming it, instead of solving without it.
    ''' </summary>
    <Fact>
    Public Sub DistributingCouplingStopsTheInternalSolveWithAnError()
        Dim nodes As Integer(,,) = Nothing
        Dim mw = NewModel(AnalysisTypeType.Static3D, 1, nodes)
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        AddProperty(New spFixedSupport(RootFaceSelection(mw), Configurations()))
        ' Hex8 face 4 (nodes 2, 3, 7, 6) is the i = 1 end of the one-element-long block.
        Dim tip As String = mw.new_face_selection("tip"), reference As String = mw.new_node_selection("reference")
        For Each id In RootElements
            mw.add_to_named_selection(tip, New Api.FaceId(id, 4))
        Next
        mw.add_to_named_selection(reference, model.AddNode(1.5, 0.05, 0.05))
        Dim saved As New Xml.XPath.XPathDocument(New StringReader($"<nodesurfacecoupling selectionsurface=""{tip}"" selectionnode=""{reference}"" type=""rigidbody""/>"))
        Dim iterator = saved.CreateNavigator().Select("nodesurfacecoupling")
        iterator.MoveNext()
        ' Set after loading, as loading "distributing" shows a deprecation message box.
        AddProperty(New spNodeSurfaceCoupling(iterator, model.NamedSelections, Configurations()) With {.SubType = spNodeSurfaceCoupling.CouplingType.Distributing})
        AddProperty(New spForce(model.NamedSelections.GetByName(reference), New VectorDouble(0, 0, -1000), Configurations()))

        Dim messages As New List(Of String), solved As Boolean
        Solve(messages, solved)

        Assert.False(solved)
        Assert.Contains("Error: *DISTRIBUTING can only be used with the CCX solver.", messages)
    End Sub

    ''' <summary>
    ''' A four-node contact element (node to surface) in CalculiX's .cel file, with the convergence
    ''' record counting it, gives closed states to its nodes.
    ''' </summary>
    <Fact>
    Public Sub CalculixFourNodeContactElementClosesItsNodes()
        Global.Bridador.CommonCode.Project = New ProjectClass
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        For i = 1 To 4
            model.AddNode(i, 0, 0)
        Next
        Dim directory As String = Path.Combine(Path.GetTempPath(), "bridador_cel")
        IO.Directory.CreateDirectory(directory)
        File.WriteAllLines(Path.Combine(directory, "job.cel"), {"*ELEMENT,TYPE=C3D4,ELSET=contactelements_st1_in1_at1_it1", "4,11,13,12,5"})
        File.WriteAllLines(Path.Combine(directory, "job.cvg"), {"STEP INC ATT ITER CONT.EL", "1 1 1 1 1 0 0 0 0"})
        Dim reinterpretations As New CcxReinterpretations With {.HasElasticContact = True}
        reinterpretations.CreateModelToSolutionNodeIdMap(Nothing, New Dictionary(Of Integer, Integer) From {{11, 1}, {13, 2}, {12, 3}, {5, 4}})
        Dim runner As New CcxSolverRunner(New SplitContainer, New Label, New Button, Sub(sender, e) Return, "job", directory, True)
        Dim states As New NodeContactState

        GetType(CcxSolverRunner).GetMethod("GetElasticContactStates", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(runner, {model, reinterpretations, states, False, True})

        For node = 1 To 4
            Assert.Equal(NodeContactState.OpenClosedType.Closed, states.GetState(node))
        Next
    End Sub
End Class
