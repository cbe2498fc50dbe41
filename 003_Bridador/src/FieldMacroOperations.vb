' Drives a manager tree node for a field macro, or for a component, field variable or thing
' beneath it, supplying its context menu, activation and expanded-state handling. The constructor
' fixes the project, macro and variable collection, and the SetLevel methods must be called before
' GetMenu, Activate or StoreExpandedState, because all three branch on the level flags. The edit,
' delete and rename handlers save for undo, change the project's solution objects or
' configurations, and then refresh every window. Activate pushes the node's selection onto the
' macro, clears graphics labels in every configuration, and shows a time graph when exactly one
' node is selected.
Option Strict On

Imports Bridador.ManagerSetup
Imports Bridador.ThingEntryOperation

Class FieldMacroOperations
    Implements IManagerNodeOperations

    Private _Project As ProjectClass
    Private FieldMacro As ISolutionVariableMacro
    Private FieldVariables As SolutionVariableCollection
    Public HasFieldVariables As Boolean = False

    ''' <summary>
    ''' Only meaningful once the matching level flag is set; until then these hold their defaults.
    ''' </summary>
    Private OnlyFieldVariableId As FieldVariableType
    Private OnlyThing As IFieldVariableClass
    Private Component As String

    ''' <summary>
    ''' The flags are independent and are only ever set to True, so a node can carry several levels
    ''' at once and every later call acts on all of them.
    ''' </summary>
    Private LevelMacro As Boolean
    Private LevelComponent As Boolean
    Private LevelFieldVar As Boolean
    Private LevelThing As Boolean

    ''' <summary>
    ''' No level is set here, so a formula macro's menu starts with only Edit and Rename until a
    ''' SetLevel call adds more.
    ''' </summary>
    Public Sub New(ByVal project As ProjectClass, ByVal fieldMacro As ISolutionVariableMacro, ByVal fieldVariables As SolutionVariableCollection)
        _Project = project
        Me.FieldMacro = fieldMacro
        Me.FieldVariables = fieldVariables
    End Sub

    ''' <summary>
    ''' Not part of IManagerNodeOperations, so marking a macro-level node needs the concrete type.
    ''' </summary>
    Public Sub SetLevelMacro()
        LevelMacro = True
    End Sub

    Public Sub SetLevelComponent(ByVal component As String) Implements IManagerNodeOperations.SetLevelComponent
        LevelComponent = True
        Me.Component = component
    End Sub

    Public Sub SetLevelFieldVar(ByVal fieldVariableId As FieldVariableType) Implements IManagerNodeOperations.SetLevelFieldVar
        OnlyFieldVariableId = fieldVariableId
        LevelFieldVar = True
    End Sub

    Public Sub SetLevelThing(ByVal thing As IFieldVariableClass) Implements IManagerNodeOperations.SetLevelThing
        OnlyThing = thing
        LevelThing = True
    End Sub

