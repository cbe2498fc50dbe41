' Extrudes the modeler model's selected faces or nodes, driven by a small dialog. On load, formula
' editors are attached to the thickness and subdivision text boxes, and the Apply handler reads
' both. Apply checks its inputs, saves an undo point, builds a direction from the option buttons
' and passes everything to MeshTools.Extrude. A user close only hides the form so it can be shown
' again.
Partial Friend Class frmExtrude

    Dim ThicknessControl As LoadComponentEditorSimple
    Dim NumberControl As LoadComponentEditorSimple

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' CInt rounds to the nearest integer, with halves going to even. For example, 2.5 becomes
        ' 2 and 0.4 becomes 0, which the check below then rejects.
        Dim n As Integer = CInt(NumberControl.NativeValueConstant)
        Dim Thickness As Double = ThicknessControl.NativeValueConstant

        If Project.ModelerModel.NamedSelections.CurrentType = SelectionType.Nodes And (optNNeg.Checked Or optNPos.Checked) Then
            MsgBox("Normal direction is not allowed for extruding from nodes.")
            Exit Sub
        End If

        ' All checks run before SaveForUndo, so rejected input leaves no undo entry.
        If n <= 0 Then
            MsgBox("Subdivisions must be greater than zero.")
            Exit Sub
        End If

        If Thickness = 0 Then
            MsgBox("Thickness must be non-zero.")
            Exit Sub
        End If

        Dim Model = Project.ModelerModel
        Dim Faces = Model.SelectedFaces
        Dim Nodes = Model.SelectedNodes(False, False)

        If Faces.Count = 0 And Nodes.Count = 0 Then
            MsgBox("Select some faces or nodes first.")
            Exit Sub
        End If

        Project.SaveForUndo()

        ' When a normal option is checked, d stays Nothing and FlipFaces carries the sign. For
        ' example, optNNeg gives d = Nothing and FlipFaces = -1, while axis options keep FlipFaces
        ' at 0.
        Dim d As VectorDouble?

        If optXPos.Checked Then d = VectorDouble.UnitAxis(AxisType.X)
        If optYPos.Checked Then d = VectorDouble.UnitAxis(AxisType.Y)
        If optZPos.Checked Then d = VectorDouble.UnitAxis(AxisType.Z)

        Dim FlipFaces As Integer = 0
        If optNPos.Checked Then FlipFaces = 1

        If optXNeg.Checked Then d = VectorDouble.UnitAxis(AxisType.X).Times(-1)
        If optYNeg.Checked Then d = VectorDouble.UnitAxis(AxisType.Y).Times(-1)
        If optZNeg.Checked Then d = VectorDouble.UnitAxis(AxisType.Z).Times(-1)
        If optNNeg.Checked Then FlipFaces = -1

        MeshTools.Extrude(Model, Faces, FlipFaces, Thickness, n, d, False, Nodes)

        DefaultUnitSystem.SuggestUnits({ThicknessControl})
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub frmExtrude_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Thickness starts at 0, so the user must enter a non-zero value before Apply succeeds.
        AddFormulaEditorControl(Me.Controls, ThicknessControl, txtThickness, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.ValueEditor)
        AddFormulaEditorControl(Me.Controls, NumberControl, txtNumberOfElements, QuantityType.Dimensionless, 1.0, LoadComponentEditorSimple.StyleType.ValueEditor)
    End Sub

    Private Sub frmExtrude_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only user-initiated closes are cancelled, so other close reasons still close the form.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            cmdClose_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Hide()
    End Sub

End Class
