Friend Class frmDeformed
#Region "Form Open"
    Public Sub RefreshForm()
        Dim modelData = CommonCode.Project.ActiveSolutionModel

        cboX.Items.Clear()
        cboY.Items.Clear()
        cboZ.Items.Clear()

        cboX.Items.Add("<none>")
        cboY.Items.Add("<none>")
        cboZ.Items.Add("<none>")

        ' Each combo gets the same names in the same order, so whatever is picked can be turned
        ' back into a variable in cmdOK_Click.
        For Each fieldVariableTitle In (CommonCode.Project.FieldVariableInfo(False))
            cboX.Items.Add(FieldVariableNames.GetInstance().FieldVariableShortName(fieldVariableTitle.FieldVariableId))
            cboY.Items.Add(FieldVariableNames.GetInstance().FieldVariableShortName(fieldVariableTitle.FieldVariableId))
            cboZ.Items.Add(FieldVariableNames.GetInstance().FieldVariableShortName(fieldVariableTitle.FieldVariableId))
        Next

        SetVariables(modelData.DeformXFieldVariable, modelData.DeformYFieldVariable, modelData.DeformZFieldVariable)
        SetFactorText(modelData.DeformAmplitude)
        ' Changing Checked here raises ChkLocked_CheckedChanged, which enables or disables the
        ' factor box to match.
        ChkLocked.Checked = My.Settings.DeformationScaleFactorLocked
        rdoModelEdges.Checked = Not CommonCode.Project.DisplayInfo.UndeformedElementEdges
        rdoElementEdges.Checked = CommonCode.Project.DisplayInfo.UndeformedElementEdges
    End Sub
    Private Sub SetFactorText(factor As Double)
        txtFactor.Text = factor.ToString(CommonCode.CompactNumberFormat)
    End Sub
    Private Sub SetVariables(xVar As FieldVariableType, yVar As FieldVariableType, zVar As FieldVariableType)

        If xVar = FieldVariableType.None Then
            cboX.Text = "<none>"
        Else
            cboX.Text = FieldVariableNames.GetInstance().FieldVariableShortName(xVar)
        End If

        If yVar = FieldVariableType.None Then
            cboY.Text = "<none>"
        Else
            cboY.Text = FieldVariableNames.GetInstance().FieldVariableShortName(yVar)
        End If

        If zVar = FieldVariableType.None Then
            cboZ.Text = "<none>"
        Else
            cboZ.Text = FieldVariableNames.GetInstance().FieldVariableShortName(zVar)
        End If

    End Sub
#End Region
#Region "Form Close"
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim xVar As FieldVariableType = FieldVariableNames.GetInstance().FieldVariableFromShortName(cboX.Text)
        Dim yVar As FieldVariableType = FieldVariableNames.GetInstance().FieldVariableFromShortName(cboY.Text)
        Dim zVar As FieldVariableType = FieldVariableNames.GetInstance().FieldVariableFromShortName(cboZ.Text)
        ' An infinite factor stops the whole save, and the dialog stays open for another try.
        Dim newFactor As Double = CommonUtilities.ValDbl(txtFactor.Text)

        If Not Double.IsInfinity(newFactor) Then
            CommonCode.Project.ActiveSolutionModel.DeformAmplitude = newFactor
            CommonCode.Project.ActiveSolutionModel.DeformFactor = newFactor
            My.Settings.DeformationScaleFactorLocked = ChkLocked.Checked

            ' When locked, the factor is copied to every configuration's solution model and kept
            ' in settings. When unlocked, settings store 0 and only the active model changes.
            If ChkLocked.Checked Then
                My.Settings.DeformationScaleFactor = newFactor
                For Each config In CommonCode.Project.Configurations.Configurations
                    config.SolutionModel.DeformAmplitude = newFactor
                    config.SolutionModel.DeformFactor = newFactor
                Next
            Else
                My.Settings.DeformationScaleFactor = 0
            End If

            CommonCode.Project.ActiveSolutionModel.DeformXFieldVariable = xVar
            CommonCode.Project.ActiveSolutionModel.DeformYFieldVariable = yVar
            CommonCode.Project.ActiveSolutionModel.DeformZFieldVariable = zVar

            If xVar = FieldVariableType.DisplacementX And yVar = FieldVariableType.DisplacementY And zVar = FieldVariableType.DisplacementZ Then

                CommonCode.Project.ActiveSolutionModel.DeformXImaginaryFieldVariable = FieldVariableType.DisplacementXImaginary
                CommonCode.Project.ActiveSolutionModel.DeformYImaginaryFieldVariable = FieldVariableType.DisplacementYImaginary
                CommonCode.Project.ActiveSolutionModel.DeformZImaginaryFieldVariable = FieldVariableType.DisplacementZImaginary

            Else

                CommonCode.Project.ActiveSolutionModel.DeformXImaginaryFieldVariable = FieldVariableType.None
                CommonCode.Project.ActiveSolutionModel.DeformYImaginaryFieldVariable = FieldVariableType.None
                CommonCode.Project.ActiveSolutionModel.DeformZImaginaryFieldVariable = FieldVariableType.None
            End If
            CommonCode.Project.DisplayInfo.UndeformedElementEdges = rdoElementEdges.Checked
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
            Me.Close()
        End If
    End Sub
#End Region
#Region "Form Modify"
    Private Sub cmdAutomatic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAutomatic.Click

        Dim modelData = CommonCode.Project.ActiveSolutionModel
        Dim xVar As FieldVariableType, yVar As FieldVariableType, zVar As FieldVariableType
        Dim xImagVar As FieldVariableType = FieldVariableType.None
        Dim yImagVar As FieldVariableType = FieldVariableType.None
        Dim zImagVar As FieldVariableType = FieldVariableType.None
        ' The imaginary values filled in here are not used. cmdOK_Click works them out again from
        ' the X, Y and Z choices.
        modelData.DefaultDeformVariables(xVar, yVar, zVar, xImagVar, yImagVar, zImagVar)

        SetVariables(xVar, yVar, zVar)
        ' A locked factor is left alone, so only the variables are reset to their defaults.
        If Not ChkLocked.Checked Then
            SetFactorText(CommonCode.Project.ActiveSolutionModel.DefaultDeformAmplitude)
        End If

    End Sub
    Private Sub ChkLocked_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkLocked.CheckedChanged

        ' A locked factor can't be typed over. It can only change after the box is unchecked.
        txtFactor.Enabled = Not ChkLocked.Checked
    End Sub
#End Region

End Class
