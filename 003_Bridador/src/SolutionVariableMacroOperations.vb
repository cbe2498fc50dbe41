' Supplies context menus, activation, expand-state storage and renaming for two kinds of manager
' tree node: one tied to a solution-variable macro and one tied to a single mode. A macro node is
' built with its project, macro and field-variable collection, then given its depth by SetLevel
' calls before any menu or activation request, since those methods branch on the level flags and
' the ids stored with them. Menu handlers change the macro or the project's solution objects, then
' call WindowView.RefreshAll; Edit and Delete also save an undo snapshot first. Activating either
' node chooses what the macro shows, or sets the active mode number and a default macro.
Imports Bridador.CommonCode

Friend Class SolutionVariableMacroOperations
    Implements IManagerNodeOperations

    Private _Project As ProjectClass
    Private FieldMacro As ISolutionVariableMacro
    Public HasFieldVariables As Boolean = False
    Dim FieldVariables As SolutionVariableCollection
    Dim OnlyFieldVariableId As FieldVariableType
    ''' <summary>
    ''' Set only by SetLevelThing; UserMaxAndMin_Click and Activate read it only when LevelThing is
    ''' True.
    ''' </summary>
    Dim OnlyThing As IFieldVariableClass
    Dim Component As String
    ''' <summary>
    ''' The level flags start False and each is tested on its own, so setting more than one adds
    ''' behaviour rather than replacing it.
    ''' </summary>
    Dim LevelMacro As Boolean
    Dim LevelComponent As Boolean
    Dim LevelFieldVar As Boolean
    Dim LevelThing As Boolean

    Public Sub New(ByVal project As ProjectClass, ByVal fieldMacro As ISolutionVariableMacro, ByVal fieldVariables As SolutionVariableCollection)
        _Project = project
        Me.FieldMacro = fieldMacro
        Me.FieldVariables = fieldVariables
    End Sub
    Sub SetLevelMacro()
        LevelMacro = True
    End Sub
    Sub SetLevelComponent(ByVal component As String)
        LevelComponent = True
        Me.Component = component
    End Sub
    Sub SetLevelFieldVar(ByVal fieldVariableId As FieldVariableType)
        OnlyFieldVariableId = fieldVariableId
        LevelFieldVar = True
    End Sub
    Sub SetLevelThing(ByVal thing As IFieldVariableClass)
        OnlyThing = thing
        LevelThing = True
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim Menu = frmMain.MakeContextMenu
        ' Only formula macros get Edit, which is made the default item, and Rename.
        If TypeOf FieldMacro Is FieldMacroFormula Then
            Menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
            ManagerCustomTreeNode.SetLastMenuItemToDefault(Menu)
        End If
        Dim displayUnit = FieldMacro.DisplayUnitOnlyOne
        ' The Else binds to the inner If. At macro level the chooser uses DisplayUnitOnlyOne.
        ' Below it, only a field-variable node whose macro has no single unit gets a chooser, for
        ' that variable's unit; every other case gets none.
        If Not LevelMacro Then If LevelFieldVar And displayUnit Is Nothing Then displayUnit = FieldMacro.DisplayUnit(OnlyFieldVariableId) Else displayUnit = Nothing
        If displayUnit IsNot Nothing Then
            Dim unitChooser As UnitChooserControl = displayUnit.UIEditControl
            ' The lambda captures this chooser and unit, so each menu build wires up its own pair.
            AddHandler unitChooser.SelectedIndexChanged, Sub() UnitSelectedHandler(unitChooser, displayUnit)
            Dim controlHost As New ToolStripControlHost(unitChooser)
            ' Width is four times the control's height: a height of 21 gives 84.
            controlHost.Control.Width = controlHost.Control.Height * 4
            Menu.Items.Add(controlHost)
        End If
        If LevelThing Then Menu.Items.Add("User defined maximum and minimum", Nothing, AddressOf UserMaxAndMin_Click)
        If LevelMacro Then Menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        If TypeOf FieldMacro Is FieldMacroFormula Then Menu.Items.Add(New ToolStripMenuItem("Rename", Nothing, AddressOf Rename_Click, Keys.F2))
        Return Menu
    End Function
    Private Sub Edit_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The snapshot is taken before the dialog opens, so it is saved even when EditUI returns
        ' False.
        _Project.SaveForUndo()
        If FieldMacro.EditUI(_Project.Configurations) Then
            ' After the macro's field variables are rebuilt, every SolutionSingleValueFunction is
            ' regenerated from the configurations as well.
            _Project.Configurations.GenerateFieldVariables(FieldMacro)
            For Each singleFunc In _Project.SolutionObjects.TypeItems(Of SolutionSingleValueFunction)()
                _Project.Configurations.GenerateSingleValue(singleFunc)
            Next
            _Project.ViewChanges.Manager = True
            WindowView.RefreshAll(False)
        End If
    End Sub
    Private Sub Rename_Click(ByVal sender As Object, ByVal e As EventArgs)
        Rename()
    End Sub
    Private Sub UserMaxAndMin_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Indexing the macro with the active model's active field variables gives the id whose
        ' display unit the limits form uses.
        Dim fieldVariableId = FieldMacro(_Project.ActiveSolutionModel.FieldVariableGroup.ActiveFieldVariables)
        frmFieldVariableLimits.LoadSettings(OnlyThing.MaxAndMin, FieldMacro.DisplayUnit(fieldVariableId), _Project.ActiveSolutionModel.Components, _Project.ActiveSolutionModel.ThisSolutionDoublePrecision)
        UIState.ShowForm(frmFieldVariableLimits)
    End Sub
    Private Sub UnitSelectedHandler(ByVal unitControl As UnitChooserControl, ByVal displayUnit As UnitClass)
        displayUnit.UpdateFromControl(unitControl)
        ' The changed chooser is handed to the default unit system for unit suggestions before the
        ' view refresh.
        DefaultUnitSystem.SuggestUnits({unitControl})
        _Project.SolutionObjects.ViewChanges.Manager = True
        WindowView.RefreshAll(False)
    End Sub
    Private Sub Delete_Click(ByVal sender As Object, ByVal e As EventArgs)
        _Project.SaveForUndo()
        DeleteRaw()
        WindowView.RefreshAll(False)
    End Sub
    ''' <summary>
    ''' Takes no undo snapshot and does no refresh. Delete_Click adds both, while the multi-select
    ''' entry calls it bare.
    ''' </summary>
    Private Sub DeleteRaw()
        _Project.SolutionObjects.Delete(FieldMacro, _Project.Configurations)
        ' Graphics labels are cleared in every configuration, not only the active one.
        For Each config In _Project.Configurations.Configurations
            config.SolutionModel.GraphicsLabels.Clear()
        Next

    End Sub
    Sub Activate(ByVal controlKey As Boolean) Implements IManagerNodeOperations.Activate
        Dim thisModel = _Project.ActiveModel
        ' For a global macro the only action is a time graph at field-variable level, and the exit
        ' skips all selection changes and label clearing.
        If TypeOf FieldMacro Is GlobalMacro Then
            If LevelFieldVar Then Dim fv = CType(FieldMacro, GlobalMacro) : thisModel.TimeSteps.ShowTimeGraph(_Project.Configurations.ActiveConfiguration, fv, OnlyFieldVariableId)
            Exit Sub
        End If
        ' Macro level makes this macro active and clears its component and field-variable choice,
        ' so nothing below the macro stays selected.
        If LevelMacro Then
            thisModel.ActivateFieldVariables()
            _Project.SolutionObjects.ActiveItem = FieldMacro
            FieldMacro.ActiveComponent = Nothing
            FieldMacro(FieldVariables) = Nothing
        End If
        ' Choosing a component clears the field variable picked under the previous component.
        If LevelComponent Then
            FieldMacro.ActiveComponent = Component
            FieldMacro(FieldVariables) = Nothing
        End If
        If LevelThing Then FieldMacro.ActiveThing = OnlyThing.ThingType
        If LevelFieldVar Then
            FieldMacro(FieldVariables) = OnlyFieldVariableId
            ' A time graph is shown only when exactly one node is selected, and it uses the
            ' macro's active field variable.
            If thisModel.SelectedNodes(False, False).Count = 1 Then thisModel.TimeSteps.ShowTimeGraph(_Project.Configurations.ActiveConfiguration, thisModel.SelectedNodes(False, False)(0), FieldMacro(thisModel.FieldVariableGroup.ActiveFieldVariables()), FieldMacro)
        End If
        For Each config In _Project.Configurations.Configurations
            config.SolutionModel.GraphicsLabels.Clear()
        Next
    End Sub
    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        If LevelMacro Then FieldMacro.StoreExpandedState(isExpanded)
        If LevelComponent Then FieldMacro.StoreComponentExpandedState(Component, isExpanded)
        If LevelFieldVar Then FieldMacro.StoreFieldVarExpandedState(OnlyFieldVariableId, isExpanded)
    End Sub
    Sub Rename() Implements IManagerNodeOperations.Rename
        If TypeOf FieldMacro Is FieldMacroFormula Then
            Dim localMacro As FieldMacroFormula = CType(FieldMacro, FieldMacroFormula)
            Dim newName = InputBox("Name", "Rename", FieldMacro.MacroDisplayName)
            ' InputBox returns an empty string on cancel, so cancelling or entering the current
            ' name changes nothing.
            If Not String.IsNullOrEmpty(newName) And newName <> localMacro.Name Then
                Project.SaveForUndo()
                _Project.SolutionObjects.Rename(localMacro, newName)
                WindowView.RefreshAll(False)
            End If
        End If
    End Sub
    Public Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        ' Multi-select offers only Delete, which runs DeleteRaw and ignores its input.
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub) From {
            {StandardMenuItem.Delete, Sub(input As Object) DeleteRaw()}
        }
    End Function
