''' <summary>
''' Lists a model's elements and nodes in two tabs and lets the user edit or delete the selected
''' rows. SetupForm must supply the model before the form loads. The load handler fills the element
''' list and then calls ChangeUnits to fill the node list in the units picked on the node tab. Edit
''' and delete actions work from the current selection and then rerun the load handler, so both
''' lists reflect the changed model.
''' </summary>
Friend Class frmElementList
    Inherits System.Windows.Forms.Form
	
	Private model As ModelData
    Private UnitControl As UnitChooserControl
	
	
	Public Sub SetupForm(ByVal theModel As ModelData)
		model = theModel
	End Sub
	
    Private Sub frmInfoE_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        'option fill - list all elements and their properties
        LstElements.Items.Clear()
        LstElements.Columns.Clear()
        LstElements.Columns.Add("Element")
        LstElements.Columns.Add("Shape")
        LstElements.Columns.Add("Component")
        LstElements.Columns.Add("Material")
        LstElements.Columns.Add("Nodes")

        ' Element rows follow AllRealElementIds, so a row's position need not match its element
        ' id; handlers read the id back from the first column instead.
        For Each i As Integer In model.AllRealElementIds
            Dim e = model.Element(i)
            Dim nodeList As String = e(1)
            ' The node string joins entries 1 through Etype, so an element with Etype 4 lists
            ' "n1,n2,n3,n4"; Etype therefore serves as the node count here.
            For ii = 2 To e.Etype
                nodeList &= "," & e(ii)
            Next
            Dim item = New ListViewItem(CStr(i))
            item.SubItems.Add(ElementWrapper.ShapeName(e.Shape))
            item.SubItems.Add(model.Components.Name(e.ComponentId))
            item.SubItems.Add(e.MaterialNeverNone.Name)
            item.SubItems.Add(nodeList)
            LstElements.Items.Add(item)
        Next
        LstElements.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        LstElements.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

        ' The load handler reruns after every edit or delete, so the unit picker is created,
        ' placed under the node list and wired up only the first time to avoid duplicate controls
        ' and handlers.
        If UnitControl Is Nothing Then
            UnitControl = DefaultUnitSystem(QuantityType.First).UIEditControl
            TabNodeList.Controls.Add(UnitControl)
            UnitControl.Left = LstNodes.Right - UnitControl.Width
            UnitControl.Top = LstNodes.Bottom + 1
            AddHandler UnitControl.SelectedIndexChanged, AddressOf ChangeUnits
        End If
        ChangeUnits(Nothing, Nothing)
	End Sub

    Private Sub ChangeUnits(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim units As UnitClass = UnitControl.GetUnit()

        'option fill - list all nodes and their properties
        LstNodes.Items.Clear()

        ' Rows are added for nodes 1 to NumNodes in order, so row index plus one is the node
        ' number; the node edit and delete handlers rely on this.
        For i = 1 To model.NumNodes
            Dim item = New ListViewItem(CStr(i))
            ' Coordinates are converted into the unit chosen in the picker, so switching units
            ' refills the whole list.
            item.SubItems.Add(CStr(units.ConvertToUser(model.Mesh.X(i))))
            item.SubItems.Add(CStr(units.ConvertToUser(model.Mesh.Y(i))))
            item.SubItems.Add(CStr(units.ConvertToUser(model.Mesh.Z(i))))
            LstNodes.Items.Add(item)
        Next
        DefaultUnitSystem.SuggestUnits(UnitControl)
    End Sub

    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        ' The shared Edit button acts on whichever tab is showing by matching the tab's name.
        Select Case TabGroup.SelectedTab.Name
            Case TabNodeList.Name
                ListNodes_DoubleClick(LstNodes, New EventArgs)
            Case TabElementList.Name
                List1_DoubleClick(LstElements, New EventArgs)
        End Select
    End Sub

    Private Sub List1_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LstElements.DoubleClick
        Dim elemList As List(Of Integer) = New List(Of Integer)()

        If LstElements.SelectedIndices.Count > 0 Then
            For selEnum As Integer = 0 To LstElements.SelectedIndices.Count - 1
                Dim selIndex As Integer = LstElements.SelectedIndices(selEnum)
                Dim numE As Integer = ValInt(LstElements.Items(selIndex).SubItems(0).Text)
                elemList.Add(numE)
            Next
            ' The element number of every selected row is passed on, so one properties form can
            ' edit several elements at once.
            frmElementProperties.SetValues(model, elemList)
            UIState.ShowForm(frmElementProperties, True, Nothing)
            ' Reloading afterwards shows any changes made in the properties form.
            frmInfoE_Load(Me, New EventArgs())
        End If
    End Sub

    Private Sub ListNodes_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LstNodes.DoubleClick
        Dim nodeList As List(Of Integer) = New List(Of Integer)()
        If LstNodes.SelectedIndices.Count > 0 Then
            For selEnum As Integer = 0 To LstNodes.SelectedIndices.Count - 1
                ' Uses the row-to-node mapping from ChangeUnits: the row at index 0 is node 1.
                nodeList.Add(LstNodes.SelectedIndices(selEnum) + 1)
            Next
            model.EditNodeCoordinates(nodeList)
            frmInfoE_Load(Me, New EventArgs())
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Select Case TabGroup.SelectedTab.Name
            Case TabNodeList.Name
                DeleteNodes()
            Case TabElementList.Name
                DeleteElements()
        End Select
    End Sub

    Private Sub List1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LstElements.KeyDown
        If e.KeyCode = Keys.Delete Then
            DeleteElements()
        End If
    End Sub

    Private Sub LstNodes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LstNodes.KeyDown
        If e.KeyCode = Keys.Delete Then
            DeleteNodes()
        End If
    End Sub

    Private Sub DeleteElements()
        ' The undo snapshot is taken before any change, so the whole batch of deletions can be
        ' undone in one step.
        Project.SaveForUndo()
        'delete elements from last to first as numbers are changed
        For selEnum As Integer = LstElements.SelectedIndices.Count - 1 To 0 Step -1
            Dim selIndex As Integer = LstElements.SelectedIndices(selEnum)
            ' The element number here is the id shown in the row's first column.
            Dim numE As Integer = ValInt(LstElements.Items(selIndex).SubItems(0).Text)
            model.DeleteElement(numE)
        Next
        WindowView.RefreshAll(False, True, Nothing, True)
        frmInfoE_Load(Me, New EventArgs())
    End Sub

    Private Sub DeleteNodes()
        Project.SaveForUndo()
        'delete nodes from last to first as numbers are changed
        For selEnum As Integer = LstNodes.SelectedIndices.Count - 1 To 0 Step -1
            Dim selIndex As Integer = LstNodes.SelectedIndices(selEnum)
            Dim nodeNumber As Integer = selIndex + 1
            model.DeleteNode(nodeNumber)
        Next
        ' The views are refreshed and the lists rebuilt even when nothing was selected.
        WindowView.RefreshAll(False, True, Nothing, True)
        frmInfoE_Load(Me, New EventArgs())
    End Sub

End Class
