''' <summary>
''' On load, passes the form's controls, ScaleFactorControl and TxtScaleFactor to
''' CommonCode.AddFormulaEditorControl as a dimensionless value editor, with 1 as an argument.
''' </summary>
Friend Class FrmTransferDisplacements
    Public ScaleFactorControl As LoadComponentEditorSimple

    Private Sub FrmTransferDisplacements_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CommonCode.AddFormulaEditorControl(Controls, ScaleFactorControl, Me.TxtScaleFactor, QuantityType.Dimensionless, 1,
            LoadComponentEditorSimple.StyleType.ValueEditor)
    End Sub
End Class
