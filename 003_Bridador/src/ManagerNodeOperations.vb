''' <summary>
''' Supplies the behaviour behind nodes in the manager tree: each of the four classes implements
''' IManagerNodeOperations with a context menu, an Activate handler and a hook for the node's
''' expanded state. Each instance keeps the references passed to its constructor and acts on them
''' when its node is activated or its menu is used. Coupled DOF nodes offer an undoable edit of the
''' selected nodes, and load case nodes make their load case active. Field value nodes make their
''' field value active and put its edit control in the menu. Field value thing nodes open the limits
''' form for their thing's max and min.
''' </summary>
Class CoupledDofOperations
    Implements IManagerNodeOperations

    Private CoupledDofs As CoupledDofCollection
    Private Model As ModelData

    Public Sub New(ByVal coupledDofs As CoupledDofCollection, ByVal model As ModelData)
        Me.CoupledDofs = coupledDofs
        Me.Model = model
    End Sub

    Public Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate

    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu As New ContextMenuStrip
        menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(menu)
        Return menu
    End Function

    Private Sub Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The undo snapshot is taken before EditUI changes anything, so the whole edit can be
        ' undone; the views are refreshed only after the edit finishes.
        CommonCode.Project.SaveForUndo()
        Me.CoupledDofs.EditUI(Me.Model.SelectedNodes(False, False), Me.Model)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState

    End Sub
End Class

Class LoadCaseWithFieldValuesOperations
    Implements IManagerNodeOperations

    Private LoadCases As LoadCaseCollection
    Private Name As String
    Private LoadCase As LoadCase
    Private Model As ModelData
    Public Sub New(ByVal model As ModelData, ByVal loadCases As LoadCaseCollection, ByVal lcName As String, ByVal loadCase As LoadCase)
        Me.Model = model
        Me.LoadCases = loadCases
        Me.Name = lcName
        Me.LoadCase = loadCase
    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        ' Load case nodes have no context menu, so Nothing is returned rather than an empty menu.
        Return Nothing
    End Function

    Public Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' Other items are reset first: node temperatures with the Invalid point load type and
        ' selection properties with Nothing. Only after that is this case's name made the active
        ' one.
        Me.Model.ActivateLoadCasesNode()
        Me.LoadCase.NodeTemperatures.Activate(PointLoad.PointLoadType.Invalid)
        Me.LoadCase.SelectionProperties.Activate(Nothing, Nothing)
        Me.LoadCases.ActiveLCname = Name
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Me.LoadCase.StoreExpandedStateWithFieldValues(isExpanded)
    End Sub
End Class

Class FieldValueOperations
    Implements IManagerNodeOperations

    Private FieldValues As FieldValueCollection
    Private FieldValueId As FieldValueType
    Private FieldValueObject As FieldValueClass
    Private Model As ModelData

    Public Sub New(ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType, ByVal fieldValueObject As FieldValueClass, ByVal model As ModelData)
        Me.FieldValues = fieldValues
        Me.FieldValueId = fieldValue
        Me.FieldValueObject = fieldValueObject
        Me.Model = model
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu

        Dim menu As New ContextMenuStrip
        ' The field value's own edit control is hosted directly inside the menu, and its width is
        ' set to four times its height; for example, a control 20 high becomes 80 wide.
        Dim t As New ToolStripControlHost(Me.FieldValueObject.UIEditControl())
        t.Control.Width = t.Control.Height * 4
        menu.Items.Add(t)
        Return menu

    End Function

    Public Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' The field value is made active even when there is no model. The time graph is shown only
        ' when a model exists and exactly one node is selected, and that node is passed in.
        Me.FieldValues.ActiveFieldValue = Me.FieldValueId
        If Me.Model IsNot Nothing Then
            If Me.Model.SelectedNodes(False, False).Count = 1 Then
                Me.Model.ShowTimeGraph(Me.Model.SelectedNodes(False, False)(0))
            End If
        End If
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Me.FieldValueObject.StoreExpandedState(isExpanded)
    End Sub
End Class

Class FieldValueThingOperations
    Implements IManagerNodeOperations

    Private FieldValues As FieldValueCollection
    Private FieldValueId As FieldValueType
    Private ThingId As Integer
    Private Thing As IFieldValueThing

    Public Sub New(ByVal thingId As Integer, ByVal thing As IFieldValueThing, ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType)
        Me.FieldValues = fieldValues
        Me.ThingId = thingId
        Me.Thing = thing
        Me.FieldValueId = fieldValue
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu As New ContextMenuStrip
        menu.Items.Add("User defined maximum and minimum", Nothing, AddressOf UserMaxAndMin_Click)
        Return menu
    End Function

    Public Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' Activation goes through the collection and passes both this node's field value id and
        ' its thing id.
        Me.FieldValues.SetActiveThing(Me.FieldValueId, Me.ThingId)
    End Sub

    Private Sub UserMaxAndMin_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The form is loaded with this thing's MaxAndMin object and the unit used for this field
        ' value before it is shown.
        My.Forms.frmFieldValueLimits.LoadSettings(Me.Thing.MaxAndMin, Me.FieldValues.DisplayUnit(FieldValueId))
        CommonCode.UIState.ShowForm(My.Forms.frmFieldValueLimits, True)
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState

    End Sub
End Class
