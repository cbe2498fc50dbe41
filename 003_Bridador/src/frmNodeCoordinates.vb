''' <summary>
''' Edits the coordinates of the selected nodes in a chosen coordinate system. A box left blank
''' keeps each node's own value on that axis. ChangedCoordinatesHandler is called whenever a
''' coordinate system is chosen and sets the values shown through the default property.
''' </summary>
Partial Friend Class frmNodeCoordinates

    ''' <summary>
    ''' A coordinate equal to this marks values that differ between the nodes; its box is left
    ''' blank.
    ''' </summary>
    Private Const MixedValue As Double = 1.0633823966279327E+37

    Public XControl, YControl, ZControl As LoadComponentEditorSimple
    Public ChangedCoordinatesHandler As Func(Of frmNodeCoordinates, ICoordinateSystem, Boolean)
    Private _CurrentCoordinateSystem As ICoordinateSystem
    Private CoordinateSystemControl As ComboBox

    Public ReadOnly Property CurrentCoordinateSystem As ICoordinateSystem
        Get
            Return _CurrentCoordinateSystem
        End Get
    End Property

    ''' <summary>
    ''' Shows the coordinates in the given system, rebuilding the three editors for its axis
    ''' quantities.
    ''' </summary>
    Default Public WriteOnly Property Item(coordinateSystem As ICoordinateSystem) As VectorDouble
        Set(value As VectorDouble)
            _CurrentCoordinateSystem = coordinateSystem
            SetEditor(XControl, txtX, AxisType.X, value.X)
            SetEditor(YControl, txtY, AxisType.Y, value.Y)
            SetEditor(ZControl, txtZ, AxisType.Z, value.Z)
            lblX.Text = coordinateSystem.CoordinateName(AxisType.X)
            lblY.Text = coordinateSystem.CoordinateName(AxisType.Y)
            lblZ.Text = coordinateSystem.CoordinateName(AxisType.Z)
        End Set
    End Property

    Private Sub SetEditor(ByRef editor As LoadComponentEditorSimple, locator As Control, axis As AxisType, nativeValue As Double)
        If editor IsNot Nothing Then Controls.Remove(editor)
        editor = Nothing
        Dim isMixed = nativeValue = MixedValue
        CommonCode.AddFormulaEditorControl(Controls, editor, locator, _CurrentCoordinateSystem.Quantity(axis), If(isMixed, 0.0, nativeValue), LoadComponentEditorSimple.StyleType.ValueEditor)
        If isMixed Then editor.rtbData.Text = ""
    End Sub

    Private Sub frmNodeCoordinates_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If CoordinateSystemControl Is Nothing Then
            CoordinateSystemControl = My.Forms.frmMain.CoordinateSystemComboBox(txtCoordinateSystem)
            AddHandler CoordinateSystemControl.SelectedValueChanged, AddressOf ChangedCoordinateSystem
            Controls.Add(CoordinateSystemControl)
        End If
        ChangedCoordinateSystem(Nothing, Nothing)
    End Sub

    Private Sub ChangedCoordinateSystem(sender As Object, e As EventArgs)
        Dim cs = CType(CoordinateSystemControl.SelectedItem, ICoordinateSystem)
        If cs Is Nothing Then Exit Sub
        If ChangedCoordinatesHandler IsNot Nothing Then
            ChangedCoordinatesHandler(Me, cs)
        Else
            Me(cs) = New VectorDouble(0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Every box that is filled must hold a valid formula.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        For Each editor In {XControl, YControl, ZControl}
            If editor.rtbData.Text.Trim <> "" AndAlso New MathExpression(editor.rtbData.Text, LoadComponentEditorSimple.VariableNames).HasError Then
                MsgBox("Enter a number, or leave the box blank to keep the nodes' values.", MsgBoxStyle.Exclamation)
                Return
            End If
        Next
        CommonCode.DefaultUnitSystem.SuggestUnits(XControl, YControl, ZControl)
        DialogResult = DialogResult.OK
    End Sub
End Class
