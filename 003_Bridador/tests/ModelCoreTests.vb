''' <summary>
''' The model core built the way the program builds it: nodes, elements, a material and a load,
''' then faces and volumes, material names, undo/redo and the reduction of constraints.
''' </summary>
<Collection("Program")>
Public Class ModelCoreTests

    ''' <summary>A project whose modeler model holds one unit tetrahedron with a steel material.</summary>
    Private Shared Function TetProject() As ProjectClass
        Dim project As New ProjectClass
        Global.Bridador.CommonCode.Project = project
        Dim model = project.ModelerModel
        model.AddNode(0, 0, 0)
        model.AddNode(1, 0, 0)
        model.AddNode(0, 1, 0)
        model.AddNode(0, 0, 1)
        model.Mesh.AddElement(ShapeType.TET4, {1, 2, 3, 4})
        Dim steel = model.Materials.Add("Steel")
        steel.MechanicalType = MaterialTypeType.Isotropic
        steel.Prop(MaterialProp.YoungsModulus) = 200000000000.0
        model.Components.Material(0) = steel
        Return project
    End Function

    <Fact>
    Public Sub TetrahedronHasItsVolumeAndFaceAreas()
        Dim model = TetProject().ModelerModel
        Dim poses = model.ElementPoses()
        Assert.Equal(1 / 6, model.ElementVolume(1, poses(1)), 9)
        Dim element = model.Element(1)
        Dim total As Double = 0
        For Each faceId In element.FaceIDs()
            total += element.AreaOfFace(faceId, poses(1))
        Next
        ' Three right-angled faces of 1/2 and the sloping face of √3/2.
        Assert.Equal(4, element.FaceIDs().Length)
        Assert.Equal(1.5 + Math.Sqrt(3) / 2, total, 9)
    End Sub

    <Fact>
    Public Sub MaterialsAreFoundByUniqueNames()
        Dim model = TetProject().ModelerModel
        Dim second = model.Materials.Add("Steel")
        Assert.Equal("Steel(2)", second.Name)
        Assert.Same(second, model.Materials.GetByName("Steel(2)"))
        Assert.Equal("Material", model.Materials.Add("").Name)
        Assert.Null(model.Materials.GetByName("Aluminium"))
        ' Only the first steel is on a component.
        Assert.Equal(2, model.Materials.UnusedMaterials(model.Components).Count)
    End Sub

    <Fact>
    Public Sub UndoThenRedoRestoresTheModel()
        Dim project = TetProject()
        project.SaveForUndo()
        project.ModelerModel.AddNode(1, 1, 1)
        Assert.Equal(5, project.ModelerModel.NumNodes)
        project.Undo()
        Assert.Equal(4, project.ModelerModel.NumNodes)
        Assert.NotNull(project.ModelerModel.Materials.GetByName("Steel"))
        project.Redo()
        Assert.Equal(5, project.ModelerModel.NumNodes)
        Assert.Equal(1.0, project.ModelerModel.Mesh.Z(5))
    End Sub

    <Fact>
    Public Sub ImportedNodeTemperaturesMoveWithTheirNodes()
        ' A tetrahedron with 10, 20, 30, 40 on its nodes imported behind two nodes: nodes 3 to 6.
        Dim incoming = TetProject()
        Dim temperatures As New spNodeTemperature(incoming.ModelerModel.Configurations)
        For n = 1 To 4
            temperatures(n) = 10 * n
        Next
        incoming.ModelerModel.SelectionProperties.Add(temperatures)
        Dim project As New ProjectClass
        Global.Bridador.CommonCode.Project = project
        project.ModelerModel.AddNode(0, 0, 2)
        project.ModelerModel.AddNode(0, 0, 3)
        project.MergeFrom(incoming)
        Dim merged = project.ModelerModel.SelectionProperties.UnsuppressedItems(Of spNodeTemperature)()(0)
        For n = 1 To 4
            Assert.Equal(10.0 * n, merged(n + 2))
        Next
    End Sub

    <Fact>
    Public Sub ConstraintsOnConstrainedDofsAreSubstituted()
        ' A tie u7 = u3 added before the support u3 = 2 still gives u7 = 2.
        Dim combiner As New MpcCombiner
        Dim tie As New MpcLowLevel(False) With {.CondensedTerm = New NodeDofValue(7, PointLoad.PointLoadType.DisplX, -1.0)}
        tie.AddRetainedTerm(New NodeDofValue(3, PointLoad.PointLoadType.DisplX, 1.0))
        combiner.AddMpc(tie)
        combiner.AddMpc(New MpcLowLevel(3, PointLoad.PointLoadType.DisplX, 2.0))
        Dim spcs = combiner.FindSpcs()
        Assert.Equal(2.0, spcs(New NodeAndDof(3, PointLoad.PointLoadType.DisplX)), 12)
        Assert.Equal(2.0, spcs(New NodeAndDof(7, PointLoad.PointLoadType.DisplX)), 12)
        For Each mpc In combiner.MpcsForSolver()
            For Each term In mpc.RetainedTerms
                Assert.False(combiner.SlaveDofs().ContainsKey(term.NodeDof()))
            Next
        Next
    End Sub

    <Fact>
    Public Sub ContradictingSupportsAreReported()
        ' The solvers catch SolverException and show its message.
        Dim combiner As New MpcCombiner
        combiner.AddMpc(New MpcLowLevel(4, PointLoad.PointLoadType.DisplY, 0))
        combiner.AddMpc(New MpcLowLevel(4, PointLoad.PointLoadType.DisplY, 0.5))
        Dim ex = Assert.Throws(Of SolverException)(Sub() combiner.MpcsForSolver())
        Assert.Contains("node 4", ex.Message)
    End Sub

    <Fact>
    Public Sub DofNamesReadBackAsWritten()
        For Each dof In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.RotZ, PointLoad.PointLoadType.HeatFlux, PointLoad.PointLoadType.PointCharge, PointLoad.PointLoadType.Temperature}
            Assert.Equal(dof, PointLoad.DOFType(PointLoad.TypeToShortTypeName(dof)))
            Assert.Equal(dof, PointLoad.DOFType(PointLoad.TypeToTypeName(dof)))
        Next
        Assert.Equal(PointLoad.PointLoadType.Undefined, PointLoad.DOFType("nonsense"))
    End Sub

    <Fact>
    Public Sub FormulaReadsPointDecimalsInACommaCulture()
        ' The solver's worker threads keep the user's culture; a formula still reads 1.5 as 1.5.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Assert.Equal(3.0, New MathExpression("2*1.5", "t").Evaluate(0), 12)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub PointMassesOnOneNodeAddUp()
        Dim model = TetProject().ModelerModel
        Dim point = model.NamedSelections.AddNodeSelection("point")
        model.NamedSelections.AddNode(model, point, 1)
        For Each kg In {1.0, 2.0}
            Dim mass As New spMass(point, model.Configurations)
            mass.ComponentsByName.Item("value") = New LoadComponentFormula(mass.ComponentsByName.Item("value"), kg)
            model.SelectionProperties.Add(mass)
        Next
        ' The node masses as a centrifugal load gathers them.
        Dim masses As New LoadableVector(New GeneralDofKnower(model.NumNodes, PointLoad.PointLoadType.DisplX), False, True)
        model.SelectionProperties.ApplyMatrices(model, Nothing, masses, Nothing, model.ElementPoses())
        Assert.Equal(3.0, masses.Vector(1, PointLoad.PointLoadType.DisplX), 12)
    End Sub

    <Fact>
    Public Sub SixPointTriangleValuesExtrapolateToTheTri6Nodes()
        ' A linear and a quadratic field sampled at the six points come back exactly at the nodes.
        Dim points = IntegrationPointsTri6.GetInstance()
        For Each field As Func(Of Double, Double, Double) In {Function(r, s) 1 + 2 * r - 3 * s, Function(r, s) 1 + 2 * r - 3 * s + 4 * r * r - 5 * r * s + 6 * s * s}
            Dim sampled(6) As Double
            For p = 1 To 6
                sampled(p) = field(points.R(p), points.S(p))
            Next
            Dim atNodes = points.ExtrapolateToNodes(ShapeType.TRI6, sampled)
            For n = 1 To 6
                Assert.Equal(field(ElementWrapper.Node_R(ShapeType.TRI6, n), ElementWrapper.Node_S(ShapeType.TRI6, n)), atNodes(n), 9)
            Next
        Next
    End Sub

    <Fact>
    Public Sub OrientationPropagatesInThePlaneOfAFlippedNeighbour()
        ' Two triangles in the plane x + y = 0 whose shared edge runs the same way in both, so
        ' their normals are opposite. The neighbour's U must lie in that plane.
        Dim project As New ProjectClass
        Global.Bridador.CommonCode.Project = project
        Dim model = project.ModelerModel
        Dim p1 = model.AddNode(0, 0, 0), p2 = model.AddNode(1, -1, 0), p3 = model.AddNode(0, 0, 1), p4 = model.AddNode(1, -1, 1)
        model.Mesh.AddElement(ShapeType.TRI3, {p1, p2, p3})
        model.Mesh.AddElement(ShapeType.TRI3, {p2, p3, p4})
        Call New PropagateShellOrientation().Go(model, {1, 2}, 1)
        Dim u = model.Element(2).PerElementOrientation.VectorU
        Assert.Equal(OrientationType.VectorU, model.Element(2).PerElementOrientation.OrientationWay)
        Assert.Equal(0.0, u.Dot(New VectorDouble(1, 1, 0)), 9)
        Assert.Equal(1.0, u.Magnitude, 9)
    End Sub

End Class
