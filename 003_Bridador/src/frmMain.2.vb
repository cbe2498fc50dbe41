' Menu and toolbar handlers for the main window: each one turns a command into calls on the shared
' Project model, its mesh tools and the view. Most commands that change the model call
' Project.SaveForUndo first, so that the snapshot holds the state before the change, and they
' finish with WindowView.RefreshAll to redraw. Longer jobs such as saving, smoothing and refining
' are passed as lambdas to SlowThread.Run, and DoingSlowThread tells the exit command what is
' running. Opening and saving go through the OpenDialog and SaveDialog fields, and the extension
' and filter index chosen there decide the output format.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Text
Imports System.IO
Imports System.Threading.Thread
Imports System.Threading
Imports Bridador.CommonCode
Imports System.Runtime.InteropServices
Imports SlimDX
Imports SlimDX.Direct3D9


Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sender identity matters here: mnuOpen_Click compares eventSender with this item and with
    ''' mnuImport to choose between replacing the project and merging into it.
    ''' </summary>
    Public WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuImport As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Its HScrollBarControl supplies the Maximum and LargeChange that CuttingPlaneScrollBar_Scroll
    ''' uses to turn a position into a fraction.
    ''' </summary>
    Public WithEvents CuttingPlaneScrollBar As ToolStripScrollBar
    Public WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
    Public WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog

    'which utility is solving?

    'transition to using backgroundworker for slow tasks.
    'there are different things a slow thread can do at present, who handles them?

