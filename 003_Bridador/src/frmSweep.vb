''' <summary>
''' Collects three face sets from the model's current selection and runs a sweep with them: a
''' profile, a path and a guide path. On load it creates three face selections in the model's
''' named-selection list and captures the current selection as the profile. Each capture button
''' clears its own set, refills it from the current selection and refreshes the status boxes. Apply
''' saves an undo point, sweeps and redraws. Closing the form deletes all three selections from the
''' model.
''' </summary>
Friend Class frmSweep
	
    Dim ProfileFaceSelection As INamedSelection
    Dim PathFaceSelection As INamedSelection
    Dim GuidePathFaceSelection As INamedSelection
	
	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdApply.Click
        ' The undo snapshot must be taken before Sweep changes the model, so the sweep can be
        ' undone.
        Project.SaveForUndo()
        MeshTools.Sweep(Project.ModelerModel, ProfileFaceSelection.FacesOrdered, PathFaceSelection.FacesOrdered, GuidePathFaceSelection.FacesOrdered)
        WindowView.RefreshAll(False, True, Nothing, True)
	End Sub
	
	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdClose.Click
		Me.Close()
	End Sub

    Private Sub UpdateStatus(ByVal count As Integer, ByVal statusControl As System.Windows.Forms.TextBox)
        ' All three boxes take their word from the profile selection, so a count of 3 shows "3"
        ' plus that selection's plural word.
        statusControl.Text = count & " " & ProfileFaceSelection.TypeWordPlural(count)
        statusControl.ForeColor = If(count = 0, Drawing.Color.Red, Drawing.Color.Green)
        statusControl.BackColor = statusControl.BackColor
    End Sub

    Private Sub RefreshForm()
        UpdateStatus(ProfileFaceSelection.Count, TxtProfile)
        UpdateStatus(PathFaceSelection.Count, TxtPath)
        UpdateStatus(GuidePathFaceSelection.Count, TxtGuidePath)
        ' Apply needs a non-empty profile and path only, so the sweep can run with an empty guide
        ' path.
        CmdApply.Enabled = ProfileFaceSelection.Count > 0 And PathFaceSelection.Count > 0
    End Sub

    Private Sub cmdProfile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdProfile.Click
        ' Clearing first makes each press replace the set rather than add to it.
        ProfileFaceSelection.Clear()
        Project.ModelerModel.NamedSelections.AddCurrentToSelection(ProfileFaceSelection)
        RefreshForm()
    End Sub

    Private Sub cmdPath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPath.Click
        PathFaceSelection.Clear()
        Project.ModelerModel.NamedSelections.AddCurrentToSelection(PathFaceSelection)
        RefreshForm()
    End Sub

    Private Sub cmdGuidePath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdGuidePath.Click
        GuidePathFaceSelection.Clear()
        Project.ModelerModel.NamedSelections.AddCurrentToSelection(GuidePathFaceSelection)
        RefreshForm()
    End Sub

    Private Sub frmSweep_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The selections live only as long as this form.
        Project.ModelerModel.NamedSelections.Delete(ProfileFaceSelection)
        Project.ModelerModel.NamedSelections.Delete(PathFaceSelection)
        Project.ModelerModel.NamedSelections.Delete(GuidePathFaceSelection)
    End Sub

    Private Sub frmSweep_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ProfileFaceSelection = Project.ModelerModel.NamedSelections.AddFaceSelection("", True)
        PathFaceSelection = Project.ModelerModel.NamedSelections.AddFaceSelection("", True)
        GuidePathFaceSelection = Project.ModelerModel.NamedSelections.AddFaceSelection("", True)
        ' The handler is reused so that whatever is selected when the dialog opens becomes the
        ' profile.
        cmdProfile_Click(Nothing, Nothing)
        RefreshForm()
        UIState.SelectRectangleOrCircle(True)
    End Sub
End Class
