' Lets the user add nodes to the modeler model, either by typing three coordinates in a chosen
' coordinate system or by picking a point in the view. Typed values are converted to Cartesian
' before the node is created, while picked points are used as given. Each add saves an undo state
' before changing the model. Load registers the pick callback, builds the coordinate system combo
' box once and builds the three editors through the change handler; closing restores rectangle
' selection mode.
Option Strict On
Option Explicit On


Partial Friend Class frmNewNode
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These editors are replaced by ChangedCoordinateSystem whenever their axis quantity changes,
    ''' so references held elsewhere can go stale.
    ''' </summary>
    Dim XControl, YControl, ZControl As LoadComponentEditorSimple 'Nodeal load controls

    Dim CoordinateSystemControl As ComboBox
    ''' <summary>
    ''' Last system applied to the editors; Nothing until the first change call, which forces all
    ''' three editors to be built.
    ''' </summary>
    Dim CurrentCoordinateSystem As ICoordinateSystem

	Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        ' The editor values are in the selected system's own coordinates, so they are converted
        ' before the node is stored.
        Dim l As VectorDouble = CurrentCoordinateSystem.ToCartesian(New VectorDouble(XControl.NativeValueConstant, YControl.NativeValueConstant, ZControl.NativeValueConstant))

        ' The snapshot is taken before the node exists, so undo removes it.
        CommonCode.Project.SaveForUndo()
        CreateNode(l)

        CommonCode.DefaultUnitSystem.SuggestUnits(New LoadComponentEditorSimple() {XControl, YControl, ZControl})

        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Public Sub CreateNode(ByVal location As VectorDouble)
        CommonCode.Project.ModelerModel.AddNode(location.X, location.Y, location.Z)
        ' Switches the current selection type to nodes so the new node shows under node selection.
        CommonCode.Project.ModelerModel.NamedSelections.CurrentType(CommonCode.Project.ModelerModel) = SelectionType.Nodes
    End Sub

    Private Sub frmNewNode_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        CommonCode.UIState.MouseMode = MouseModeType.SelectRectangle
    End Sub

	Private Sub frmNewNode_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Each point picked in the view while this form is loaded is routed to AddNode.
        CommonCode.UIState.SetPickPoint(AddressOf AddNode)

        ' The guard keeps the combo box and its handler from being added twice if Load runs again.
        If CoordinateSystemControl Is Nothing Then
            CoordinateSystemControl = My.Forms.frmMain.CoordinateSystemComboBox(txtCoordinateSystem)
            AddHandler CoordinateSystemControl.SelectedValueChanged, AddressOf ChangedCoordinateSystem
            Me.Controls.Add(CoordinateSystemControl)
        End If

        ' Called directly because no change event fires for the initial selection, and editors and
        ' labels must exist before use.
        ChangedCoordinateSystem(Nothing, Nothing)

    End Sub

    Private Sub AddNode(ByVal clickNodeId As Integer, ByVal position As VectorDouble)

        ' A click on an existing node gives its nonzero id and is ignored; only id 0 creates a
        ' node.
        If clickNodeId = 0 Then
            CommonCode.Project.SaveForUndo()
            CreateNode(position)
        End If
    End Sub

	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

    ''' <summary>
    ''' This event is fired when the coordinate system changes. 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ChangedCoordinateSystem(ByVal sender As Object, ByVal e As EventArgs)
        Dim cs As ICoordinateSystem = CType(CoordinateSystemControl.SelectedItem, ICoordinateSystem)
        ' With no selection the existing editors and labels are kept.
        If cs Is Nothing Then Exit Sub

        'If we change the dimensional type of one of the axeses, then change the quantities in the load editor as well
        If CurrentCoordinateSystem Is Nothing OrElse cs.Quantity(AxisType.X) <> CurrentCoordinateSystem.Quantity(AxisType.X) Then
            Me.Controls.Remove(XControl)
            XControl = Nothing
            CommonCode.AddFormulaEditorControl(Me.Controls, XControl, txtX, cs.Quantity(AxisType.X), 0, LoadComponentEditorSimple.StyleType.ValueEditor)

        End If
        If CurrentCoordinateSystem Is Nothing OrElse cs.Quantity(AxisType.Y) <> CurrentCoordinateSystem.Quantity(AxisType.Y) Then
            Me.Controls.Remove(YControl)
            YControl = Nothing
            CommonCode.AddFormulaEditorControl(Me.Controls, YControl, txtY, cs.Quantity(AxisType.Y), 0, LoadComponentEditorSimple.StyleType.ValueEditor)

        End If
        If CurrentCoordinateSystem Is Nothing OrElse cs.Quantity(AxisType.Z) <> CurrentCoordinateSystem.Quantity(AxisType.Z) Then
            Me.Controls.Remove(ZControl)
            ZControl = Nothing
            CommonCode.AddFormulaEditorControl(Me.Controls, ZControl, txtZ, cs.Quantity(AxisType.Z), 0, LoadComponentEditorSimple.StyleType.ValueEditor)

        End If
        ' Assigned only after the comparisons above, which need the previous system.
        CurrentCoordinateSystem = cs

        SetLabels()

    End Sub

    ''' <summary>
    ''' Sets the dimension indicators to correspond to the correct ones for the given dimensional scheme
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetLabels()
        If Not CurrentCoordinateSystem Is Nothing Then
            lblX.Text = CurrentCoordinateSystem.CoordinateName(AxisType.X)
            lblY.Text = CurrentCoordinateSystem.CoordinateName(AxisType.Y)
            lblZ.Text = CurrentCoordinateSystem.CoordinateName(AxisType.Z)
        End If
    End Sub

End Class
