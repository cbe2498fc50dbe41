' Edits a selection's properties with a row layout of load component editors, optional X/Y/Z axis
' radio buttons and an optional time interval. SetLoadComponents has to run first, because the
' axis and symmetry handlers index the first three editors in LoadControls. SetVectorAxesOptions
' sets the VectorAxesOptions flag, and after that choosing an axis writes a unit vector into those
' three editors. The interval check box enables or disables the start and end labels and editors
' together.
Partial Class frmSelectionPropertyEditor
    Public LoadControls As Generic.IList(Of ILoadComponentEditor)
    Public AllowTimeDependence As Boolean
    Public startTimeControl As ValueEditor
    Public endTimeControl As ValueEditor
    ''' <summary>
    ''' Stays False until SetVectorAxesOptions has finished, so the axis handler ignores any radio
    ''' changes made before then.
    ''' </summary>
    Dim VectorAxesOptions As Boolean = False

    Public Sub chkUseInterval_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseInterval.CheckedChanged
        If chkUseInterval.Checked Then
            Me.lblStart.Enabled = True
            Me.lblEnd.Enabled = True
            ' endTimeControl is touched only when startTimeControl is set, so the two are expected
            ' to be assigned together.
            If startTimeControl IsNot Nothing Then
                startTimeControl.Enabled = True
                endTimeControl.Enabled = True
            End If
        Else
            Me.lblStart.Enabled = False
            Me.lblEnd.Enabled = False
            If startTimeControl IsNot Nothing Then
                startTimeControl.Enabled = False
                endTimeControl.Enabled = False
            End If
        End If
    End Sub

    Sub SetVectorAxesOptions(ByVal initialAxis As AxisType, ByVal title As String)
        Me.lblComment.Text = title
        Me.lblComment.Visible = True
        ' The 1.2 factor leaves a gap after the label: a 50-pixel label gives w = 60, which moves
        ' each radio 60 pixels to the right.
        Dim w = CInt(Me.lblComment.Width * 1.2) 'w is distance between the radio buttons
        Me.rdoSubType1.Left += w
        Me.rdoSubType2.Left += w
        Me.rdoSubType3.Left += w
        Me.rdoSubType1.Text = "X"
        Me.rdoSubType2.Text = "Y"
        Me.rdoSubType3.Text = "Z"
        Me.rdoSubType1.Visible = True
        Me.rdoSubType2.Visible = True
        Me.rdoSubType3.Visible = True
        Select Case initialAxis
            Case AxisType.X
                Me.rdoSubType1.Checked = True
            Case AxisType.Y
                Me.rdoSubType2.Checked = True
            Case AxisType.Z
                Me.rdoSubType3.Checked = True
        End Select
        ' Set after the initial radio is checked, so that selection does not overwrite the
        ' editors' current values.
        VectorAxesOptions = True
    End Sub

    Public Sub SetLoadComponents(ByVal loadControls As List(Of ILoadComponentEditor), ByVal allowTimeDependence As Boolean, Optional ByVal picture As Image = Nothing)
        Me.AllowTimeDependence = allowTimeDependence

        If Me.LoadControls IsNot Nothing Then
            ' The previous editors are taken off the form before the new list replaces them.
            For Each tc As LoadComponentEditor In Me.LoadControls
                Controls.Remove(tc)
            Next
        End If

        Me.LoadControls = loadControls
        If loadControls IsNot Nothing Then
            Dim prevControl As Control = Nothing
            Dim lowestRowTop As Integer
            ' Editors 0 to 2 sit just below the radios. Later editors sit two txtStart heights
            ' above the first row's bottom and are brought to front so the first row does not hide
            ' them.
            For i = 0 To loadControls.Count - 1
                Dim tc As Control = CType(Me.LoadControls(i), Control)
                Controls.Add(tc)
                If i <= 2 Then
                    tc.Top = Me.rdoSubType1.Bottom + 2
                    lowestRowTop = tc.Bottom
                ElseIf i >= 3 Then
                    'CHANGED TO txtStart (PREV? txtEnd, or commented out) SO 
                    'THAT THUMB VALUES (NO UNIT SET) DISPLAY PROPERLY. Also added BringToFront
                    tc.Top = lowestRowTop - txtStart.Height * 2
                    tc.BringToFront()
                End If
                ' Every third editor starts at x = 12 and the others follow the previous one. With
                ' 100-pixel widths the lefts are 12, 112, 212, then 12 again. prevControl is never
                ' read at i = 0.
                If (i Mod 3 = 0) Then
                    tc.Left = 12
                Else
                    tc.Left = prevControl.Left + prevControl.Width
                End If
                prevControl = tc
            Next
        End If

        If picture IsNot Nothing Then
            picPicture.Image = picture
            picPicture.Visible = True
        End If
    End Sub

    Private Sub rdoSubType1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoSubType1.CheckedChanged, rdoSubType2.CheckedChanged, rdoSubType3.CheckedChanged
        If Not VectorAxesOptions Then Return
        Dim x = CType(Me.LoadControls(0), LoadComponentEditor)
        Dim y = CType(Me.LoadControls(1), LoadComponentEditor)
        Dim z = CType(Me.LoadControls(2), LoadComponentEditor)
        ' Each radio also raises this event when it is unchecked, but only the checked one writes
        ' its unit vector.
        If rdoSubType1.Checked Then
            x.rtbData.Text = "1"
            y.rtbData.Text = "0"
            z.rtbData.Text = "0"
        End If
        If rdoSubType2.Checked Then
            x.rtbData.Text = "0"
            y.rtbData.Text = "1"
            z.rtbData.Text = "0"
        End If
        If rdoSubType3.Checked Then
            x.rtbData.Text = "0"
            y.rtbData.Text = "0"
            z.rtbData.Text = "1"
        End If
    End Sub

    Private Sub chk2_CheckedChanged(sender As Object, e As EventArgs) Handles chk2.CheckedChanged
        ' Only in automatic symmetry mode does checking chk2 lock the axis choice and the first
        ' three editors.
        If chk2.Text = spSymmetry.AutomaticText Then
            Dim bEnable = Not chk2.Checked
            lblComment.Enabled = bEnable
            rdoSubType1.Enabled = bEnable
            rdoSubType2.Enabled = bEnable
            rdoSubType3.Enabled = bEnable
            Me.LoadControls(0).Enabled = bEnable
            Me.LoadControls(1).Enabled = bEnable
            Me.LoadControls(2).Enabled = bEnable
        End If
    End Sub

End Class
