' Dialog that switches the project to one of five predefined unit systems, either converting
' stored values or keeping their numbers as they are. On OK it saves an undo state, applies the
' checked system through the project's ChangeUnits, and refreshes every view. While the user
' chooses, RefreshLabels rewrites the two option captions with a worked example: a length of 1 in
' the model's default length unit, shown converted and kept. Every option's CheckedChanged event
' and the form's Load event rebuild these captions.
Option Explicit On
Imports System.Windows.Forms

Public Class frmChangeUnits

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The undo snapshot is taken before ChangeUnits so it holds the old units; taken
        ' afterwards it would capture the already changed project.
        CommonCode.Project.SaveForUndo()
        ' The five checks are independent Ifs, so each checked option issues its own ChangeUnits
        ' call; with none checked the project is left alone but the views still refresh.
        If rdoSI.Checked Then _
            CommonCode.Project.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), _
            rdoConvertValues.Checked)
        If rdoMMGS.Checked Then _
            CommonCode.Project.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Mmgs, True), _
            rdoConvertValues.Checked)
        If rdoIPSR.Checked Then _
            CommonCode.Project.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Ips, True), _
            rdoConvertValues.Checked)
        If rdoIpsMass.Checked Then _
            CommonCode.Project.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.IpsMass, True), _
            rdoConvertValues.Checked)
        If rdoFpsr.Checked Then _
            CommonCode.Project.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Fps, True), _
            rdoConvertValues.Checked)
        ' Runs after the unit change so every displayed value reflects the new system.
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub RefreshLabels()
        ' The sample starts from the model's current default length unit, so the caption shows
        ' what 1 of that unit becomes.
        Dim exampleLength As New ValueWithUnit(CommonCode.Project.ModelerModel.DefaultUnitSystem(QuantityType.Length))
        exampleLength.UserValue = 1.0#
        ' exampleLength is never passed to ChangeUnits, so it stays the source on the left of each arrow.
        Dim convertedExample As ValueWithUnit = exampleLength.DeepCopy
        ' The two copies differ only in the second ChangeUnits argument: True for the converted
        ' example, False for the kept one.
        Dim keptExample As ValueWithUnit = exampleLength.DeepCopy
        ' If no option is checked, both copies stay in the default unit and the captions show no
        ' change.
        If rdoSI.Checked Then
            convertedExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), True)
            keptExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), False)
        End If
        If rdoMMGS.Checked Then
            convertedExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Mmgs, True), True)
            keptExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Mmgs, True), False)
        End If
        If rdoIPSR.Checked Then
            convertedExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Ips, True), True)
            keptExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Ips, True), False)
        End If
        If rdoIpsMass.Checked Then
            convertedExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.IpsMass, True), True)
            keptExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.IpsMass, True), False)
        End If
        If rdoFpsr.Checked Then
            convertedExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Fps, True), True)
            keptExample.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.Fps, True), False)
        End If
        rdoConvertValues.Text = "Convert values. Eg. " & exampleLength.ToString & " -> " & convertedExample.ToString
        ' Kept coordinates are read in the chosen system, so the kept example's unit is named.
        rdoKeepValues.Text = "Keep values unchanged. Eg. " & exampleLength.ToString & " -> " & keptExample.ToString & _
            ". Node coordinates will be treated as having units of " & _
            keptExample.Unit.ToString & "."
    End Sub

    Private Sub frmChangeUnits_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills the captions before the dialog is shown, using whichever option starts checked.
        RefreshLabels()
    End Sub

    ''' <summary>
    ''' A radio button raises CheckedChanged both when it turns on and when it turns off, so one
    ''' click can refresh twice; RefreshLabels reads only the current checked state, so the result
    ''' is the same.
    ''' </summary>
    Private Sub rdo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoSI.CheckedChanged, rdoIPSR.CheckedChanged
        RefreshLabels()
    End Sub

    Private Sub rdoMMGS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoMMGS.CheckedChanged
        RefreshLabels()
    End Sub

    Private Sub rdoFpsr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoFpsr.CheckedChanged
        RefreshLabels()
    End Sub

    ''' <summary>
    ''' Like the handlers above, this keeps the example captions in step with the newly chosen
    ''' system.
    ''' </summary>
    Private Sub rdoIpsMass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoIpsMass.CheckedChanged
        RefreshLabels()
    End Sub
End Class
