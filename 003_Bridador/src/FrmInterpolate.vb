''' <summary>
''' Gives the value of the result shown in the active solution at any point inside the mesh,
''' interpolated from the nodes of the element that holds the point.
''' </summary>
Partial Friend Class FrmInterpolate

    ''' <summary>
    ''' Created at load time by AddFormulaEditorControl at the places of lblX, lblY and lblZ, as
    ''' length editors starting at 0.0.
    ''' </summary>
    Private XControl, YControl, ZControl As LoadComponentEditorSimple

    Private Sub FrmInterpolate_Load(sender As Object, e As EventArgs) Handles Me.Load
        CommonCode.AddFormulaEditorControl(Controls, XControl, lblX, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
        CommonCode.AddFormulaEditorControl(Controls, YControl, lblY, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
        CommonCode.AddFormulaEditorControl(Controls, ZControl, lblZ, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
        XControl.lblTitle.Text = "X"
        YControl.lblTitle.Text = "Y"
        ZControl.lblTitle.Text = "Z"
        ' The shown result is read once at load. Evaluate stays disabled when no result is shown,
        ' so the click handler mostly sees a macro.
        Dim macro = CommonCode.Project.SolutionObjects.ActiveFieldMacro
        lblVariable.Text = If(macro Is Nothing, "No result is shown.", macro.MacroDisplayName)
        cmdEvaluate.Enabled = macro IsNot Nothing
    End Sub

    Private Sub cmdEvaluate_Click(sender As Object, e As EventArgs) Handles cmdEvaluate.Click
        ' Invalid formulas stop the evaluation before any model or result is looked up.
        If Not frmRotate.FormulaEditorsValid(XControl, YControl, ZControl) Then Return
        ' The model and macro are read again at each click rather than kept from load, and the
        ' handler returns silently if either is missing.
        Dim model = CommonCode.Project.ActiveSolutionModel
        Dim macro = CommonCode.Project.SolutionObjects.ActiveFieldMacro
        If model Is Nothing OrElse macro Is Nothing Then Return
        Dim fieldVariables = model.FieldVariableGroup.ActiveFieldVariables
        ' Indexing the macro with the active variables picks the one variable to interpolate.
        Dim fieldVariableId = macro(fieldVariables)
        Dim point As New VectorDouble(XControl.NativeValueConstant, YControl.NativeValueConstant, ZControl.NativeValueConstant)
        ' The point is in native units. A result without a value means no element holds the point
        ' or the result has no value there.
        Dim value = model.Interpolate(fieldVariableId, point, fieldVariables)
        If value.HasValue Then
            ' The display unit is chosen per variable by the macro, then the value is converted
            ' and formatted to six significant digits.
            Dim unit = macro.DisplayUnit(fieldVariableId)
            TxtResult.Text = unit.MakeString(unit.ConvertToUser(value.Value), "G6")
        Else
            TxtResult.Text = "No value: the point is outside the mesh or the result has no value there."
        End If
        ' Units are suggested from the three editors after each evaluation.
        CommonCode.DefaultUnitSystem.SuggestUnits(XControl, YControl, ZControl)
    End Sub
End Class
