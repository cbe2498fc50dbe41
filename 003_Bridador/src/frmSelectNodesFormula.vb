' Dialog that selects nodes in the active model from a formula with a left and a right expression
' over x, y and z, read in a position unit picked by a unit control. The unit control is built on
' first load, and Apply runs the selection and then refreshes the views. A user close is turned
' into a hide, so the form instance and its unit control are kept and reused.
Imports System.Windows.Forms

Friend Class frmSelectNodesFormula
    Private PositionUnitControl As UnitChooserControl

    Private ReadOnly Property PositionUnit() As UnitClass
        Get
            Return PositionUnitControl.GetUnit()
        End Get
    End Property

    ''' <summary>
    ''' Nothing happens when no model is active; units are suggested before PositionUnit is read for
    ''' the selection.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdApply.Click
        If Project.AModelActive() Then
            DefaultUnitSystem.SuggestUnits({PositionUnitControl})
            Project.ActiveModel.SelectNodesByFormula(rtbLhs1.Text, RtbRhs1.Text, PositionUnit)
            WindowView.RefreshAll(False)
        End If
    End Sub

    ''' <summary>
    ''' Both formula boxes share this handler, so the sender picks which box gets highlighted.
    ''' </summary>
    Private Sub rtbhs_TextChanged(sender As Object, e As EventArgs) Handles rtbLhs1.TextChanged, RtbRhs1.TextChanged
        Dim variables = New List(Of String)
        variables.Add("x")
        variables.Add("y")
        variables.Add("z")
        CommonUtilities.FormulaErrorHighlight(CType(sender, RichTextBox), variables.ToArray())
    End Sub

    Private Sub picFormulaHelp_Click(sender As Object, e As EventArgs) Handles picFormulaHelp.Click
        Dim ctrl = CType(sender, Control)
        UIState.ShowForm(frmFormulaHelp, False, New Point(ctrl.TopLevelControl.Right, ctrl.TopLevelControl.Top))
    End Sub

    Private Sub frmSelectNodesFormula_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' User closes are cancelled and sent through the cancel path, which hides rather than
        ' disposes the form and also closes the formula help form.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            CmdCancel_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdCancel.Click
        Hide()
        Call frmFormulaHelp.Close()
    End Sub
    Private Sub frmSelectNodesFormula_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The Nothing check means the unit control is built and added at most once per form
        ' instance.
        If PositionUnitControl Is Nothing Then
            Dim unit = DefaultUnitSystem(QuantityType.First).UIEditControl
            PositionUnitControl = unit
            Controls.Add(PositionUnitControl)
            PositionUnitControl.TabIndex = 3
            PositionUnitControl.Width = PositionUnitControl.Height * 4
            PositionUnitControl.BringToFront()
            ' The control sits one control height plus 3 pixels below the left box, right-aligned
            ' to it, and the label is then centred vertically on it.
            PositionUnitControl.Top = rtbLhs1.Bottom + 3 + PositionUnitControl.Height
            PositionUnitControl.Left = rtbLhs1.Right - PositionUnitControl.Width + 2
            lblPosition.Top = (PositionUnitControl.Top + PositionUnitControl.Height \ 2) - lblPosition.Height \ 2
        End If
    End Sub

End Class
