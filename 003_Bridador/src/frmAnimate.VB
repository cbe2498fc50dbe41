Public Class frmAnimate
    Private KeepGoing As Boolean
    'Types of displacement to use
    Private XFieldValue As FieldValueType
    Private YFieldValue As FieldValueType
    Private ZFieldValue As FieldValueType
    Private Sub Play(ByVal Continuous As Boolean)
        cmdPlayCont.Enabled = False
        Dim PeriodMs As Long = ValDbl(txtCycleTime.Text) * 10000000 'Convert cycle time seconds to Windows ticks
        Dim Amplitude As Double = ValDbl(txtFactor.Text)
        Dim BadTime As Boolean
        Dim Harmonic As Boolean = False
        'Look to see if animating a modal frequency or not
        For Each ModeNumber As Integer In Project.GPHModel.Modes.ModesNumbers
            Harmonic = CBool(Project.GPHModel.Modes.NativeFrequency(ModeNumber) <> NoValue)
            Exit For
        Next
        Project.GPHModel.DeformXFieldVal = XFieldValue
        Project.GPHModel.DeformYFieldVal = YFieldValue
        Project.GPHModel.DeformZFieldVal = ZFieldValue
        KeepGoing = True
        Do
            Dim StartTime As DateTime = DateTime.Now
            Dim Interval As Long
            Do

                Interval = DateTime.Now.Subtract(StartTime).Ticks()
                If Harmonic Then
                    Project.GPHModel.DeformFactor = Amplitude * Math.Sin(2 * Math.PI * Interval / PeriodMs)
                Else
                    If Interval < PeriodMs / 2 Then
                        Project.GPHModel.DeformFactor = Amplitude * Interval / (PeriodMs / 2)
                    Else
                        Project.GPHModel.DeformFactor = 2 * Amplitude - (Amplitude * Interval / (PeriodMs / 2))
                    End If
                End If
                WindowView.RefreshAll()
                Application.DoEvents()
                BadTime = DateTime.Now.Subtract(StartTime).Ticks >= PeriodMs
            Loop Until BadTime Or Not KeepGoing
        Loop Until Not Continuous Or Not KeepGoing
    End Sub

    Private Sub Command2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Command2.Click
        cmdStop_Click(Nothing, Nothing)
        Me.Close()
    End Sub

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStop.Click
        KeepGoing = False
        cmdPlayCont.Enabled = True
    End Sub

    Private Sub cmdPlayCont_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPlayCont.Click
        Play(True)
    End Sub

    Private Sub frmAnimate_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        txtCycleTime.Text = "1"
        cboX.Items.Clear()
        cboY.Items.Clear()
        cboZ.Items.Clear()
        'First entry says "none"
        cboX.Items.Add("<none>")
        cboY.Items.Add("<none>")
        cboZ.Items.Add("<none>")
        cboX.Text = cboX.Items(0)
        cboY.Text = cboY.Items(0)
        cboZ.Text = cboZ.Items(0)
        Dim fvt As FieldValueType
        'Load up the rest with all the possible values
        For Each fvt In Project.GPHModel.FieldValueTypes
            'Add to all lists
            cboX.Items.Add(FieldValueShortName(fvt))
            cboY.Items.Add(FieldValueShortName(fvt))
            cboZ.Items.Add(FieldValueShortName(fvt))
            If fvt = FieldValueType.DisplacementX Then cboX.Text = FieldValueShortName(FieldValueType.DisplacementX)
            If fvt = FieldValueType.DisplacementY Then cboY.Text = FieldValueShortName(FieldValueType.DisplacementY)
            If fvt = FieldValueType.DisplacementZ Then cboZ.Text = FieldValueShortName(FieldValueType.DisplacementZ)
        Next
        ReadComboBoxes()
        SetDefaultFactor()
    End Sub

    Private Sub ReadComboBoxes()
        XFieldValue = FieldValueFromShortName(cboX.Text)
        YFieldValue = FieldValueFromShortName(cboY.Text)
        ZFieldValue = FieldValueFromShortName(cboZ.Text)
    End Sub

    Private Sub cbo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboX.TextChanged, cboY.TextChanged, cboZ.TextChanged
        ReadComboBoxes()
        SetDefaultFactor()
    End Sub

    Public Sub SetDefaultFactor()
        'Set a good amplification factor as a default
        Dim MaxDisplacement As Double
        Dim d As ModelData = CommonCode.Project.GPHModel
        MaxDisplacement = d.ActiveFieldValueGroup.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
        Dim Dimension As Double = d.LongestDimension(False)
        Dim Factor As Double = Dimension / (MaxDisplacement * 8)
        txtFactor.Text = CStr(CSng(Factor))
    End Sub

End Class
