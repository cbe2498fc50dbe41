''' <summary>
''' Edits a linear constraint equation: a list of terms (coefficient, node, degree of freedom),
''' summed to equal a constant. New terms come from frmNewCETerm.
''' </summary>
Partial Friend Class frmConstraintEquation

    ''' <summary>
    ''' Callers read the terms from this list after OK. Its order is also the order of lstTerms,
    ''' since UpdateDisplay adds both in the same loop; cmdRemoveTerm relies on that to remove the
    ''' right term.
    ''' </summary>
    Public ReadOnly Terms As New List(Of ConstraintEquationEditorTerm)
    ''' <summary>
    ''' Highest node number cmdAddTerm accepts. The caller sets it before the form is used; left at
    ''' 0, every node is refused.
    ''' </summary>
    Public MaxNodeId As Integer

    ''' <summary>
    ''' Read from the text box on each access. Setting it does not redraw the equation, so call
    ''' UpdateDisplay afterwards.
    ''' </summary>
    Public Property Constant As Double
        Get
            Return ValDbl(txtConstant.Text)
        End Get
        Set(value As Double)
            txtConstant.Text = value.ToString
        End Set
    End Property

    Public Sub AddTerm(coefficient As ValueWithUnit, nodeId As Integer, dof As PointLoad.PointLoadType)
        ' Does not refresh the form; cmdAddTerm calls UpdateDisplay after adding.
        Terms.Add(New ConstraintEquationEditorTerm With {.Coefficient = coefficient, .NodeId = nodeId, .Dof = dof})
    End Sub

    ''' <summary>
    ''' Shows the equation as "c1 DOF1 + c2 DOF2 ... = constant" and lists the terms.
    ''' </summary>
    Public Sub UpdateDisplay()
        lstTerms.Items.Clear()
        ' The RTF group opened here is closed by the brace appended after the constant. For
        ' example, two terms and constant 5 give "{\rtf1\ansi t1 + t2 = 5}".
        Dim rtf As New System.Text.StringBuilder("{\rtf1\ansi ")
        For i = 0 To Terms.Count - 1
            If i > 0 Then rtf.Append(" + ")
            rtf.Append(Terms(i).PrettyPrint(True, False))
            lstTerms.Items.Add(Terms(i).Coefficient.ToString & " × " & PointLoad.TypeToShortTypeName(Terms(i).Dof) & " of node " & Terms(i).NodeId)
        Next
        ' With no terms the left side reads "0", so the equation is never blank.
        If Terms.Count = 0 Then rtf.Append("0")
        rtf.Append(" = " & Constant & "}")
        rtbEquation.Rtf = rtf.ToString
        ' Remove stays disabled while there is nothing to remove.
        cmdRemoveTerm.Enabled = Terms.Count > 0
    End Sub

    ''' <summary>
    ''' The node must exist in the model.
    ''' </summary>
    Private Sub cmdAddTerm_Click(sender As Object, e As EventArgs) Handles cmdAddTerm.Click
        Using termForm As New frmNewCETerm
            If CommonCode.UIState.ShowForm(termForm, True, Nothing) <> DialogResult.OK Then Return
            Dim nodeId = ValInt(termForm.txtNode.Text)
            ' With MaxNodeId = 50, both 0 and 51 are refused. The term dialog is already closed,
            ' so the term is discarded.
            If nodeId < 1 OrElse nodeId > MaxNodeId Then
                MsgBox("Node " & termForm.txtNode.Text & " does not exist. Enter a node number from 1 to " & MaxNodeId & ".", MsgBoxStyle.Exclamation)
                Return
            End If
            ' The coefficient takes the quantity of the chooser's unit, then its value and unit
            ' from the control.
            Dim coefficient As New ValueWithUnit(termForm.CoefficientControl.UnitChooser.QuantityId)
            coefficient.UpdateFromControl(termForm.CoefficientControl)
            AddTerm(coefficient, nodeId, termForm.GetDof)
        End Using
        UpdateDisplay()
    End Sub

    Private Sub cmdRemoveTerm_Click(sender As Object, e As EventArgs) Handles cmdRemoveTerm.Click
        If lstTerms.SelectedIndex >= 0 Then
            Terms.RemoveAt(lstTerms.SelectedIndex)
            UpdateDisplay()
        End If
    End Sub

    ''' <summary>
    ''' Redraws so the equation shows the constant just typed.
    ''' </summary>
    Private Sub txtConstant_Leave(sender As Object, e As EventArgs) Handles txtConstant.Leave
        UpdateDisplay()
    End Sub

    ''' <summary>
    ''' An equation needs at least one term and a numeric constant.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim value As Double
        ' Checked before the term count, so a bad constant is reported first.
        If Not Double.TryParse(txtConstant.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, value) Then
            MsgBox("The constant must be a number.", MsgBoxStyle.Exclamation)
            txtConstant.Focus()
            Return
        End If
        If Terms.Count = 0 Then
            MsgBox("Add at least one term.", MsgBoxStyle.Exclamation)
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
