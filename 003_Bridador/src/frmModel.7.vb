' Handlers on the main model form for its menus and toolbar buttons, plus two helpers that build
' menus and controls for it. Several handlers measure the current model: element volume or face
' area, each summed once undeformed and once deformed, then shown in a read-only dialog converted
' to the model's default unit system. Others save undo state and open a primitive generator, drive
' the time graph and its cursor, select faces whose neighbour count is not exactly one, or switch
' unit presets. Most handlers flip a shared flag in Project or UIState and then call
' WindowView.RefreshAll so every view redraws. Mesh measurement handlers return at once while
' Project.GeometryActive is set.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports SlimDX
Imports SlimDX.Direct2D
Imports SlimDX.Direct3D9
Imports SlimDX.Windows
Imports ZedGraph
Imports System.IO

Partial Friend Class frmModel
    Inherits System.Windows.Forms.Form

    '------------------------------ SHAPE -----------------------------------------
    Private Sub VolumeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles VolumeToolStripMenuItem.Click
        ' The dialog is never built while Project.GeometryActive is set, because the figures come
        ' from mesh elements of the current model.
        If Project.GeometryActive Then Exit Sub
        Dim f As New frmAreaAndVolume
        ' a collects the undeformed volume and c the deformed volume. Both start at zero as Double
        ' locals. x and y are the read-only editors placed on the dialog.
        Dim a As Double, c As Double, count As Integer, x As ValueEditor, y As ValueEditor
        f.Text = "Volume"
        count = 0
        ' The selection is enumerated here and again below. count records how many elements went
        ' into the sum, and the description label uses it. ElementVolume is called with False in
        ' this pass and True in the second pass, which feeds the figure labelled deformed.
        For Each ac As Integer In Project.CurrentModel().SelectedElements(True, True)
            count += 1
            a = a + Project.CurrentModel().ElementVolume(ac, False)
        Next

        ' The sum is stored as a native value, then shown through a unit-aware editor in the
        ' model's default unit system. The editor sits at txtLocator's position, which marks where
        ' on the dialog it goes.
        Dim volUnit = New ValueWithUnit(QuantityType.Volume)
        volUnit.ChangeUnits(Project.CurrentModel.DefaultUnitSystem, False)
        volUnit.NativeValue = a
        x = volUnit.GetEditControl
        f.Controls.Add(x)
        x.Location = f.txtLocator.Location
        x.ReadOnly = True

        ' When count equals NEGESGlobal the label says all elements. Otherwise the count picks
        ' singular or plural: 1 gives "Volume of 1 selected element" and 3 gives "Volume of 3
        ' selected elements". An empty selection reads "0 selected elements" unless NEGESGlobal is
        ' also zero.
        If count = Project.CurrentModel().NEGESGlobal Then
            f.lblDescription.Text = "Volume of all elements"
        Else
            If count = 1 Then
                f.lblDescription.Text = "Volume of " & count & " selected element"
            Else
                f.lblDescription.Text = "Volume of " & count & " selected elements"
            End If
        End If

        ' count is reset so the deformed pass counts its own enumeration and its label follows the
        ' same all/singular/plural rule.
        count = 0
        For Each ac As Integer In Project.CurrentModel().SelectedElements(True, True)
            count += 1
            c = c + Project.CurrentModel().ElementVolume(ac, True)
        Next

        Dim volUnit2 = New ValueWithUnit(QuantityType.Volume)
        volUnit2.ChangeUnits(Project.CurrentModel.DefaultUnitSystem, False)
        volUnit2.NativeValue = c
        y = volUnit2.GetEditControl
        f.Controls.Add(y)
        y.Location = f.txtLocatorDeformed.Location
        y.ReadOnly = True

        If count = Project.CurrentModel().NEGESGlobal Then
            f.lblDescriptionDeformed.Text = "Deformed volume of all elements"
        Else
            If count = 1 Then
                f.lblDescriptionDeformed.Text = "Deformed volume of " & count & " selected element"
            Else
                f.lblDescriptionDeformed.Text = "Deformed volume of " & count & " selected elements"
            End If
        End If

        ' ShowDialog blocks until the user closes the dialog. SuggestUnits is then given both
        ' editors, so it sees whatever units they were left in. Dispose comes last because the
        ' editors are children of f.
        f.ShowDialog()

        Project.MDLModel.DefaultUnitSystem.SuggestUnits(x, y)
        f.Dispose()
    End Sub
    Private Sub NodeElementListToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Project.GeometryActive Then Exit Sub
        ' The element list form is set up with the current model before it is shown.
        frmElementList.SetupForm(Project.CurrentModel())
        UIState.ShowForm(frmElementList, True)

    End Sub

    '-------------------------- DISPLAY --------------------------------------------
    Private Sub btnThickShells_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnThickShells.Click
        ' Flips the thick-shell display flag and redraws every view so the change is visible at
        ' once.
        Project.DisplayInfo.ThickShells = Not Project.DisplayInfo.ThickShells
        WindowView.RefreshAll()
    End Sub
    '------------------- PRIMITIVES ----------------------------------------------------
    Private Sub CircularPlateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CircularPlateToolStripMenuItem.Click
        ' Undo state is saved before the primitive form opens, so the component it creates can be
        ' undone. The string passed to SetupForm chooses the primitive shape.
        Project.SaveForUndo()
        frmComp.SetupForm("Circular Plate")
        UIState.ShowForm(frmComp, True)
    End Sub
    Private Sub OctagonalPlateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OctagonalPlateToolStripMenuItem.Click
        Project.SaveForUndo()
        ' Same sequence as the circular plate, with the octagon shape string.
        Call frmComp.SetupForm("Octagon")
        Call UIState.ShowForm(frmComp, True)
    End Sub

    Private Sub SquarePlateWithCircularHoleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SquarePlateWithCircularHoleToolStripMenuItem.Click
        Project.SaveForUndo()
        ' The shape strings are passed to SetupForm exactly as written, mixed casing included.
        Call frmComp.SetupForm("PLATEWITHCIRCHOLE")
        Call UIState.ShowForm(frmComp, True)
    End Sub

    Private Sub SquarePlateWithOctagonalHoleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SquarePlateWithOctagonalHoleToolStripMenuItem.Click
        Project.SaveForUndo()
        Call frmComp.SetupForm("PlateWithOctaHole")
        Call UIState.ShowForm(frmComp, True)
    End Sub
    ''' <summary>
    ''' Builds a new list of mesh tool items on each call and hands it to the caller to place in a
    ''' menu. The faces flag enables Extrude, Revolve, Sweep and Loft. The elements flag enables
    ''' Disconnect. Hollow is enabled when either elements or nodes is true. Every other item stays
    ''' enabled.
    ''' </summary>
    Public Function MeshToolsMenu(ByVal nodes As Boolean, ByVal faces As Boolean, ByVal elements As Boolean) As List(Of ToolStripItem)

        Dim mnurefine As ToolStripMenuItem

        Dim itms As New List(Of ToolStripItem)

        itms.Add(New ToolStripMenuItem("&Move/copy...", My.Resources.Copy_and_move, AddressOf CopyMove_Click))
        ' Each property line acts on itms(itms.Count - 1), the item just added, so it must come
        ' straight after its Add. Silver is the transparent key for these icons.
        itms(itms.Count - 1).ImageTransparentColor = Color.Silver
        itms.Add(New ToolStripMenuItem("&Rotate/copy...", My.Resources.Copy_and_rotate, AddressOf CopyRot_Click))
        itms(itms.Count - 1).ImageTransparentColor = Color.Silver
        itms.Add(New ToolStripMenuItem("M&irror/copy...", My.Resources.mirror, AddressOf MirrNode_Click))
        itms(itms.Count - 1).ImageTransparentColor = Color.Silver
        itms.Add(New ToolStripMenuItem("Sc&ale...", My.Resources.scale, AddressOf Scale_Click))
        itms(itms.Count - 1).ImageTransparentColor = Color.Silver
        itms.Add(New ToolStripSeparator())
        itms.Add(New ToolStripMenuItem("E&xtrude...", My.Resources.extrude, AddressOf ExtrudeToolStripMenuItem_Click))
        itms(itms.Count - 1).ImageTransparentColor = Color.Silver
        itms(itms.Count - 1).Enabled = faces
        itms.Add(New ToolStripMenuItem("Re&volve...", My.Resources.revovle, AddressOf RevolveaToolStripMenuItem_Click))
        itms(itms.Count - 1).ImageTransparentColor = Color.Silver
        itms(itms.Count - 1).Enabled = faces
        itms.Add(New ToolStripMenuItem("S&weep...", My.Resources.SweepIcon, AddressOf SweepToolStripMenuItem_Click))
        itms(itms.Count - 1).Enabled = faces
        itms.Add(New ToolStripMenuItem("&Loft...", Nothing, AddressOf LoftToolStripMenuItem_Click))
        itms(itms.Count - 1).Enabled = faces
        itms.Add(New ToolStripMenuItem("Fit to sphere/c&ylinder/cone...", Nothing, AddressOf FitSurface_Click))
        itms.Add(New ToolStripSeparator())
        itms.Add(New ToolStripMenuItem("&Hollow", Nothing, AddressOf ConvertVolumeToSurfaceToolStripMenuItem_Click))
        ' Or on two Booleans evaluates both sides and gives True if either is True.
        itms(itms.Count - 1).Enabled = elements Or nodes
        itms.Add(New ToolStripMenuItem("&Disconnect elements", Nothing, AddressOf DisconnectToolStripMenuItem1_Click))
        itms(itms.Count - 1).Enabled = elements
        itms.Add(New ToolStripMenuItem("M&erge nearby nodes...", My.Resources.nodes_merge, AddressOf Sweep_Click))

        itms.Add(New ToolStripMenuItem("Insert node &between", My.Resources.nodes_between, AddressOf Between_Click))
        itms(itms.Count - 1).ImageTransparentColor = Color.Silver
        itms.Add(New ToolStripMenuItem("Delete &unused nodes", Nothing, AddressOf EraseN_Click))
        itms.Add(New ToolStripSeparator())
        itms.Add(New ToolStripMenuItem("Change element sha&pe...", My.Resources.ChangeType, AddressOf ChangeTyp_Click))
        ' The change-type icon uses Fuchsia as its transparent key instead of Silver.
        itms(itms.Count - 1).ImageTransparentColor = Color.Fuchsia
        itms.Add(New ToolStripMenuItem("C&orrect collapsed elements", Nothing, AddressOf FixCollapsedElementsToolStripMenuItem_Click))
        itms.Add(New ToolStripMenuItem("I&nvert", Nothing, AddressOf InvertToolStripMenuItem_Click))
        itms.Add(New ToolStripMenuItem("&Templates...", Nothing, AddressOf Templ_Click))

        ' Refine is a submenu with four entries of its own, added to its DropDown rather than to
        ' itms.
        mnurefine = New ToolStripMenuItem("Re&fine")
        itms.Add(mnurefine)
        mnurefine.DropDown.Items.Add(New ToolStripMenuItem("x2", Nothing, AddressOf RefineToolStripMenuItem_Click))
        mnurefine.DropDown.Items.Add(New ToolStripMenuItem("Custom...", Nothing, AddressOf RefineCustomToolStripMenuItem_Click))
        mnurefine.DropDown.Items.Add(New ToolStripMenuItem("Quad local refinement x2", Nothing, AddressOf TwoRef_Click))
        mnurefine.DropDown.Items.Add(New ToolStripMenuItem("Quad local refinement x3", Nothing, AddressOf ThreeRef_Click))
        itms.Add(New ToolStripMenuItem("Automesh &2D...", Nothing, AddressOf Remesh2DToolStripMenuItem_Click))
        itms.Add(New ToolStripMenuItem("Automesh &3D...", Nothing, AddressOf MeshClosedSurfaceToolStripMenuItem_Click))
        Return itms
    End Function

    '---------------- Zoom GRAPH  -------------------
    Private Sub graphTime_ContextMenuBuilder(ByVal sender As ZedGraphControl, ByVal menuStrip As ContextMenuStrip, ByVal mousePt As Point, ByVal objState As ZedGraphControl.ContextMenuObjectState) Handles graphTime.ContextMenuBuilder
        ' Removes four of ZedGraph's built-in context menu entries, found by their Tag strings.
        ' Each loop stops right after its Remove, because changing the collection and then
        ' continuing the same For Each would invalidate the enumerator. Each entry gets a fresh
        ' loop for the same reason.
        Dim item As ToolStripMenuItem
        For Each item In menuStrip.Items
            If item.Tag = "set_default" Then
                menuStrip.Items.Remove(item)
                Exit For
            End If
        Next

        For Each item In menuStrip.Items
            If item.Tag = "unzoom" Then
                menuStrip.Items.Remove(item)
                Exit For
            End If
        Next

        For Each item In menuStrip.Items
            If item.Tag = "undo_all" Then
                menuStrip.Items.Remove(item)
                Exit For
            End If
        Next

        For Each item In menuStrip.Items
            If item.Tag = "show_val" Then
                menuStrip.Items.Remove(item)
                Exit For
            End If
        Next


    End Sub
    Private Sub cmdTimeCursor_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdTimeCursor.MouseMove
        Dim t As Double

        ' The cursor moves only while the left button is held, so it follows a drag and ignores
        ' plain hovering.
        If e.Button = Windows.Forms.MouseButtons.Left Then

            ' cmdTimeCursor.Location.X + e.X gives the pointer's x in the parent's coordinates,
            ' and subtracting graphTime.Left makes it relative to the graph. For example, a cursor
            ' at 300, e.X of 5 and a graph Left of 100 give pixel 205. ReverseTransform turns that
            ' pixel into an x-axis value, which becomes the active time.
            t = graphTime.GraphPane.XAxis.Scale.ReverseTransform(cmdTimeCursor.Location.X + e.X - graphTime.Left)
            Project.Timeline.ActiveTimeValue = t

            ' The cursor redraws itself, and then every view redraws for the new active time.
            cmdTimeCursor.Refresh()
            WindowView.RefreshAll()
        End If
    End Sub
    Private Sub cmdPlayMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPlayMenu.Click
        ' The play menu opens just below its button, offset down by the button's height.
        mnuTimeBarPlayButton.Show(cmdPlayMenu, New Point(0, cmdPlayMenu.Height))
    End Sub

    Private Sub btnShowLoads_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowLoads.Click
        Project.DisplayInfo.ShowLoads = Not Project.DisplayInfo.ShowLoads
        WindowView.RefreshAll()
    End Sub
    Private Sub SolveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SolveToolStripMenuItem.Click
        ' A solver window that is not busy is closed, so ShowForm opens it again. A busy one stays
        ' open and is only shown.
        If Not frmSolver.IsBusy Then frmSolver.Close()
        UIState.ShowForm(frmSolver, False)
    End Sub


    '----------buttons ------------------------------------
    Private Sub btnQuickQuad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuickQuad.Click
        ' The toolbar buttons reuse the menu handlers, passing on their own sender and event args.
        QuickQuadToolStripMenuItem_Click(sender, e)
    End Sub
    Private Sub btnQuickHex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuickHex.Click
        QuickHexToolStripMenuItem_Click(sender, e)
    End Sub

    Private Sub cmdExitOpenCracks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExitOpenCracks.Click
        ' Reuses the Open Cracks menu handler with Nothing for sender and e.
        Call OpenCracksToolStripMenuItem_Click(Nothing, Nothing)
    End Sub
    Private Sub SurfaceAreaToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SurfaceAreaToolStripMenuItem.Click
        If Project.GeometryActive Then Exit Sub
        Dim f As New frmAreaAndVolume
        ' a collects the undeformed area and c the deformed area. fv holds one deformed node
        ' position at a time.
        Dim a As Double, fv As VectorDouble

        Dim c As Double, cc As Integer, X As ValueEditor, x2 As ValueEditor
        f.Text = "Surface Area"
        ' cc is counted in its own pass over SelectedFaces before any area is computed.
        For Each ac As AFace In Project.CurrentModel().SelectedFaces()
            cc += 1
        Next


        For Each ac As AFace In Project.CurrentModel().SelectedFaces
            ' --------- get surf area
            a = a + Project.CurrentModel.Element(ac.ElemID).AreaOfFace(ac.FaceID, Project.CurrentModel().IsAxisymmetric, Nothing, Nothing, Nothing)
        Next
        Dim surfAreaUnit = New ValueWithUnit(QuantityType.Area)
        surfAreaUnit.ChangeUnits(Project.CurrentModel.DefaultUnitSystem, False)
        surfAreaUnit.NativeValue = a
        X = surfAreaUnit.GetEditControl
        f.Controls.Add(X)
        X.Location = f.txtLocator.Location
        X.ReadOnly = True
        ' Unlike the volume dialog, there is no all-faces wording. 1 gives "1 selected face", and
        ' 0 or more than 1 gives the plural.
        If cc = 1 Then
            f.lblDescription.Text = "Surface area of " & cc & " selected face"
        Else
            f.lblDescription.Text = "Surface area of " & cc & " selected faces"
        End If

        ' Each array holds 21 entries, 0 to 20. Only entries 1 to el.EType are filled, so entry 0
        ' is never used. The arrays are shared by every face and overwritten for each element.
        Dim xx(20) As Double, yy(20) As Double, zz(20) As Double
        For Each ac As AFace In Project.CurrentModel().SelectedFaces
            Dim el As ElementWrapper = Project.CurrentModel.Element(ac.ElemID)
            For vx As Integer = 1 To el.EType
                ' Deformed(NodeID(vx)) gives the displaced position of the element's vx-th node.
                ' Its components fill the arrays passed to AreaOfFace.
                fv = Project.CurrentModel.Deformed(el.NodeID(vx))
                xx(vx) = fv.X
                yy(vx) = fv.Y
                zz(vx) = fv.Z
            Next
            c = c + Project.CurrentModel.Element(ac.ElemID).AreaOfFace(ac.FaceID, Project.CurrentModel().IsAxisymmetric, xx, yy, zz)
        Next
        Dim surfAreaDefUnit As New ValueWithUnit(QuantityType.Area)
        surfAreaDefUnit.ChangeUnits(Project.CurrentModel.DefaultUnitSystem, False)
        surfAreaDefUnit.NativeValue = c
        x2 = surfAreaDefUnit.GetEditControl
        f.Controls.Add(x2)
        x2.Location = f.txtLocatorDeformed.Location
        x2.ReadOnly = True

        If cc = 1 Then
            f.lblDescriptionDeformed.Text = "Deformed surface area of " & cc & " selected face"
        Else
            f.lblDescriptionDeformed.Text = "Deformed surface area of " & cc & " selected faces"
        End If

        f.ShowDialog()
        ' As in the volume dialog, SuggestUnits runs after the modal dialog closes, and f is
        ' disposed last.
        Project.MDLModel.DefaultUnitSystem.SuggestUnits(X, x2)
        f.Dispose()
    End Sub
    Private Sub DeleteElementsAndRetainNodesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteElementsAndRetainNodesToolStripMenuItem.Click
        If Project.GeometryActive Then Exit Sub
        ' Deletion is skipped in geometry mode. Otherwise the model removes the selected elements
        ' and keeps their nodes.
        Project.CurrentModel().DeleteSelectedElementsAndRetainNodes()
    End Sub
    Private Sub BeginnersGuideToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeginnersGuideToolStripMenuItem.Click
        ' Opens tutorials.pdf one folder above the application directory, with the shell's program
        ' for that file type.
        Process.Start(My.Application.Info.DirectoryPath & "\..\tutorials.pdf")
    End Sub

    Private Sub ProductActivationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProductActivationToolStripMenuItem.Click
        UIState.ShowForm(frmActivation, True)
    End Sub

    Private Sub MouseoverNodeHighlightToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMouseoverHighlight.Click
        ' Flips node highlighting on mouse-over and redraws so the change appears immediately.
        UIState.ShowNodeHighlight = Not UIState.ShowNodeHighlight
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' A chooser is created only when none exists. Repeated calls keep the first chooser and its
    ''' handler and ignore the new location and clickHandler. BringToFront keeps it above the other
    ''' controls on pnlRender.
    ''' </summary>
    Public Sub AddGraphicsUnitChooser(ByVal locationX As Integer, ByVal locationY As Integer, ByVal unit As UnitClass, ByVal clickHandler As EventHandler)
        If GraphicsUnitChooser Is Nothing Then
            GraphicsUnitChooser = unit.UIEditControl()
            GraphicsUnitChooser.Left = locationX
            GraphicsUnitChooser.Top = locationY
            AddHandler GraphicsUnitChooser.SelectedIndexChanged, clickHandler
            pnlRender.Controls.Add(GraphicsUnitChooser)
            GraphicsUnitChooser.BringToFront()
        End If
    End Sub

    Public Sub RemoveGraphicsUnitChooser()
        ' The field is cleared after removal, so the next AddGraphicsUnitChooser creates a new
        ' chooser.
        If GraphicsUnitChooser IsNot Nothing Then
            pnlRender.Controls.Remove(GraphicsUnitChooser)
            GraphicsUnitChooser = Nothing
        End If
    End Sub
    Private Sub mnuFindNonmanifoldShells_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFindNonmanifoldShells.Click
        If Project.GeometryActive Then Exit Sub
        Dim con As Integer, el As Integer, f As Integer, manifold As Boolean
        With Project.CurrentModel()
            ' The selection is cleared and its type set to faces first, so only the faces found
            ' here are selected, as faces.
            Call .ClearSelection()
            .NamedSelections.CurrentType(Project.CurrentModel()) = SelectionType.Faces
            For el = 1 To .NEGESGlobal
                Dim nel As ElementWrapper = .Element(el)
                For Each f In nel.FaceIDs
                    ' Faces are checked for every face of a non-flat element, and only faces 1 to
                    ' 4 of a flat element.
                    If (Not nel.IsFlat Or f <= 4) Then
                        Dim count = 0
                        ' Other elements are found from the face's first corner node. Each one
                        ' counts only if it also contains every remaining corner node of the face.
                        ' For a quad face with corners n1 to n4, an element on all four counts,
                        ' while one sharing only n1 and n2 does not.
                        For Each con2 As Integer In .ElementsConnectedToNode(nel.NodeID(nel.FaceCornerNode(1, f)))
                            If con2 <> el Then
                                manifold = True
                                For i = 2 To nel.NumFaceCornerNodes(f)
                                    Dim found = False
                                    con = nel.NodeID(nel.FaceCornerNode(i, f))
                                    For Each con3 As Integer In .ElementsConnectedToNode(con)
                                        If con3 = con2 Then found = True : Exit For
                                    Next
                                    If Not found Then manifold = False : Exit For
                                Next
                                If manifold Then count += 1
                            End If
                        Next
                        ' A face with exactly one such neighbour is left alone. A count of 0, a
                        ' free face, or 2 or more, where several elements meet on the face, adds
                        ' it to the selection.
                        If count <> 1 Then
                            .NamedSelections.AddFace(Nothing, New AFace(el, f))
                        End If
                    End If
                Next
            Next
            ' Redraws after the scan so the selected faces show.
            Call WindowView.RefreshAll()

        End With
    End Sub

    '-------------------------- FILE --------------------------------------------
    Private Sub ToggleSortingInOutlineTreeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuToggleSortingInOutlineTree.Click
        ' Flips outline-tree sorting and redraws so the tree order changes at once.
        UIState.NoSort = Not UIState.NoSort
        WindowView.RefreshAll()
    End Sub
    Private Sub ChangeUnitsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuChangeUnits.Click

        ' Opens the unit change form through UIState.ShowForm.
        UIState.ShowForm(frmChangeUnits, True)

    End Sub
    Private Sub OutputLaminateLayerStressesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOutputLaminateLayerStresses.Click
        ' These handlers each flip one output option flag in UIState and then redraw every view.
        UIState.LaminateLayerOutput = Not UIState.LaminateLayerOutput
        WindowView.RefreshAll()
    End Sub
    Private Sub OutputShellShearStressToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOutputShellShearStress.Click
        UIState.ShellShearStress = Not UIState.ShellShearStress
        WindowView.RefreshAll()
    End Sub
    Private Sub OutputStrainToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOutputStrain.Click
        UIState.StrainOutput = Not UIState.StrainOutput
        WindowView.RefreshAll()
    End Sub
    Private Sub LineGeometryToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuLineGeometry.Click
        UIState.LineGeometry = Not UIState.LineGeometry
        WindowView.RefreshAll()
    End Sub
    Private Sub SIToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SIToolStripMenuItem.Click
        ' Each preset menu sets the model's default unit system through its own MDLModel method,
        ' with no redraw here.
        Project.MDLModel.SetDefaultUnitsToSI()
    End Sub
    Private Sub IncPoundforceSecondRToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncPoundforceSecondRToolStripMenuItem.Click
        Project.MDLModel.SetDefaultUnitsToIPSR()
    End Sub
    Private Sub MillimeterGramSecondToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MillimeterGramSecondToolStripMenuItem.Click
        Project.MDLModel.SetDefaultUnitsToMmgs()
    End Sub

    Private Sub FootPoundforceSecondToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FootPoundforceSecondToolStripMenuItem.Click
        Project.MDLModel.SetDefaultUnitsToFpsr()
    End Sub
    Private Sub InchPoundmassSecondToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InchPoundmassSecondToolStripMenuItem.Click
        Project.MDLModel.SetDefaultUnitsToIpsMass()
    End Sub

    Private Sub AcousticModalResponseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAcousticModalResponse.Click
        ' Sets the flag to True rather than flipping it, then tells the user where the option now
        ' lives.
        UIState.AcousticModalResponse = True
        MsgBox("Acoustic Modal Response 3D is now an analysis type option.")
    End Sub

    Private Sub mnuShowGeometryNamedSelections_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShowGeometryNamedSelections.Click
        UIState.ShowGeometryNamedSelections = Not UIState.ShowGeometryNamedSelections
        WindowView.RefreshAll()
    End Sub
    Private Sub mnuModeWeightingFactors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuModeWeightingFactors.Click
        UIState.ModeWeightingFactors = Not UIState.ModeWeightingFactors
        ' The message appears only when the flag has just been turned on.
        If UIState.ModeWeightingFactors Then MsgBox("There is now an option called ""Write mode weighting factors to file"" in Global properties -> Output files")
        WindowView.RefreshAll()
    End Sub

    Private Sub mnuRayleighDampingInMaterialProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRayleighDampingInMaterialProperties.Click
        UIState.MaterialRayleighDamping = Not UIState.MaterialRayleighDamping
        WindowView.RefreshAll()
    End Sub

    Private Sub btnTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTable.Click
        ' A new table is added before its editor opens. If EditUI returns False, that table is
        ' deleted, so cancelling leaves no empty table behind.
        Dim Table As Table = Project.GPHModel.Tables.Add
        If (Table.EditUI(Project.GPHModel) = False) Then
            Project.GPHModel.Tables.Delete(Table)
        End If
        WindowView.RefreshAll()
    End Sub

    Private Sub BtnFit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFit.Click
        ' Reuses Fit_Click with Nothing for sender and e.
        Fit_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnNodeProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNodeProperties.Click
        ' Node coordinate editing and element property editing are handled by MDLModel methods.
        Project.MDLModel.EditNodeCoordinates_Click()
    End Sub

    Private Sub BtnEditElements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEditElements.Click
        Project.MDLModel.EditSelectedElementProperties()
    End Sub

    Private Sub btnStopAnimation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopAnimation.Click
        ' Stops animation and redraws so the views show a static frame.
        UIState.IsAnimating = False
        WindowView.RefreshAll()
    End Sub

    Private Sub CycleTimeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CycleTimeToolStripMenuItem.Click
        ' The input box starts with the current cycle time. An empty answer, which is also what
        ' Cancel returns, leaves the time unchanged. Any other answer goes through ValDbl.
        Dim answer As String = InputBox("Cycle time (seconds)", , UIState.AnimationTime)
        If answer <> "" Then UIState.AnimationTime = ValDbl(answer)
    End Sub

    Private Sub mnuSaveVideoToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveVideoToFile.Click
        ' Both menu entries call SaveVideoToFile; this one passes False and the next passes True.
        SaveVideoToFile(False)
    End Sub

    Private Sub SaveVideoToFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveVideoToFileToolStripMenuItem.Click
        SaveVideoToFile(True)
    End Sub

End Class
