' Runs the model window's file, print, undo/redo and toolbar commands, and the first step of mouse
' handling in the render panel. File commands go through CommonCode.Project to load, merge or
' save, then call CommonCode.WindowView.RefreshAll to redraw. Toolbar buttons are routed by item
' name to the same handlers the menus use. On mouse-down in the render panel, picking results are
' stored in form-level click and drag fields, with ClearMouseClickInfo resetting them.
' ScreenToModelCoordinates turns a click into a model point for the node and element tools.
Option Strict Off
Option Explicit On

Imports SlimDX
Imports System.Math
Imports System.IO

Partial Friend Class frmModel
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region


    Sub Laden_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Laden.Click
		' Any error in the dialog, project construction, merge or refresh jumps to LoadErr, which
		' shows only a generic message.
		On Error GoTo LoadErr

		' FilterIndex is 1-based, so 2 preselects the Bridador (*.liml) entry.
		CommonDialog1Open.Filter = "All Files (*.*)|*.*|Bridador Files (*.liml)|*.liml"
		CommonDialog1Open.FilterIndex = 2

		If CommonDialog1Open.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            ' The file is merged into the current project rather than replacing it. The temporary
            ' project is disposed once its contents have been copied.
            Using New_Project As New ProjectClass(CommonDialog1Open.FileName)
                CommonCode.Project.MergeFrom(New_Project)
            End Using
			CommonCode.WindowView.RefreshAll()
		End If
		' Exit Sub keeps the success path from falling through into the LoadErr handler.
		Exit Sub
		
