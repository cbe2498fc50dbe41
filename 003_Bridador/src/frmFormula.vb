''' <summary>
''' Edits a user formula over solution variables, coordinates and time, and the units in which its
''' variables are taken.
''' </summary>
Partial Friend Class frmFormula

    ''' <summary>
    ''' The variable symbols, used for highlighting and for parsing on OK. They are Nothing before
    ''' SetupForm, which rtbFormula_TextChanged checks.
    ''' </summary>
    Private VariableNames() As String
    Private ReadOnly UnitChoosers As New Dictionary(Of QuantityType, UnitChooserControl)
    ''' <summary>
    ''' The caller's dictionary; GetUnits returns copies and leaves it unchanged.
    ''' </summary>
    Private Units As Dictionary(Of QuantityType, UnitClass)

    Public Sub SetupForm(variables As IList(Of FieldMacroFormula.VariableData), formula As String, units As Dictionary(Of QuantityType, UnitClass))
        Me.Units = units
        ' Set before the formula text below, because that assignment raises TextChanged, which
        ' highlights only once the names exist.
        VariableNames = (From v In variables Select v.Symbol).ToArray
        lstVariables.Items.Clear()
        lstVariables.Items.AddRange(VariableNames)
        rtbFormula.Text = formula

        ' Cleared so SetupForm can run again without leaving old rows.
        pnlUnits.Controls.Clear()
        UnitChoosers.Clear()
        Dim top = 4
        ' One row per quantity: the label at x 4, set 4 px lower to line up with the chooser at x
        ' 140. The next row starts 4 px below the chooser.
        For Each quantity In units.Keys
            Dim label As New Label With {.AutoSize = True, .Text = quantity.ToString, .Location = New Point(4, top + 4)}
            Dim chooser = units(quantity).UIEditControl()
            chooser.Visible = True
            chooser.Location = New Point(140, top)
            pnlUnits.Controls.Add(label)
            pnlUnits.Controls.Add(chooser)
            ' Keyed by quantity so GetUnits can find each chooser.
            UnitChoosers(quantity) = chooser
            top = chooser.Bottom + 4
        Next
    End Sub

    ''' <summary>
    ''' The units as chosen on the form; quantities without a chooser keep their unit.
    ''' </summary>
    Public Function GetUnits() As Dictionary(Of QuantityType, UnitClass)
        Dim result As New Dictionary(Of QuantityType, UnitClass)
        For Each quantity In Units.Keys
            ' Copied so the form's choices reach only the returned dictionary.
            Dim unit = Units(quantity).DeepCopy
            If UnitChoosers.ContainsKey(quantity) Then unit.UpdateFromControl(UnitChoosers(quantity))
            result(quantity) = unit
        Next
        Return result
    End Function

    Private Sub lstVariables_DoubleClick(sender As Object, e As EventArgs) Handles lstVariables.DoubleClick
        If lstVariables.SelectedItem Is Nothing Then Return
        ' Replaces any selected text, or inserts at the caret.
        rtbFormula.SelectedText = lstVariables.SelectedItem.ToString
        rtbFormula.Focus()
    End Sub

    Private Sub rtbFormula_TextChanged(sender As Object, e As EventArgs) Handles rtbFormula.TextChanged
        ' Highlights again after every edit, including text set by SetupForm.
        If VariableNames IsNot Nothing Then CommonUtilities.FormulaErrorHighlight(rtbFormula, VariableNames)
    End Sub

    ''' <summary>
    ''' A blank formula or one with errors (shown in red) is refused.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' A blank formula is refused before it is parsed, using the same variable names as the
        ' highlighting.
        If rtbFormula.Text.Trim = "" OrElse New MathExpression(rtbFormula.Text, VariableNames).HasError Then
            MsgBox("The formula has an error. The characters in red are not understood.", MsgBoxStyle.Exclamation)
            rtbFormula.Focus()
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
