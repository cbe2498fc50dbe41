' Exposes Python scripts in the Tools menu and runs them through an embedded IronPython engine,
' alongside menu and trackbar handlers for the main form. PopulateScriptsMenu rebuilds the script
' items after MnuScripts from FrmScripts.SortedPaths. Clicking an item saves an undo point, passes
' the item's stored path to RunScript, then refreshes the views. RunScript checks the license
' against the node count and builds a new engine and scope for each run. It exposes the API
' objects as script variables; when the caller passes a non-Nothing outputText, errors and the
' script's output_text come back through that argument instead of message boxes. Each toggle
' handler flips a flag and then calls WindowView.RefreshAll so the display picks up the change.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Text
Imports System.Windows.Forms.VisualStyles
Imports CodersLab.Windows.Controls
Imports IronPython.Hosting
Imports IronPython.Runtime.Types
Imports Microsoft.Scripting.Hosting
Imports Microsoft.VisualBasic.CompilerServices




Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    Public Enum SlowThreadTask
        None
        SavingFile
        SomethingElse
    End Enum

    Public WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem

    Private Sub PopulateScriptsMenu()
        ' Old script items are collected first and removed in a second loop, because removing from
        ' DropDownItems while iterating it would break the For Each enumerator.
        Dim toolStripItemsToRemove As New List(Of ToolStripItem)
        For Each toolStripItem As ToolStripItem In mnuTools.DropDownItems
            If toolStripItem.Name = "script" Then
                toolStripItemsToRemove.Add(toolStripItem)
            End If
        Next
        For Each toolStripItem As ToolStripItem In toolStripItemsToRemove
            mnuTools.DropDownItems.Remove(toolStripItem)
        Next
        ' New items start right after MnuScripts; for example, with MnuScripts at index 3 the
        ' first script goes to index 4 and the next to 5, keeping SortedPaths order. If MnuScripts
        ' is not in the list, IndexOf gives -1 and the scripts start at the top.
        Dim dropDownPosition = mnuTools.DropDownItems.IndexOf(MnuScripts) + 1

        For Each path In FrmScripts.SortedPaths
            Dim itm = New ToolStripMenuItem
            ' The leading ampersand turns the first letter of the file name into the access key;
            ' for example, scripts\beam.py shows as "beam" with the b underlined.
            itm.Text = "&" & System.IO.Path.GetFileNameWithoutExtension(path)
            itm.Name = "script"       'item.Name property allows for keeping track of which items to remove when replacing scripts.  Tag is not reliable
            ' RunScript_Click reads the full path back from Tag.
            itm.Tag = path
            itm.Image = My.Resources.python_logo
            AddHandler itm.Click, AddressOf RunScript_Click
            mnuTools.DropDownItems.Insert(dropDownPosition, itm)
            dropDownPosition += 1

        Next

    End Sub

    Private Sub RunScript_Click(sender As Object, e As EventArgs)
        Dim path = CStr(CType(sender, ToolStripMenuItem).Tag)
        ' The undo point is taken before the script runs, so model changes the script makes can be
        ' undone. The refresh afterwards runs whether or not the script failed.
        CommonCode.Project.SaveForUndo()
        RunScript(path)

        CommonCode.WindowView.RefreshAll()


    End Sub


    ''' <summary>
    ''' Whether outputText was passed decides the mode: menu callers omit it and get message boxes,
    ''' while any non-Nothing string switches to API mode, where results return through the ByRef
    ''' argument.
    ''' </summary>
    Public Sub RunScript(path As String, Optional ByRef outputText As String = Nothing)
        Dim IsApi = outputText IsNot Nothing
        Dim saveSolveOrScriptError As String = Nothing
        Dim licenseChecker As New ALicense
        ' The license is checked against the current node count. On failure a message box is shown
        ' in both modes and outputText is left unchanged.
        If Not licenseChecker.SaveSolveOrScriptAllowed(CommonCode.Project.ModelerModel.NumNodes, saveSolveOrScriptError) Then
            MsgBox("Error. " & saveSolveOrScriptError)
            Exit Sub
        End If
        ' A new engine and scope are created on every call, so no Python variables or imports
        ' carry over from one run to the next.
        Dim engine As ScriptEngine = Python.CreateEngine()
        Dim scope As ScriptScope = engine.CreateScope()
        Dim dir = System.IO.Path.GetDirectoryName(path)
        Dim searchPaths = engine.GetSearchPaths()
        ' The script's own folder is searched first so it can import modules placed next to it. A
        ' bare file name has no directory and is skipped.
        If Not String.IsNullOrWhiteSpace(dir) Then
            searchPaths.Add(dir)
        End If

        searchPaths.Add(My.Application.Info.DirectoryPath & "\IronPython.2.7.9\Lib")
        engine.SetSearchPaths(searchPaths)
        scope.SetVariable("mw", New Bridador.Api.Application(IsApi))
        scope.SetVariable("solution", New Bridador.Api.Solution())
        ' FaceId and Vector are passed as Python types rather than instances, so scripts can
        ' reference and construct them directly.
        scope.SetVariable("FaceId", DynamicHelpers.GetPythonTypeFromType(GetType(Bridador.Api.FaceId)))
        scope.SetVariable("Vector", DynamicHelpers.GetPythonTypeFromType(GetType(Bridador.Api.Vector)))
        Dim source As ScriptSource = engine.CreateScriptSourceFromFile(path)
        Try
            source.Execute(scope)
        Catch ex As Exception

            ' Any exception from the script, including Python errors, is reported with its source,
            ' type name and message.
            Dim msg = "Error from " & ex.Source & ":" & vbCrLf & vbCrLf &
                        ex.GetType().ToString & vbCrLf & vbCrLf & ex.Message
            If IsApi Then
                ' In API mode the error text replaces outputText, and the method returns before
                ' output_text is looked at.
                outputText = msg
                Exit Sub
            Else
                CommonCode.ShowMsgBox(msg, , "Error")
            End If
        End Try
        If IsApi Then
            ' After a successful run in API mode, the script's output_text variable is converted
            ' with CStr. If the script never set it, outputText becomes Nothing.
            If scope.ContainsVariable("output_text") Then
                outputText = CStr(scope.GetVariable("output_text"))
            Else
                outputText = Nothing
            End If
        End If

    End Sub


    Private Sub APIReferenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles APIReferenceToolStripMenuItem.Click
        CommonCode.UIState.ShowForm(FrmApiReference, False)
    End Sub

    ''' <summary>
    ''' Builds an unparented combo box of seven coordinate systems with Cartesian selected. Only the
    ''' location is copied from locator. The width is scaled: for example, 100 × 1.2 × 1.5 gives
    ''' 180.
    ''' </summary>
    Public Function CoordinateSystemComboBox(locator As Control) As ComboBox
        Dim cmb = New ComboBox
        cmb.Items.Add(New CoordinateSystemCartesian)
        cmb.Items.Add(New CoordinateSystemCylindrical(AxisType.X))
        cmb.Items.Add(New CoordinateSystemCylindrical(AxisType.Y))
        cmb.Items.Add(New CoordinateSystemCylindrical(AxisType.Z))
        cmb.Items.Add(New CoordinateSystemSpherical(AxisType.X))
        cmb.Items.Add(New CoordinateSystemSpherical(AxisType.Y))
        cmb.Items.Add(New CoordinateSystemSpherical(AxisType.Z))
        cmb.SelectedItem = cmb.Items(0)
        cmb.Font = Font
        cmb.Width = CInt(cmb.Width * 1.2 * ManualDisplayScaleFactor)
        cmb.Location = locator.Location


        Return cmb

    End Function


    Private Sub SelectDuplicateElementsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectDuplicateElementsToolStripMenuItem.Click
        ' Returns silently when no model is active. Otherwise the selection is cleared and its
        ' type set to Elements before the ids are added, so it ends up holding only the
        ' duplicates.
        If Not CommonCode.Project.AModelActive Then Exit Sub
        Dim model = CommonCode.Project.ActiveModel
        Dim analyzer As New DuplicateElementChecker(model)
        If analyzer.ElemIds.Count > 0 Then
            model.ClearSelection()
            model.NamedSelections.CurrentType(model) = SelectionType.Elements
            For Each elemId In analyzer.ElemIds
                model.NamedSelections.AddElement(model, Nothing, elemId)
            Next
            CommonCode.WindowView.RefreshAll()
        End If
        ' The count message appears even when nothing was found.
        MsgBox(CommonUtilities.NThings(analyzer.ElemIds.Count, "duplicate element") & " found and selected.")

    End Sub


    Private Sub CmdCloseMaxMin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCloseMaxMin.Click
        CommonCode.Project.ActiveSolutionModel.GraphicsLabels.Clear()
        CommonCode.WindowView.RefreshAll()
    End Sub


    Private Sub COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem.Click
        CommonCode.UIState.CouplingOptions = Not CommonCode.UIState.CouplingOptions
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub SelectElementsByToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectElementsByToolStripMenuItem.Click
        CommonCode.UIState.ShowForm(FrmSelectElementsBy, False)
    End Sub

    Private Sub ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem.Click
        CommonCode.UIState.ComplexAnimation = Not CommonCode.UIState.ComplexAnimation
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub PreservefrdNodeNumberingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreservefrdNodeNumberingToolStripMenuItem.Click
        CommonCode.UIState.PreserveFrdNodeNumbering = Not CommonCode.UIState.PreserveFrdNodeNumbering
        CommonCode.WindowView.RefreshAll()
    End Sub
    Private Sub SavedViewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavedViewToolStripMenuItem.Click
        ' An undo point is saved before the current view is stored, then the new view's tree node
        ' is selected in the manager.
        CommonCode.Project.SaveForUndo()
        Dim v = CommonCode.Project.SavedViews.AddFromCurrent(CommonCode.Project)
        CommonCode.WindowView.RefreshAll()
        ManagerSingleSelect(v.LastTreeNode)
    End Sub

    ''' <summary>
    ''' Clears the manager tree selection and selects only treeNode. Passing Nothing leaves the
    ''' selection empty.
    ''' </summary>
    Public Sub ManagerSingleSelect(treeNode As ManagerCustomTreeNode)
        tvManager.SelectedNodes.Clear()
        If treeNode IsNot Nothing Then
            tvManager.SelectedNodes.Add(treeNode)
        End If
        tvManager.Select() 'get form focus.  Else scroll wheel does not work
    End Sub

    Private Sub TrkExplode_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrkExplode.Scroll
        CommonCode.UIState.ExplodedViewFactor = TrkExplode.Value
        ' Deformed coordinates are invalidated only when a model is active. The bounding box and
        ' mesh geometry are always invalidated, so exploded positions are recomputed before the
        ' redraw.
        If CommonCode.Project.AModelActive Then CommonCode.Project.ActiveModel.InvalidateDeformedCoordinates()
        CommonCode.Project.InvalidateBoundingBox()
        SlimDXCommon.InvalidateMeshGeometry()
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub TrkEdgeAngle_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrkEdgeAngle.Scroll
        UpdateEdgeAngleFromTrackbar()
    End Sub
    ''' <summary>
    ''' Stores the trackbar value and updates the label; for example, a value of 30 gives "Edge
    ''' threshold 30°".
    ''' </summary>
    Public Sub UpdateEdgeAngleFromTrackbar()
        CommonCode.UIState.UserEdgeDetectionAngle = TrkEdgeAngle.Value
        LblEdgeAngle.Text = "Edge threshold " & CommonCode.UIState.UserEdgeDetectionAngle & "°"
    End Sub

    Private Sub MnuSplitStepAssembly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSplitStepAssembly.Click
        With OpenDialog
            .Filter = "STEP Geometry|*.step;*.stp|All Files|*.*"
            .FilterIndex = 1
            .Multiselect = False
            ' Cancelling the dialog, an error, or an empty part list means no files are written.
            If .ShowDialog <> DialogResult.Cancel Then
                Dim splitter = New StepAssemblySplitExporter(.FileName)
                If splitter.ErrorMessage > "" Then
                    MsgBox("Error: " & splitter.ErrorMessage)
                    Exit Sub
                ElseIf splitter.SplitFileNames.Count = 0 Then
                    MsgBox("No parts in file.")
                    Exit Sub
                Else
                    Dim msg As New StringBuilder
                    msg.Append("The following files will be created:")
                    Dim fileCount = 0
                    For Each fileName In splitter.SplitFileNames
                        fileCount += 1
                        msg.Append(vbCrLf)
                        ' Lists at most nine names. For example, nine files show all nine; ten or
                        ' more show nine names followed by "...".
                        If fileCount < 10 Then
                            msg.Append(fileName)
                        Else
                            msg.Append("...")
                            Exit For
                        End If
                    Next
                    ' Body files are generated only after the user confirms with OK.
                    If MsgBox(msg.ToString, MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                        splitter.GenerateAllBodyFiles(True)
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub FEMasterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FEMasterToolStripMenuItem.Click
        CommonCode.UIState.FemasterEnabled = Not CommonCode.UIState.FemasterEnabled
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub GalnelinToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GalnelinToolStripMenuItem.Click
        CommonCode.Galnelin = Not CommonCode.Galnelin
        ' Unlike the UIState toggles above, this also marks the controls as changed before the
        ' refresh.
        CommonCode.UIState.ViewChanges.Controls = True
        CommonCode.WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Sizes the timeline panel from lblSolverSize along the current orientation. For example, a
    ''' horizontal split 500 high with a 40-high label gets a minimum of 24 and a splitter distance
    ''' of 460. Math.Max keeps the distance at 0 or above when the container is smaller than the
    ''' label.
    ''' </summary>
    Public Sub TimelineOrientationChanged()
        If spltGraphicAndTime.Orientation = System.Windows.Forms.Orientation.Horizontal Then
            spltGraphicAndTime.Panel2MinSize = CInt(lblSolverSize.Height * 0.6)
            spltGraphicAndTime.SplitterDistance = Math.Max(spltGraphicAndTime.Height - lblSolverSize.Height, 0)
        Else
            spltGraphicAndTime.Panel2MinSize = CInt(lblSolverSize.Width * 0.6)
            spltGraphicAndTime.SplitterDistance = Math.Max(spltGraphicAndTime.Width - lblSolverSize.Width, 0)
        End If
    End Sub

    Private Sub DBeamAndTrussElementsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mnu2DBeamAndTrussElements.Click
        ' The value is stored in My.Settings rather than UIState, and the controls are marked as
        ' changed so the refresh rebuilds them.
        My.Settings.BeamTruss2D = Not My.Settings.BeamTruss2D
        CommonCode.UIState.ViewChanges.Controls = True
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub ExtraCCXBeamFeaturesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExtraCCXBeamFeaturesToolStripMenuItem.Click
        My.Settings.ExtraCCXBeamFeatures = Not My.Settings.ExtraCCXBeamFeatures
        CommonCode.UIState.ViewChanges.Controls = True
        CommonCode.WindowView.RefreshAll()
    End Sub

#Region "Delegates"

    ''' <summary>
    ''' Signature for a predicate that decides whether a field variable is valid for an analysis
    ''' type and solver combination.
    ''' </summary>
    Public Delegate Function MacroValidity(macroId As FieldVariableType, analysisType As AnalysisTypeType, solver As SolverType) As Boolean

#End Region

End Class
