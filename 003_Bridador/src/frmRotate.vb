''' <summary>
''' Rotates the selected nodes, or a copy of them with their elements, about an axis parallel to X,
''' Y or Z through a given center.
''' </summary>
Partial Friend Class frmRotate

    Private CenterXControl, CenterYControl, CenterZControl, AngleControl As LoadComponentEditorSimple

    Private Sub frmRotate_Load(sender As Object, e As EventArgs) Handles Me.Load
        If AngleControl Is Nothing Then
            CommonCode.AddFormulaEditorControl(Controls, CenterXControl, lblX, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CommonCode.AddFormulaEditorControl(Controls, CenterYControl, lblY, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CommonCode.AddFormulaEditorControl(Controls, CenterZControl, lblZ, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CommonCode.AddFormulaEditorControl(Controls, AngleControl, lblAngle, QuantityType.Angle, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CenterXControl.lblTitle.Text = "X"
            CenterYControl.lblTitle.Text = "Y"
            CenterZControl.lblTitle.Text = "Z"
            AngleControl.lblTitle.Text = "Angle"
        End If
    End Sub

    Private Function Axis() As VectorDouble
        If optX.Checked Then Return VectorDouble.UnitAxis(AxisType.X)
        If optY.Checked Then Return VectorDouble.UnitAxis(AxisType.Y)
        Return VectorDouble.UnitAxis(AxisType.Z)
    End Function

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        If Not FormulaEditorsValid(AngleControl, CenterXControl, CenterYControl, CenterZControl) Then Return
        Dim model = CommonCode.Project.ModelerModel
        If model.SelectedNodes(False, True).Count = 0 Then
            MsgBox("Select nodes or elements first.")
            Return
        End If
        CommonCode.Project.SaveForUndo()
        Dim center As New VectorDouble(CenterXControl.NativeValueConstant, CenterYControl.NativeValueConstant, CenterZControl.NativeValueConstant)
        RotateNodes(model, model.SelectedNodes(False, True), chkCopy.Checked, Axis(), center, AngleControl.NativeValueConstant)
        CommonCode.DefaultUnitSystem.SuggestUnits(CenterXControl, CenterYControl, CenterZControl, AngleControl)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Rotates the nodes (or, with copy, a copy of the mesh they carry) by angle radians about the
    ''' axis through center, right-handed.
    ''' </summary>
    Public Shared Sub RotateNodes(model As ModelData, nodes As List(Of Integer), copy As Boolean, axis As VectorDouble, center As VectorDouble, angle As Double)
        Dim selection As IEnumerable(Of Integer) = nodes
        If copy Then selection = MeshTools.CopyMesh(model, nodes, Nothing)
        Dim rotation = LittleMatrix.RotationMatrixAxisAngle(axis.Normalized, angle)
        For Each nodeId In selection
            model.Mesh.Coordinates(nodeId) = rotation.Times(model.Mesh.Coordinates(nodeId).Minus(center)).Plus(center)
        Next
    End Sub

    ''' <summary>
    ''' Each editor must hold a number or a valid formula; a blank or faulty one is refused with a
    ''' message naming it.
    ''' </summary>
    Public Shared Function FormulaEditorsValid(ParamArray editors() As LoadComponentEditorSimple) As Boolean
        For Each editor In editors
            Dim text = editor.rtbData.Text.Trim
            If text = "" OrElse New MathExpression(text, LoadComponentEditorSimple.VariableNames).HasError Then
                MsgBox("Enter a number for " & editor.lblTitle.Text & ".", MsgBoxStyle.Exclamation)
                editor.rtbData.Focus()
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Closing only hides the form, so its settings are kept for the next use.
    ''' </summary>
    Private Sub frmRotate_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Hide()
    End Sub
End Class