LoadErr: 
		MsgBox("Error")
		
	End Sub
	
    Sub mnuHomepage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHomepage.Click
        Process.Start("http://fea-homepage.example")
    End Sub

    Sub MirrNode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        CommonCode.UIState.ShowForm(frmMirror, True)
    End Sub

	''' <summary>
	''' Resets the form for a project that has already been assigned to CommonCode.Project. It
	''' clears click state, closes the tool windows, drops both remesh parameter holders, then fits
	''' and redraws the view.
	''' </summary>
	Public Sub NewProject()
        ClearMouseClickInfo()

        frmCADmesher.Close()
        frmChangeShape.Close()
        frmChangeUnits.Close()
        frmComp.Close(
            )
        frmComponentMaterial.Close()

        frmCoupledDof.Close()
        frmCoupledDOFEdit.Close()
        frmCurvedSubdivide.Close()

        frmDeformed.Close()
        frmDeformed.Close()

        frmElementList.Close()
        frmElementProperties.Close()
        frmEquationCurve.Close()
        frmExtrude.Close()

        frmFieldValueLimits.Close()

        frmGlobalProperties.Close()

        frmMaterial.Close()
        frmMerge.Close()
        frmMirror.Close()
        frmMove.Close()

        frmNewElement.Close()
        frmNewNode.Close()

        frmRevolve.Close()
        frmRotate.Close()
        frmSetCo.Close()
        frmSurfaceFit.Close()

        frmTable.Close()
        frmTempl.Close()

        ' Setting these to Nothing drops any remesh settings kept from the previous project.
        Remesh2dParameters = Nothing
        Remesh3dParameters = Nothing

        frmSweep.Close()

        ' Fitting to screen before InitializeGraph and RefreshAll makes the first draw of the new
        ' project use the fitted view.
        CommonCode.Project.FitToScreen()

        CommonCode.WindowView.InitializeGraph()
		CommonCode.WindowView.RefreshAll()

	End Sub	
	
	Sub New_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles New_Renamed.Click
		
		' A False result (the user cancelled) leaves the current project untouched. Only True
		' replaces the project and runs NewProject.
		If CommonCode.Project.PromptSaveChanges Then
            CommonCode.Project = New ProjectClass
			NewProject()
		End If
		
	End Sub
	
    Sub OnlineManual_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OnlineManual.Click
        ' The manual is looked up one folder above the executable's folder.
        Process.Start(My.Application.Info.DirectoryPath & "\..\manual.pdf")
	End Sub
	
    Sub Open_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Open.Click
        Dim Result As DialogResult

        CommonDialog1Open.ShowReadOnly = False
		' FilterIndex 1 selects the combined "All Supported Files" entry, so every listed
		' extension is visible at first.
		CommonDialog1Open.Filter = "All Supported Files|*.liml;*.stl;*.vol;*.msh;*.bmp;*.jpg;*.jpeg;*.png;*.step;*.stp;*.iges;*.igs;*.dxf|Bridador and LISA Files|*.liml|Stereolithography Files|*.stl|Netgen Mesh Files|*.vol|Gmsh ASCII Mesh Files|*.msh|Pictures|*.bmp;*.jpg;*.jpeg;*.png|STEP Geometry|*.step;*.stp|IGES Geometry|*.iges;*.igs|AutoCAD DXF ASCII|*.dxf;*.dxf|All Files|*.*"
		CommonDialog1Open.FilterIndex = 1

        Result = CommonDialog1Open.showdialog
		If Result <> Windows.Forms.DialogResult.Cancel Then
			OpenFile(CommonDialog1Open.FileName)
            ' The project has just been loaded from disk, so the modified flag is cleared.
            CommonCode.Project.SaveChanges = False
        End If

    End Sub

    Sub PrinSetup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PrinSetup.Click
		' Page settings are stored on PrintDocument1, the same document Printview_Click prints.
		PageSetupDialog1.Document = PrintDocument1
		PageSetupDialog1.ShowDialog()
	End Sub	
    Sub Printview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PrintView.Click
        Dim Tempfile As String
        Dim outcome As DialogResult


        ' TempFolder is concatenated directly, so it must already end with a path separator.
        Tempfile = CommonCode.TempFolder & "capture.png"

        CommonCode.WindowView.RenderToFile(Tempfile)

        ' Print_Image is the form-level image that PrintDocument1_PrintPage draws from, so it must
        ' be loaded before Print is called.
        Print_Image = Image.FromFile(Tempfile)
        Try

        CommonCode.WindowView.RefreshAll()


        PrintDialog1.Document = PrintDocument1
        outcome = PrintDialog1.showdialog 'display dialog box
        If (outcome = Windows.Forms.DialogResult.OK) Then
            ' Print raises PrintPage, which draws Print_Image.
            PrintDocument1.Print()
        End If 'event generated after print button clicked

        Finally
        ' The image is disposed before the file is deleted, because an Image loaded with FromFile
        ' keeps its file locked until disposal.
        Print_Image.Dispose()
        My.Computer.FileSystem.DeleteFile(Tempfile)
        End Try
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' The capture is drawn at the page origin at its native size. HasMorePages is left unset,
        ' so exactly one page prints.
        e.Graphics.DrawImage(Print_Image, 0, 0)
    End Sub


    Sub Templ_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        CommonCode.UIState.ShowForm(frmTempl, False)
    End Sub
	
    Sub Saveas_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Saveas.Click

        Dim Result As DialogResult
        Dim Filename As String
        Dim Compact As Boolean
        Dim FileVersion As LimlFormatVersion

        ' The dialog is prefilled with the current save name, so Save As starts from the existing
        ' file.
        CommonDialog1Save.FileName = CommonCode.Project.SaveFileName
        CommonDialog1Save.Filter = "Bridador Files|*.liml|Stereolithography Binary|*.stl|Stereolithography ASCII|*.stl|Gmsh Mesh ASCII|*.msh|LISA Version 7 Files|*.liml|VRML Files|*.wrl|PNG Images|*.png|All Files|*.*"
        CommonDialog1Save.FilterIndex = 1
        Result = CommonDialog1Save.showdialog
        If Result <> Windows.Forms.DialogResult.Cancel Then

            Filename = CommonDialog1Save.FileName
            ' An extension is added only when the name ends in none of the five known extensions,
            ' checked case-insensitively. For example, "beam" with the Gmsh entry becomes
            ' "beam.msh", while "beam.stl" stays unchanged whatever entry is selected.
            If Filename.ToUpper.EndsWith(".WRL") = False And Filename.ToUpper.EndsWith(".LIML") = False And Filename.ToUpper.EndsWith(".STL") = False And Filename.ToUpper.EndsWith(".MSH") = False And Filename.ToUpper.EndsWith(".PNG") = False Then
                ' Cases follow the filter order: 1 Bridador, 2 STL binary, 3 STL ASCII, 4 Gmsh, 5
                ' LISA 7, 6 VRML, 7 PNG. Case 8 is All Files, which falls back to .liml.
                Select Case (CommonDialog1Save.FilterIndex)
                    Case 1 : Filename = Filename & ".liml"
                    Case 2 : Filename = Filename & ".stl"
                    Case 3 : Filename = Filename & ".stl"
                    Case 4 : Filename = Filename & ".msh"
                    Case 5 : Filename = Filename & ".liml"
                    Case 6 : Filename = Filename & ".wrl"
                    Case 7 : Filename = Filename & ".png"
                    Case 8 : Filename = Filename & ".liml"
                End Select
            End If

            'Decode resut from dialog box
            If CommonDialog1Save.FilterIndex = 3 Then Compact = True Else Compact = False
            ' Compact is True only for entry 3 (Stereolithography ASCII), and LisaV7 is chosen
            ' only for entry 5. Every other entry saves with Compact False and BridadorCurrent.
            If CommonDialog1Save.FilterIndex = 5 Then FileVersion = LimlFormatVersion.LisaV7 Else FileVersion = LimlFormatVersion.BridadorCurrent

            CommonCode.Project.SaveToFile(Filename, Compact, FileVersion)

            ' Only .liml saves are added to the recent-files menu. The extension is compared in
            ' lower case.
            If System.IO.Path.GetExtension(Filename).ToLower = ".liml" Then
                CommonCode.UpdateFileMenu(Filename)
                GetRecentFiles()
            End If

            CommonCode.WindowView.RefreshAll()

        End If

    End Sub

    Sub SelectNodes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSelectNodesByNumber.Click
        Dim List As String

        ' Selecting nodes by number works only while the mesh is active. In geometry mode the
        ' command does nothing.
        If CommonCode.Project.GeometryActive = True Then
            Exit Sub
        End If

        ' The prompt is prefilled with the current node selection, written in the same range
        ' notation the prompt describes.
        Dim DefaultList As String = CommonUtilities.GenerateCompactList(CommonCode.Project.CurrentModel.SelectedNodes(False, False))

        List = InputBox("Enter node numbers eg: 1-5,10", "Select Nodes", DefaultList)

        ' InputBox returns "" both on Cancel and on an empty entry, so either case leaves the
        ' selection as it was.
        If List = "" Then
            Exit Sub
        End If

        ' The entered list replaces the selection rather than adding to it. The selection type is
        ' switched to nodes so the marks are read as node picks.
        CommonCode.Project.CurrentModel.ClearSelection()
        CommonCode.Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Nodes

        Dim NodesToSelect As IEnumerable(Of Integer) = CommonUtilities.ParseCompactList(List)
        For Each NodeToSelect As Integer In NodesToSelect
            CommonCode.Project.CurrentModel.NodeSelected(NodeToSelect) = True
        Next

        CommonCode.WindowView.RefreshAll()
    End Sub

    Sub Speichern_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Speichern.Click
		
		' Names shorter than five characters, including the empty name of a new project, are
		' treated as never saved, so Save As runs instead.
		If Len(CommonCode.Project.SaveFileName) < 5 Then
			Saveas_Click(saveas, New System.EventArgs())
			Exit Sub
		End If
		
        ' Plain Save always writes the current Bridador format with Compact off.
        CommonCode.Project.SaveToFile(CommonCode.Project.SaveFileName, False, LimlFormatVersion.BridadorCurrent)
	
	End Sub
	
    ''' <summary>
    ''' Despite its name, this handler is wired to BtnMerge and opens the merge form.
    ''' </summary>
    Sub Sweep_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnMerge.Click
        CommonCode.UIState.ShowForm(frmMerge, True)
	End Sub
	
    Sub ThreeRef_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Undo is saved before refining, so Undo restores the mesh as it was before ThreeRef
        ' changed it.
        CommonCode.Project.SaveForUndo()
        MeshTools.ThreeRef(CommonCode.Project.MDLModel, CommonCode.Project.MDLModel.SelectedNodes(False, True))
		CommonCode.WindowView.RefreshAll()
	End Sub
	
    Private Sub Toolbar1_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles BtnNew.Click, BtnOpen.Click, BtnSave.Click, BtnUndo.Click, BtnRedo.Click, BtnSaveAndSolve.Click, _Toolbar1_Button7.Click, _
                BtnView3D.Click, BtnXY_View.Click, BtnZoom.Click, BtnRotate.Click, _Toolbar1_Button15.Click, _
                BtnShowElementNumbers.Click, BtnHiddenLine.Click, BtnWireFrame.Click, btnElementAxes.Click

        ' The sender is cast to ToolStripItem, and its Name picks the action. A button whose name
        ' has no case does nothing.
        Select Case DirectCast(eventSender, System.Windows.Forms.ToolStripItem).Name
            Case "BtnNew" : New_Renamed_Click(New_Renamed, New System.EventArgs())
            Case "BtnOpen" : Open_Click(Open, New System.EventArgs())
            Case "BtnSave" : Speichern_Click(Speichern, New System.EventArgs())
            Case "BtnCopy" : ClipCopy_Click(ClipCopy, New System.EventArgs())
            Case "BtnUndo" : Undo_Click(Undo, New System.EventArgs())
            Case "BtnRedo" : Redo_Click(Nothing, New System.EventArgs())
            Case "BtnSaveAndSolve" : SolveToolStripMenuItem_Click(Nothing, Nothing)
            Case "BtnView3D" : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XYplusZ3D) : CommonCode.WindowView.RefreshAll()
            Case "BtnXY_View" : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XYplusZ2D) : CommonCode.WindowView.RefreshAll()
            Case "BtnZoom" : MouseMenuItemClick(ZoomWind, Nothing)
            Case "BtnRotate" : MouseMenuItemClick(RotateMouse, Nothing)
            ' Node numbers are set to the new element-number value, so the button shows or hides
            ' both together.
            Case "BtnShowElementNumbers" : CommonCode.Project.DisplayInfo.ShowElementNumbers = Not CommonCode.Project.DisplayInfo.ShowElementNumbers : CommonCode.Project.DisplayInfo.ShowNodeNumbers = CommonCode.Project.DisplayInfo.ShowElementNumbers : CommonCode.WindowView.RefreshAll()
            Case "btnElementAxes" : CommonCode.Project.DisplayInfo.OrientationVectors = Not CommonCode.Project.DisplayInfo.OrientationVectors : CommonCode.WindowView.RefreshAll()
            Case "BtnHiddenLine" : CommonCode.Project.DisplayInfo.HiddenLine = Not CommonCode.Project.DisplayInfo.HiddenLine : CommonCode.WindowView.RefreshAll()
            Case "BtnWireFrame" : CommonCode.Project.DisplayInfo.WireFrame = Not CommonCode.Project.DisplayInfo.WireFrame : CommonCode.WindowView.RefreshAll()
        End Select
	End Sub
	
    Sub TwoRef_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' The undo snapshot is taken first so that twoRef's changes can be reverted in one step.
        CommonCode.Project.SaveForUndo()
        MeshTools.twoRef(CommonCode.Project.MDLModel, CommonCode.Project.MDLModel.SelectedNodes(False, True))
        CommonCode.WindowView.RefreshAll()
	End Sub
	
    Sub Undo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Undo.Click
		
        ' When Undo succeeds, any element being built in frmNewElement is cancelled, so partly
        ' picked nodes are not carried over to the restored model.
        If CommonCode.Project.Undo Then
            frmNewElement.CancelCurrentElement()
            CommonCode.WindowView.RefreshAll()
        Else
            MsgBox("Can't Undo")
        End If
	End Sub
	
    Sub Redo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Redo.Click
        If CommonCode.Project.Redo() Then
            frmNewElement.CancelCurrentElement()
            CommonCode.WindowView.RefreshAll()
        Else
            MsgBox("Can't Redo")
        End If
	End Sub

    Private Sub pnlRender_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles pnlRender.Layout
        ' Layout can fire while the form is still initializing. The refresh is skipped until
        ' IsInitializing is False.
        If IsInitializing = False Then
            CommonCode.WindowView.RefreshAll()
        End If
    End Sub


    'Values needed to handle click/release/drag behaviour
    Private Property ClickedThingSelected As Boolean

    ''' <summary>
    ''' Clears the picked entity, node, face, triad hit, Shift state and drag flag. Mouse position,
    ''' ClickItemScreen and DragFirstMove are not reset here.
    ''' </summary>
    Private Sub ClearMouseClickInfo()
        ClickEntity = Nothing
        ClickNodeId = 0
        ClickFaceId = Nothing
        ClickTriadPoint = 0
        ClickShiftPressed = False
        DragHappening = False
    End Sub


    Private Sub pnlRender_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pnlRender.MouseDown

        ClickMouseX = eventArgs.X
        ClickMouseY = eventArgs.Y

        DragPreviousX = eventArgs.X
        DragPreviousY = eventArgs.Y

        ' In geometry mode an entity is picked. Only a point-like (0D) entity also gets a screen
        ' position in ClickItemScreen.
        If CommonCode.Project.GeometryActive Then
            'Active geometry: select geometry entity
            ClickEntity = CommonCode.Project.Geometry.PickEntityByPoint(CommonCode.Project.DisplayInfo, eventArgs.X, eventArgs.Y)
            ClickNodeId = 0

            If (ClickEntity IsNot Nothing AndAlso TypeOf ClickEntity Is IGeomEntity0D) Then
                CommonCode.Project.DisplayInfo.ProjectPoint(CType(ClickEntity, IGeomEntity0D).GlobalCoordinates.ToVector3, ClickItemScreen)
            Else
                ClickItemScreen = Nothing
            End If
        Else
            'Active mesh: select node (or face)
            ClickEntity = Nothing
            ClickNodeId = 0
            ClickFaceId = Nothing

            ' A node is picked when nodes are the selection type, or when the tape-measure or
            ' add-element tools need nodes. Otherwise a face is picked.
            If CommonCode.Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Nodes Or CommonCode.UIState.MouseMode = MouseModeType.TapeMeasure Or CommonCode.UIState.MouseMode = MouseModeType.AddElement Then
                ClickNodeId = CommonCode.Project.CurrentModel.PickNodeByPoint(CommonCode.Project.DisplayInfo, eventArgs.X, eventArgs.Y)
            Else
                ClickFaceId = CommonCode.Project.CurrentModel.PickFaceByPoint(CommonCode.Project.DisplayInfo, ClickMouseX, ClickMouseY)
            End If

            ' A ClickNodeId of 0 means no node was hit, so there is no screen anchor.
            If ClickNodeId > 0 Then
                CommonCode.Project.DisplayInfo.ProjectPoint(CommonCode.Project.CurrentModel.NodeCoordinates(ClickNodeId).ToVector3, ClickItemScreen)
            Else
                ClickItemScreen = Nothing
            End If
        End If

        ' TriadHitTest gives 0 when the click misses the orientation triad, or 1 to 4 for the item
        ' hit.
        ClickTriadPoint = CommonCode.Project.DisplayInfo.TriadHitTest(eventArgs.X, eventArgs.Y)

        ClickShiftPressed = (ModifierKeys And Keys.Shift) <> 0

        DragHappening = False
        DragFirstMove = True

        pnlRender.Focus()

        CommonCode.UIState.NoteNearMouse = ""


        ' Triad hits are tested first, so they take priority over every mouse mode. Left-click
        ' turns to the plus view of that item: 1 YZ, 2 ZX, 3 XY, 4 3D. Right-click turns to the
        ' matching minus view.
        If eventArgs.Button = Windows.Forms.MouseButtons.Left And ClickTriadPoint > 0 Then
            Select Case ClickTriadPoint
                Case 1 : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.YZplusX2D)
                Case 2 : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.ZXplusY2D)
                Case 3 : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XYplusZ2D)
                Case 4 : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XYplusZ3D)
            End Select
        ElseIf eventArgs.Button = Windows.Forms.MouseButtons.Right And ClickTriadPoint > 0 Then
            Select Case ClickTriadPoint
                Case 1 : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.YZminusX2D)
                Case 2 : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.ZXminusY2D)
                Case 3 : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XYminusZ2D)
                Case 4 : CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XYminusZ3D)
            End Select
        ElseIf eventArgs.Button = Windows.Forms.MouseButtons.Left And CommonCode.UIState.MouseMode = MouseModeType.AddNode And ClickNodeId = 0 Then

            ' Adding a node happens only on empty space (ClickNodeId 0), and an undo snapshot is
            ' saved before each node.
            CommonCode.Project.SaveForUndo()
            frmNewNode.CreateNode(ScreenToModelCoordinates(ClickMouseX, ClickMouseY))

        ElseIf eventArgs.Button = Windows.Forms.MouseButtons.Left And CommonCode.UIState.MouseMode = MouseModeType.AddElement And ClickNodeId = 0 Then

            ' Undo is saved only on the first click of a new element, so undoing removes the whole
            ' element and its new nodes in one step.
            If frmNewElement.StartingNewElement Then
                CommonCode.Project.SaveForUndo()
                frmNewElement.StartingNewElement = False
            End If

            ' A click on empty space creates a node at the clicked point and adds it to the
            ' element. A click on an existing node reuses that node instead.
            Dim newpt As VectorDouble = ScreenToModelCoordinates(ClickMouseX, ClickMouseY)
            frmNewElement.AddNode(CommonCode.Project.MDLModel.AddNode(newpt.X, newpt.Y, newpt.Z))

        ElseIf eventArgs.Button = Windows.Forms.MouseButtons.Left And CommonCode.UIState.MouseMode = MouseModeType.AddElement And ClickNodeId > 0 Then

            frmNewElement.AddNode(ClickNodeId)

        ElseIf eventArgs.Button = Windows.Forms.MouseButtons.Left And (CommonCode.UIState.MouseMode = MouseModeType.SelectRectangle Or CommonCode.UIState.MouseMode = MouseModeType.SelectCircle) And (ModifierKeys And Keys.Control) = 0 Then

            ' Without Ctrl, the old selection is cleared unless ClickedThingSelected is already
            ' True. Holding Ctrl skips this branch, so the selection keeps its current contents.
            If Not ClickedThingSelected Then
                If CommonCode.Project.GeometryActive Then
                    CommonCode.Project.Geometry.DeselectAll()
                Else
                    CommonCode.Project.CurrentModel.ClearSelection()
                End If
            End If
            ClickedThingSelected = True

        End If

        CommonCode.WindowView.RefreshAll()

    End Sub

    ''' <summary>
    ''' screenZ defaults to a sentinel value meaning no depth was given. In that case the depth of
    ''' the model origin is used, so the click maps onto the screen-parallel plane through the
    ''' origin. For example, a click at (200, 150) unprojects at the origin's depth.
    ''' </summary>
    Private Function ScreenToModelCoordinates(ByVal screenX As Double, ByVal screenY As Double, Optional ByVal screenZ As Double = 1.0633823966279327E+37) As VectorDouble
        Dim unusedScreenXY As Single
        If (screenZ = 1.0633823966279327E+37) Then
            ' Both screen X and Y outputs go into the same throwaway variable. Only the depth
            ' written into screenZ is used.
            Call CommonCode.Project.DisplayInfo.ProjectPoint(0.0F, 0.0F, 0.0F, unusedScreenXY, unusedScreenXY, screenZ)
        End If
        Dim res As SlimDX.Vector3 = Nothing
        CommonCode.Project.DisplayInfo.UnProject(screenX, screenY, screenZ, res)
        ' UnProject returns a single-precision Vector3, so the result has only Single precision
        ' even though it is stored as doubles.
        Return New VectorDouble(res.X, res.Y, res.Z)
    End Function

End Class
