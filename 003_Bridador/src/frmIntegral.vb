''' <summary>
''' Evaluates one aggregate of a solution field variable (mean, surface mean, volume integral,
''' surface integral, surface-normal integral or sum) over the checked components and named
''' selections, and shows the result in a read-only value editor. SetupForm must run first: it fixes
''' the function mode, builds the filtered variable list, shows the matching panel and creates the
''' result editor through ClearResult. Any later change of variable or checked items calls
''' ClearResult, which rebuilds the editor when the quantity changes and blanks the shown value.
''' cmdEvaluate reads the choices through GetSettings and dispatches to the shared evaluator for the
''' mode. IsInitializing starts True and keeps the change handlers quiet until Load.
''' </summary>
Friend Class frmIntegral
    Dim Model As ModelData
    Dim ResultControl As ValueEditor
    ''' <summary>
    ''' Set once in SetupForm and read by the variable filter, the quantity lookup and the evaluator
    ''' dispatch, so it must be assigned before any of them runs.
    ''' </summary>
    Dim FunctionMode As FunctionType
    ''' <summary>
    ''' Passed to the evaluators and shown in a message box when an evaluation returns no value.
    ''' </summary>
    Dim ErrorMessage As String = ""
    ''' <summary>
    ''' While True, item-check and combo-selection events skip ClearResult, so SetupForm can fill
    ''' the list and combo without rebuilding the editor for each step.
    ''' </summary>
    Dim IsInitializing As Boolean = True
    ''' <summary>
    ''' Quantity of the caller's unit, used for the absent variable instead of the per-mode quantity
    ''' lookup.
    ''' </summary>
    Dim absentQuantity As QuantityType
    ''' <summary>
    ''' Set only when the caller's variable failed the mode filter and was added anyway; None
    ''' otherwise.
    ''' </summary>
    Dim absentFieldVariableId As FieldVariableType = FieldVariableType.None

    Public Sub New()

        InitializeComponent()

    End Sub

    Public Sub SetupForm(ByVal functionMode As FunctionType, ByVal title As String, ByVal fieldVariableId As FieldVariableType,
                         ByVal componentNames As List(Of String), ByVal namedSelectionNames As List(Of String),
                         ByVal initialValueNative As Double?, ByVal unit As UnitClass)

        Model = Project.ActiveSolutionModel

        Me.FunctionMode = functionMode

        ' For Sum the flags are combined, so nodes, faces and elements can all be listed.
        Dim selType As SelectionType
        Select Case functionMode
            Case FunctionType.Mean, FunctionType.VolumeIntegral
                selType = SelectionType.Elements
            Case FunctionType.SurfaceMean, FunctionType.SurfaceIntegral, FunctionType.SurfaceNormalIntegral
                selType = SelectionType.Faces
            Case FunctionType.Sum
                selType = SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
        End Select

        frmTable.FillComponentsAndSelections(lstComponentsAndSelections, Model, componentNames, namedSelectionNames, selType)

        ' Keyed by variable id, so a repeated id overwrites the earlier display name rather than
        ' adding a second entry.
        Dim fieldVarsForList As New Dictionary(Of FieldVariableType, String)
        For Each varInfo As FieldVariableTitles In Project.FieldVariableInfo(False)
            TryToAddFieldVariable(varInfo.FieldVariableId, varInfo.DisplayName, fieldVarsForList)
        Next

        'If this variable isn't going to be on the list, then add it
        If fieldVariableId <> FieldVariableType.None And Not fieldVarsForList.ContainsKey(fieldVariableId) Then
            fieldVarsForList(fieldVariableId) = FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId)
            absentFieldVariableId = fieldVariableId
            absentQuantity = unit.Quantity
        End If

        cboFieldVariable.Items.Clear()
        For Each variableId As FieldVariableType In fieldVarsForList.Keys
            cboFieldVariable.Items.Add(New FieldVarComboBoxItem(fieldVarsForList(variableId), variableId))
        Next

        ' Ids are unique dictionary keys, so at most one item matches and the loop needs no early
        ' exit.
        For i As Integer = 0 To cboFieldVariable.Items.Count - 1
            If CType(cboFieldVariable.Items(i), FieldVarComboBoxItem).FieldVariableId = fieldVariableId Then
                cboFieldVariable.SelectedIndex = i
            End If
        Next

        ' A non-None id is always present because of the step above, so only None falls back to
        ' the first item.
        If fieldVariableId = FieldVariableType.None And cboFieldVariable.Items.Count > 0 Then cboFieldVariable.SelectedIndex = 0

        'Turn off all panels as default
        pnlMean.Visible = False
        PnlSurfaceMean.Visible = False
        pnlVolumeIntegral.Visible = False
        pnlSurfaceIntegral.Visible = False
        PnlSurfaceIntegralVector.Visible = False
        pnlSum.Visible = False
        Me.Text = title

        ' Turn on the required panel
        Select Case functionMode
            Case FunctionType.Mean
                pnlMean.Visible = True
            Case FunctionType.SurfaceMean
                PnlSurfaceMean.Visible = True
            Case FunctionType.VolumeIntegral
                pnlVolumeIntegral.Visible = True
            Case FunctionType.SurfaceIntegral
                pnlSurfaceIntegral.Visible = True
            Case FunctionType.SurfaceNormalIntegral
                PnlSurfaceIntegralVector.Visible = True
            Case FunctionType.Sum
                pnlSum.Visible = True
        End Select

        ' ClearResult needs the combo selection made above to pick the quantity; a Nothing unit
        ' makes it fall back to the default unit for that quantity.
        ClearResult(unit?.DeepCopy)
        ' Applied after ClearResult because ClearResult sets the value to zero.
        If initialValueNative.HasValue Then ResultControl.NativeValue = initialValueNative.Value

    End Sub

    ''' <summary>
    ''' Adds a variable to the list only if it suits the mode. Sum accepts discrete or user-defined
    ''' ids but rejects magnitudes (where VectorMag(id) equals id) and components whose magnitude is
    ''' ForceNode1Mag or MomentNode1Mag. The surface-normal integral accepts only non-discrete
    ''' magnitudes: an id X with VectorMag(X) = X is kept and renamed with DisplayNameStatic, while
    ''' a component Y with VectorMag(Y) = X is skipped. The other modes accept any non-discrete id.
    ''' </summary>
    Private Sub TryToAddFieldVariable(ByVal newFieldVariableId As FieldVariableType, ByVal displayName As String,
                                      ByVal fieldVarsForList As Dictionary(Of FieldVariableType, String))
        Dim addIt As Boolean = False
        Select Case Me.FunctionMode
            Case FunctionType.Sum
                If FieldMacroVector.IsDiscrete(newFieldVariableId) Or
                        FieldVariableNames.IsUserDefined(newFieldVariableId) Then
                    'disallow magnitudes
                    If FieldMacroVector.VectorMag(newFieldVariableId) <> newFieldVariableId And
                        FieldMacroVector.VectorMag(newFieldVariableId) <> FieldVariableType.ForceNode1Mag And
                        FieldMacroVector.VectorMag(newFieldVariableId) <> FieldVariableType.MomentNode1Mag Then

                        addIt = True
                    End If
                End If
            Case FunctionType.Mean, FunctionType.SurfaceMean, FunctionType.VolumeIntegral, FunctionType.SurfaceIntegral
                If Not FieldMacroVector.IsDiscrete(newFieldVariableId) Then
                    addIt = True
                End If
            Case FunctionType.SurfaceNormalIntegral
                If Not FieldMacroVector.IsDiscrete(newFieldVariableId) Then
                    'Need to only allow magnitudes
                    If newFieldVariableId = FieldMacroVector.VectorMag(newFieldVariableId) Then
                        displayName = FieldMacroVector.DisplayNameStatic(newFieldVariableId)
                        addIt = True
                    End If
                End If
        End Select
        If addIt Then fieldVarsForList(newFieldVariableId) = displayName
    End Sub

    ''' <summary>
    ''' Works out the quantity of the selected variable, makes sure the result editor matches it,
    ''' and resets the shown value.
    ''' </summary>
    Private Sub ClearResult(Optional ByVal unit As UnitClass = Nothing)

        Dim fv As FieldVarComboBoxItem = CType(cboFieldVariable.SelectedItem, FieldVarComboBoxItem)

        Dim quantityId As QuantityType
        If fv IsNot Nothing Then
            ' The absent variable takes the stored quantity rather than going through the per-mode
            ' lookup.
            If fv.FieldVariableId = absentFieldVariableId Then
                quantityId = absentQuantity
            Else
                Select Case Me.FunctionMode
                    Case FunctionType.Mean
                        quantityId = SolutionMean.QuantityIdShared(fv.FieldVariableId)
                    Case FunctionType.SurfaceMean
                        quantityId = SolutionSurfaceMean.QuantityIdShared(fv.FieldVariableId)
                    Case FunctionType.VolumeIntegral
                        quantityId = SolutionVolumeIntegral.QuantityIdShared(fv.FieldVariableId)
                    Case FunctionType.SurfaceIntegral
                        quantityId = SolutionSurfaceIntegral.QuantityIdShared(fv.FieldVariableId)
                    Case FunctionType.SurfaceNormalIntegral
                        quantityId = SolutionSurfaceNormalIntegral.QuantityIdShared(fv.FieldVariableId)
                    Case FunctionType.Sum
                        quantityId = SolutionSum.QuantityIdShared(fv.FieldVariableId)
                End Select
            End If
        Else
            ' With no selection the editor is built as dimensionless.
            quantityId = QuantityType.Dimensionless
        End If

        ' The unit argument matters only when a new editor is created; a surviving editor keeps
        ' the unit it already shows.
        If unit Is Nothing Then unit = DefaultUnitSystem(quantityId)
        ' Only a change of quantity forces a rebuild, so switching between two variables of the
        ' same quantity keeps the user's unit choice.
        If ResultControl IsNot Nothing AndAlso
                ResultControl.UnitChooser.GetUnit.Quantity <> quantityId Then
            Me.Controls.Remove(ResultControl)
            ResultControl.Dispose()
            ResultControl = Nothing
        End If

        If ResultControl Is Nothing Then
            ' The editor is placed using txtLocatorSolution and shows values at the model's double
            ' precision.
            AddValueEditorControl(Me.Controls, ResultControl, txtLocatorSolution, unit, 0, Model.ThisSolutionDoublePrecision)
            ResultControl.ReadOnly = True
        End If

        ' The stale result is cleared so that a value computed for earlier settings is not left on
        ' screen.
        ResultControl.NativeValue = 0#
        ResultControl.txtValue.Text = ""

    End Sub

    ''' <summary>
    ''' Returns the variable id and unit ByRef and refills the two caller-supplied lists, which are
    ''' cleared first. ResultControl must already exist, so SetupForm has to run before this.
    ''' </summary>
    Public Sub GetSettings(ByRef fieldVariableId As FieldVariableType, ByVal componentNames As List(Of String),
                           ByVal namedSelectionNames As List(Of String), ByRef unit As UnitClass)
        If cboFieldVariable.SelectedIndex >= 0 Then
            fieldVariableId = CType(CInt(cboFieldVariable.SelectedItem.FieldVariableId), FieldVariableType)
        Else
            fieldVariableId = FieldVariableType.None
        End If

        componentNames.Clear()
        namedSelectionNames.Clear()

        For Each itm As ListViewItem In lstComponentsAndSelections.CheckedItems
            ' Items tagged "c" are components and "n" named selections; items with any other tag
            ' are ignored.
            If CStr(itm.Tag) = "c" Then
                componentNames.Add(itm.Text)
            ElseIf CStr(itm.Tag) = "n" Then
                namedSelectionNames.Add(itm.Text)
            End If
        Next

        ' The caller gets a deep copy of the editor's unit rather than the editor's own object.
        unit = ResultControl.UnitChooser.GetUnit.DeepCopy
    End Sub

    Private Sub cmdEvaluate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEvaluate.Click

        Dim result As Double?
        If cboFieldVariable.SelectedIndex >= 0 Then
            Dim fieldVar As FieldVarComboBoxItem = CType(cboFieldVariable.SelectedItem, FieldVarComboBoxItem)
            Dim unit As UnitClass
            Dim fieldVariableId As FieldVariableType
            Dim componentNames As New List(Of String)
            Dim namedSelectionNames As New List(Of String)
            ' The unit returned here is not used by the evaluation itself.
            GetSettings(fieldVariableId, componentNames, namedSelectionNames, unit)

            Dim fvc As SolutionVariableCollection = Me.Model.FieldVariableGroup.ActiveFieldVariables
            Select Case FunctionMode
                Case FunctionType.Mean
                    result = SolutionMean.EvaluateNativeShared(Me.Model, fvc, fieldVar.FieldVariableId, componentNames, namedSelectionNames, ErrorMessage)
                Case FunctionType.SurfaceMean
                    ' The surface modes receive only named selections; the component names are
                    ' passed only to the mean, volume-integral and sum evaluators.
                    result = SolutionSurfaceMean.EvaluateNativeShared(Model, fvc, fieldVar.FieldVariableId, namedSelectionNames, ErrorMessage)
                Case FunctionType.VolumeIntegral
                    result = SolutionVolumeIntegral.EvaluateNativeShared(Me.Model, fvc, fieldVar.FieldVariableId, componentNames, namedSelectionNames, ErrorMessage)
                Case FunctionType.SurfaceIntegral
                    result = SolutionSurfaceIntegral.EvaluateNativeShared(Me.Model, fvc, fieldVar.FieldVariableId, namedSelectionNames, ErrorMessage)
                Case FunctionType.SurfaceNormalIntegral
                    result = SolutionSurfaceNormalIntegral.EvaluateNativeShared(Me.Model, fvc, fieldVar.FieldVariableId, namedSelectionNames, ErrorMessage)
                Case FunctionType.Sum
                    result = SolutionSum.EvaluateNativeShared(Me.Model, fvc, fieldVar.FieldVariableId, componentNames, namedSelectionNames)
            End Select

            ' An empty result means the evaluation failed, and the editor keeps its previous
            ' value.
            If result.HasValue = False Then
                MsgBox(ErrorMessage)
                Exit Sub
            Else
                ResultControl.NativeValue = result.Value
                ' Runs after the value is stored so the suggested unit can take the new magnitude
                ' into account.
                DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {ResultControl.UnitChooser})
            End If
        Else
            MsgBox("No variable specified.")
            Exit Sub
        End If

    End Sub

    Private Sub chkComponentsAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkComponentsAll.CheckedChanged
        ' Checking every item would otherwise call ClearResult once per item; the flag suppresses
        ' those calls and ClearResult then runs once at the end.
        IsInitializing = True
        For Each itm As System.Windows.Forms.ListViewItem In lstComponentsAndSelections.Items
            itm.Checked = chkComponentsAll.Checked
        Next
        IsInitializing = False
        ClearResult()
    End Sub

    Private Sub lstComponentsAndSelections_ItemChecked(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstComponentsAndSelections.ItemChecked
        If IsInitializing Then Exit Sub
        ClearResult()
    End Sub

    Private Sub cboFieldVariable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFieldVariable.SelectedIndexChanged
        If IsInitializing Then Exit Sub
        ClearResult()
    End Sub

    ''' <summary>
    ''' Ending initialization here means the setup done before the form is shown never triggers
    ''' ClearResult from the change handlers.
    ''' </summary>
    Private Sub frmIntegral_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        IsInitializing = False

    End Sub

    Private Sub CmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdOK.Click

    End Sub

    ''' <summary>
    ''' Each mode is matched to one Solution evaluator class, one selection type and one visible
    ''' panel in SetupForm and ClearResult.
    ''' </summary>
    Public Enum FunctionType
        Mean
        SurfaceMean
        VolumeIntegral
        SurfaceIntegral
        SurfaceNormalIntegral
        Sum
    End Enum

End Class
