' Edits and previews the options for a results table built from a model. Setup loads a stored
' TableOptions into the controls: a merged mode list, a component and named-selection list, one
' checkbox plus unit chooser per field variable, a time range and display flags. It then triggers
' an update. ReadOptionsFromForm does the reverse and builds a fresh TableOptions from control
' state. cmdUpdate_Click passes that to a TableData, which CurrentModel fills and which renders
' itself into lstTable, so Setup must run before the Update button is used. The two field-variable
' dictionaries share keys and tie each checkbox to its unit chooser; cmdCopy_Click exports the
' shown table as tab-separated text.
Partial Class frmTable

    ''' <summary>
    ''' Keyed by field variable and rebuilt in Setup; ReadOptionsFromForm and the select-all handler
    ''' walk its keys, so every key must also exist in FieldVariableUnitControls.
    ''' </summary>
    Private FieldVariableCheckBoxes As New Dictionary(Of FieldVariableType, CheckBox)
    Private FieldVariableUnitControls As New Dictionary(Of FieldVariableType, UnitChooserControl)
    ''' <summary>
    ''' Replaced on every Setup; the previous instance is removed from the form first so repeated
    ''' Setup calls do not leave stale unit choosers behind.
    ''' </summary>
    Private CoordinatesUnitControl As UnitChooserControl
    ''' <summary>
    ''' Set by Setup and used by cmdUpdate_Click; nothing else assigns it, so updating before Setup
    ''' has nothing to fill.
    ''' </summary>
    Private CurrentModel As ModelData

    Public Sub Setup(
        model As ModelData,
        modelerModel As ModelData,
        options As TableOptions
    )
        ' Each control group is first disabled and then enabled only when the model offers that
        ' kind of data.
        Me.CurrentModel = model

        'setup times ---------------------------------------------------
        lblSteps.Enabled = False
        chkStepsAll.Enabled = False
        pnlTimes.Enabled = False

        LblModes.Enabled = False
        ChkModesAll.Enabled = False
        lstModes.Enabled = False

        ' Time steps are editable when the model's field variable group is a TimeStepCollection or
        ' the modeler model has time; otherwise they stay disabled.
        If TypeOf (model.FieldVariableGroup) Is TimeStepCollection _
        Or modelerModel.HasTime Then
            lblSteps.Enabled = True
            chkStepsAll.Enabled = True
            pnlTimes.Enabled = True
        End If

        'Setup Modes --------------------------------------------------------------------
        Dim AvailableModesList = New SortedDictionary(Of Integer, Integer)
        ' The SortedDictionary acts as a sorted set that merges modes from the modeler, the model
        ' and the stored options, so duplicates collapse and the list comes out ascending.
        ' Example: 3 modeler modes, model modes 2 and 5, stored mode 7 give 1, 2, 3, 5, 7.
        If GlobalPropertyValidity.Useful(PropID.NumberOfModes, modelerModel.AnalysisType, modelerModel.Solver) Then
            For iMode = 1 To modelerModel.NumberOfModes
                AvailableModesList(iMode) = 0 '0 is a place holder
            Next
        End If

        For Each iMode As Integer In model.Modes.ModesNumbers
            AvailableModesList(iMode) = 0
        Next
        For Each iMode As Integer In options.GetModes
            AvailableModesList(iMode) = 0
        Next
        lstModes.Items.Clear()
        For Each iMode As Integer In AvailableModesList.Keys
            lstModes.Items.Add(CStr(iMode))
        Next iMode

        ' Mode controls stay disabled when no source supplied any mode.
        If AvailableModesList.Count > 0 Then
            LblModes.Enabled = True
            ChkModesAll.Enabled = True
            lstModes.Enabled = True
        End If
        'end modes ------------------------------------------------------------------------------

        FillComponentsAndSelections(lstComponentsAndSelections, model,
                    options.GetComponentNames, options.GetNamedSelectionNames,
                    SelectionType.Nodes Or SelectionType.Elements Or SelectionType.Faces)

        ' Cleared so a repeated Setup starts from the new model's field variables only.
        FieldVariableUnitControls.Clear()
        FieldVariableCheckBoxes.Clear()

        'First find available field variables
        Dim fieldVariableInfoInModel As New Dictionary(Of FieldVariableType, FieldVariableTitles)

        'get information about currently available field variables
        For Each fv As FieldVariableTitles In CommonCode.Project.FieldVariableInfo(True)
            ' A later entry with the same id overwrites the earlier one, so each field variable
            ' gets one row.
            fieldVariableInfoInModel(fv.FieldVariableId) = fv
            FieldVariableUnitControls(fv.FieldVariableId) = fv.Unit.UIEditControl

        Next

        'add information about field variables that are NOT available in the current model but are in the stored table options
        For Each fv As FieldVariableType In options.GetFieldVariables
            ' Stored field variables are re-added with the unit saved in the options, overriding
            ' the model's unit control, so the user's earlier unit choice is what appears; the
            ' model's display name is kept when the model knows that variable.
            Dim fvt As New FieldVariableTitles
            fvt.FieldVariableId = fv
            If fieldVariableInfoInModel.ContainsKey(fv) Then
                fvt.DisplayName = fieldVariableInfoInModel(fv).DisplayName
            Else
                'there is no field variable titles for this field variable in the model
                'highly unusual; could happen if there's only current field variables, but the user selects a past column name?
                fvt.DisplayName = FieldVariableNames.GetInstance.FieldVariableShortName(fv)
            End If
            fieldVariableInfoInModel(fv) = fvt
            FieldVariableUnitControls(fv) = options.FieldVariableUnit(fv).UIEditControl
        Next

        'fill in the variable names
        pnlFieldVariables.Controls.Clear()
        Dim CheckboxTop As Integer = 0
        ' Checkboxes are stacked top to bottom by their own height; with 24-pixel checkboxes the
        ' tops are 0, 24, 48. Each unit chooser is right-aligned 20 pixels from the panel edge on
        ' the same row.
        For Each fv As FieldVariableType In fieldVariableInfoInModel.Keys
            Dim fvc As New CheckBox
            fvc.Text = fieldVariableInfoInModel(fv).DisplayName
            fvc.Tag = fv
            pnlFieldVariables.Controls.Add(fvc)
            FieldVariableCheckBoxes(fv) = fvc
            fvc.Width = pnlFieldVariables.Width - 20
            fvc.Left = 0
            fvc.Top = CheckboxTop
            ' The checkbox spans nearly the whole panel width, so it is sent back and the unit
            ' chooser is brought to the front to stay clickable where they overlap.
            fvc.SendToBack()
            CheckboxTop += fvc.Height

            Dim unitControl = FieldVariableUnitControls(fv)
            pnlFieldVariables.Controls.Add(unitControl)
            unitControl.Left = pnlFieldVariables.ClientRectangle.Width _
                - unitControl.Width _
                - 20
            unitControl.Top = fvc.Top
            unitControl.BringToFront()
        Next

        'check the ones that should be checked
        For Each iMode In options.GetModes
            ' Modes are matched by parsing each item's text back to an integer; every stored mode
            ' was added to the list above, so each one finds its item.
            For Each lstModesRecord As ListViewItem In lstModes.Items
                If ValInt(lstModesRecord.Text) = iMode Then lstModesRecord.Checked = True
            Next
        Next

        txtTimeFrom.Text = CStr(options.StartTime)
        ' This constant is the stored form of an open-ended end time; it is shown as an empty box,
        ' and ReadOptionsFromForm turns an empty box back into the same constant.
        If options.EndTime = 1.0633823966279327E+37 Then
            txtTimeTo.Text = ""
        Else : txtTimeTo.Text = CStr(options.EndTime)
        End If

        For Each fv As FieldVariableType In options.GetFieldVariables
            ' Every stored field variable was given a checkbox in the loop above, so this lookup
            ' always finds a key.
            FieldVariableCheckBoxes(fv).Checked = True
        Next

        rdoNodeValues.Checked = CBool(options.DomainType) 'for backwards compatibility, if not set, use nodes
        ' Exactly one radio button is set from the domain type; a value matching none leaves all
        ' three unchecked.
        rdoNodeValues.Checked = options.DomainType = TableOptions.VariableDomainType.Node
        rdoElemValues.Checked = options.DomainType = TableOptions.VariableDomainType.ElementNode
        RdoGlobalValues.Checked = options.DomainType = TableOptions.VariableDomainType.GlobalVar

        chkMaterials.Checked = options.ShowMaterials

        chkCoords.Checked = options.ShowNodeCoordinates
        ' The old unit chooser is detached before a new one is created from the stored coordinate
        ' unit.
        Me.Controls.Remove(CoordinatesUnitControl)
        CoordinatesUnitControl = options.NodeCoordinatesUnit.UIEditControl
        Me.Controls.Add(CoordinatesUnitControl)
        ' txtUnitsLocation only marks where the coordinate unit chooser is placed.
        CoordinatesUnitControl.Location = txtUnitsLocation.Location

        txtFileName.Text = options.SaveOnSolveFileName
        chkUserLocale.Checked = options.UseUserLocaleforCsv

        ' Builds the table right away from the options just loaded, going through
        ' ReadOptionsFromForm so the preview matches what the controls show.
        cmdUpdate_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shared so any ListView can be filled the same way. Items carry the tag "c" for a component
    ''' or "n" for a named selection; ReadOptionsFromForm relies on these tags. Names that are
    ''' selected but absent from the model are still added, so saved choices are not lost.
    ''' </summary>
    Public Shared Sub FillComponentsAndSelections(listControl As ListView, model As ModelData,
        selectedComponentNames As IEnumerable(Of String),
        selectedNamedSelectionNames As IEnumerable(Of String),
        selectionTypes As SelectionType
    )
        listControl.Clear()
        ' The components group only appears when element selections are requested.
        If (selectionTypes And SelectionType.Elements) <> 0 Then
            Dim g1 As New ListViewGroup("components", "Components")
            listControl.Groups.Add(g1)
            For Each Component In model.Components.Names
                Dim LvwItem = New ListViewItem(Component)
                LvwItem.Tag = "c"
                LvwItem.Group = g1
                listControl.Items.Add(LvwItem)
            Next
            ' A stored component is appended only if no component item with that text exists yet;
            ' each check scans the whole list.
            For Each Component In selectedComponentNames
                Dim alreadyListed = False
                For Each LvwItem As ListViewItem In listControl.Items
                    If LvwItem.Text = Component And CStr(LvwItem.Tag) = "c" Then alreadyListed = True
                Next
                If alreadyListed = False Then
                    Dim LvwItem = New ListViewItem(Component)
                    LvwItem.Tag = "c"
                    LvwItem.Group = g1
                    listControl.Items.Add(LvwItem)
                End If
            Next
        End If

        Dim g2 As New ListViewGroup("namedselections", "Named selections")
        listControl.Groups.Add(g2)
        For Each ns In model.NamedSelections.Items
            ' A named selection is listed when it is direct or not hidden, is not temporary, and
            ' matches one of the requested selection types.
            If (ns.IsDirect Or Not ns.Hidden) And Not ns.Temporary AndAlso ns.MatchesType(selectionTypes) Then
                Dim LvwItem = New ListViewItem(ns.Name)
                LvwItem.Tag = "n"
                LvwItem.Group = g2
                listControl.Items.Add(LvwItem)
            End If
        Next
        For Each nsname In selectedNamedSelectionNames
            Dim alreadyListed = False
            For Each LvwItem As ListViewItem In listControl.Items
                If LvwItem.Text = nsname And CStr(LvwItem.Tag) = "n" Then alreadyListed = True
            Next
            If alreadyListed = False Then
                Dim LvwItem = New ListViewItem(nsname)
                LvwItem.Tag = "n"
                LvwItem.Group = g2
                listControl.Items.Add(LvwItem)
            End If
        Next
        ' Sorting by text happens before the check marks are applied, so checks follow the items
        ' wherever they land.
        listControl.Sorting = System.Windows.Forms.SortOrder.Ascending
        listControl.Sort()

        'set checkbox values
        Dim selectedComponents As New Dictionary(Of String, Integer)
        ' The dictionaries serve as sets for quick name lookup; the value 0 is unused.
        For Each component As String In selectedComponentNames
            selectedComponents(component) = 0
        Next
        Dim selectedNamedSelections As New Dictionary(Of String, Integer)
        For Each namedSelection In selectedNamedSelectionNames
            selectedNamedSelections(namedSelection) = 0
        Next
        ' Every item is set explicitly, so anything not among the selected names ends up
        ' unchecked.
        For Each lvwItem As ListViewItem In listControl.Items
            Select Case lvwItem.Tag
                Case "c"
                    lvwItem.Checked = selectedComponents.ContainsKey(lvwItem.Text)
                Case "n"
                    lvwItem.Checked = selectedNamedSelections.ContainsKey(lvwItem.Text)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The header row and each data row become tab-separated lines ending in CRLF, which pastes as
    ''' a grid into spreadsheets. Only the selected rows are copied when some are selected,
    ''' otherwise all rows.
    ''' </summary>
    Private Sub cmdCopy_Click(sender As Object, e As EventArgs) Handles cmdCopy.Click
        Dim CopyText As New Text.StringBuilder

        'build up title row
        Dim firstCol = True
        For Each lvw As ColumnHeader In lstTable.Columns
            If firstCol Then
                CopyText.Append(lvw.Text)
            Else
                CopyText.Append(vbTab & lvw.Text)
            End If
            firstCol = False
        Next lvw
        CopyText.Append(vbCrLf)

        'if items are selected, use only those.
        If lstTable.SelectedItems.Count > 0 Then
            For Each SelectedRow As ListViewItem In lstTable.SelectedItems
                BuildCopyText(CopyText, SelectedRow)
            Next
        Else
            For Each SelectedRow As ListViewItem In lstTable.Items
                BuildCopyText(CopyText, SelectedRow)
            Next
        End If

        If CopyText.Length <> 0 Then
            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetText(CopyText.ToString)
        End If
    End Sub

    ''' <summary>
    ''' SubItems includes the item's own text as its first entry, so the first column is covered.
    ''' </summary>
    Private Sub BuildCopyText(ByRef CopyText As Text.StringBuilder, ByRef SelectedRow As ListViewItem)
        Dim firstCol = True
        For Each lvi2 As ListViewItem.ListViewSubItem In SelectedRow.SubItems
            If firstCol Then
                CopyText.Append(lvi2.Text)
            Else
                CopyText.Append(vbTab & lvi2.Text)
            End If
            firstCol = False
        Next
        CopyText.Append(vbCrLf)
    End Sub

    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        ' Options are always re-read from the controls, so edits made since Setup take effect
        ' without saving.
        Dim TableDataToShow = New TableData(ReadOptionsFromForm)

        CurrentModel.FillTable(TableDataToShow, CommonCode.Project.SolutionObjects.PossibleFieldVariableInfo)
        TableDataToShow.ToListView(lstTable, lblProgress)
    End Sub

    ''' <summary>
    ''' Builds a new TableOptions from current control state. If no domain radio is checked,
    ''' DomainType keeps the new object's default, and the file name is only set when it is not
    ''' blank.
    ''' </summary>
    Public Function ReadOptionsFromForm() As TableOptions
        Dim toOut As New TableOptions

        If rdoElemValues.Checked Then
            toOut.DomainType = TableOptions.VariableDomainType.ElementNode
        ElseIf rdoNodeValues.Checked Then
            toOut.DomainType = TableOptions.VariableDomainType.Node
        ElseIf RdoGlobalValues.Checked Then
            toOut.DomainType = TableOptions.VariableDomainType.GlobalVar
        End If

        toOut.ShowMaterials = chkMaterials.Checked

        toOut.ShowNodeCoordinates = chkCoords.Checked
        toOut.NodeCoordinatesUnit.UpdateFromControl(CoordinatesUnitControl)

        For Each lvi As ListViewItem In lstModes.CheckedItems
            ' Modes come from the checked item texts parsed with ValInt.
            toOut.AddMode(ValInt(lvi.Text))
        Next

        toOut.StartTime = ValDbl(txtTimeFrom.Text)
        If txtTimeTo.Text.Trim = "" Then
            toOut.EndTime = 1.0633823966279327E+37
        Else
            toOut.EndTime = ValDbl(txtTimeTo.Text)
        End If

        For Each lvi As ListViewItem In lstComponentsAndSelections.CheckedItems
            If CStr(lvi.Tag) = "c" Then
                toOut.AddComponent(lvi.Text)
            ElseIf CStr(lvi.Tag) = "n" Then
                toOut.AddNamedSelection(lvi.Text)
            End If
        Next

        ' Each checked field variable is stored with the unit currently chosen in its own unit
        ' control.
        For Each fv As FieldVariableType In FieldVariableCheckBoxes.Keys
            If FieldVariableCheckBoxes(fv).Checked Then
                toOut.AddFieldVariable(fv, FieldVariableUnitControls(fv).GetUnit)
            End If
        Next

        If txtFileName.Text.Trim <> "" Then toOut.SaveOnSolveFileName = txtFileName.Text
        toOut.UseUserLocaleforCsv = chkUserLocale.Checked

        Return toOut
    End Function

    ''' <summary>
    ''' Shared handler for all three domain radios: materials only apply to element-node values, and
    ''' coordinates are disabled for global values.
    ''' </summary>
    Private Sub rdoElemValues_CheckedChanged(sender As Object, e As EventArgs) Handles rdoNodeValues.CheckedChanged, rdoElemValues.CheckedChanged, RdoGlobalValues.CheckedChanged
        chkMaterials.Enabled = rdoElemValues.Checked 'materials only for element variables
        chkCoords.Enabled = (rdoNodeValues.Checked Or rdoElemValues.Checked)
    End Sub

    Private Sub lstComponentsAndSelections_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lstComponentsAndSelections.ItemChecked
        'why do we need to refresh this?  Is this a bug in .NET?
        lstComponentsAndSelections.Refresh()
    End Sub

    Private Sub chkFieldVariablesAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkFieldVariablesAll.CheckedChanged
        For Each fv As FieldVariableType In FieldVariableCheckBoxes.Keys
            FieldVariableCheckBoxes(fv).Checked = chkFieldVariablesAll.Checked
        Next
    End Sub

    ''' <summary>
    ''' Checks or clears both components and named selections, since they share one list.
    ''' </summary>
    Private Sub chkComponentsAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkComponentsAll.CheckedChanged
        For Each lvi As ListViewItem In lstComponentsAndSelections.Items
            lvi.Checked = chkComponentsAll.Checked
        Next
    End Sub

    ''' <summary>
    ''' Checked means all times: 0 to an empty end, stored as the open-ended constant. Unchecked
    ''' narrows the range to time 0 only.
    ''' </summary>
    Private Sub chkStepsAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkStepsAll.CheckedChanged
        If chkStepsAll.Checked Then
            txtTimeFrom.Text = CStr(0)
            txtTimeTo.Text = ""
        Else
            txtTimeFrom.Text = CStr(0)
            txtTimeTo.Text = CStr(0)
        End If
    End Sub

    Private Sub ChkModesAll_CheckedChanged(sender As Object, e As EventArgs) Handles ChkModesAll.CheckedChanged
        For Each lvi As ListViewItem In lstModes.Items
            lvi.Checked = ChkModesAll.Checked
        Next
    End Sub

    Private Sub LinkCsvTips_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkCsvTips.LinkClicked
        ' Lists the placeholders the save-on-solve file name may contain.
        MsgBox("File name may include: " & vbCrLf &
               vbTab & "<f> for model filename" & vbCrLf &
               vbTab & "<c> for configuration name" & vbCrLf &
               vbTab & "<t> for table name",
               , "Write To Csv File After Solving")
    End Sub
End Class
