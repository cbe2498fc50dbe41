Imports SlimDX
Imports SlimDX.Direct3D9

''' <summary>
''' What the 3D view computes around the renderer: picking a node for a known camera, the colours
''' of the contour scale, and the face octree.
''' </summary>
<Collection("Program")>
Public Class GraphicsTests

    ''' <summary>A new project on an 800 x 600 view; returns the view's settings.</summary>
    Private Shared Function NewView() As ViewSettings
        Global.Bridador.CommonCode.SlimDXDevice = New Device(New Direct3D(), 0, DeviceType.Hardware, IntPtr.Zero, CreateFlags.None, New PresentParameters With {.BackBufferWidth = 800, .BackBufferHeight = 600})
        Global.Bridador.CommonCode.Project = New ProjectClass
        Global.Bridador.CommonCode.SetGraphicsSize(800, 600, Global.Bridador.CommonCode.Project)
        Return Global.Bridador.CommonCode.Project.DisplayInfo
    End Function

    ''' <summary>
    ''' Looking down -Z at 0.01 model units per pixel on an 800 x 600 view centred on the origin,
    ''' node (1, 0.5, 0) is at pixel (500, 250) and the origin node at (400, 300).
    ''' </summary>
    <Fact>
    Public Sub PickingReturnsTheNodeUnderTheScreenPoint()
        Dim display = NewView()
        display.RotatePreset(ViewSettings.PresetRotations.XY)
        display.ZoomSet(0.01F)
        display.PanToPoint(0, 0)
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        Dim origin = model.AddNode(0, 0, 0)
        Dim target = model.AddNode(1, 0.5, 0)

        Assert.Equal(target, model.PickNodeByPoint(display, 503, 248))
        Assert.Equal(origin, model.PickNodeByPoint(display, 400, 300))
        ' 56 pixels from both nodes, beyond the pick radius.
        Assert.Equal(0, model.PickNodeByPoint(display, 450, 275))
    End Sub

    ''' <summary>
    ''' Rainbow from blue at the minimum through lime to red at the maximum; reversed for the
    ''' factor of safety; in bands, either spanning the whole spectrum or taking each band's middle.
    ''' </summary>
    <Fact>
    Public Sub ColourScaleGivesTheColourOfAValue()
        Dim display As New ViewSettings
        display.ColorSpectrum = ColorScale.Spectrum.Rainbow
        display.SetSmoothContours()
        Assert.Equal(Color.Blue.ToArgb, SolutionVariableCollection.ValueToColor(0, display, 0, 100, FieldVariableType.StressVonMises))
        Assert.Equal(Color.Lime.ToArgb, SolutionVariableCollection.ValueToColor(50, display, 0, 100, FieldVariableType.StressVonMises))
        Assert.Equal(Color.Red.ToArgb, SolutionVariableCollection.ValueToColor(100, display, 0, 100, FieldVariableType.StressVonMises))
        Assert.Equal(Color.Red.ToArgb, SolutionVariableCollection.ValueToColor(0, display, 0, 100, FieldVariableType.FactorOfSafety))

        display.NumberOfColors = 10
        display.SetBandedContours()
        Assert.Equal(Color.Red.ToArgb, SolutionVariableCollection.ValueToColor(95, display, 0, 100, FieldVariableType.StressVonMises))
        Assert.Equal(Color.Blue.ToArgb, SolutionVariableCollection.ValueToColor(5, display, 0, 100, FieldVariableType.StressVonMises))

        display.SetLegacyBandedContours()
        ' 0.95 of the way along: 80% from yellow to red.
        Assert.Equal(Color.FromArgb(255, 255, 51, 0).ToArgb, SolutionVariableCollection.ValueToColor(95, display, 0, 100, FieldVariableType.StressVonMises))
    End Sub

    ''' <summary>
    ''' A 6 x 6 grid of unit squares at z = 0; a ray straight down through cell (4, 1) hits that
    ''' square only, and after splitting the octree offers fewer candidates than all the faces.
    ''' </summary>
    <Fact>
    Public Sub OctreeFindsTheFaceARayHits()
        Dim faces As New List(Of OctreeGeometricThingFace)
        Dim tree As New Octree(New Vector3(3, 3, 2.5F), 3.5F)
        For i = 0 To 5
            For j = 0 To 5
                Dim face = Square(New AFace(i * 6 + j + 1, 1), i, j)
                faces.Add(face)
                Assert.True(tree.TestAndAdd(face))
            Next
        Next
        tree.Split()

        Dim origin As New Vector3(4.5F, 1.5F, 10), direction As New Vector3(0, 0, -1)
        Dim candidates = tree.RayIntersection(origin, direction).Cast(Of OctreeGeometricThingFace)().ToList()
        Dim hits As New List(Of OctreeGeometricThingFace)
        For Each face In candidates
            If face.RayAabbIntersection(origin, direction) Then
                For t = 0 To face.Vertices.Length \ 3 - 1
                    Dim u, v, distance As Single
                    If Global.Bridador.CommonCode.RayTriangleIntersect(origin, direction, face.Vertices(3 * t).Position, face.Vertices(3 * t + 1).Position, face.Vertices(3 * t + 2).Position, u, v, distance) AndAlso distance > 0 Then
                        hits.Add(face)
                        Exit For
                    End If
                Next
            End If
        Next

        Assert.Single(hits)
        Assert.Equal(New AFace(4 * 6 + 1 + 1, 1), hits(0).FaceId)
        Assert.True(candidates.Count < faces.Count)
    End Sub

    Private Shared Function Square(face As AFace, i As Integer, j As Integer) As OctreeGeometricThingFace
        Dim corners = {New Vector3(i, j, 0), New Vector3(i + 1, j, 0), New Vector3(i + 1, j + 1, 0), New Vector3(i, j + 1, 0)}
        Dim vertices(5) As SlimDXCommon.VertexPositionNormalColorTexture2
        Dim order = {0, 1, 2, 0, 2, 3}
        For k = 0 To 5
            vertices(k).Position = corners(order(k))
        Next
        Return New OctreeGeometricThingFace(face, vertices, 6)
    End Function

    ''' <summary>
    ''' A fixed support left on a model switched to Thermal steady state holds no displacement or
    ''' rotation there, so the view draws no symbol for it.
    ''' </summary>
    <Fact>
    Public Sub FixedSupportInAThermalModelDrawsNoSymbol()
        Dim display = NewView()
        display.ZoomSet(0.01F)
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        model.AnalysisType = AnalysisTypeType.ThermalSteady3D
        Dim mw As New Api.Application(True)
        Dim id As Integer = mw.new_element("hex8", {model.AddNode(0, 0, 0), model.AddNode(1, 0, 0), model.AddNode(1, 1, 0), model.AddNode(0, 1, 0),
                                                    model.AddNode(0, 0, 1), model.AddNode(1, 0, 1), model.AddNode(1, 1, 1), model.AddNode(0, 1, 1)})
        Dim root As String = mw.new_face_selection("root")
        mw.add_to_named_selection(root, New Api.FaceId(id, 6))
        model.SelectionProperties.Add(New spFixedSupport(model.NamedSelections.GetByName(root), model.Configurations))

        Dim buffers = model.DisplayCache.RotatableLoadsVertexBuffers(display, Global.Bridador.CommonCode.SlimDXDevice, True)

        Assert.Equal(0, buffers.Single().NumberOfVertices)
    End Sub

    ''' <summary>
    ''' A symmetry on the x = 0 edges of a shell folded up at y = 1 holds, at each of the three
    ''' edge nodes, the translation across the plane and a rotation, so the view draws an arrow and
    ''' a rotation symbol at each.
    ''' </summary>
    <Fact>
    Public Sub SymmetryOnShellEdgesDrawsItsRotationSymbols()
        Dim display = NewView()
        display.ZoomSet(0.01F)
        Dim model = Global.Bridador.CommonCode.Project.ModelerModel
        Dim mw As New Api.Application(True)
        Dim fold0 = model.AddNode(0, 1, 0), fold1 = model.AddNode(1, 1, 0)
        Dim flat As Integer = mw.new_element("quad4", {model.AddNode(0, 0, 0), model.AddNode(1, 0, 0), fold1, fold0})
        Dim up As Integer = mw.new_element("quad4", {fold0, fold1, model.AddNode(1, 1, 1), model.AddNode(0, 1, 1)})
        Dim edges As String = mw.new_face_selection("edges")
        mw.add_to_named_selection(edges, New Api.FaceId(flat, 4))
        mw.add_to_named_selection(edges, New Api.FaceId(up, 4))
        model.SelectionProperties.Add(New spSymmetry(model.NamedSelections.GetByName(edges), model.Configurations))

        Dim buffers = model.DisplayCache.RotatableLoadsVertexBuffers(display, Global.Bridador.CommonCode.SlimDXDevice, True)

        Assert.Equal(3 * (SlimDXCommon.MakeArrowHead(False).Length + SlimDXCommon.MakeRotationConstraintSymbol.Length), buffers.Single().NumberOfVertices)
    End Sub

    ''' <summary>
    ''' Find max/min's labels stack in rows of 32 pixels below the edge-angle slider; with two
    ''' labels their Clear button takes the third row (at 96 DPI).
    ''' </summary>
    <Fact>
    Public Sub MaxMinLabelsPutTheirClearButtonBelowThem()
        Dim labels As New GraphicsLabelCollection
        labels.Add("Maximum", 1)
        labels.Add("Minimum", 2)
        Using clear As New Button
            labels.RenderControls(clear, New ViewSettings)
            Assert.Equal(Global.Bridador.My.MyProject.Forms.frmMain.TrkEdgeAngle.Bottom + 3 * 32, clear.Top)
        End Using
    End Sub

    ''' <summary>
    ''' A merged view keeps its name while no other view has it; a second copy gets "(2)".
    ''' </summary>
    <Fact>
    Public Sub MergedViewKeepsItsFreeName()
        Dim saved As New Xml.XPath.XPathDocument(New StringReader("<views><view name=""Front""/></views>"))
        Dim iterator = saved.CreateNavigator().Select("views")
        iterator.MoveNext()
        Dim incoming As New SavedViewCollection
        incoming.ReadLimlFile(iterator)
        Dim views As New SavedViewCollection
        views.MergeFrom(incoming)
        views.MergeFrom(incoming)
        Assert.Equal({"Front", "Front(2)"}, views.ManagerTreeNodes().Select(Function(node) node.Text))
    End Sub
End Class
