''' <summary>
''' Form for editing a maximum/minimum pair in a given unit, or for switching back to automatic
''' limits. LoadSettings must run first: it stores the limits object and unit, then InstallControls
''' builds value editors placed over txtMaxVal and txtMinVal. Typing in either editor clears the
''' automatic check box. Checking the box reloads the automatic values, with DisableChangeEvents set
''' so the reload cannot clear the box again. Command1 writes back either automatic or user limits
''' and refreshes every view.
''' </summary>
Friend Class frmFieldValueLimits
	Private MaxAndMin As MaxAndMinClass
	Private DisableChangeEvents As Boolean

    Private MaxControl As ValueEditor
    Private MinControl As ValueEditor
    Private Unit As UnitClass


    Public Sub LoadSettings(ByVal theMaxAndMin As MaxAndMinClass, ByVal unit As UnitClass)
        MaxAndMin = theMaxAndMin
        Me.Unit = unit
        Dim maxValueWithUnit As New ValueWithUnit(unit)
        Dim minValueWithUnit As New ValueWithUnit(unit)
        maxValueWithUnit.NativeValue = MaxAndMin.DisplayMax
        minValueWithUnit.NativeValue = MaxAndMin.DisplayMin
        InstallControls(maxValueWithUnit, minValueWithUnit)
        ' If this checks the box, CheckedChanged runs and replaces the editors just installed with
        ' ones holding AutoMax and AutoMin.
        chkAutomatic.Checked = MaxAndMin.Automatic
    End Sub

	Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
		If chkAutomatic.Checked = True Then
			MaxAndMin.SetToAuto()
		Else
            ' Reads whichever editors InstallControls last created.
            MaxAndMin.SetUserMax(MaxControl.NativeValue)
            MaxAndMin.SetUserMin(MinControl.NativeValue)
		End If
        CommonCode.WindowView.RefreshAll()
    End Sub
	
	Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		
		If Not DisableChangeEvents Then
			chkAutomatic.Checked = False
		End If
	End Sub
	
    Private Sub chkAutomatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutomatic.CheckedChanged
        If chkAutomatic.Checked Then
            ' Keeps txt_TextChanged from unchecking the box while the automatic values are loaded.
            DisableChangeEvents = True
            Dim maxValueWithUnit As New ValueWithUnit(Unit)
            Dim minValueWithUnit As New ValueWithUnit(Unit)
            maxValueWithUnit.NativeValue = MaxAndMin.AutoMax
            minValueWithUnit.NativeValue = MaxAndMin.AutoMin
            InstallControls(maxValueWithUnit, minValueWithUnit)
            DisableChangeEvents = False
        End If
    End Sub

    Private Sub InstallControls(ByVal maxValueWithUnit As ValueWithUnit, ByVal minValueWithUnit As ValueWithUnit)
        Controls.Remove(MaxControl)
        Controls.Remove(MinControl)
        ' Each call creates new editors, so the old ones are disposed rather than reused.
        If MaxControl IsNot Nothing Then MaxControl.Dispose()
        If MinControl IsNot Nothing Then MinControl.Dispose()

        MaxControl = maxValueWithUnit.GetEditControl
        MinControl = minValueWithUnit.GetEditControl
        Controls.Add(MaxControl)
        Controls.Add(MinControl)

        MaxControl.Location = txtMaxVal.Location
        MinControl.Location = txtMinVal.Location

        ' Handlers are attached to each newly created editor, because the earlier editors were
        ' disposed.
        AddHandler MaxControl.txtValue.TextChanged, AddressOf txt_TextChanged
        AddHandler MinControl.txtValue.TextChanged, AddressOf txt_TextChanged

    End Sub
End Class
