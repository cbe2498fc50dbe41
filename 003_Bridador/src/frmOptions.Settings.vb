''' <summary>
''' Shows the user options (My.Settings and the display settings of the model) and writes them
''' back when OK is clicked. Cancel closes the form and writes nothing.
''' </summary>
Partial Friend Class frmOptions

    ''' <summary>
    ''' The mouse actions in the order of the option buttons of each row: none, zoom, rotate, pan.
    ''' </summary>
    Private Shared ReadOnly MouseActions() As String = {"none", "zoom", "rotate", "pan"}

    ''' <summary>
    ''' Symbol sizes offered, in percent of the normal size.
    ''' </summary>
    Private Shared ReadOnly SymbolSizes() As Integer = {50, 75, 100, 125, 150, 200, 300}

    ''' <summary>
    ''' LoadSettings must run before the form is shown, because cmdOK_Click writes the display
    ''' options back through displayInfo. It copies each stored value into its control, clamping
    ''' numbers to the control's range and turning booleans into pairs of option buttons, then sets
    ''' the dependent controls and the opening tab.
    ''' </summary>
    Public Sub LoadSettings(display As ViewSettings, showContourPlot As Boolean, showCalculix As Boolean)
        ' IsInitializing stays True for the whole fill and is cleared only at the end of this
        ' method.
        IsInitializing = True
        ' The ViewSettings object passed in is kept, not copied into fields of the form. OK writes
        ' straight into that same object, so the caller sees the changes there.
        displayInfo = display

        'General
        ChkTimeLineVertical.Checked = My.Settings.TimeLineVertical
        ' NumericUpDown.Value throws when given a value outside Minimum..Maximum, so the stored
        ' value is clamped first. For example, a stored 50 with a maximum of 20 shows as 20, and
        ' OK then saves 20.
        NumMaxTimelineGraphs.Value = Math.Min(Math.Max(My.Settings.MaxNumGraphs, NumMaxTimelineGraphs.Minimum), NumMaxTimelineGraphs.Maximum)
        ChkExpandNodeClusters.Checked = My.Settings.ExpandNodeClusters
        ' The list is cleared first, so calling LoadSettings again does not add the sizes twice.
        CboGraphicsSymbolSize.Items.Clear()
        For Each percent In SymbolSizes
            CboGraphicsSymbolSize.Items.Add(percent & "%")
        Next
        ' A stored size that is not in the list gets its own entry, so OK keeps it.
        If Array.IndexOf(SymbolSizes, display.GraphicsSymbolSizePercent) < 0 Then
            ' For example, a stored 80 is not among the offered sizes, so "80%" is added after
            ' "300%".
            CboGraphicsSymbolSize.Items.Add(display.GraphicsSymbolSizePercent & "%")
        End If
        ' The item is selected by its text, which matches because both the list items and this
        ' value are built as the number followed by "%".
        CboGraphicsSymbolSize.SelectedItem = display.GraphicsSymbolSizePercent & "%"
        ChkHiddenModelEdges.Checked = My.Settings.ShowHiddenModelEdges
        ChkGeometryCache.Checked = My.Settings.CacheGeometry
        ChkMaterialsBranch.Checked = My.Settings.MaterialsBranch
        ChkSelectButtons.Checked = My.Settings.SelectionButtonsInGraphicsArea
        ' TrackBar.Value also throws outside its range, hence the same clamp as above.
        TrkNavigationDetail.Value = Math.Min(Math.Max(My.Settings.NavigationDetail, TrkNavigationDetail.Minimum), TrkNavigationDetail.Maximum)
        chkLabs.Checked = My.Settings.Labs
        optZTop.Checked = display.ViewZTop
        ' Both buttons are set explicitly, so exactly one of them is checked whatever state the
        ' designer left them in.
        optYTop.Checked = Not display.ViewZTop
        ' The stored value is clamped against the Decimal limits of the control and then converted
        ' with CDec, because NumericUpDown.Value is Decimal.
        numModelEdgesThickness.Value = CDec(Math.Min(Math.Max(My.Settings.ModelEdgesThickness, numModelEdgesThickness.Minimum), numModelEdgesThickness.Maximum))
        chkShowOrigin.Checked = display.ShowAxes
        CmdMeshColor.BackColor = My.Settings.MeshColor
        CmdBackColor.BackColor = My.Settings.BackgroundColor
        CmdUndeformedColor.BackColor = My.Settings.UndeformedColor
        CmdBackColorPostpro.BackColor = My.Settings.BackgroundColorSolution

        'View control
        Chk3dxEnable.Checked = My.Settings.Enable3dx
        RdoMouseWheelZoomUp.Checked = Not My.Settings.ReverseMouseWheelZoom
        RdoMouseWheelZoomDown.Checked = My.Settings.ReverseMouseWheelZoom
        ' Each row of mouse option buttons shows one stored action string. ShowMouseAction checks
        ' the button whose position matches that action in MouseActions.
        ShowMouseAction(My.Settings.MouseMiddle, OptMiddleNone, OptMiddleZoom, OptMiddleRotate, OptMiddlePan)
        ShowMouseAction(My.Settings.MouseRight, OptRightNone, OptRightZoom, OptRightRotate, OptRightPan)
        ShowMouseAction(My.Settings.MouseAltLeft, OptAltLeftNone, OptAltLeftZoom, OptAltLeftRotate, OptAltLeftPan)
        ShowMouseAction(My.Settings.MouseAltMiddle, OptAltMiddleNone, OptAltMiddleZoom, OptAltMiddleRotate, OptAltMiddlePan)
        ShowMouseAction(My.Settings.MouseAltRight, OptAltRightNone, OptAltRightZoom, OptAltRightRotate, OptAltRightPan)
        ShowMouseAction(My.Settings.MouseShiftMiddle, OptShiftMiddleNone, OptShiftMiddleZoom, OptShiftMiddleRotate, OptShiftMiddlePan)
        ShowMouseAction(My.Settings.MouseShiftRight, OptShiftRightNone, OptShiftRightZoom, OptShiftRightRotate, OptShiftRightPan)
        ' The wheel row has only none and zoom buttons. A stored "rotate" or "pan" therefore
        ' leaves both buttons unchecked here.
        ShowMouseAction(My.Settings.MouseWheel, OptWheelNone, OptWheelZoom, Nothing, Nothing)

        'Contour plot
        For Each opt In SpectrumOptions()
            ' Each spectrum button is checked only when its key equals the stored spectrum. If no
            ' key matches, no button is checked, and OK then leaves ColorSpectrum as it was.
            opt.Value.Checked = (display.ColorSpectrum = opt.Key)
        Next
        ' The custom colours are held in CustomColorList while the form is open.
        ' cmdEditCustom_Click may replace them, and only OK hands them back to displayInfo.
        CustomColorList = display.CustomColors
        TrackBar1.Value = Math.Min(Math.Max(display.NumberOfColors, TrackBar1.Minimum), TrackBar1.Maximum)
        lblNumColors.Text = CStr(TrackBar1.Value)
        ' The resolution runs 1, 4, 16, 64, 256, one step of the track bar for each power of 4.
        trkResolution.Value = Math.Min(Math.Max(CInt(Math.Round(Math.Log(display.ContourRes) / Math.Log(4))), trkResolution.Minimum), trkResolution.Maximum)
        ' The beam resolution runs 1, 2, 4, 8, 16, one step for each power of 2.
        TrkMinBeamResolution.Value = Math.Min(Math.Max(CInt(Math.Round(Math.Log(display.MinBeamRes) / Math.Log(2))), TrkMinBeamResolution.Minimum), TrkMinBeamResolution.Maximum)
        ' The label shows the beam resolution itself, not the track bar step. A step of 3 shows
        ' "8".
        LblMinBeamResolution.Text = CStr(2 ^ TrkMinBeamResolution.Value)
        optSmooth.Checked = display.SmoothContours
        OptCenterBanded.Checked = display.LegacyBanded
        ' A display that is neither smooth nor legacy banded shows as the plain banded style.
        optDiscrete.Checked = Not display.SmoothContours And Not display.LegacyBanded
        ' CStr formats the number with the current culture.
        txtFoSMax.Text = CStr(CommonCode.UIState.FoSMax)
        cmdAboveRangeColor.BackColor = My.Settings.OverRangeColor
        cmdBelowRangeColor.BackColor = My.Settings.UnderRangeColor
        cmdNoValueColor.BackColor = My.Settings.NoValueColor

        'Defaults
        txtDefaultModel.Text = My.Settings.DefaultFile

        'Solvers
        txtCcxSolverPath.Text = My.Settings.CCXSolverPath
        txtCcxEditorPath.Text = My.Settings.CCXEditorPath
        optSameFolder.Checked = My.Settings.CCXSameFolder
        ' The same-folder and automatic-folder buttons are always set as opposites from one stored
        ' boolean. The same pattern is used for the other solvers below.
        optAutoFolder.Checked = Not My.Settings.CCXSameFolder
        TxtFemasterSolverPath.Text = My.Settings.FemasterSolverPath
        TxtCodeAsterSolverPath.Text = My.Settings.CodeAsterSolverPath
        TxtCommEditor.Text = My.Settings.CommEditorPath
        OptCodeAsterSameFolder.Checked = My.Settings.CodeAsterSameFolder
        OptCodeAsterAutoFolder.Checked = Not My.Settings.CodeAsterSameFolder
        TxtNastranSolverPath.Text = My.Settings.NastranSolverPath
        TxtBdfEditorPath.Text = My.Settings.BdfEditorPath
        OptNastranSameFolder.Checked = My.Settings.NastranSameFolder
        OptNastranAutoFolder.Checked = Not My.Settings.NastranSameFolder
        TxtRadiossStarterPath.Text = My.Settings.OpenRadiossStarterPath
        TxtRadiossEnginePath.Text = My.Settings.OpenRadiossEnginePath
        TxtRadiossEnvVars.Text = My.Settings.OpenRadiossEnvironmentVariables
        ' The thread count is clamped like the other NumericUpDown values, so an out-of-range
        ' stored count is saved back clamped when OK is clicked.
        NumRadiossThreads.Value = Math.Min(Math.Max(My.Settings.OpenRadiossThreads, NumRadiossThreads.Minimum), NumRadiossThreads.Maximum)
        TxtRadEditorPath.Text = My.Settings.RadEditorPath
        OptRadiossSameFolder.Checked = My.Settings.OpenRadiossSameFolder
        OptRadiossAutoFolder.Checked = Not My.Settings.OpenRadiossSameFolder
        txtGmshPath.Text = My.Settings.GmshPath

        ' CheckedChanged fires only when a value actually changes. These calls make the dependent
        ' controls match even when loading changed nothing.
        UpdateLabsControls()
        UpdateContourControls()
        ' When both flags are set, the contour plot tab wins. With neither set, the tab stays as
        ' the designer left it.
        If showContourPlot Then
            tabOptionGroups.SelectedTab = tabContourPlot
        ElseIf showCalculix Then
            tabOptionGroups.SelectedTab = tabCalculix
        End If
        ' Cleared only after every control holds its loaded value.
        IsInitializing = False
    End Sub

    ''' <summary>
    ''' Everything read in LoadSettings is written back here in the same groups. General values go
    ''' to My.Settings or displayInfo, contour values mostly to displayInfo, and solver paths to
    ''' My.Settings. The redraw flags are raised, the settings are saved, and then the form closes.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        'General
        My.Settings.TimeLineVertical = ChkTimeLineVertical.Checked
        ' NumericUpDown.Value is Decimal, so it is converted back to Integer for the setting.
        My.Settings.MaxNumGraphs = CInt(NumMaxTimelineGraphs.Value)
        My.Settings.ExpandNodeClusters = ChkExpandNodeClusters.Checked
        ' With no item selected the symbol size is left unchanged. Otherwise "125%" becomes 125
        ' once the trailing "%" is trimmed.
        If CboGraphicsSymbolSize.SelectedItem IsNot Nothing Then
            displayInfo.GraphicsSymbolSizePercent = CInt(CStr(CboGraphicsSymbolSize.SelectedItem).TrimEnd("%"c))
        End If
        My.Settings.ShowHiddenModelEdges = ChkHiddenModelEdges.Checked
        My.Settings.CacheGeometry = ChkGeometryCache.Checked
        My.Settings.MaterialsBranch = ChkMaterialsBranch.Checked
        My.Settings.SelectionButtonsInGraphicsArea = ChkSelectButtons.Checked
        My.Settings.NavigationDetail = TrkNavigationDetail.Value
        My.Settings.Labs = chkLabs.Checked
        ' Only optZTop is read, because the two view buttons are opposites.
        displayInfo.ViewZTop = optZTop.Checked
        My.Settings.ModelEdgesThickness = CDbl(numModelEdgesThickness.Value)
        displayInfo.ShowAxes = chkShowOrigin.Checked
        My.Settings.MeshColor = CmdMeshColor.BackColor
        My.Settings.BackgroundColor = CmdBackColor.BackColor
        My.Settings.UndeformedColor = CmdUndeformedColor.BackColor
        My.Settings.BackgroundColorSolution = CmdBackColorPostpro.BackColor

        'View control
        My.Settings.Enable3dx = Chk3dxEnable.Checked
        ' The reverse-zoom flag is True exactly when the zoom-down button is checked.
        My.Settings.ReverseMouseWheelZoom = RdoMouseWheelZoomDown.Checked
        My.Settings.MouseMiddle = ChosenMouseAction(OptMiddleNone, OptMiddleZoom, OptMiddleRotate, OptMiddlePan)
        My.Settings.MouseRight = ChosenMouseAction(OptRightNone, OptRightZoom, OptRightRotate, OptRightPan)
        My.Settings.MouseAltLeft = ChosenMouseAction(OptAltLeftNone, OptAltLeftZoom, OptAltLeftRotate, OptAltLeftPan)
        My.Settings.MouseAltMiddle = ChosenMouseAction(OptAltMiddleNone, OptAltMiddleZoom, OptAltMiddleRotate, OptAltMiddlePan)
        My.Settings.MouseAltRight = ChosenMouseAction(OptAltRightNone, OptAltRightZoom, OptAltRightRotate, OptAltRightPan)
        My.Settings.MouseShiftMiddle = ChosenMouseAction(OptShiftMiddleNone, OptShiftMiddleZoom, OptShiftMiddleRotate, OptShiftMiddlePan)
        My.Settings.MouseShiftRight = ChosenMouseAction(OptShiftRightNone, OptShiftRightZoom, OptShiftRightRotate, OptShiftRightPan)
        ' A wheel row with no checked button, for instance after a stored "pan", is saved as
        ' "none".
        My.Settings.MouseWheel = ChosenMouseAction(OptWheelNone, OptWheelZoom, Nothing, Nothing)

        'Contour plot
        For Each opt In SpectrumOptions()
            ' Only a checked button changes ColorSpectrum, so with none checked the previous
            ' spectrum stays.
            If opt.Value.Checked Then displayInfo.ColorSpectrum = opt.Key
        Next
        displayInfo.CustomColors = CustomColorList
        displayInfo.NumberOfColors = TrackBar1.Value
        ' This is the inverse of the logarithm used when loading. Step 2 gives 4^2 = 16. A stored
        ' 20 loads as step round(2.16) = 2 and is therefore saved back as 16.
        displayInfo.ContourRes = CInt(4 ^ trkResolution.Value)
        ' Step 3 gives 2^3 = 8 for the minimum beam resolution.
        displayInfo.MinBeamRes = CInt(2 ^ TrkMinBeamResolution.Value)
        ' The contour style is set through the Set methods rather than by writing SmoothContours
        ' and LegacyBanded directly. The plain banded style is the fallback when neither smooth
        ' nor centre banded is chosen.
        If optSmooth.Checked Then
            displayInfo.SetSmoothContours()
        ElseIf OptCenterBanded.Checked Then
            displayInfo.SetLegacyBandedContours()
        Else
            displayInfo.SetBandedContours()
        End If
        CommonCode.UIState.FoSMax = CommonUtilities.ValDbl(txtFoSMax.Text)
        My.Settings.OverRangeColor = cmdAboveRangeColor.BackColor
        My.Settings.UnderRangeColor = cmdBelowRangeColor.BackColor
        My.Settings.NoValueColor = cmdNoValueColor.BackColor

        'Defaults
        My.Settings.DefaultFile = txtDefaultModel.Text

        'Solvers
        My.Settings.CCXSolverPath = txtCcxSolverPath.Text
        My.Settings.CCXEditorPath = txtCcxEditorPath.Text
        My.Settings.CCXSameFolder = optSameFolder.Checked
        My.Settings.FemasterSolverPath = TxtFemasterSolverPath.Text
        My.Settings.CodeAsterSolverPath = TxtCodeAsterSolverPath.Text
        My.Settings.CommEditorPath = TxtCommEditor.Text
        My.Settings.CodeAsterSameFolder = OptCodeAsterSameFolder.Checked
        My.Settings.NastranSolverPath = TxtNastranSolverPath.Text
        My.Settings.BdfEditorPath = TxtBdfEditorPath.Text
        My.Settings.NastranSameFolder = OptNastranSameFolder.Checked
        My.Settings.OpenRadiossStarterPath = TxtRadiossStarterPath.Text
        My.Settings.OpenRadiossEnginePath = TxtRadiossEnginePath.Text
        My.Settings.OpenRadiossEnvironmentVariables = TxtRadiossEnvVars.Text
        My.Settings.OpenRadiossThreads = CInt(NumRadiossThreads.Value)
        My.Settings.RadEditorPath = TxtRadEditorPath.Text
        My.Settings.OpenRadiossSameFolder = OptRadiossSameFolder.Checked
        My.Settings.GmshPath = txtGmshPath.Text

        ' Colours and symbol sizes are read when the graphics are built, so everything is redrawn.
        displayInfo.ViewChanges.HeavyGraphics = True
        displayInfo.ViewChanges.Controls = True
        CommonCode.UIState.ViewChanges.Controls = True
        ' Save persists only My.Settings. The values written into displayInfo live in the
        ' ViewSettings object the caller passed in.
        My.Settings.Save()

        ' DialogResult is set before Close, so the caller's ShowDialog returns OK.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' The spectrum option buttons by their ColorScale.Spectrum value.
    ''' </summary>
    Private Function SpectrumOptions() As Dictionary(Of Integer, RadioButton)
        ' A new dictionary is built on every call. It maps each ColorScale.Spectrum value to its
        ' option button and is used in both directions, by LoadSettings and by OK.
        Return New Dictionary(Of Integer, RadioButton) From {
            {ColorScale.Spectrum.Rainbow, optRainbow},
            {ColorScale.Spectrum.Temperature, optTemperature},
            {ColorScale.Spectrum.RedBlue, optRedBlue},
            {ColorScale.Spectrum.GreyScale, optGreyScale},
            {ColorScale.Spectrum.Custom, optCustom},
            {ColorScale.Spectrum.Magma, OptMagma},
            {ColorScale.Spectrum.Inferno, OptInferno},
            {ColorScale.Spectrum.Plasma, OptPlasma},
            {ColorScale.Spectrum.Viridis, OptViridis},
            {ColorScale.Spectrum.Turbo, OptTurbo}}
    End Function

    ''' <summary>
    ''' Checks the option button of action; an action the row has no button for checks none.
    ''' </summary>
    Private Shared Sub ShowMouseAction(action As String, optNone As RadioButton, optZoom As RadioButton, optRotate As RadioButton, optPan As RadioButton)
        ' The array positions match the order of MouseActions, so index i pairs a button with the
        ' action string MouseActions(i).
        Dim options() As RadioButton = {optNone, optZoom, optRotate, optPan}
        For i = 0 To options.Length - 1
            ' Every present button is assigned, so earlier checks are cleared as well. Missing
            ' buttons, such as rotate and pan on the wheel row, are skipped.
            If options(i) IsNot Nothing Then options(i).Checked = (action = MouseActions(i))
        Next
    End Sub

    Private Shared Function ChosenMouseAction(optNone As RadioButton, optZoom As RadioButton, optRotate As RadioButton, optPan As RadioButton) As String
        Dim options() As RadioButton = {optNone, optZoom, optRotate, optPan}
        For i = 0 To options.Length - 1
            ' The first checked button found decides the action.
            If options(i) IsNot Nothing AndAlso options(i).Checked Then Return MouseActions(i)
        Next
        ' With no button checked the action falls back to "none", MouseActions(0).
        Return MouseActions(0)
    End Function

    ''' <summary>
    ''' The FEMaster solver is a Labs option, so its path is offered only with Labs on.
    ''' </summary>
    Private Sub UpdateLabsControls()
        ' The label, the text box and the browse button of that one solver path follow the Labs
        ' check box together.
        Label21.Visible = chkLabs.Checked
        TxtFemasterSolverPath.Visible = chkLabs.Checked
        CmdFemasterBrowseSolver.Visible = chkLabs.Checked
    End Sub

    ''' <summary>
    ''' A gradient has no bands, so the number of colours applies to the banded styles only.
    ''' </summary>
    Private Sub UpdateContourControls()
        ' The number-of-colours controls are disabled only for the smooth style.
        TrackBar1.Enabled = Not optSmooth.Checked
        lblNumColors.Enabled = Not optSmooth.Checked
        Label1.Enabled = Not optSmooth.Checked
        ' The warning label appears only at the highest resolution step.
        lblSlow.Visible = (trkResolution.Value = trkResolution.Maximum)
    End Sub

    Private Sub chkLabs_CheckedChanged(sender As Object, e As EventArgs) Handles chkLabs.CheckedChanged
        ' Runs again on every change of the Labs box, not only when the options are loaded.
        UpdateLabsControls()
    End Sub

    Private Sub optDiscrete_CheckedChanged(sender As Object, e As EventArgs) Handles optDiscrete.CheckedChanged
        ' All three contour style buttons route to the same update, so the controls follow
        ' whichever style becomes checked.
        UpdateContourControls()
    End Sub

    Private Sub optSmooth_CheckedChanged(sender As Object, e As EventArgs) Handles optSmooth.CheckedChanged
        UpdateContourControls()
    End Sub

    Private Sub OptCenterBanded_CheckedChanged(sender As Object, e As EventArgs) Handles OptCenterBanded.CheckedChanged
        UpdateContourControls()
    End Sub

    Private Sub TrackBar1_Scroll(sender As Object, e As EventArgs) Handles TrackBar1.Scroll
        ' The label follows the track bar while it is dragged. The value itself is only stored on
        ' OK.
        lblNumColors.Text = CStr(TrackBar1.Value)
    End Sub

    Private Sub trkResolution_Scroll(sender As Object, e As EventArgs) Handles trkResolution.Scroll
        UpdateContourControls()
    End Sub

    Private Sub TrkMinBeamResolution_Scroll(sender As Object, e As EventArgs) Handles TrkMinBeamResolution.Scroll
        ' Uses the same 2 ^ step formula as LoadSettings, so the label always shows the resolution
        ' that OK would save.
        LblMinBeamResolution.Text = CStr(2 ^ TrkMinBeamResolution.Value)
    End Sub

    ''' <summary>
    ''' Lets the user pick a colour for button, starting from its present colour. The colour is
    ''' kept on the button until OK writes it.
    ''' </summary>
    Private Sub PickColor(button As Button)
        ' The dialog opens on the button's current colour. If it is cancelled, the button keeps
        ' that colour.
        CommonDialog1Color.Color = button.BackColor
        If CommonDialog1Color.ShowDialog() = DialogResult.OK Then
            ' The chosen colour only changes the button, which acts as the holding place until OK
            ' copies it into My.Settings.
            button.BackColor = CommonDialog1Color.Color
        End If
    End Sub

    ''' <summary>
    ''' All seven colour buttons share PickColor. Each passes itself, so the picked colour lands on
    ''' the button that was clicked.
    ''' </summary>
    Private Sub CmdMeshColor_Click(sender As Object, e As EventArgs) Handles CmdMeshColor.Click
        PickColor(CmdMeshColor)
    End Sub

    Private Sub CmdBackColor_Click(sender As Object, e As EventArgs) Handles CmdBackColor.Click
        PickColor(CmdBackColor)
    End Sub

    Private Sub CmdUndeformedColor_Click(sender As Object, e As EventArgs) Handles CmdUndeformedColor.Click
        PickColor(CmdUndeformedColor)
    End Sub

    Private Sub CmdBackColorPostpro_Click(sender As Object, e As EventArgs) Handles CmdBackColorPostpro.Click
        PickColor(CmdBackColorPostpro)
    End Sub

    Private Sub cmdAboveRangeColor_Click(sender As Object, e As EventArgs) Handles cmdAboveRangeColor.Click
        PickColor(cmdAboveRangeColor)
    End Sub

    Private Sub cmdBelowRangeColor_Click(sender As Object, e As EventArgs) Handles cmdBelowRangeColor.Click
        PickColor(cmdBelowRangeColor)
    End Sub

    Private Sub cmdNoValueColor_Click(sender As Object, e As EventArgs) Handles cmdNoValueColor.Click
        PickColor(cmdNoValueColor)
    End Sub

    ''' <summary>
    ''' The custom spectrum is edited as text, one colour per line from the minimum to the
    ''' maximum, in the HTML notation the colour list stores (e.g. #FF8000 or Red).
    ''' </summary>
    Private Sub cmdEditCustom_Click(sender As Object, e As EventArgs) Handles cmdEditCustom.Click
        ' The current colours are turned into text lines using each colour's StringValue. A list
        ' that is Nothing gives an empty editor.
        Dim lines As New List(Of String)
        If CustomColorList IsNot Nothing Then
            For Each c In CustomColorList
                lines.Add(c.StringValue)
            Next
        End If
        Dim editor As New frmTextEditor
        editor.SetupForm("Custom colors", "One color per line, from the minimum to the maximum, e.g. #FF8000 or Red.", String.Join(vbCrLf, lines), Nothing, False)
        If editor.ShowDialog(Me) = DialogResult.OK Then
            Dim newList As New ColorList
            ' Blank lines are skipped. Every other line must parse with ColorTranslator.FromHtml,
            ' which throws on text it cannot read.
            For Each line In editor.txtText.Lines
                If line.Trim() <> "" Then
                    Try
                        newList.Add(ColorTranslator.FromHtml(line.Trim()))
                    Catch ex As Exception
                        MsgBox("Not a color: " & line.Trim(), MsgBoxStyle.Exclamation)
                        ' The first unreadable line ends the whole edit, so CustomColorList and
                        ' the spectrum choice stay as they were.
                        Exit Sub
                    End Try
                End If
            Next
            ' The new list replaces the old one only after every line has parsed. The custom
            ' spectrum is then selected, since its colours were just edited.
            CustomColorList = newList
            optCustom.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the open dialog for an executable or file and puts the chosen path into target.
    ''' </summary>
    Private Sub BrowseFile(target As TextBox, filter As String)
        ' FilterIndex 1 selects the first description/pattern pair of the filter string.
        OpenFileDialog1.Filter = filter
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.Multiselect = False
        ' Starting from the current text lets the dialog open at the existing path. Cancelling
        ' leaves the text box unchanged.
        OpenFileDialog1.FileName = target.Text
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            target.Text = OpenFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' The filter pairs are separated by "|". The "*" pattern in the first pair also lists files
    ''' without an extension.
    ''' </summary>
    Private Const ProgramFilter As String = "Programs|*.exe;*.bat;*.cmd;*|All Files|*.*"

    Private Sub cmdCcxBrowseSolver_Click(sender As Object, e As EventArgs) Handles cmdCcxBrowseSolver.Click
        ' Every browse button shares BrowseFile and differs only in the text box it fills and the
        ' filter it uses.
        BrowseFile(txtCcxSolverPath, ProgramFilter)
    End Sub

    Private Sub cmdCcxBrowseEditor_Click(sender As Object, e As EventArgs) Handles cmdCcxBrowseEditor.Click
        BrowseFile(txtCcxEditorPath, ProgramFilter)
    End Sub

    Private Sub CmdFemasterBrowseSolver_Click(sender As Object, e As EventArgs) Handles CmdFemasterBrowseSolver.Click
        BrowseFile(TxtFemasterSolverPath, ProgramFilter)
    End Sub

    Private Sub CmdCodeAsterBrowseSolver_Click(sender As Object, e As EventArgs) Handles CmdCodeAsterBrowseSolver.Click
        BrowseFile(TxtCodeAsterSolverPath, ProgramFilter)
    End Sub

    Private Sub CmdCodeAsterBrowseEditor_Click(sender As Object, e As EventArgs) Handles CmdCodeAsterBrowseEditor.Click
        BrowseFile(TxtCommEditor, ProgramFilter)
    End Sub

    Private Sub CmdNastranBrowseSolver_Click(sender As Object, e As EventArgs) Handles CmdNastranBrowseSolver.Click
        BrowseFile(TxtNastranSolverPath, ProgramFilter)
    End Sub

    Private Sub CmdNastranBrowseEditor_Click(sender As Object, e As EventArgs) Handles CmdNastranBrowseEditor.Click
        BrowseFile(TxtBdfEditorPath, ProgramFilter)
    End Sub

    Private Sub CmdRadBrowseEditor_Click(sender As Object, e As EventArgs) Handles CmdRadBrowseEditor.Click
        BrowseFile(TxtRadEditorPath, ProgramFilter)
    End Sub

    Private Sub cmdGmshBrowseProgram_Click(sender As Object, e As EventArgs) Handles cmdGmshBrowseProgram.Click
        BrowseFile(txtGmshPath, ProgramFilter)
    End Sub

    Private Sub cmdBrowserDefaultModel_Click(sender As Object, e As EventArgs) Handles cmdBrowserDefaultModel.Click
        ' The default model uses its own filter for .liml files instead of the program filter.
        BrowseFile(txtDefaultModel, "Bridador Files|*.liml|All Files|*.*")
    End Sub

    ''' <summary>
    ''' Fills in the starter, the engine and the environment variables from the folders of an
    ''' OpenRadioss installation: exec holds the programs, hm_cfg_files the configuration files
    ''' and extlib/h3d the H3D output library.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The Using block disposes of the folder dialog once the fields are filled or the dialog
        ' is cancelled.
        Using folderDialog As New FolderBrowserDialog
            folderDialog.Description = "OpenRadioss root directory"
            If folderDialog.ShowDialog() = DialogResult.OK Then
                Dim root = folderDialog.SelectedPath
                ' Win32NT selects the Windows file names; any other platform gets the linux64_gf
                ' suffix and the linux64 library folder. For a root folder R on Windows, the
                ' starter becomes R\exec\starter_win64.exe.
                Dim windows = Environment.OSVersion.Platform = PlatformID.Win32NT
                Dim suffix = If(windows, "win64.exe", "linux64_gf")
                TxtRadiossStarterPath.Text = IO.Path.Combine(root, "exec", "starter_" & suffix)
                TxtRadiossEnginePath.Text = IO.Path.Combine(root, "exec", "engine_" & suffix)
                ' Three NAME=value lines are written, separated by CR LF, into the environment
                ' variables box.
                TxtRadiossEnvVars.Text = "RAD_CFG_PATH=" & IO.Path.Combine(root, "hm_cfg_files") & vbCrLf &
                    "RAD_H3D_PATH=" & IO.Path.Combine(root, "extlib", "h3d", "lib", If(windows, "win64", "linux64")) & vbCrLf &
                    "KMP_STACKSIZE=400m"
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Forgets the linked Renvonix directory, so the link is asked for again.
    ''' </summary>
    Private Sub CmdClearDllPath_Click(sender As Object, e As EventArgs) Handles CmdClearDllPath.Click
        ' The setting changes in memory at once, regardless of OK or Cancel. It is written to disk
        ' when My.Settings is next saved, for example by OK.
        My.Settings.RenvonixDirectory = ""
    End Sub

    Private Sub CmdLinkRenvonix_Click(sender As Object, e As EventArgs) Handles CmdLinkRenvonix.Click
        ' The link dialog is shown modally, owned by the options form.
        Dim FrmRenvonix As New FrmLinkRenvonix
        FrmRenvonix.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' The default meshing parameters of new CAD parts, edited in the CAD mesher dialog and kept
    ''' in the settings when it is closed with OK.
    ''' </summary>
    Private Sub BtnDefaultMeshingParameters_Click(sender As Object, e As EventArgs) Handles BtnDefaultMeshingParameters.Click
        Dim mesher As New frmCADmesher
        ' The dialog starts from the current user defaults, in CAD mode.
        mesher.SetValues(frmCADmesher.MesherMode.Cad, GeometryCad.UserDefaultParameters, Nothing)
        mesher.Text = "Default meshing parameters"
        If mesher.ShowDialog(Me) = DialogResult.OK Then
            ' The new defaults are stored as soon as the mesher dialog returns OK, even if the
            ' options form is later cancelled.
            GeometryCad.UserDefaultParameters = mesher.GetValues()
        End If
    End Sub

    Private Sub LinkCcx_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkCcx.LinkClicked
        ' Process.Start receives the label's own displayed text, so the target is whatever text
        ' the label shows. The other link handlers below work the same way.
        Process.Start(LinkCcx.Text)
    End Sub

    Private Sub LinkCodeAster_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkCodeAster.LinkClicked
        Process.Start(LinkCodeAster.Text)
    End Sub

    Private Sub LinkGmsh_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkGmsh.LinkClicked
        Process.Start(LinkGmsh.Text)
    End Sub

    Private Sub LinkMystran_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkMystran.LinkClicked
        Process.Start(LinkMystran.Text)
    End Sub

    Private Sub LinkRadioss_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkRadioss.LinkClicked
        Process.Start(LinkRadioss.Text)
    End Sub

End Class
