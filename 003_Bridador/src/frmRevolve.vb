''' <summary>
''' Revolves the selected faces (or, for curves, the selected nodes) about an axis parallel to X, Y
''' or Z through a given point, making new elements.
''' </summary>
Partial Friend Class frmRevolve

    ''' <summary>
    ''' The five editors are created on first Load and kept while the form is only hidden, so the
    ''' center, angle and element count entered last are still there on the next opening.
    ''' </summary>
    Private CenterXControl, CenterYControl, CenterZControl, AngleControl, NumberControl As LoadComponentEditorSimple

    Private Sub frmRevolve_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' AngleControl is filled by the fourth of the five calls below, so a non-Nothing value
        ' means the editors already exist and the guard keeps them from being added twice.
        If AngleControl Is Nothing Then
            CommonCode.AddFormulaEditorControl(Controls, CenterXControl, lblX, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CommonCode.AddFormulaEditorControl(Controls, CenterYControl, lblY, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CommonCode.AddFormulaEditorControl(Controls, CenterZControl, lblZ, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CommonCode.AddFormulaEditorControl(Controls, AngleControl, lblAngle, QuantityType.Angle, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            ' The element count starts at 1, the only editor here that does not start at 0.
            CommonCode.AddFormulaEditorControl(Controls, NumberControl, lblNumber, QuantityType.Dimensionless, 1.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CenterXControl.lblTitle.Text = "X"
            CenterYControl.lblTitle.Text = "Y"
            CenterZControl.lblTitle.Text = "Z"
            AngleControl.lblTitle.Text = "Angle"
            NumberControl.lblTitle.Text = "Elements"
        End If
    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        ' Stops at the first blank or unparsable editor, shows a message naming it and puts focus
        ' there, so nothing further is read.
        If Not frmRotate.FormulaEditorsValid(AngleControl, NumberControl, CenterXControl, CenterYControl, CenterZControl) Then Return
        ' CInt rounds to the nearest whole number, with halves going to the even neighbour: 0.4
        ' becomes 0 and is refused below, and 2.5 becomes 2.
        Dim n = CInt(NumberControl.NativeValueConstant)
        If n <= 0 Then
            MsgBox("Elements must be greater than zero.", MsgBoxStyle.Exclamation)
            Return
        End If
        If AngleControl.NativeValueConstant = 0 Then
            MsgBox("Angle must be non-zero.", MsgBoxStyle.Exclamation)
            Return
        End If
        Dim model = CommonCode.Project.ModelerModel
        Dim faces = model.SelectedFaces
        Dim nodes = model.SelectedNodes(False, False)
        ' Either list may be empty, but not both. Both are passed to Revolve.
        If faces.Count = 0 And nodes.Count = 0 Then
            MsgBox("Select some faces or nodes first.")
            Return
        End If
        ' The undo point is stored only after every check has passed, so a refused input leaves no
        ' empty undo step.
        CommonCode.Project.SaveForUndo()
        ' X if optX is checked, otherwise Y if optY is checked, otherwise Z.
        Dim axis = If(optX.Checked, AxisType.X, If(optY.Checked, AxisType.Y, AxisType.Z))
        Dim origin As New VectorDouble(CenterXControl.NativeValueConstant, CenterYControl.NativeValueConstant, CenterZControl.NativeValueConstant)
        MeshTools.Revolve(model, faces, axis, origin, AngleControl.NativeValueConstant, n, nodes)
        CommonCode.DefaultUnitSystem.SuggestUnits(CenterXControl, CenterYControl, CenterZControl, AngleControl)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub frmRevolve_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Hide()
    End Sub
End Class
