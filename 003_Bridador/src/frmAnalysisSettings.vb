' Lets the user edit the analysis settings of the modeler model: the solver, the analysis type,
' the number of modes, the time stepping and output times, the convergence tolerance, the eigen
' shift and modal response. LoadValues copies the model into the controls and must run before the
' form is used, because it creates the unit value editors that the handlers read. The solver and
' type choices are held in TentativeSolver and TentativeAnalysisType. After each change,
' SetEnabledNess asks GlobalPropertyValidity which settings apply and enables or disables controls
' to match. cmdOk_Click writes everything back to ModelData and sets ViewChanges.Manager.
Option Strict On
Option Explicit On

Friend Class frmAnalysisSettings
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Handlers that check this flag return early, so setting controls in LoadValues does not
	''' update tentative state or enablement.
	''' </summary>
	Private IsInitializing As Boolean 'set this to true when initializing the form.
	Private SettingDefaultCriteria As Boolean
	
	''' <summary>
	''' Checks against the tentative type and solver rather than the saved model, so the form shows
	''' the effect of a choice before OK is pressed.
	''' </summary>
	Private Function Useful(ByVal TheProperty As PropID) As Boolean
		Useful = GlobalPropertyValidity.Useful(TheProperty, TentativeAnalysisType, TentativeSolver)
	End Function
	
	''' <summary>
	''' Rebuilds every enabled state from the tentative choices. Analysis types that don't apply are
	''' only greyed, not disabled, so they can still be selected. Later steps read states set by
	''' earlier ones, so the order matters.
	''' </summary>
	Private Sub SetEnabledNess()
        Dim Itm As ListViewItem
        For Each Itm In Me.lstTypes.Items
            ' The Tag holds the type code string that AddItem stored, and it is turned back into
            ' an AnalysisTypeType here.
            If AnalysisTypeValidity.Useful(TentativeSolver, ModelData.AnalysisTypeByCode(CStr(Itm.Tag))) Then
                Itm.ForeColor = System.Drawing.SystemColors.WindowText
            Else
                Itm.ForeColor = System.Drawing.Color.LightGray
            End If
        Next Itm

        Me.Label2.Enabled = Useful(PropID.NumberOfModes)
		Me.txtModes.Enabled = Useful(PropID.NumberOfModes)
		Me.txtNumModesCyclic.Enabled = Useful(PropID.NumberOfModes)
		' Runs the modal-response rule after the generic enabling, so for DynResp2D and DynResp3D
		' the mode fields follow the checkbox instead.
		chkModalResponse_CheckedChanged(Nothing, Nothing)
		
		Dim timerequired As Boolean = GlobalPropertyValidity.Required(PropID.TimePeriod, TentativeAnalysisType, TentativeSolver)

		' The time-dependence checkbox is offered only for Nonlinear3D when a time period is
		' optional; when the period is required, the box is forced on below.
		Me.Label5.Enabled = (TentativeAnalysisType = AnalysisTypeType.Nonlinear3D) And Not timerequired
		Me.chkTimeDependence.Enabled = TentativeAnalysisType = AnalysisTypeType.Nonlinear3D And Not timerequired
		If TentativeAnalysisType = AnalysisTypeType.Nonlinear3D And timerequired Then
			Me.chkTimeDependence.Checked = True
		End If
		' For example, with Nonlinear3D, an optional period and the box unchecked, the box is
		' enabled but unchecked, so the whole group is disabled.
		grpTimeSettings.Enabled = Useful(PropID.TimePeriod) And (Not Me.chkTimeDependence.Enabled Or Me.chkTimeDependence.Checked)

		Me.Label1.Enabled = Useful(PropID.TimePeriod)
		Me.TimePeriodControl.Enabled = Useful(PropID.TimePeriod)
		
		Me.lblDRTimestep.Enabled = Useful(PropID.TimeStep)
        Me.TimeStepSizeControl.Enabled = Useful(PropID.TimeStep)
        ' Must run before the next lines, because they read the enabled state of
        ' chkAutomaticIncrementation that it sets.
        SetAutomaticIncrementationEnabledness()

        RdoEveryN.Enabled = Useful(PropID.KeepEveryNthTimeStep)

		' A box that is checked but disabled counts as off.
		Dim asi As Boolean = Me.chkAutomaticIncrementation.Checked And Me.chkAutomaticIncrementation.Enabled
		
		' Overrides the panel state set by SetAutomaticIncrementationEnabledness and adds the
		' MaxAndMinTimeStep check.
		Me.pnlMaxMinTime.Enabled = (asi) And Useful(PropID.MaxAndMinTimeStep)

        RdoRegular.Enabled = (asi) And Useful(PropID.RegularTimePoints)
        RdoList.Enabled = (asi) And Useful(PropID.MAX)

		
		Me.lblFTOL.Enabled = Useful(PropID.ConvergenceTolerance)
		Me.txtConvergenceTolerance.Enabled = Useful(PropID.ConvergenceTolerance)
		
		Me.lblShift.Enabled = Useful(PropID.EigenShiftPoint)
		Me.txtShift.Enabled = Useful(PropID.EigenShiftPoint)
		
		Me.lblDynRespAlg.Enabled = Useful(PropID.ModalResponse)
		Me.chkModalResponse.Enabled = Useful(PropID.ModalResponse)
		
		' These handlers return at once while IsInitializing is set. RdoTimePoints_CheckedChanged
		' has no such check and depends on the radio Enabled states set above.
		chkAutoMin_CheckedChanged(Nothing, Nothing)
		chkAutoMax_CheckedChanged(Nothing, Nothing)
		RdoTimePoints_CheckedChanged(Nothing, Nothing)
		
	End Sub

    ''' <summary>
    ''' Multiplies each column width by the horizontal factor. For example, 120 at 1.25 gives 150,
    ''' and CInt rounds fractions.
    ''' </summary>
    Private Sub ScaleListViewColumns(ByVal listview As ListView, ByVal factor As SizeF)
        Dim column As ColumnHeader

        For Each column In listview.Columns
            column.Width = CInt(column.Width * factor.Width)
        Next
    End Sub

    ''' <summary>
    ''' Scales the list columns in the same pass in which the form scales its controls.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As System.Drawing.SizeF, _
    specified As BoundsSpecified)

        MyBase.ScaleControl(factor, specified)
        ScaleListViewColumns(lstTypes, factor)
    End Sub

    Public Sub LoadValues()

		Dim md As ModelData = CommonCode.Project.ModelerModel
		
		IsInitializing = True
		
		' Setting the solver radios below does not change TentativeSolver, because
		' rdoSolver_CheckedChanged returns while initializing.
		TentativeSolver = md.Solver
		Select Case md.Solver
			Case SolverType.Internal
				Me.rdoNative.Checked = True
			Case SolverType.CCX
				Me.rdoCCX.Checked = True
            Case SolverType.Radioss
                Me.RdoRadioss.Checked = True
            Case SolverType.Mystran
                Me.RdoNastran.Checked = True
            Case SolverType.CodeAster
                Me.RdoCodeAster.Checked = True
        End Select
        Me.RdoFemaster.Checked = md.Femaster
        ' The Femaster option stays visible when the model already uses it, even if the UI state
        ' has it turned off.
        Me.RdoFemaster.Visible = CommonCode.UIState.FemasterEnabled Or md.Femaster
        ' Must be set before the AddItem calls, because AddItem preselects the item that matches
        ' it.
        TentativeAnalysisType = md.AnalysisType
		
		Me.lstTypes.Items.Clear()
		
		AddItem(AnalysisTypeType.MinCode)
        AddItem(AnalysisTypeType.StaticAxi)
        AddItem(AnalysisTypeType.Static3D)
        AddItem(AnalysisTypeType.Nonlinear3D)
		AddItem(AnalysisTypeType.Eigen3D)
		AddItem(AnalysisTypeType.DynResp2D)
		AddItem(AnalysisTypeType.DynRespAxi)
        AddItem(AnalysisTypeType.DynResp3D)
        AddItem(AnalysisTypeType.NonlinearDynResp3D)
        AddItem(AnalysisTypeType.Buckling3D)
		AddItem(AnalysisTypeType.ThermalSteady3D)
		AddItem(AnalysisTypeType.ThermalTransient3D)
        AddItem(AnalysisTypeType.DCCurrent3D)
		AddItem(AnalysisTypeType.HelmholtzAcoustic2D)
		AddItem(AnalysisTypeType.HelmholtzAcoustic3D)
		
		' MaxCode is listed only when the model already has it, so it cannot be picked as a new
		' choice.
		If md.AnalysisType = AnalysisTypeType.MaxCode Then
			AddItem(AnalysisTypeType.MaxCode)
		End If
		
		txtModes.Text = CStr(md.NumberOfModes)
		' Called directly so the cyclic mode count is refreshed even if the text did not change.
		txtModes_TextChanged(Nothing, Nothing)

        chkTimeDependence.Checked = md.TimeStepSettings.HasTimePeriod And (md.AnalysisType = AnalysisTypeType.Nonlinear3D)

        ' Each editor follows the same pattern: remove the old one, build a new one from the model
        ' value, then add it at the placeholder text box's location and tab index. Reloading
        ' therefore replaces editors instead of stacking them.
        grpTimeSettings.Controls.Remove(TimePeriodControl)
        TimePeriodControl = md.TimeStepSettings.TimePeriodWithUnit.GetEditControl(True)
        grpTimeSettings.Controls.Add(TimePeriodControl)
        TimePeriodControl.Location = txtTimePeriod.Location
        TimePeriodControl.TabIndex = txtTimePeriod.TabIndex

        grpTimeSettings.Controls.Remove(TimeStepSizeControl)
        TimeStepSizeControl = md.TimeStepSettings.RequestedTimeStepSize.GetEditControl(True)
        grpTimeSettings.Controls.Add(TimeStepSizeControl)
        TimeStepSizeControl.Location = txtDRTimestep.Location
        TimeStepSizeControl.TabIndex = txtDRTimestep.TabIndex

        chkAutomaticIncrementation.Checked = md.TimeStepSettings.AutomaticIncrementation

        pnlMaxMinTime.Controls.Remove(MinTimeControl)
        ' A missing minimum step means automatic. A blank time value still gives an editor to
        ' show, which chkAutoMin_CheckedChanged disables.
        If md.TimeStepSettings.MinTimeStep Is Nothing Then
            chkAutoMin.Checked = True
            MinTimeControl = New ValueWithUnit(QuantityType.Time).GetEditControl(True)
        Else
            chkAutoMin.Checked = False
            MinTimeControl = md.TimeStepSettings.MinTimeStep.GetEditControl(True)
        End If
        pnlMaxMinTime.Controls.Add(MinTimeControl)
        MinTimeControl.Location = txtTimeMin.Location
        MinTimeControl.TabIndex = txtTimeMin.TabIndex

        pnlMaxMinTime.Controls.Remove(MaxTimeControl)
        If md.TimeStepSettings.MaxTimeStep Is Nothing Then
            chkAutoMax.Checked = True
            MaxTimeControl = New ValueWithUnit(QuantityType.Time).GetEditControl(True)
        Else
            chkAutoMax.Checked = False
            MaxTimeControl = md.TimeStepSettings.MaxTimeStep.GetEditControl(True)
        End If
        pnlMaxMinTime.Controls.Add(MaxTimeControl)
        MaxTimeControl.Location = txtTimeMax.Location
        MaxTimeControl.TabIndex = txtTimeMax.TabIndex

        txtFrequency.Text = CStr(md.TimeStepSettings.KeepEveryNthTimeStep)

        grpTimeSettings.Controls.Remove(RegularStartControl)
        RegularStartControl = md.TimeStepSettings.RegularTimePointsStart.GetEditControl(True)
        grpTimeSettings.Controls.Add(RegularStartControl)
        RegularStartControl.Location = TxtRegularFrom.Location
        RegularStartControl.TabIndex = TxtRegularFrom.TabIndex

        grpTimeSettings.Controls.Remove(RegularIncrementControl)
        RegularIncrementControl = md.TimeStepSettings.RegularTimePointsIncrement.GetEditControl(True)
        grpTimeSettings.Controls.Add(RegularIncrementControl)
        RegularIncrementControl.Location = TxtRegularIncrement.Location
        RegularIncrementControl.TabIndex = TxtRegularIncrement.TabIndex

        grpTimeSettings.Controls.Remove(ControlListTimePointsUnit)
        ControlListTimePointsUnit = md.TimeStepSettings.ListTimePointsUnit.UIEditControl()
        grpTimeSettings.Controls.Add(ControlListTimePointsUnit)
        ' The unit chooser is placed relative to TxtList using the offset between MaxTimeControl's
        ' text box and its unit chooser, so MaxTimeControl must already be built.
        ControlListTimePointsUnit.Top = TxtList.Top + (Me.MaxTimeControl.UnitChooser.Top - Me.MaxTimeControl.txtValue.Top)
        ControlListTimePointsUnit.Left = TxtList.Left + (Me.MaxTimeControl.UnitChooser.Left - Me.MaxTimeControl.txtValue.Left)
        ControlListTimePointsUnit.Width = MaxTimeControl.UnitChooser.Width

        ' Joined with commas so cmdOk_Click can split the text on commas again.
        TxtList.Text = String.Join(", ", md.TimeStepSettings.ListTimePointsUser)

        Select Case md.TimeStepSettings.OutputTimes
            Case TimeStepSettingsClass.OutputTimesType.EveryN
                RdoEveryN.Checked = True
            Case TimeStepSettingsClass.OutputTimesType.Regular
                RdoRegular.Checked = True
            Case TimeStepSettingsClass.OutputTimesType.List
                RdoList.Checked = True
        End Select
       
		' A default tolerance is shown as 0, and on OK that 0 is written back through ValDbl.
		If md.IsToleranceDefault() Then
			txtConvergenceTolerance.Text = CStr(0)
		Else
			txtConvergenceTolerance.Text = CStr(md.ConvergenceTolerance)
		End If
        txtShift.Text = CStr(md.EigenShiftPoint)
        chkModalResponse.Checked = md.ModalResponse

        ' Cleared before SetEnabledNess so the handler calls inside it take effect. The
        ' time-dependence handler is then run once, because its events during loading were
        ' ignored.
        IsInitializing = False
		SetEnabledNess()
		chkTimeDependence_CheckedChanged(Nothing, Nothing)
		
		
	End Sub
	
	
    Private Sub ChkIncompatibleHex8_CheckedChanged(sender As Object, e As EventArgs)
        If Not IsInitializing Then
            SetEnabledNess()
        End If
    End Sub

    ''' <summary>
    ''' Copies the tentative choices and control values into the model. Text fields are parsed with
    ''' ValInt or ValDbl, and only the nth-step count is range-checked.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

		Dim md As ModelData = CommonCode.Project.ModelerModel
		
        md.AnalysisType = TentativeAnalysisType
		md.Solver = TentativeSolver
		
        md.Femaster = Me.RdoFemaster.Checked
 
        md.NumberOfModes = CommonUtilities.ValInt(txtModes.Text)

        md.TimeStepSettings.TimePeriodWithUnit.UpdateFromControl(TimePeriodControl, True)
        md.TimeStepSettings.RequestedTimeStepSize.UpdateFromControl(TimeStepSizeControl, True)
        md.TimeStepSettings.AutomaticIncrementation = chkAutomaticIncrementation.Checked
        ' A checked auto box stores Nothing, the same rule LoadValues uses to check it again.
        If chkAutoMin.Checked Then
            md.TimeStepSettings.MinTimeStep = Nothing
        Else
            md.TimeStepSettings.MinTimeStep = New ValueWithUnit(QuantityType.Time)
            md.TimeStepSettings.MinTimeStep.UpdateFromControl(MinTimeControl, True)
        End If
        If chkAutoMax.Checked Then
            md.TimeStepSettings.MaxTimeStep = Nothing
        Else
            md.TimeStepSettings.MaxTimeStep = New ValueWithUnit(QuantityType.Time)
            md.TimeStepSettings.MaxTimeStep.UpdateFromControl(MaxTimeControl, True)
        End If
        If RdoEveryN.Checked Then
            md.TimeStepSettings.OutputTimes = TimeStepSettingsClass.OutputTimesType.EveryN
        ElseIf RdoRegular.Checked Then
            md.TimeStepSettings.OutputTimes = TimeStepSettingsClass.OutputTimesType.Regular
        ElseIf RdoList.Checked Then
            md.TimeStepSettings.OutputTimes = TimeStepSettingsClass.OutputTimesType.List
        End If

        ' A count of 0 or less is stored as 1.
        md.TimeStepSettings.KeepEveryNthTimeStep = Math.Max(CommonUtilities.ValInt(txtFrequency.Text), 1)  'max(val_int, 1)

        md.TimeStepSettings.RegularTimePointsStart.UpdateFromControl(RegularStartControl, True)
        md.TimeStepSettings.RegularTimePointsIncrement.UpdateFromControl(RegularIncrementControl, True)

        Dim ltps As New List(Of Double)
        ' RemoveEmptyEntries drops empty pieces and the trim check drops blank ones. For example,
        ' "1, 2,, ,3" gives 1, 2 and 3.
        Dim values As String() = TxtList.Text.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
        For Each v As String In values
            If v.Trim().Length > 0 Then
                ltps.Add(CommonUtilities.ValDbl(v))
            End If
        Next
        md.TimeStepSettings.ListTimePointsUser = ltps
        md.TimeStepSettings.ListTimePointsUnit = ControlListTimePointsUnit.GetUnit()

        md.ConvergenceTolerance = CommonUtilities.ValDbl(txtConvergenceTolerance.Text)
        md.EigenShiftPoint = CommonUtilities.ValDbl(txtShift.Text)
        md.ModalResponse = chkModalResponse.Checked

        md.ViewChanges.Manager = True

    End Sub

    ''' <summary>
    ''' These fields hold the user's solver and type choices until OK, and the editors created in
    ''' LoadValues that replace the designer text boxes.
    ''' </summary>
    Private TentativeAnalysisType As AnalysisTypeType
    Private TentativeSolver As SolverType
    Private TimeStepSizeControl As ValueEditor
    Private TimePeriodControl As ValueEditor
    Private MinTimeControl As ValueEditor
    Private MaxTimeControl As ValueEditor
    Private RegularStartControl As ValueEditor
    Private RegularIncrementControl As ValueEditor
    Private ControlListTimePointsUnit As UnitChooserControl


    ''' <summary>
    ''' The text shows the type name, and the Tag stores its code string, which
    ''' lstTypes_SelectedIndexChanged and SetEnabledNess turn back into a type.
    ''' </summary>
    Private Sub AddItem(ByVal Antyp As AnalysisTypeType)
		
		Dim newitem As New ListViewItem(ModelData.AnalysisTypeName(Antyp))
		
		newitem.Tag = ModelData.AnalysisTypeCode(Antyp)
		If Antyp = TentativeAnalysisType Then
			' This selection happens while IsInitializing is set, so it does not fire a tentative
			' change.
			newitem.Selected = True
		End If
		
        lstTypes.Items.Add(newitem)
	End Sub
	
	Private Sub lstTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTypes.SelectedIndexChanged
        If IsInitializing Then
            Return
        End If

        ' Selection can become empty, for example when the user clicks empty space; the previous
        ' tentative type is then kept.
        If Me.lstTypes.SelectedItems.Count < 1 Then
			Exit Sub
		End If
        TentativeAnalysisType = ModelData.AnalysisTypeByCode(CType(lstTypes.SelectedItems(0).Tag, String))
        SetEnabledNess()


        ' The box is checked only for Nonlinear3D with a positive period. The handler is then
        ' called directly, because setting Checked raises the event only when the value changes.
        chkTimeDependence.Checked = TentativeAnalysisType = AnalysisTypeType.Nonlinear3D And TimePeriodControl.NativeValue > 0
        chkTimeDependence_CheckedChanged(Nothing, Nothing)

        ' The cyclic mode count depends on whether the analysis type allows cyclic symmetry, so it
        ' is refreshed here.
        txtModes_TextChanged(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' For other analysis types this leaves the states set by SetEnabledNess unchanged.
    ''' </summary>
    Private Sub chkModalResponse_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkModalResponse.CheckedChanged
		If TentativeAnalysisType = AnalysisTypeType.DynResp2D Or TentativeAnalysisType = AnalysisTypeType.DynResp3D Then
            Me.Label2.Enabled = Me.chkModalResponse.Checked
            txtModes.Enabled = Me.chkModalResponse.Checked
            txtNumModesCyclic.Enabled = Me.chkModalResponse.Checked
            SetAutomaticIncrementationEnabledness()
        End If
    End Sub

    Private Sub SetAutomaticIncrementationEnabledness()
        ' Automatic incrementation is offered only when it applies and, if modal response also
        ' applies, only when modal response is unchecked.
        Dim asi As Boolean = Useful(PropID.AutomaticTimeStepping)
        If Useful(PropID.ModalResponse) Then
            asi = asi And Not chkModalResponse.Checked
        End If
        lblAutomaticIncrementation.Enabled = asi
        chkAutomaticIncrementation.Enabled = asi
        pnlMaxMinTime.Enabled = asi And chkAutomaticIncrementation.Checked
    End Sub

    ''' <summary>
    ''' Every radio shares this handler, and the first checked radio in the chain decides the
    ''' solver. Femaster maps to CCX, and its own flag is saved separately in cmdOk_Click.
    ''' </summary>
    Private Sub rdoSolver_CheckedChanged(sender As Object, e As EventArgs) Handles rdoCCX.CheckedChanged, rdoNative.CheckedChanged,
        RdoCodeAster.CheckedChanged, RdoRadioss.CheckedChanged, RdoNastran.CheckedChanged, RdoFemaster.CheckedChanged
        If IsInitializing Then Return
        If rdoNative.Checked Then
            TentativeSolver = SolverType.Internal
        ElseIf rdoCCX.Checked Then
            TentativeSolver = SolverType.CCX
        ElseIf RdoRadioss.Checked Then
            TentativeSolver = SolverType.Radioss
        ElseIf RdoNastran.Checked Then
            TentativeSolver = SolverType.Mystran
        ElseIf RdoFemaster.Checked Then
            ' Reached only when no radio before it in the chain is checked.
            TentativeSolver = SolverType.CCX
        ElseIf RdoCodeAster.Checked Then
            TentativeSolver = SolverType.CodeAster
        End If

        SetEnabledNess()
        txtModes_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub chkAutoMin_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoMin.CheckedChanged
        If IsInitializing Then Return
        ' Checking the box clears the value and disables the editor, and cmdOk_Click then stores
        ' Nothing.
        If chkAutoMin.Checked Then
            MinTimeControl.txtValue.Text = ""
            MinTimeControl.Enabled = False
        Else
            MinTimeControl.Enabled = True
        End If
    End Sub

    Private Sub chkAutoMax_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoMax.CheckedChanged
        If IsInitializing Then Return
        If chkAutoMax.Checked Then
            MaxTimeControl.txtValue.Text = ""
            MaxTimeControl.Enabled = False
        Else
            MaxTimeControl.Enabled = True
        End If
    End Sub

    Private Sub chkAutomaticIncrementation_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutomaticIncrementation.CheckedChanged
        If Not IsInitializing Then
            SetEnabledNess()
        End If
    End Sub

    Private Sub chkTimeDependence_CheckedChanged(sender As Object, e As EventArgs) Handles chkTimeDependence.CheckedChanged
        If IsInitializing Then
            Return
        End If
        ' Turning time dependence off for Nonlinear3D zeroes the period.
        ' lstTypes_SelectedIndexChanged relies on this, because it re-derives the box from
        ' NativeValue > 0.
        If TentativeAnalysisType = AnalysisTypeType.Nonlinear3D AndAlso Not chkTimeDependence.Checked Then
            TimePeriodControl.txtValue.Text = "0"
        End If
        SetEnabledNess()
    End Sub

    Private Sub txtModes_TextChanged(sender As Object, e As EventArgs) Handles txtModes.TextChanged
        Dim cs As spCyclicSymmetry = CommonCode.GetFirst(Of spCyclicSymmetry)(CommonCode.Project.ModelerModel.SelectionProperties.UnsuppressedItems(Of spCyclicSymmetry)())
        If cs IsNot Nothing AndAlso spCyclicSymmetry.ValidityAnalysisType(TentativeAnalysisType, TentativeSolver) Then
            ' Uses integer division, so for example 10 modes and 7 segments give 10 × (3 + 1) =
            ' 40.
            Dim k As Integer = CommonUtilities.ValInt(txtModes.Text) * (cs.NumSegments \ 2 + 1)
            txtNumModesCyclic.Text = CStr(k)
            txtNumModesCyclic.Visible = True
        Else
            txtNumModesCyclic.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Disables every output-time input, then enables only the group of the radio that is both
    ''' checked and enabled. A checked but disabled radio enables nothing.
    ''' </summary>
    Private Sub RdoTimePoints_CheckedChanged(sender As Object, e As EventArgs) Handles RdoList.CheckedChanged, RdoEveryN.CheckedChanged, RdoRegular.CheckedChanged
        Me.SuspendLayout()
        txtFrequency.Enabled = False
        LblFrequency2.Enabled = False
        TxtList.Enabled = False
        LblStart.Enabled = False
        LblIncrement.Enabled = False
        RegularStartControl.Enabled = False
        RegularIncrementControl.Enabled = False
        ControlListTimePointsUnit.Enabled = False
        If Me.RdoEveryN.Checked And Me.RdoEveryN.Enabled Then
            txtFrequency.Enabled = True
            LblFrequency2.Enabled = True
        ElseIf Me.RdoRegular.Checked And Me.RdoRegular.Enabled Then
            LblStart.Enabled = True
            LblIncrement.Enabled = True
            RegularStartControl.Enabled = True
            RegularIncrementControl.Enabled = True
        ElseIf Me.RdoList.Checked And Me.RdoList.Enabled Then
            TxtList.Enabled = True
            ControlListTimePointsUnit.Enabled = True
        End If
        Me.ResumeLayout()
    End Sub

End Class
