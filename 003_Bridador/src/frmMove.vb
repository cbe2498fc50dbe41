''' <summary>
''' Moves the selected mesh nodes, or copies of them, by an offset entered in the coordinate system
''' chosen in the combo box. Picking two points in the view can fill in that offset. Changing the
''' coordinate system rebuilds the three offset editors and updates their titles. Apply records an
''' undo step, converts each node into the chosen system, adds the offset there and converts it
''' back. Closing only hides the form, so its controls and chosen system are kept between uses.
''' </summary>
Friend Class frmMove
    Private CoordinateSystemControl As ComboBox
    Private CurrentCoordinateSystem As ICoordinateSystem

    Private DeltaXControl As LoadComponentEditorSimple
    Private DeltaYControl As LoadComponentEditorSimple
    Private DeltaZControl As LoadComponentEditorSimple

    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        'get a list of selected nodes and copy if requested
        CommonCode.Project.SaveForUndo()
        Dim model = CommonCode.Project.ModelerModel

        Dim selection = model.SelectedNodes(True, True)

        ' The copy's node ids replace the selection, so the new nodes move and the originals stay
        ' where they are.
        If chkCopy.Checked Then selection = MeshTools.CopyMesh(model, selection, Nothing)

        Dim delta As VectorDouble
        delta.X = DeltaXControl.NativeValueConstant
        delta.Y = DeltaYControl.NativeValueConstant
        delta.Z = DeltaZControl.NativeValueConstant

        ' The offset is added in the chosen system's own coordinates, not in Cartesian space. So
        ' in a non-Cartesian system the same delta can move nodes at different positions by
        ' different Cartesian amounts.
        For Each nodeId In selection
            Dim m = CurrentCoordinateSystem.FromCartesian(model.Mesh.Coordinates(nodeId))
            model.Mesh.Coordinates(nodeId) = CurrentCoordinateSystem.ToCartesian(m.Plus(delta))
        Next

        CommonCode.DefaultUnitSystem.SuggestUnits(DeltaXControl, DeltaYControl, DeltaZControl)

        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub ChangedCoordinateSystem(ByVal sender As Object, ByVal e As EventArgs)
        Dim currentSystem = CType(CoordinateSystemControl.SelectedItem, ICoordinateSystem)

        If currentSystem Is Nothing Then Exit Sub

        ' An editor is rebuilt only when its axis quantity changes. Switching between systems with
        ' matching quantities keeps the values already typed. A null CurrentCoordinateSystem means
        ' the first call, so all three editors are built.
        If CurrentCoordinateSystem Is Nothing OrElse currentSystem.Quantity(AxisType.X) <> CurrentCoordinateSystem.Quantity(AxisType.X) Then
            'delete old control and replace with new
            Me.Controls.Remove(DeltaXControl)
            DeltaXControl = Nothing
            CommonCode.AddFormulaEditorControl(Me.Controls, DeltaXControl, lblX, currentSystem.Quantity(AxisType.X), 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
        End If
        If CurrentCoordinateSystem Is Nothing OrElse currentSystem.Quantity(AxisType.Y) <> CurrentCoordinateSystem.Quantity(AxisType.Y) Then
            'delete old control and replace with new
            Me.Controls.Remove(DeltaYControl)
            DeltaYControl = Nothing
            CommonCode.AddFormulaEditorControl(Me.Controls, DeltaYControl, lblY, currentSystem.Quantity(AxisType.Y), 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
        End If

        If CurrentCoordinateSystem Is Nothing OrElse currentSystem.Quantity(AxisType.Z) <> CurrentCoordinateSystem.Quantity(AxisType.Z) Then
            'delete old control and replace with new
            Me.Controls.Remove(DeltaZControl)
            DeltaZControl = Nothing
            CommonCode.AddFormulaEditorControl(Me.Controls, DeltaZControl, lblZ, currentSystem.Quantity(AxisType.Z), 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
        End If

        DeltaXControl.lblTitle.Text = "Δ " & currentSystem.CoordinateName(AxisType.X)
        DeltaYControl.lblTitle.Text = "Δ " & currentSystem.CoordinateName(AxisType.Y)
        DeltaZControl.lblTitle.Text = "Δ " & currentSystem.CoordinateName(AxisType.Z)

        ' Stored only after the three comparisons above, because they compare against the previous
        ' system.
        CurrentCoordinateSystem = currentSystem

        ' A picked offset is a Cartesian difference between two positions, so picking is offered
        ' only when the editors hold Cartesian components.
        Dim isCartesian = TypeOf currentSystem Is CoordinateSystemCartesian
        CmdPickPoints.Enabled = isCartesian
        TxtPick.Enabled = isCartesian
        If Not isCartesian Then ClearPickingMode()

    End Sub

    Private Sub frmMove_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The combo box is created only once, because the form is hidden rather than disposed and
        ' Load can run again.
        If (CoordinateSystemControl Is Nothing) Then
            CoordinateSystemControl = My.Forms.frmMain.CoordinateSystemComboBox(txtCoordinateSystem)
            AddHandler CoordinateSystemControl.SelectedValueChanged, AddressOf ChangedCoordinateSystem
            Me.Controls.Add(CoordinateSystemControl)
        End If

        ' Builds the offset editors before the lines below read their positions.
        ChangedCoordinateSystem(Nothing, Nothing) 'ensure the form initialises

        TxtPick.Left = DeltaXControl.Left + DeltaXControl.rtbData.Left
        ' Makes the pick message span from the X editor's data box to the right edge of its unit
        ' control.
        TxtPick.Width = DeltaXControl.Left + DeltaXControl.UnitControl.Right - TxtPick.Left
    End Sub

    Private Sub frmMove_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' A user close is turned into a hide, so this form instance and its editors survive
            ' for the next use.
            e.Cancel = True
            cmdClose_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        ClearPickingMode()
        Me.Hide()
    End Sub

#Region "Mouse Picking"
    Private PickedPoint1 As VectorDouble? = Nothing

    ''' <summary>
    ''' Picking is a two-click sequence: the first click stores the start, and the second sets the
    ''' offset.
    ''' </summary>
    Private Sub CmdPickPoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPickPoints.Click
        PickedPoint1 = Nothing
        SetPickMessage("Pick start point")
        CommonCode.UIState.SetPickPoint(AddressOf Me.PickPoint)
    End Sub

    Private Sub PickPoint(ByVal nodeId As Integer, ByVal position As VectorDouble)
        If Not PickedPoint1.HasValue Then
            PickedPoint1 = position
            SetPickMessage("Pick end point")
        Else
            ' For example, start (1,2,3) and end (4,2,0) give an offset of (3,0,-3).
            Dim delta As VectorDouble = position.Minus(PickedPoint1.Value)
            DeltaXControl.NativeValueConstant = delta.X
            DeltaYControl.NativeValueConstant = delta.Y
            DeltaZControl.NativeValueConstant = delta.Z
            ClearPickingMode()
        End If

    End Sub

    Private Sub SetPickMessage(ByVal message As String)
        TxtPick.Text = message
        TxtPick.ForeColor = Color.Red
        TxtPick.BackColor = TxtPick.BackColor
    End Sub

    Private Sub ClearPickingMode()
        TxtPick.Clear()
        ' The mouse mode is reset only while it is still in point picking, so a mode the user has
        ' since chosen is left alone.
        If CommonCode.UIState.MouseMode = MouseModeType.PickPoint Then CommonCode.UIState.MouseMode = MouseModeType.SelectRectangle
    End Sub
#End Region

End Class