End Class
''' <summary>
''' Tree-node operations for one mode, identified by its number in the mode collection.
''' </summary>
Friend Class ModeOperations
    Implements IManagerNodeOperations

    Dim SolutionObjects As SolutionObjectCollection
    Dim Model As ModelData
    Dim Modes As ModeCollection
    Dim ModeNo As Integer
    Dim Mode As Mode


    Public Sub New(ByVal solutionObjects As SolutionObjectCollection, ByVal model As ModelData, ByVal modes As ModeCollection, ByVal modeNo As Integer, ByVal mode As Mode)
        Me.SolutionObjects = solutionObjects
        Me.Model = model
        Me.Modes = modes
        Me.ModeNo = modeNo
        Me.Mode = mode
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        ' Mode nodes have no context menu.
        Return Nothing
    End Function
    Sub Activate(ByVal controlKey As Boolean) Implements IManagerNodeOperations.Activate
        Model.ActivateFieldVariables()
        Modes.ActiveModeNo = ModeNo
        ' A default macro is chosen only when none is active yet, so an existing choice survives
        ' switching modes.
        If SolutionObjects.ActiveFieldMacro Is Nothing Then
            Dim Macro As ISolutionVariableMacro
            ' The loop stops at the first FieldMacroBase whose MacroId is Pressure or
            ' DisplacementMag.
            For Each Macro In SolutionObjects.TypeItems(Of FieldMacroBase)()
                If Macro.MacroId = FieldVariableType.Pressure Or Macro.MacroId = FieldVariableType.DisplacementMag Then Exit For
            Next
            If Macro IsNot Nothing Then
                SolutionObjects.ActiveItem = Macro
                ' Each component whose first id is DisplacementMag or Pressure is made active.
                ' When several match, the last in Keys order stays active.
                For Each ComponentName In Macro.Components.Keys
                    Dim Id = Macro.Components(ComponentName)(0)
                    If Id = FieldVariableType.DisplacementMag Or Id = FieldVariableType.Pressure Then
                        Macro.ActiveComponent = ComponentName
                        Macro(Model.FieldVariables) = Id
                    End If
                Next
            End If
        End If
        ' The default deform amplitude is set on every activation, whether or not a macro was
        ' chosen.
        Model.SetDefaultDeformAmplitude(True)
    End Sub
    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Mode.StoreExpandedState(isExpanded)
    End Sub
    ''' <summary>
    ''' Mode nodes cannot be renamed, so this does nothing.
    ''' </summary>
    Sub Rename() Implements IManagerNodeOperations.Rename

    End Sub
    Public Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        ' An empty dictionary gives mode nodes no multi-select actions.
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
