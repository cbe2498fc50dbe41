''' <summary>
''' Dialogs and model-tree menus edit the model as their commands ask, and refuse harmless
''' mistakes with a message. Run under Xvfb: the dialogs are real WinForms windows, answered by a
''' timer while their modal loop runs.
''' </summary>
<Collection("Program")>
Public Class DialogTests

    ''' <summary>A project whose modeler model holds one unit tetrahedron, with a view to refresh.</summary>
    Private Shared Function TetProject() As ProjectClass
        Dim project As New ProjectClass
        Global.Bridador.CommonCode.Project = project
        If Global.Bridador.CommonCode.UIState Is Nothing Then Global.Bridador.CommonCode.UIState = New UIStateClass
        If Global.Bridador.CommonCode.WindowView Is Nothing Then Global.Bridador.CommonCode.WindowView = New ViewPort
        ' UIState.ShowForm runs dialogs through the main window, which needs a handle.
        Dim mainHandle = Global.Bridador.My.MyProject.Forms.frmMain.Handle
        Dim model = project.ModelerModel
        model.AddNode(0, 0, 0)
        model.AddNode(1, 0, 0)
        model.AddNode(0, 1, 0)
        model.AddNode(0, 0, 1)
        model.Mesh.AddElement(ShapeType.TET4, {1, 2, 3, 4})
        Return project
    End Function

    ''' <summary>
    ''' Calls answer on the first open form of type T, from a timer that runs inside the modal loop
    ''' of whichever dialog is showing. Other forms (message boxes) are recorded and closed.
    ''' </summary>
    Private Shared Function Answer(Of T As Form)(answerForm As Action(Of T), Optional others As List(Of String) = Nothing) As Timer
        Dim answered = False
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each openForm In Application.OpenForms.Cast(Of Form)().ToList()
                                       If TypeOf openForm Is T AndAlso Not answered Then
                                           answered = True
                                           answerForm(DirectCast(openForm, T))
                                       ElseIf openForm.Modal AndAlso TypeOf openForm IsNot T Then
                                           others?.Add(openForm.Text)
                                           openForm.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared Function MenuItem(items As ToolStripItemCollection, text As String) As ToolStripItem
        Return items.Cast(Of ToolStripItem)().First(Function(i) i.Text = text OrElse CStr(i.Tag) = text)
    End Function

    ''' <summary>A force with -100 in its third component, added through the menu's Loads &amp; constraints.</summary>
    Private Shared Sub AddForce(menu As ContextMenuStrip)
        Dim loads = DirectCast(MenuItem(menu.Items, "Loads && constraints"), ToolStripMenuItem)
        Dim timer = Answer(Of frmSelectionPropertyEditor)(Sub(editor)
                                                              CType(editor.LoadControls(2), LoadComponentEditor).rtbData.Text = "-100"
                                                              editor.cmdOK.PerformClick()
                                                          End Sub)
        MenuItem(loads.DropDownItems, spForce.DefaultNameShared).PerformClick()
        timer.Stop()
    End Sub

    <Fact>
    Public Sub ForceDialogAddsForceToNamedFace()
        Dim model = TetProject().ModelerModel
        Dim top = model.NamedSelections.AddFaceSelection("Top")
        top.Add(New AFace(1, model.Element(1).FaceIDs()(0)))
        AddForce(New NamedSelectionOperations(model, model.NamedSelections, top).GetMenu())

        Dim force = Assert.Single(model.SelectionProperties.AllItems(Of spForce)())
        Assert.Contains(CType(top, INamedSelection), force.NamedSelections())
        Assert.Equal(-100.0, force.ForceLoadVector.NativeZtimeless, 9)
        Assert.Equal(0.0, force.ForceLoadVector.NativeXtimeless, 9)
    End Sub

    <Fact>
    Public Sub FrictionlessSupportFromANamedFaceKeepsIt()
        Dim model = TetProject().ModelerModel
        Dim top = model.NamedSelections.AddFaceSelection("Top")
        top.Add(New AFace(1, model.Element(1).FaceIDs()(0)))
        Dim loads = DirectCast(MenuItem(New NamedSelectionOperations(model, model.NamedSelections, top).GetMenu().Items, "Loads && constraints"), ToolStripMenuItem)
        Dim timer = Answer(Of frmSelectionPropertyEditor)(Sub(editor) editor.cmdOK.PerformClick())
        MenuItem(loads.DropDownItems, spFrictionlessSupport.DefaultNameShared).PerformClick()
        timer.Stop()

        Assert.Contains(CType(top, INamedSelection), Assert.Single(model.SelectionProperties.AllItems(Of spFrictionlessSupport)()).NamedSelections())
    End Sub

    <Fact>
    Public Sub RotateCopiesSelectedElementsByTheAngle()
        Dim model = TetProject().ModelerModel
        model.NamedSelections.CurrentType(model) = SelectionType.Elements
        model.NamedSelections.CurrentSelectionHasElement(1) = True
        Using rotate As New frmRotate
            rotate.Show()
            Dim angle = rotate.Controls.OfType(Of LoadComponentEditorSimple)().First(Function(c) c.lblTitle.Text = "Angle")
            angle.NativeValueConstant = Math.PI / 2
            rotate.optZ.Checked = True
            rotate.chkCopy.Checked = True
            rotate.cmdApply.PerformClick()
        End Using

        Assert.Equal(2, model.NumElements)
        Assert.Equal(8, model.NumNodes)
        ' The original stays; the copy's nodes are the originals turned 90° about Z.
        Assert.Equal(1.0, model.Mesh.Coordinates(2).X, 9)
        Dim copied = Enumerable.Range(5, 4).Select(Function(n) model.Mesh.Coordinates(n)).ToList()
        For Each expected In {New VectorDouble(0, 0, 0), New VectorDouble(0, 1, 0), New VectorDouble(-1, 0, 0), New VectorDouble(0, 0, 1)}
            Assert.Contains(copied, Function(c) c.Minus(expected).Magnitude < 0.000000001)
        Next
    End Sub

    <Fact>
    Public Sub RotateWithoutAnAngleIsRefusedWithAMessage()
        Dim project = TetProject()
        Dim model = project.ModelerModel
        model.NamedSelections.CurrentType(model) = SelectionType.Elements
        model.NamedSelections.CurrentSelectionHasElement(1) = True
        Dim messages As New List(Of String)
        Using rotate As New frmRotate
            rotate.Show()
            rotate.Controls.OfType(Of LoadComponentEditorSimple)().First(Function(c) c.lblTitle.Text = "Angle").rtbData.Text = ""
            Dim timer = Answer(Of frmRotate)(Sub(f)
                                             End Sub, messages)
            rotate.cmdApply.PerformClick()
            timer.Stop()
        End Using

        Assert.NotEmpty(messages)
        Assert.Equal(1, model.NumElements)
        Assert.Equal(4, model.NumNodes)
    End Sub

    <Fact>
    Public Sub SupportMenuDeletesItAndUndoBringsItBack()
        Dim project = TetProject()
        Dim model = project.ModelerModel
        Dim support As ISelectionProperty = New spFixedSupport(Nothing, model.Configurations)
        model.SelectionProperties.Add(support)
        Dim menu = New SelectionPropertyOperations(model.SelectionProperties, support, False, model.NamedSelections, model).GetMenu()

        MenuItem(menu.Items, "Delete").PerformClick()
        Assert.Equal(0, model.SelectionProperties.Count)

        project.Undo()
        Assert.Single(project.ModelerModel.SelectionProperties.AllItems(Of spFixedSupport)())
    End Sub

    <Fact>
    Public Sub ModifyKeywordNeedsTheParameterName()
        Using dialog As New frmModifyKeyword
            dialog.PopulateList(True, "static")
            Assert.Equal("STATIC", frmModifyKeyword.SelectedKeyword(dialog.lstKeywords))
            dialog.RdoSetParameter.Checked = True
            dialog.Show()
            Dim messages As New List(Of String)
            Dim timer = Answer(Of frmModifyKeyword)(Sub(f)
                                                    End Sub, messages)
            dialog.cmdOK.PerformClick()
            timer.Stop()
            Assert.NotEmpty(messages)
            Assert.Equal(DialogResult.None, dialog.DialogResult)

            dialog.TxtParameterName.Text = "SOLVER"
            dialog.cmdOK.PerformClick()
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub NewNodeAddIsUndoneByUndo()
        Dim project = TetProject()
        Using newNode As New frmNewNode
            newNode.Show()
            newNode.cmdAdd.PerformClick()
        End Using
        Assert.Equal(5, project.ModelerModel.NumNodes)

        project.Undo()
        Assert.Equal(4, project.ModelerModel.NumNodes)
    End Sub

    ''' <summary>
    ''' Keeping the values, node coordinates are read in the chosen system, so the keep option
    ''' names that system's length unit (feet for FPS), not the current one.
    ''' </summary>
    <Fact>
    Public Sub ChangeUnitsKeepOptionNamesTheChosenLengthUnit()
        TetProject()
        Using dialog As New frmChangeUnits
            dialog.Show()
            dialog.rdoFpsr.Checked = True
            Dim feet = UnitClass.PredefinedSystem(PredefinedSystemType.Fps, True)(QuantityType.Length).ToString
            Assert.EndsWith("units of " & feet & ".", dialog.rdoKeepValues.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ConeFitAfterAnXAxisCylinderMovesTheNodes()
        Dim model = TetProject().ModelerModel
        Using fit As New frmSurfaceFit
            fit.Show()
            fit.optAxisX.Checked = True
            fit.optCone.Checked = True
            fit.AngleControl.NativeValue = Math.PI / 4
            fit.cmdOK.PerformClick()
        End Using
        ' Node 2 at (1, 0, 0) goes onto the 45° cone about Z with its vertex at the origin.
        Assert.Equal(1.0, model.Mesh.Coordinates(2).Z, 9)
    End Sub

    <Fact>
    Public Sub MaterialWithEAndDMatrixValuesOpensItsDialog()
        Dim model = TetProject().ModelerModel
        Dim piezo = model.Materials.Add("Piezo")
        ' e values stay stored after the material is switched to a d matrix.
        piezo.PiezoElectricType = MaterialTypeType.DMatrix
        piezo.Prop(MaterialProp.EMatrix333) = 15.1
        piezo.Prop(MaterialProp.DMatrix333) = 0.00000000039
        Using dialog As New frmMaterial(piezo, False)
            dialog.Show()
            Assert.Equal(CStr(piezo.Item(MaterialProp.DMatrix333).UserValue), dialog.txtd333.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CompositeCopyWithNoPlySelectedLeavesTheClipboard()
        Dim model = TetProject().ModelerModel
        Clipboard.SetText("kept")
        Using dialog As New frmMaterial(model.Materials.Add("Laminate"), False)
            dialog.Show()
            dialog.DgvComposite.ClearSelection()
            ' Ctrl+C in the ply table, as the key reaches it.
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dialog.DgvComposite, {New KeyEventArgs(Keys.Control Or Keys.C)})
        End Using
        Assert.Equal("kept", Clipboard.GetText())
    End Sub

    ''' <summary>
    ''' Installs the Renvonix stand-in (stubs/Renvonix, built with the solution) as its setup step does, but
    ''' in a registry of this test run's own, not the machine's, and puts its cmd.exe on PATH. Returns
    ''' its folder.
    ''' </summary>
    Friend Shared Function RenvonixStandIn() As String
        Dim home = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/Renvonix/"))
        If RenvonixRegistry Is Nothing Then
            RenvonixRegistry = Path.Combine(Path.GetTempPath(), "BridadorRegistry" & Guid.NewGuid().ToString("N"))
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Directory.Delete(RenvonixRegistry, True)
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", RenvonixRegistry)
            Environment.SetEnvironmentVariable("PATH", Path.Combine(home, "cmd") & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
            Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Renvonix, Inc.\Renvonix Design\28.0.0.0")
                key.SetValue("HomeDirectory", home)
            End Using
        End If
        Return home
    End Function
    Private Shared RenvonixRegistry As String

    <Fact>
    Public Sub OptionsLinkButtonLinksTheListedRenvonixInstallation()
        Dim home = RenvonixStandIn()
        Global.Bridador.My.Settings.RenvonixDirectory = ""
        Dim listed As New List(Of String)
        Dim timer = Answer(Of FrmLinkRenvonix)(Sub(link)
                                                  listed.AddRange(link.CboRenvonixDirectory.Items.Cast(Of String)())
                                                  link.CboRenvonixDirectory.Text = home
                                                  link.cmdOK.PerformClick()
                                              End Sub)
        Using options As New frmOptions
            options.Show()
            options.tabOptionGroups.SelectedTab = options.TabRenvonix
            options.CmdLinkRenvonix.PerformClick()
        End Using
        timer.Stop()
        Assert.Contains(home, listed)
        Assert.Equal(home, Global.Bridador.My.Settings.RenvonixDirectory)
    End Sub

    ''' <summary>
    ''' A new formula variable takes its variables in the units of the default system, as a read
    ''' file gives them: u.z*1000 on the solved cantilever is 1000 times the displacement in metres.
    ''' </summary>
    <Fact>
    Public Sub NewFormulaVariableTakesItsVariablesInTheDefaultUnits()
        If Global.Bridador.CommonCode.UIState Is Nothing Then Global.Bridador.CommonCode.UIState = New UIStateClass
        If Global.Bridador.CommonCode.WindowView Is Nothing Then Global.Bridador.CommonCode.WindowView = New ViewPort
        Dim mainHandle = Global.Bridador.My.MyProject.Forms.frmMain.Handle
        Dim project = CommonCode.OpenAFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "cantilever.liml"), False, True,
                                           UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), True)
        Global.Bridador.CommonCode.Project = project
        ' Solved and installed as frmSolver does.
        Dim solution As New ModelData(project.ModelerModel, True, False)
        Assert.True(solution.Solve(New SolverProgressWindow(New System.ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True}), project.SolutionObjects, project.UserPathify(), ""))
        project(project.Configurations.ActiveConfiguration, True) = solution
        Dim formula = project.SolutionObjects.AddMacro(FieldVariableType.None, True)

        Dim messages As New List(Of String)
        Dim timer = Answer(Of frmFormula)(Sub(f)
                                              f.rtbFormula.Text = "u.z*1000"
                                              f.cmdOK.PerformClick()
                                          End Sub, messages)
        Assert.True(formula.EditUI(project.Configurations))
        project.Configurations.GenerateAllChangedFieldVariables(project.SolutionObjects)
        timer.Stop()

        Assert.Empty(messages)
        Assert.Equal(1000 * solution.FieldVariables.NodeValue(FieldVariableType.DisplacementZ, 5), solution.FieldVariables.NodeValue(formula.IncludedFieldVariables()(0), 5), 9)
    End Sub

    ''' <summary>
    ''' After the main window's start, a model-tree context menu shows its icons at 16 × 16 (96 DPI).
    ''' </summary>
    <Fact>
    Public Sub ContextMenuIconsAreSixteenPixels()
        Dim model = TetProject().ModelerModel
        Dim main = Global.Bridador.My.MyProject.Forms.frmMain
        main.Show()
        main.Hide()
        Dim top = model.NamedSelections.AddFaceSelection("Top")
        Dim menu = New NamedSelectionOperations(model, model.NamedSelections, top).GetMenu()
        Assert.Equal(New Size(16, 16), menu.ImageScalingSize)
        ' Later tests start from a main window that has not been loaded yet.
        Global.Bridador.My.MyProject.Forms.frmMain = Nothing
    End Sub

    ''' <summary>
    ''' Runs the Automesh dialog in the mode on every element of the project's model, as Mesh tools
    ''' > Automesh does, and returns the texts of the messages it showed.
    ''' </summary>
    Private Shared Function Automesh(project As ProjectClass, mode As frmCADmesher.MesherMode) As List(Of String)
        TetProject()
        Global.Bridador.CommonCode.Project = project
        Dim messages As New List(Of String)
        Using mesher As New frmCADmesher
            mesher.SetValues(mode, New MesherParameters(Global.Bridador.CommonCode.DefaultUnitSystem), Nothing)
            mesher.Show()
            ' No property editor opens: the timer only records and closes the message boxes.
            Dim timer = Answer(Of frmSelectionPropertyEditor)(Nothing, messages)
            mesher.cmdOK.PerformClick()
            timer.Stop()
        End Using
        Return messages
    End Function

    <Fact>
    Public Sub Automesh3DFillsAClosedSurfaceWithTetrahedra()
        Dim project As New ProjectClass(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "tetra.stl"), True, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True))
        Assert.Empty(Automesh(project, frmCADmesher.MesherMode.Automesh3D))

        Dim model = project.ModelerModel
        Assert.All(model.AllRealElementIds(), Sub(id) Assert.Equal(ShapeType.TET10, model.Element(id).Shape))
        Dim poses = model.ElementPoses()
        Assert.Equal(1 / 6, model.AllRealElementIds().Sum(Function(id) model.ElementVolume(id, poses(id))), 9)
    End Sub

    <Fact>
    Public Sub Automesh2DMeshesAPlanarBoundary()
        ' A 4 × 2 rectangle of two triangles becomes one second-order quadrilateral (no size limit).
        Dim project As New ProjectClass
        Dim model = project.ModelerModel
        For Each corner In {New VectorDouble(0, 0, 0), New VectorDouble(4, 0, 0), New VectorDouble(4, 2, 0), New VectorDouble(0, 2, 0)}
            model.AddNode(corner)
        Next
        model.Mesh.AddElement(ShapeType.TRI3, {1, 2, 3})
        model.Mesh.AddElement(ShapeType.TRI3, {1, 3, 4})
        Assert.Empty(Automesh(project, frmCADmesher.MesherMode.Automesh2D))

        Assert.Equal(ShapeType.QUAD8, model.Element(Assert.Single(model.AllRealElementIds())).Shape)
        Assert.All(model.AllNodeIds(), Sub(id) Assert.InRange(model.Mesh.X(id), 0.0, 4.0))
        Assert.All(model.AllNodeIds(), Sub(id) Assert.InRange(model.Mesh.Y(id), 0.0, 2.0))
    End Sub

    <Theory>
    <InlineData("Netgen")>
    <InlineData("Netgen 6")>
    Public Sub StepPartShowsItsSurfacesAndMeshesToItsVolume(mesher As String)
        TetProject()
        ' A 10 × 6 × 4 mm box made by Gmsh, opened as File > Open opens it.
        Dim project As New ProjectClass(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "box.step"), True, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True))
        Global.Bridador.CommonCode.Project = project
        Dim part = project.Geometry.CadGeometries().Single()
        Assert.Equal(6, part.Surfaces().Count)

        ' The mesher is chosen in the part's Meshing parameters dialog.
        Dim menu = CadGeometryContextMenu.MakeMenu(part, project.Geometry, project.ModelerModel, Nothing)
        Dim chooser = Answer(Of frmCADmesher)(Sub(dialog)
                                                  dialog.grpMesher.Controls.OfType(Of RadioButton)().Single(Function(o) o.Text = mesher).Checked = True
                                                  dialog.cmdOK.PerformClick()
                                              End Sub)
        MenuItem(menu.Items, "Meshing parameters").PerformClick()
        chooser.Stop()

        Dim messages As New List(Of String)
        Dim timer = Answer(Of frmSelectionPropertyEditor)(Nothing, messages)
        MenuItem(menu.Items, "Generate mesh").PerformClick()
        timer.Stop()

        Assert.Empty(messages)
        Dim model = project.ModelerModel
        Dim poses = model.ElementPoses()
        Assert.Equal(0.00000024, model.AllRealElementIds().Sum(Function(id) model.ElementVolume(id, poses(id))), 12)
    End Sub

    <Fact>
    Public Sub StepPartMeshedAgainReplacesItsMeshAndKeepsItsLoads()
        TetProject()
        Dim project As New ProjectClass(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "box.step"), True, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True))
        Global.Bridador.CommonCode.Project = project
        Dim part = project.Geometry.CadGeometries().Single()
        Dim model = project.ModelerModel
        Dim generateMesh = Sub()
                               Dim meshTimer = Answer(Of frmSelectionPropertyEditor)(Nothing)
                               MenuItem(CadGeometryContextMenu.MakeMenu(part, project.Geometry, model, Nothing).Items, "Generate mesh").PerformClick()
                               meshTimer.Stop()
                           End Sub
        generateMesh()
        Dim elementsOfOneMesh = model.NumElements
        Dim linkedComponent = Function() model.Components.Item(Assert.Single(Enumerable.Range(0, model.Components.Count), Function(i) model.Components.LinkedGeomId(i) = part.GeomId))
        ' The part's component, with its material, takes the new mesh.
        Dim partComponent = linkedComponent()

        ' A force on a surface picked on the part, as its context menu puts it.
        part.SurfaceSelected(part.Surfaces()(0)) = True
        AddForce(CadGeometryContextMenu.MakeMenu(part, project.Geometry, model, Nothing))
        generateMesh()

        Assert.Equal(elementsOfOneMesh, model.NumElements)
        Assert.Same(partComponent, linkedComponent())
        ' The force's faces are the new mesh's faces of its surface.
        Dim forceFaces = DirectCast(Assert.Single(Assert.Single(model.SelectionProperties.AllItems(Of spForce)()).NamedSelections()), FaceSelection)
        Dim surfaceFaces = model.NamedSelections.MasterLinkedFaceSelection(forceFaces.LinkedSurfaces().Single()).Faces()
        Assert.NotEmpty(surfaceFaces)
        Assert.True(New HashSet(Of AFace)(surfaceFaces).SetEquals(forceFaces.Faces()))
    End Sub

    ''' <summary>
    ''' Elements of steel, aluminium and steel again put in a new component: the selection is
    ''' mixed, so the component gets no copied material.
    ''' </summary>
    <Fact>
    Public Sub NewComponentOfMixedMaterialsGetsNoMaterial()
        Dim model = TetProject().ModelerModel
        model.Mesh.AddElement(ShapeType.TET4, {1, 2, 3, 4})
        model.Mesh.AddElement(ShapeType.TET4, {1, 2, 3, 4})
        model.Components.Material(0) = model.Materials.Add("Steel")
        Dim aluminium As Integer = model.Components.Add("")
        model.Components.Material(aluminium) = model.Materials.Add("Aluminium")
        model.SetElementComponent(2, aluminium)
        model.NamedSelections.CurrentType(model) = SelectionType.Elements
        For e = 1 To 3
            model.NamedSelections.CurrentSelectionHasElement(e) = True
        Next

        model.AddSelectedElementsToNewComponent_Click(Nothing, Nothing)

        Assert.Null(model.Element(1).MaterialCanBeNone)
        Assert.Equal(2, model.Materials.GetItems.Count)
    End Sub
End Class
