' Dialog for editing the display range held by a MaxAndMinClass as an automatic, automatic
' symmetric or manual max/min range. LoadSettings must run first: it stores the range object,
' unit, components and precision that every other handler uses, and builds the two value editors.
' InstallControls rebuilds those editors whenever values change. Typing in an editor clears both
' checkboxes, while the checkbox handler raises DisableChangeEvents so its own value updates don't
' do the same. Command1 writes the chosen mode or manual limits back and refreshes all views.
Partial Friend Class frmFieldVariableLimits

    Private MaxAndMin As MaxAndMinClass
    Private DisableChangeEvents As Boolean
    Private MaxControl As ValueEditor
    Private MinControl As ValueEditor
    Private Unit As UnitClass
    Private ComponentCollection As ComponentCollection
    Private DoublePrecision As Boolean

    Public Sub LoadSettings(theMaxAndMin As MaxAndMinClass, unit As UnitClass, components As ComponentCollection, doublePrecision As Boolean)
        MaxAndMin = theMaxAndMin
        Me.Unit = unit
        Me.ComponentCollection = components
        Me.DoublePrecision = doublePrecision

        Dim maxValueWithUnit As New ValueWithUnit(unit)
        Dim minValueWithUnit As New ValueWithUnit(unit)
        ' The maximum is read through the range object's default indexer, while the minimum uses
        ' DisplaySetMin.
        maxValueWithUnit.NativeValue = MaxAndMin(components)
        minValueWithUnit.NativeValue = MaxAndMin.DisplaySetMin(components)

        InstallControls(maxValueWithUnit, minValueWithUnit)

        ' Symmetric mode counts as automatic too, so either flag ticks the automatic box. Each
        ' assignment can raise chk_CheckedChanged, which may replace the freshly installed editors
        ' with computed values.
        chkAutomatic.Checked = theMaxAndMin.AutomaticRange Or theMaxAndMin.AutomaticSymmetricRange
        ChkSymmetric.Checked = theMaxAndMin.AutomaticSymmetricRange
    End Sub

    Private Sub Command1_Click(eventSender As Object, eventArgs As EventArgs) Handles Command1.Click
        If chkAutomatic.Checked Then
            If ChkSymmetric.Checked Then
                MaxAndMin.AutomaticSymmetricRange = True
            Else
                MaxAndMin.AutomaticRange = True
            End If
        Else
            ' Manual limits are applied only when max is at least min. For example, max 5 and min
            ' 10 leave the range unchanged, although the views are still refreshed.
            If MaxControl.NativeValue >= MinControl.NativeValue Then
                MaxAndMin.SetUserRange(MaxControl.NativeValue, MinControl.NativeValue)
            End If
        End If

        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As EventArgs)
        If DisableChangeEvents = False Then
            chkAutomatic.Checked = False
            ChkSymmetric.Checked = False
        End If
    End Sub

    Private Sub chk_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutomatic.CheckedChanged, ChkSymmetric.CheckedChanged
        ' While this flag is set, txt_TextChanged leaves the checkboxes alone, so values written
        ' here don't untick the boxes that produced them.
        DisableChangeEvents = True

        If ChkSymmetric.Checked Then
            Dim max As New ValueWithUnit(Unit)
            Dim min As New ValueWithUnit(Unit)

            If chkAutomatic.Checked Then
                max.NativeValue = MaxAndMin.SymmetricMax(ComponentCollection)
                min.NativeValue = MaxAndMin.SymmetricMin(ComponentCollection)
            Else
                Dim maxControlValue As Double = MaxControl.NativeValue
                Dim minControlValue As Double = MinControl.NativeValue
                max.NativeValue = MaxAndMinClass.Symmetricize(maxControlValue, minControlValue)
                ' The minimum is the negated symmetric value, so the manual range is centred on
                ' zero.
                min.NativeValue = -MaxAndMinClass.Symmetricize(maxControlValue, minControlValue)
            End If

            InstallControls(max, min)

        ElseIf chkAutomatic.Checked Then
            Dim max As New ValueWithUnit(Unit)
            Dim min As New ValueWithUnit(Unit)

            max.NativeValue = MaxAndMin.AutoMax(ComponentCollection)
            min.NativeValue = MaxAndMin.AutoMin(ComponentCollection)

            InstallControls(max, min)
        End If

        DisableChangeEvents = False
    End Sub

    Private Sub InstallControls(maxValueWithUnit As ValueWithUnit, minValueWithUnit As ValueWithUnit)
        ' The old editors are removed and disposed before new ones take their place, so repeated
        ' rebuilds don't pile up controls.
        Controls.Remove(MaxControl)
        Controls.Remove(MinControl)
        If MaxControl IsNot Nothing Then MaxControl.Dispose()
        If MinControl IsNot Nothing Then MinControl.Dispose()
        MaxControl = maxValueWithUnit.GetEditControl(DoublePrecision)
        MinControl = minValueWithUnit.GetEditControl(DoublePrecision)
        Controls.Add(MaxControl)
        Controls.Add(MinControl)
        ' The new editors sit where the designer's text boxes are.
        MaxControl.Location = txtMaxVal.Location
        MinControl.Location = txtMinVal.Location

        ' Handlers must be attached to each new editor, because the previous editors and their
        ' handlers were disposed.
        AddHandler MaxControl.txtValue.TextChanged, AddressOf txt_TextChanged
        AddHandler MinControl.txtValue.TextChanged, AddressOf txt_TextChanged
    End Sub

End Class