#Region "Actions"
    ''' <summary>
    ''' Builds a new menu on each call; for example, a formula macro at macro level gets Edit as the
    ''' default item, then the unit chooser, Delete and Rename, in that order.
    ''' </summary>
    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        If TypeOf FieldMacro Is FieldMacroFormula Then
            menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
            ' Called straight after Edit is added, so Edit is the last item at that moment.
            ManagerCustomTreeNode.SetLastMenuItemToDefault(menu)
        End If

        If LevelMacro Then
            Dim unitControlSource As UnitChooserControl = FieldMacro.DisplayUnit.UIEditControl
            AddHandler unitControlSource.SelectedIndexChanged, AddressOf UnitSelectedHandler
            Dim host As New ToolStripControlHost(unitControlSource)
            ' Makes the hosted chooser four times as wide as it is high, for example 20 pixels
            ' high gives 80 pixels wide.
            host.Control.Width = host.Control.Height * 4
            menu.Items.Add(host)
        End If

        If LevelThing Then

            menu.Items.Add("User defined maximum and minimum", Nothing, AddressOf UserMaxAndMin_Click)
        End If

        If LevelMacro Then
            menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        End If
        If TypeOf FieldMacro Is FieldMacroFormula Then
            menu.Items.Add(New ToolStripMenuItem("Rename", Nothing, AddressOf Rename_Click, Keys.F2))
        End If
        Return menu
    End Function

    Private Sub Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The snapshot is taken before the dialog, so an undo entry exists even if EditUI returns
        ' False and nothing else changes.
        _Project.SaveForUndo()
        If FieldMacro.EditUI(_Project.Configurations) Then
            ' Field variables are rebuilt for this macro first, and then every single-value
            ' function is regenerated against the updated configurations.
            _Project.Configurations.GenerateFieldVariables(FieldMacro)
            For Each function1 As SolutionSingleValueFunction In _Project.SolutionObjects.TypeItems(Of SolutionSingleValueFunction)()
                _Project.Configurations.GenerateSingleValue(function1)
            Next
            _Project.ViewChanges.Manager = True
            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    Private Sub Rename_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Rename()
    End Sub

    Private Sub UserMaxAndMin_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The dialog gets this thing's limits, the macro's display unit and the active solution
        ' model's components and precision.
        frmFieldVariableLimits.LoadSettings(OnlyThing.MaxAndMin, FieldMacro.DisplayUnit, Project.ActiveSolutionModel.Components, Project.ActiveSolutionModel.ThisSolutionDoublePrecision)

        UIState.ShowForm(frmFieldVariableLimits, True, Nothing)
    End Sub

    Private Sub UnitSelectedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim unitControlSource As UnitChooserControl = CType(sender, UnitChooserControl)
        ' Copies the chooser's selection into the display unit, then passes the same control to
        ' the default unit system before redrawing.
        FieldMacro.DisplayUnit.UpdateFromControl(unitControlSource)
        DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {unitControlSource})
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _Project.SaveForUndo()
        ' Once the macro is removed, the labels in every configuration are cleared before the
        ' refresh.
        _Project.SolutionObjects.Delete(CType(FieldMacro, ISolutionObject), _Project.Configurations)
        For Each configuration As ConfigurationClass In _Project.Configurations.Configurations()
            configuration.SolutionModel.GraphicsLabels.Clear()
        Next
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' A GlobalMacro only shows its time graph. Other macros apply levels in the order macro,
    ''' component, field variable, thing, so later levels overwrite earlier resets: with component
    ''' and field variable both set, the variable goes to None and then to OnlyFieldVariableId.
    ''' </summary>
    Public Sub Activate(ByVal controlKey As Boolean) Implements IManagerNodeOperations.Activate
        Dim model As ModelData = _Project.ActiveModel()
        If TypeOf FieldMacro Is GlobalMacro Then
            Dim globalItem As GlobalMacro = CType(FieldMacro, GlobalMacro)
            model.TimeSteps.ShowTimeGraph(globalItem)
        Else
            If LevelMacro Then
                ' for now, just activate everything, makes life easiest when managing time displays
                ' (some prob to solve when digging into multiple active field variables if it is required, 
                ' think graphs of time values cope as is)
                model.ActivateFieldVariables()
                _Project.SolutionObjects.ActiveItem = FieldMacro
                FieldMacro.ActiveComponent = Nothing
                ' Resets the field variable held for FieldVariables to None.
                FieldMacro(FieldVariables) = FieldVariableType.None
            End If
            If LevelComponent Then
                FieldMacro.ActiveComponent = Component
                FieldMacro(FieldVariables) = FieldVariableType.None
            End If
            If LevelFieldVar Then
                FieldMacro(FieldVariables) = OnlyFieldVariableId
            End If
            If LevelThing Then
                FieldMacro.ActiveThing = OnlyThing.ThingType
            End If
            For Each configuration As ConfigurationClass In _Project.Configurations.Configurations()
                configuration.SolutionModel.GraphicsLabels.Clear()
            Next
            ' should only have time graph option if not already in the graph, and only a single node selected
            If model.SelectedNodes(False, False).Count = 1 Then
                ' Passes the single selected node, the macro's value for the model's active field
                ' variables, and the macro itself.
                model.TimeSteps.ShowTimeGraph(model.SelectedNodes(False, False)(0), Me.FieldMacro(model.FieldVariableGroup.ActiveFieldVariables()), FieldMacro)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only the macro, component and field variable levels keep expansion state; a thing-level node
    ''' stores nothing.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        If LevelMacro Then
            FieldMacro.StoreExpandedState(isExpanded)
        End If
        If LevelComponent Then
            FieldMacro.StoreComponentExpandedState(Component, isExpanded)
        End If
        If LevelFieldVar Then
            FieldMacro.StoreFieldVarExpandedState(OnlyFieldVariableId, isExpanded)
        End If
    End Sub

    Public Sub Rename()
        If TypeOf FieldMacro Is FieldMacroFormula Then
            Dim macro As FieldMacroFormula = CType(FieldMacro, FieldMacroFormula)
            Dim name As String = InputBox("Name", "Rename", FieldMacro.MacroDisplayName)
            ' A cancelled or blank InputBox returns an empty string and is skipped, as is a name
            ' equal to Name (not the display name shown as the default), so undo is saved only for
            ' a real change.
            If Not String.IsNullOrEmpty(name) And name <> macro.Name Then
                Project.SaveForUndo()
                _Project.SolutionObjects.Rename(macro, name)
                WindowView.RefreshAll(False, True, Nothing, True)
            End If
        End If
    End Sub
End Class