#Region "Named commands" 'writing things like mnuOpen.Click to arbitrary place in code critical to keeping everything working

    Private Sub mnuAbout_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        UIState.ShowForm(New frmAbout, True, Nothing)
    End Sub

    Private Sub mnuNode_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Project.SaveForUndo()
        UIState.ShowForm(frmNewNode, False, Nothing)
    End Sub

    Private Sub mnuElement_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        UIState.ShowForm(frmNewElement, False, Nothing)
    End Sub

    Private Sub mnuTransferDisplacements_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Dim frmT As New FrmTransferDisplacements()
        If UIState.ShowForm(frmT, True, Nothing) = Windows.Forms.DialogResult.OK Then
            ' A scale of zero skips the transfer entirely, so no undo point is recorded and
            ' nothing is redrawn.
            Dim scale As Double = frmT.ScaleFactorControl.NativeValueConstant

            If scale <> 0 Then
                Project.SaveForUndo()
                ' Displacements come from the active solution model and are applied only to the
                ' nodes selected in the modeler model.
                MeshTools.TransferDisplacementsFromSolution(Project.ModelerModel, Project.ActiveSolutionModel, Project.ModelerModel.SelectedNodes(True, True), scale, False)
                WindowView.RefreshAll(False, True, Nothing, True)
            End If
        End If
    End Sub

    Private Sub mnuAnimationDuration_Click(sender As Object, e As EventArgs)
        ' The value the user enters replaces the stored duration only when it passes the check in
        ' GetAnimationCycleTime.
        Project.Timeline.AnimationDuration = GetAnimationCycleTime(Project.Timeline.AnimationDuration)
    End Sub

    Private Function GetAnimationCycleTime(oldValue As Double) As Double
        Dim ans As Double
        ans = CommonUtilities.ValDbl(InputBox("Cycle time (s)", "Speed", CStr(oldValue)))

        ' Any result of zero or below keeps the old value. For example, entering "-2" or "0" with
        ' an old value of 4 leaves the duration at 4.
        If ans > 0 Then
            GetAnimationCycleTime = ans
        Else
            GetAnimationCycleTime = oldValue
        End If
    End Function

    Private Sub GeneralButton1_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuShowElementAxes.Click
        Project.DisplayInfo.OrientationVectors = Not Project.DisplayInfo.OrientationVectors
        WindowView.RefreshAll(True, False, Nothing, True)
    End Sub

    Private Sub GeneralButton2_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuShowElementSurfaces.Click
        Project.DisplayInfo.ShowElementSurfaces = Not Project.DisplayInfo.ShowElementSurfaces
        WindowView.RefreshAll(True, True, Nothing, True)
    End Sub

    Private Sub GeneralButton3_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuShowElementEdges.Click
        Project.DisplayInfo.WireFrame = Not Project.DisplayInfo.WireFrame
        WindowView.RefreshAll(True, False, Nothing, True)
    End Sub

    Private Sub GeneralButton4_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuShowModelEdges.Click
        Project.DisplayInfo.ModelEdges = Not Project.DisplayInfo.ModelEdges
        WindowView.RefreshAll(True, False, Nothing, True)
    End Sub

    Private Sub mnuInsertBetween_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        ' With no selected nodes, no undo point is saved and the mesh is not touched.
        If Project.ModelerModel.SelectedNodes(False, True).Count = 0 Then
            MsgBox("Select nodes first")
        Else
            Project.SaveForUndo()
            MeshTools.InsertNodeBetween(Project.ModelerModel, Project.ModelerModel.SelectedNodes(False, True))

            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    Private Sub mnuChangeShape_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Project.SaveForUndo()
        UIState.ShowForm(frmChangeShape, True, Nothing)
    End Sub

    Private Sub mnuCopy_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Dim outfile As String

        ' The same temporary file name is used by mnuPrint_Click.
        outfile = TempFolder & "capture.png"
        WindowView.RenderToFile(outfile)

        ' The view is redrawn after rendering to the file, before the image is read back.
        WindowView.RefreshAll(False, True, Nothing, True)

        Dim myBitmap As New Bitmap(outfile)
        My.Computer.Clipboard.Clear()
        ' The clipboard gets a copy: under Mono it keeps the image it is given, not its data.
        My.Computer.Clipboard.SetImage(New Bitmap(myBitmap))
        ' A Bitmap built from a file keeps that file locked, so it is disposed before the delete
        ' below.
        myBitmap.Dispose()
        My.Computer.FileSystem.DeleteFile(outfile)
    End Sub

    Private Sub mnuSmooth_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Project.SaveForUndo()
        ' The undo snapshot is taken before the smoothing job is queued, so it holds the
        ' unsmoothed mesh.
        SlowThread.Run(Sub(bgw As SlowThreadBgw) MeshSmooth.SmoothElements(Project.ModelerModel, Project.ModelerModel.SelectedElements(True, True), bgw), Nothing, False)
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuDelete_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        ' No undo point is saved here; the model's own handler does all of the delete.
        Project.ModelerModel.DeleteSelectedThings_Click(eventSender, eventArgs)
    End Sub

    Private Sub mnuDeleteUnused_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Project.SaveForUndo()
        MeshTools.DeleteUnusedNodes(Project.ModelerModel, Project.ModelerModel.SelectedNodes(True, True))
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuExit_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Dim message As String
        message = ""
        ' Messages build up in message. A running solver or a non-save operation only adds a
        ' warning, while a save in progress stops the exit at once.
        If IsSolving() Then message &= "Solver is running." & vbCrLf

        Select Case DoingSlowThread
            Case SlowThreadTask.SavingFile
                MsgBox("Cannot exit while save is in progress.", MsgBoxStyle.Exclamation)
                Exit Sub
            Case SlowThreadTask.SomethingElse
                message &= "An operation is in progress. Cannot save." & vbCrLf
        End Select

        If message <> "" Then
            If MsgBox(message & vbCrLf & "Do you really want to exit?", MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
        End If

        'close any running solvers
        Select Case DoingSlowThread
            ' The unsaved-changes prompt appears only when no slow task is running.
            ' ExitUnconditionally is passed in as the step that runs once that prompt is settled;
            ' with a task running, the exit happens directly and no save is offered.
            Case SlowThreadTask.None
                Project.PromptSaveChanges(AddressOf ExitUnconditionally)
            Case Else
                ExitUnconditionally()
        End Select

    End Sub

    Private Sub ExitUnconditionally()
        ' Each solver object that exists is stopped and closed before the application quits.
        If CcxSolverObject IsNot Nothing Then CcxSolverObject.StopAndClose()
        If RadiossSolverObject IsNot Nothing Then RadiossSolverObject.StopAndClose()
        If NastranSolverObject IsNot Nothing Then NastranSolverObject.StopAndClose()
        If CodeAsterSolverObject IsNot Nothing Then CodeAsterSolverObject.StopAndClose()

        Application.Exit()
    End Sub

    Private Sub mnuHomepage_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        OpenWithDesktop("http://homepage.example")
    End Sub

    Private Sub mnuNew_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        ' The lambda runs only through PromptSaveChanges, so the solver stop and the reset happen
        ' after the user has dealt with unsaved changes.
        Project.PromptSaveChanges(Sub()
                                      StopSolver()

                                      ResetProjectToDefault()
                                      NewProject()
                                  End Sub)
    End Sub

    Private Sub mnuManual_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        OpenWithDesktop(IO.Path.Combine(My.Application.Info.DirectoryPath, "manual.pdf"))
    End Sub

    Private Sub MnuManualSpanish_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MnuManualSpanish.Click
        OpenWithDesktop(IO.Path.Combine(My.Application.Info.DirectoryPath, "manual_spanish.pdf"))
    End Sub

    ''' <summary>
    ''' Hands a document or web address to the desktop's program for its type. Mono passes neither on to the desktop
    ''' itself, so outside Windows it goes to the desktop's opener, xdg-open.
    ''' </summary>
    Private Shared Sub OpenWithDesktop(fileName As String)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            System.Diagnostics.Process.Start(fileName)
        Else
            ' The file name is wrapped in double quotes so that a path with spaces reaches
            ' xdg-open as one argument.
            System.Diagnostics.Process.Start("xdg-open", """" & fileName & """")
        End If
    End Sub

    Private Sub mnuOpen_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Dim filter As String
        Dim allExtensions As String

        With OpenDialog
            allExtensions = "*.inp;"
            allExtensions &= "*.ad_asm;"
            allExtensions &= "*.ad_prt;"
            allExtensions &= "*.ad_smp;"
            ' allExtensions puts every supported pattern into one semicolon list, which becomes
            ' the first, default filter entry.
            allExtensions &= "*_0001.thy;*A001;*.dxf;*.frd;*.msh;*.liml;*.vol;*.bmp;*.jpg;*.jpeg;*.png;*.ply;*.py;*.step;*.stp;*.stl;*.mesh;*.unv;*.xyz"

            filter = "All Supported Files|" & allExtensions & "|Abaqus/CalculiX Input Deck|*.inp"
            filter &= "|Renvonix Design assembly|*.ad_asm"
            filter &= "|Renvonix Design part|*.ad_prt"
            filter &= "|Renvonix Design sheet-metal part|*.ad_smp"
            filter &= "|AutoCAD DXF ASCII|*.dxf|CalculiX Results Files|*.frd|Gmsh ASCII Mesh Files|*.msh|Bridador and LISA Files|*.liml|Netgen Mesh Files|*.vol|Pictures|*.bmp;*.jpg;*.jpeg;*.png"
            filter &= "|OpenRadioss Solution Files|*_0001.thy;*A001"
            filter &= "|PLY Mesh Files|*.ply|Scripts|*.py|STEP Geometry|*.step;*.stp|Stereolithography Files|*.stl|Tetgen mesh files|*.mesh|UNV Mesh Files|*.unv|XYZ Point List|*.xyz|All Files|*.*"

            .Filter = filter
            .FilterIndex = 1 '1-based indexing in vb.net

            ' Several files can be picked only when the command came from the Import item; Open
            ' always takes a single file.
            .Multiselect = eventSender Is mnuImport
            If .ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            ' Open replaces the project through OpenFile. Import adds each chosen file into the
            ' current project after one undo point, which covers the whole batch.
            If eventSender Is mnuOpen Or eventSender Is BtnOpen Then
                OpenFile(.FileName)
            ElseIf eventSender Is mnuImport Then
                Project.SaveForUndo()

                Dim retBoolean As Boolean 'ever imported a project?
                For Each filename In .FileNames
                    ' ExecuteIfScript returns True for every .py file, whatever the user answers,
                    ' so scripts are never merged as project data.
                    If ExecuteIfScript(filename, False, True) Then Continue For
                    ' retBoolean is set for each non-script file, including one whose load then
                    ' returns Nothing, and it decides whether the view is fitted to the screen
                    ' afterwards.
                    retBoolean = True
                    Using proj As ProjectClass = OpenAFile(filename, False, False, Nothing, False, True)
                        If proj Is Nothing Then Continue For

                        ' MergeFrom returns bit flags for the categories it left out. Each flag is
                        ' tested on its own, so a single file can raise up to three messages.
                        Dim imported = Project.MergeFrom(proj)
                        If (imported And ProjectClass.MergeExcluded.Solution) <> 0 Then
                            MsgBox("This file contains one or more solutions which are not imported.")
                        End If
                        If (imported And ProjectClass.MergeExcluded.Table) <> 0 Then
                            MsgBox("This file contains one or more tables which are not imported.")
                        End If
                        If (imported And ProjectClass.MergeExcluded.SingleValue) <> 0 Then
                            MsgBox("This file contains one or more single value solution items (sum, integral, etc.) which are not imported.")
                        End If
                    End Using
                Next filename

                'reset UI
                RemoveTextBoxOverlay()

                If retBoolean Then Project.FitToScreen()
                WindowView.RefreshAll(False, True, Nothing, True)
            End If
        End With
    End Sub

    Private Sub mnuPageSetup_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        PageSetupDialog1.Document = PrintDocument1
        PageSetupDialog1.ShowDialog()
    End Sub

    ''' <summary>
    ''' If filename is a Python script, execute and return True.  Otherwise just return False.
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExecuteIfScript(filename As String, updateRecentFiles As Boolean, promptToAddToMenu As Boolean) As Boolean
        ' The extension test ignores case, so "run.Py" counts as a script.
        If filename.ToUpper.EndsWith(".PY") = False Then
            Return False
        End If

        Dim answer = MsgBox("Execute script " & filename & "?", MsgBoxStyle.YesNoCancel)
        ' Yes runs the script after an undo point. No may offer to add it to the Tools menu.
        ' Cancel does nothing, yet the function still returns True.
        If answer = MsgBoxResult.Yes Then

            Project.SaveForUndo()
            RunScript(filename, Nothing)
            If updateRecentFiles Then
                CommonCode.UpdateFileMenu(filename)
            End If
            WindowView.RefreshAll(False, True, Nothing, True)
        ElseIf answer = MsgBoxResult.No Then
            If promptToAddToMenu Then
                If MsgBox("Add script " & filename & " to Tools menu?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
                    ' The script is stored in the saved settings list, and the Scripts menu is
                    ' rebuilt from it.
                    My.Settings.Scripts.Add(filename)
                    PopulateScriptsMenu()
                End If
            End If
        End If
        Return True
    End Function

    'opens the print dialog box and prints current model.
    Private Sub mnuPrint_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Dim outfile As String

        outfile = TempFolder & "capture.png"
        WindowView.RenderToFile(outfile)
        ' Print_Image holds the rendered picture for the print job. Image.FromFile locks the file,
        ' so the image is disposed before the temporary file is deleted at the end.
        Print_Image = Image.FromFile(outfile)

        WindowView.RefreshAll(False, True, Nothing, True)

        PrintDialog1.Document = PrintDocument1
        ' The image is disposed and the file deleted whether the user prints or cancels.
        If PrintDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            PrintDocument1.Print()
        End If
        Print_Image.Dispose()
        My.Computer.FileSystem.DeleteFile(outfile)
    End Sub

    Private Sub mnuSaveAs_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        SaveAs(Nothing)
    End Sub


    Private Sub SaveAs(ByVal onExit As DelegateParameterlessSub)
        Dim saveFileName As String
        Dim saveLimFormat As Boolean
        ' stlAsciiIndex, binStlIndex and RadiossIndex are 1-based positions in the filter string
        ' below. The value in binStlIndex, 7, is the position of the single-file Radioss input
        ' entry.
        Const stlAsciiIndex As Integer = 3
        Dim binStlIndex As Integer = 7
        Dim RadiossIndex As Integer = 9

        SaveDialog.FileName = Project.FileNameForSaving
        Dim RadiossExtension As String = "_0000.rad"
        SaveDialog.Filter = "Bridador Files|*.liml|Stereolithography Binary|*.stl|Stereolithography ASCII|*.stl|Gmsh Mesh ASCII|*.msh|CCX input deck|*.inp|CCX input deck mesh only|*.inp|OpenRadioss single file input|*" & RadiossExtension & "|Mystran input deck|*.bdf|ANSYS command file|*.txt|Paraview data and .vtu (solution)|*.pvd|PNG Images|*.png|code_aster study (.comm, .export, .med)|*.comm|All Files|*.*"
        SaveDialog.FilterIndex = 1 '1 based index in vb.net
        If SaveDialog.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' FileName is copied to a local at this point, and every later extension change works on
        ' the copy.
        saveFileName = SaveDialog.FileName 'Preserve file name so that it is not changed when file dialog changed


        ' With filter entry 7, a name lacking the full suffix is given it. For example,
        ' "model.rad" loses ".rad" and becomes "model_0000.rad", and "model" becomes
        ' "model_0000.rad".
        If SaveDialog.FilterIndex = binStlIndex AndAlso saveFileName.ToUpper.EndsWith(RadiossExtension.ToUpper) = False Then
            If saveFileName.ToUpper.EndsWith(".RAD") Then saveFileName = saveFileName.Substring(0, saveFileName.Length - 4)
            saveFileName &= RadiossExtension
        End If

        ' An extension is appended only when the name ends in none of the listed ones. For
        ' example, "beam" with filter entry 4 becomes "beam.msh", while "beam.stl" is left as it
        ' is under any entry.
        If Not (saveFileName.ToUpper.EndsWith(".LIML") _
            Or saveFileName.ToUpper.EndsWith(".STL") _
            Or saveFileName.ToUpper.EndsWith(".MSH") _
            Or saveFileName.ToUpper.EndsWith(".INP") _
            Or saveFileName.ToUpper.EndsWith("_0000.RAD") _
            Or saveFileName.ToUpper.EndsWith(".BDF") _
            Or saveFileName.ToUpper.EndsWith(".PVD") _
            Or saveFileName.ToUpper.EndsWith(".COMM") _
            Or saveFileName.ToUpper.EndsWith(".PNG")) Then
            Select Case SaveDialog.FilterIndex
                Case 1
                    saveFileName &= ".liml" 'Bridador file
                Case 2
                    saveFileName &= ".stl" 'Stereolithography Binary
                Case 3
                    saveFileName &= ".stl" 'Stereolithography ASCII
                Case 4
                    saveFileName &= ".msh" 'gmsh ascii mesh
                Case 5
                    saveFileName &= ".inp" 'input deck
                Case 6
                    saveFileName &= ".inp" 'input deck mesh only
                Case binStlIndex
                    saveFileName &= "_0000.rad"
                ' Entry 9, the ANSYS command file, has an empty case, so no extension is added for
                ' it. Entry 13, All Files, falls back to ".liml".
                Case RadiossIndex
                Case 8
                    saveFileName &= ".bdf"  'mystran input deck
                Case 10
                    saveFileName &= ".pvd"
                Case 11
                    saveFileName &= ".png"  'image
                Case 12
                    saveFileName &= ".comm" 'code_aster study
                Case 13
                    saveFileName &= ".liml" 'Bridador file
            End Select
        End If

        ' saveLimFormat is True only for filter entry 3, the ASCII Stereolithography choice, and
        ' it is passed to SaveToFile as its second argument.
        If SaveDialog.FilterIndex = stlAsciiIndex Then
            saveLimFormat = True
        Else
            saveLimFormat = False
        End If


        ' Only names ending in .liml go into the recent-files menu; exports in other formats never
        ' do.
        If System.IO.Path.GetExtension(saveFileName).ToLower = ".liml" Then
            UpdateFileMenu(saveFileName)
            RefreshRecentFileList()
        End If

        ' The lambda captures saveFileName after all the extension changes above. Filter entry 9 is
        ' the ANSYS command file, 6 the CCX input deck mesh only.
        SlowThread.Run(Sub(bgw As SlowThreadBgw) Project.SaveToFile(saveFileName, saveLimFormat, SaveDialog.FilterIndex = 9, SaveDialog.FilterIndex = 6, False, bgw), onExit, True)
    End Sub


    'lets you select nodes numerically (sets to exact same numbering as the user has set)
    Private Sub mnuSelectNodesByNumber_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        If Project.AModelActive Then
            Dim inputString, presetString As String
            Dim selectNodes As IEnumerable(Of Integer)

            ' The current node selection is offered as the starting text in the same compact range
            ' form that ParseCompactList reads. For example, nodes 1 to 5 and 10 shown as
            ' "1-5,10".
            presetString = CommonUtilities.GenerateCompactList(Project.ActiveModel.SelectedNodes(False, False), 0)
            inputString = InputBox("Enter node numbers eg: 1-5,10", "Select Nodes", presetString)

            ' An empty answer, which is also what Cancel returns, exits before the selection is
            ' cleared, so the old selection stays.
            If inputString = "" Then
                Exit Sub
            End If

            Project.ActiveModel.ClearSelection()

            ' The selection type is set to nodes before any node is marked, so the marks made
            ' below are node selections.
            Project.ActiveModel.NamedSelections.CurrentType(Project.ActiveModel) = SelectionType.Nodes
            selectNodes = CommonUtilities.ParseCompactList(inputString)

            For Each nodeNumber In selectNodes
                Project.ActiveModel.NodeSelected(nodeNumber) = True
            Next

            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    Public Sub mnuSave_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Save(Nothing)
    End Sub

    Public Sub Save(ByVal onExit As DelegateParameterlessSub)
        ' With no file name yet, Save acts as Save As, passing onExit through. Otherwise it writes
        ' to the known file with every format flag False.
        If String.IsNullOrEmpty(Project.FileNameForSaving) = True Then
            SaveAs(onExit)
        Else
            ' onExit is handed to SlowThread.Run together with the save job.
            SlowThread.Run(Sub(bgw As SlowThreadBgw) Project.SaveToFile(Project.FileNameForSaving, False, False, False, False, bgw), onExit, True)
        End If
    End Sub

    Private Sub mnuRefineQuadX3_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Project.SaveForUndo()
        MeshTools.RefineX3Local(Project.ModelerModel, Project.ModelerModel.SelectedNodes(True, True))
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuUndo_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Project.Undo()
        ' An element still being defined may refer to the state that was just undone, so it is
        ' cancelled before the redraw.
        frmNewElement.CancelCurrentElement() 'clear element being defined, just in case it's the one being undone
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuRedo_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Project.Redo()
        frmNewElement.CancelCurrentElement() 'clear element being defined, just in case it's the one being undone
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuTapeMeasure_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        ' The tape measure acts as a toggle: a second click returns the mouse to rectangle
        ' selection.
        If UIState.MouseMode <> MouseModeType.TapeMeasure Then
            UIState.MouseMode = MouseModeType.TapeMeasure
        Else
            UIState.MouseMode = MouseModeType.SelectRectangle
        End If
    End Sub

    Private Sub mnuSelectRectangle_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        UIState.MouseMode = MouseModeType.SelectRectangle
    End Sub

    Private Sub mnuSelectCircle_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        UIState.MouseMode = MouseModeType.SelectCircle
    End Sub

    Private Sub mnuSelectPaint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UIState.MouseMode = MouseModeType.SelectPaint
        ' Paint selection works on faces, so the selection type is switched to match along with
        ' the mouse mode.
        Project.ActiveModel.NamedSelections.CurrentType(Project.ActiveModel) = SelectionType.Faces
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub btnSelectToEdges_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Edge-detecting selection also works on faces and sets the same selection type.
        UIState.MouseMode = MouseModeType.SelectEdgeDetecting
        Project.ActiveModel.NamedSelections.CurrentType(Project.ActiveModel) = SelectionType.Faces
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    'opens .liml + .rad files
    Private Sub mnuRecentFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The menu item's text is used as the file path, so recent-file items must carry the full
        ' path as their text.
        OpenFile(CType(sender, ToolStripItem).Text)
    End Sub

    Private Sub CuttingPlaneScrollBar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
        Dim percent As Double

        ' Only EndScroll is acted on, so the clip plane is recomputed once when the user releases
        ' the bar, not at every step of a drag.
        If e.Type = ScrollEventType.EndScroll Then
            ' A scroll bar's highest reachable value is Maximum minus LargeChange plus 1, so the
            ' fraction runs from 0 to 1. For example, with Maximum 100 and LargeChange 10 the
            ' divisor is 91, and NewValue 91 gives 1.0.
            percent = e.NewValue / (CuttingPlaneScrollBar.HScrollBarControl.Maximum - CuttingPlaneScrollBar.HScrollBarControl.LargeChange + 1)
            ' An active model takes precedence; the geometry is clipped only when no model is
            ' active, and then every CAD geometry gets the same fraction.
            If Project.AModelActive Then
                Project.ActiveModel.ClipPlane(Project.DisplayInfo, percent)
                WindowView.RefreshAll(False, True, Nothing, True)
            ElseIf Project.GeometryActive Then
                For Each g In Project.Geometry.CadGeometries
                    g.ClipPlane(CommonCode.Project.DisplayInfo, percent)
                Next
                WindowView.RefreshAll(False, True, Nothing, True)
            End If
        End If
    End Sub

    Private Sub mnuRefineX2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim subElementList As ElementSelection

        Project.SaveForUndo()

        ' The refine acts on the elements of the current named selection.
        subElementList = Project.ModelerModel.NamedSelections.Current.ToElementSelection(Project.ModelerModel)

        If subElementList.Count = 0 Then
            'When performing refine multi on mesh, it would be convenient to leave out
            'line and quadx2 elements. It is assumed at the moment that full mesh refine yeild
            'only hex8 elements and so there are no line and quadx2 elements.
            subElementList = New ElementSelection
            ' When that selection is empty, every element is used, numbered from 1 through
            ' NumElements.
            For i = 1 To Project.ModelerModel.NumElements
                subElementList.Add(i)
            Next
        End If

        ' The element list is built before the job is queued, and the job receives it through the
        ' lambda.
        SlowThread.Run(Sub(bgw As SlowThreadBgw) MeshRefineX2(subElementList, bgw), Nothing, False)
    End Sub

    Private Sub mnuUnrefineX2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SelectedElements As List(Of Integer)

        SelectedElements = Project.ModelerModel.SelectedElements(True, True)

        Dim count As Integer
        ' Pyramid and wedge elements are counted because they cannot be unrefined; they stay in
        ' the list passed to MeshUnrefineX2.
        For Each element In SelectedElements
            If Project.ModelerModel.Element(element).Shape = ShapeType.PYR5 Or
                    Project.ModelerModel.Element(element).Shape = ShapeType.PYR13 Or
                    Project.ModelerModel.Element(element).Shape = ShapeType.WEDGE6 Or
                    Project.ModelerModel.Element(element).Shape = ShapeType.WEDGE15 Then
                count += 1 'prism shapes not unrefinable 
            End If
        Next

        ' For example, with 10 elements selected and 3 of them wedges, the user gets the "some"
        ' message and the job still runs; if all 10 are wedges or pyramids, the "all" message
        ' appears and nothing runs.
        If count > 0 Then 'some elements not unrefinable
            If count = SelectedElements.Count Then 'all selected elements are prism objects, not unrefinable
                MsgBox("All elements are wedge or pyramid shapes which can not be unrefined.")
            Else
                MsgBox("Some elements are wedge or pyramid shapes which can not be unrefined.")
            End If
        End If

        ' The job runs only if at least one selected element is not a pyramid or wedge. An empty
        ' selection gives no message and no undo point.
        If SelectedElements.Count > 0 And SelectedElements.Count > count Then
            Project.SaveForUndo()
            SlowThread.Run(Sub(bgw As SlowThreadBgw) MeshUnrefineX2(SelectedElements, bgw), Nothing, False)
        End If
    End Sub

    Private Sub mnuRefineCustom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UIState.ShowForm(frmRefineCustom, False, Nothing)
    End Sub

    Private Sub mnuInvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        ' Each selected element is inverted on its own after a single undo point, so one Undo
        ' reverses the whole batch.
        For Each element In Project.ModelerModel.SelectedElements(True, True)
            MeshTools.Invert(Project.ModelerModel, element)
        Next
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub RotateElementNodesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotateElementNodesToolStripMenuItem.Click
        Project.SaveForUndo()

        ' As with invert, one undo point covers the node rotation of every selected element.
        For Each element In Project.ModelerModel.SelectedElements(True, True)
            MeshTools.RotateElementNodes(Project.ModelerModel, element)
        Next
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

#End Region


End Class
