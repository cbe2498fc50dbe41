''' <summary>
''' Lists what a formula may contain: operators, functions and constants understood by
''' MathExpression. Closing only hides it.
''' </summary>
Partial Friend Class frmFormulaHelp

    Private Sub frmFormulaHelp_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The help text is rebuilt on each Load, with the lines joined by CR LF for the text box.
        txtHelp.Text = String.Join(vbCrLf, {
            "Operators",
            "  +  -  *  /     arithmetic",
            "  ^              power, e.g. x^2",
            "  ( )            grouping",
            "  ;              separates function arguments, e.g. max(a; b)",
            "",
            "Functions",
            "  sin cos tan    angle in radians",
            "  asin acos atan",
            "  atan2(y; x)",
            "  log            natural logarithm",
            "  abs sqrt",
            "  max(a; b) min(a; b)",
            "  heaviside(x)   0 for x < 0, 1/2 at 0, 1 for x > 0",
            "  unittriangle(w; x)  triangle of width w and area 1 centered at 0",
            "",
            "Constants",
            "  pi  e",
            "",
            "Variables",
            "  x y z          coordinates of the node",
            "  t              time"})
        ' Puts the caret at the start with nothing selected, so the text is not shown highlighted.
        txtHelp.Select(0, 0)
    End Sub

    Private Sub frmFormulaHelp_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only closes by the user become a Hide, so the same instance can be shown again. Other
        ' close reasons let the form close.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub
End Class
