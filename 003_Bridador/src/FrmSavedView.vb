' Implements a dialog for editing a saved view: rotation axis, angle, zoom, pan, a set of display
' toggles and an optional list of hidden components. The constructor pairs each toggle with an
' "enable" checkbox and a value checkbox. SetValues fills the controls and only then hooks the
' enable checkboxes to ChkEnable_CheckedChanged. GetValues reads the controls back into the
' caller's variables. A toggle whose enable box is cleared comes back as Nothing, meaning the
' setting is not applied, and the handler greys out each value control while its enable box is
' unchecked.
Imports SlimDX

Friend Class FrmSavedView

    Dim AngleControl As ValueEditor
    Dim ZoomControl As ValueEditor
    Dim PanHcontrol As ValueEditor
    Dim PanVcontrol As ValueEditor
    ''' <summary>
    ''' Maps each toggle to its enable checkbox. ToggleSwitches holds the value checkbox under the
    ''' same keys, and each method looks up one dictionary with keys taken from the other, so a
    ''' toggle must be registered in both.
    ''' </summary>
    Private ReadOnly ToggleEnables As Dictionary(Of SavedView.Toggle, CheckBox)
    Private ReadOnly ToggleSwitches As Dictionary(Of SavedView.Toggle, CheckBox)

    Sub New()
        InitializeComponent()

        Me.ToggleEnables = New Dictionary(Of SavedView.Toggle, CheckBox)
        ToggleEnables(SavedView.Toggle.First) = ChkShowLoadsAndConstraintsEnable
        ToggleEnables(SavedView.Toggle.ShowNodeNumbers) = ChkShowNodeNumbersEnable
        ToggleEnables(SavedView.Toggle.ShowElementNumbers) = ChkShowElementNumbersEnable
        ToggleEnables(SavedView.Toggle.ShowElementAxes) = ChkShowElementAxesEnable
        ToggleEnables(SavedView.Toggle.ShowThickness) = ChkShowThicknessEnable
        ToggleEnables(SavedView.Toggle.ShowElementSurfaces) = ChkShowElementSurfacesEnable
        ToggleEnables(SavedView.Toggle.ShowModelEdges) = ChkShowModelEdgesEnable
        ToggleEnables(SavedView.Toggle.ShowElementEdges) = ChkShowElementEdgesEnable
        ToggleEnables(SavedView.Toggle.DeformedView) = ChkDeformedViewEnable
        ToggleEnables(SavedView.Toggle.UndeformedShape) = ChkUndeformedShapeEnable

        Me.ToggleSwitches = New Dictionary(Of SavedView.Toggle, CheckBox)
        ToggleSwitches(SavedView.Toggle.First) = ChkShowLoadsAndConstraints
        ToggleSwitches(SavedView.Toggle.ShowNodeNumbers) = ChkShowNodeNumbers
        ToggleSwitches(SavedView.Toggle.ShowElementNumbers) = ChkShowElementNumbers
        ToggleSwitches(SavedView.Toggle.ShowElementAxes) = ChkShowElementAxes
        ToggleSwitches(SavedView.Toggle.ShowThickness) = ChkShowThickness
        ToggleSwitches(SavedView.Toggle.ShowElementSurfaces) = ChkShowElementSurfaces
        ToggleSwitches(SavedView.Toggle.ShowModelEdges) = ChkShowModelEdges
        ToggleSwitches(SavedView.Toggle.ShowElementEdges) = ChkShowElementEdges
        ToggleSwitches(SavedView.Toggle.DeformedView) = ChkDeformedView
        ToggleSwitches(SavedView.Toggle.UndeformedShape) = ChkUndeformedShape


        ' Each enable box gets an even tab index starting at 50 and its value box the next one, in
        ' the order the keys are enumerated. For example, First gets 50/51 and ShowNodeNumbers
        ' gets 52/53.
        Const TabOrderStart = 50
        Dim tabOrder = TabOrderStart
        For Each key In ToggleEnables.Keys
            ToggleEnables(key).TabIndex = tabOrder
            ToggleSwitches(key).TabIndex = tabOrder + 1
            tabOrder += 2
        Next

        Const TOOLTIP = "Apply this setting when the view is applied."
        For Each key In ToggleEnables.Keys
            ToolTip1.SetToolTip(ToggleEnables(key), TOOLTIP)
        Next

        ToolTip1.SetToolTip(ChkHideComponentsEnable, TOOLTIP)
    End Sub

    ''' <summary>
    ''' A toggle whose value is Nothing clears both checkboxes. Every key in toggles must exist in
    ''' ToggleEnables and ToggleSwitches, or the lookup throws. A Nothing hiddenComponents only
    ''' clears the enable box and leaves TxtHideComponents as it was.
    ''' </summary>
    Sub SetValues(name As String, axis As Vector3, angle As ValueWithUnit, zoomRatio As ValueWithUnit, panH As ValueWithUnit, panV As ValueWithUnit, ByVal toggles As Dictionary(Of SavedView.Toggle, Boolean?), hiddenComponents As SortedSet(Of String))
        Me.Text = name

        TxtAxisX.Text = axis.X
        TxtAxisY.Text = axis.Y
        TxtAxisZ.Text = axis.Z

        CommonCode.AddValueEditorControl(GrpRotate.Controls, AngleControl, TxtAngle, angle.Unit, angle.NativeValue, True)
        CommonCode.AddValueEditorControl(GrpZoom.Controls, ZoomControl, TxtZoom, zoomRatio.Unit, zoomRatio.NativeValue, True)
        CommonCode.AddValueEditorControl(GrpPan.Controls, PanHcontrol, TxtPanH, panH.Unit, panH.NativeValue, True)
        CommonCode.AddValueEditorControl(GrpPan.Controls, PanVcontrol, TxtPanV, panV.Unit, panV.NativeValue, True)

        For Each key In toggles.Keys
            Dim x = toggles(key)
            If x.HasValue Then
                ToggleEnables(key).Checked = True
                ToggleSwitches(key).Checked = toggles(key).Value
            Else
                ToggleEnables(key).Checked = False
                ToggleSwitches(key).Checked = False
            End If
        Next

        If hiddenComponents Is Nothing Then
            ChkHideComponentsEnable.Checked = False
        Else
            ChkHideComponentsEnable.Checked = True
            TxtHideComponents.Clear()
            For Each c In hiddenComponents
                TxtHideComponents.AppendText(c & vbCrLf)
            Next
        End If

        ' Syncs the enabled state once by hand, because the handlers below are attached only
        ' afterwards. Setting Checked above therefore raised no change events.
        ChkEnable_CheckedChanged(Nothing, Nothing)

        For Each key In toggles.Keys
            AddHandler ToggleEnables(key).CheckedChanged, AddressOf ChkEnable_CheckedChanged
        Next

        AddHandler ChkHideComponentsEnable.CheckedChanged, AddressOf ChkEnable_CheckedChanged
    End Sub

    ''' <summary>
    ''' The axis components are parsed from text with ValDbl. toggles must be a dictionary supplied
    ''' by the caller, since it is written in place and never created here.
    ''' </summary>
    Sub GetValues(ByRef axis As Vector3, ByRef angle As ValueWithUnit, ByRef zoomRatio As ValueWithUnit, ByRef panH As ValueWithUnit, ByRef panV As ValueWithUnit, ByRef toggles As Dictionary(Of SavedView.Toggle, Boolean?), ByRef hiddenComponents As SortedSet(Of String))
        axis.X = CommonUtilities.ValDbl(TxtAxisX.Text)
        axis.Y = CommonUtilities.ValDbl(TxtAxisY.Text)
        axis.Z = CommonUtilities.ValDbl(TxtAxisZ.Text)

        angle.UpdateFromControl(AngleControl, False)
        zoomRatio.UpdateFromControl(ZoomControl, False)
        panH.UpdateFromControl(PanHcontrol, False)
        panV.UpdateFromControl(PanVcontrol, False)

        ' Writes an entry for every known toggle, so keys the caller did not pass in are added.
        For Each key In ToggleSwitches.Keys
            If ToggleEnables(key).Checked = True Then
                toggles(key) = ToggleSwitches(key).Checked
            Else
                toggles(key) = Nothing
            End If
        Next

        If ChkHideComponentsEnable.Checked Then
            ' Keeps only trimmed, non-blank lines, and the SortedSet drops duplicates. For
            ' example, the lines "  A", "", "B" and "A" give {A, B}.
            hiddenComponents = New SortedSet(Of String)
            For Each line In TxtHideComponents.Lines
                If line.Trim() <> "" Then
                    hiddenComponents.Add(line.Trim())
                End If
            Next
        Else
            hiddenComponents = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Ignores sender and recomputes every control from the current checkbox states, which is why
    ''' SetValues can call it with Nothing arguments.
    ''' </summary>
    Private Sub ChkEnable_CheckedChanged(sender As Object, e As EventArgs)
        For Each key In ToggleSwitches.Keys
            ToggleSwitches(key).Enabled = ToggleEnables(key).Checked
        Next
        LblHideComponents.Enabled = ChkHideComponentsEnable.Checked
        TxtHideComponents.Enabled = ChkHideComponentsEnable.Checked
    End Sub
End Class
