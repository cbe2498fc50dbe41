''' <summary>
''' Lists per-node reaction forces and moments from six field values, with one value picked at a
''' time by radio buttons. SetUnits stores the six values and rebuilds a force unit chooser and a
''' moment unit chooser. Each chooser comes from the last non-null value of its kind, or from a
''' default unit when there is none. RefreshList relies on those choosers: it shows the chooser that
''' matches the pick and lists each node's value in that unit. It skips entries equal to one fixed
''' marker and shows their total. OK pushes each chooser's unit into every non-null value of its
''' kind.
''' </summary>
Class frmReactionForces
    Public ForceUnitControl As UnitChooserControl
    Public MomentUnitControl As UnitChooserControl
    Dim ForceXValues As FieldValueClass
    Dim ForceYValues As FieldValueClass
    Dim ForceZValues As FieldValueClass
    Dim MomentXValues As FieldValueClass
    Dim MomentYValues As FieldValueClass
    Dim MomentZValues As FieldValueClass

    Public Sub SetUnits(ByVal forceX As FieldValueClass, ByVal forceY As FieldValueClass, ByVal forceZ As FieldValueClass, ByVal momX As FieldValueClass, ByVal momY As FieldValueClass, ByVal momZ As FieldValueClass)
        Me.Controls.Remove(Me.ForceUnitControl)
        Me.Controls.Remove(Me.MomentUnitControl)
        If Me.ForceUnitControl IsNot Nothing Then Me.ForceUnitControl.Dispose()
        If Me.MomentUnitControl IsNot Nothing Then Me.MomentUnitControl.Dispose()

        Me.ForceXValues = forceX
        Me.ForceYValues = forceY
        Me.ForceZValues = forceZ
        Me.MomentXValues = momX
        Me.MomentYValues = momY
        Me.MomentZValues = momZ

        Me.ForceUnitControl = (New UnitClass(QuantityType.Force)).UIEditControl()
        If forceX IsNot Nothing Then Me.ForceUnitControl = forceX.UIEditControl()
        If forceY IsNot Nothing Then Me.ForceUnitControl = forceY.UIEditControl()
        If forceZ IsNot Nothing Then Me.ForceUnitControl = forceZ.UIEditControl()
        Me.Controls.Add(Me.ForceUnitControl)
        Me.ForceUnitControl.Top = Me.grpTextBoxSize.Bottom + 1
        Me.ForceUnitControl.Left = Me.txtForces.Right - Me.ForceUnitControl.Width
        AddHandler Me.ForceUnitControl.SelectedIndexChanged, AddressOf Me.RefreshList

        Me.MomentUnitControl = (New UnitClass(QuantityType.Moment)).UIEditControl()
        If momX IsNot Nothing Then Me.MomentUnitControl = momX.UIEditControl()
        If momY IsNot Nothing Then Me.MomentUnitControl = momY.UIEditControl()
        If momZ IsNot Nothing Then Me.MomentUnitControl = momZ.UIEditControl()
        Me.Controls.Add(Me.MomentUnitControl)
        Me.MomentUnitControl.Top = Me.grpTextBoxSize.Bottom + 1
        Me.MomentUnitControl.Left = Me.txtForces.Right - Me.MomentUnitControl.Width
        AddHandler Me.MomentUnitControl.SelectedIndexChanged, AddressOf Me.RefreshList

        Me.RefreshList(Nothing, Nothing)
    End Sub
    Private Sub RefreshList(ByVal sender As Object, ByVal e As EventArgs) Handles rdo1.CheckedChanged, rdo2.CheckedChanged, rdo3.CheckedChanged, rdo4.CheckedChanged, rdo5.CheckedChanged, rdo6.CheckedChanged
        Dim forceOn As FieldValueClass = Nothing
        If Me.rdo1.Checked Then forceOn = Me.ForceXValues
        If Me.rdo2.Checked Then forceOn = Me.ForceYValues
        If Me.rdo3.Checked Then forceOn = Me.ForceZValues
        If Me.rdo4.Checked Then forceOn = Me.MomentXValues
        If Me.rdo5.Checked Then forceOn = Me.MomentYValues
        If Me.rdo6.Checked Then forceOn = Me.MomentZValues

        Dim s As New System.Text.StringBuilder
        Dim unit As UnitClass
        If forceOn Is Me.ForceXValues Or forceOn Is Me.ForceYValues Or forceOn Is Me.ForceZValues Then
            Me.ForceUnitControl.Visible = True
            Me.MomentUnitControl.Visible = False
            unit = New UnitClass(QuantityType.Force)
            unit.UpdateFromControl(Me.ForceUnitControl)
        Else
            Me.ForceUnitControl.Visible = False
            Me.MomentUnitControl.Visible = True
            unit = New UnitClass(QuantityType.Moment)
            unit.UpdateFromControl(Me.MomentUnitControl)
        End If

        If forceOn Is Nothing Then
            Me.txtForces.Text = ""
            Me.lblTotal.Text = ""
        Else
            s.Append("Node" & vbTab & "Value" & vbCrLf & vbCrLf)
            Dim total As Double = 0
            For i As Integer = 1 To forceOn.NumberOfNodes()
                If forceOn.Item(i) <> 1.0633823966279327E+37 Then
                    total += forceOn.Item(i)
                    s.Append(i & vbTab & unit.ConvertToUser(forceOn.Item(i)) & vbCrLf)
                End If
            Next
            Me.txtForces.Text = s.ToString()
            Me.lblTotal.Text = "Total: " & unit.ConvertToUser(total)
        End If
    End Sub

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        If Me.ForceXValues IsNot Nothing Then Me.ForceXValues.UnitSelectedHandler(Me.ForceUnitControl, Nothing)
        If Me.ForceYValues IsNot Nothing Then Me.ForceYValues.UnitSelectedHandler(Me.ForceUnitControl, Nothing)
        If Me.ForceZValues IsNot Nothing Then Me.ForceZValues.UnitSelectedHandler(Me.ForceUnitControl, Nothing)
        If Me.MomentXValues IsNot Nothing Then Me.MomentXValues.UnitSelectedHandler(Me.MomentUnitControl, Nothing)
        If Me.MomentYValues IsNot Nothing Then Me.MomentYValues.UnitSelectedHandler(Me.MomentUnitControl, Nothing)
        If Me.MomentZValues IsNot Nothing Then Me.MomentZValues.UnitSelectedHandler(Me.MomentUnitControl, Nothing)
    End Sub

    Private Sub frmReactionForces_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'change height with designer to change size
        Me.txtForces.Height = grpTextBoxSize.Height
    End Sub
End Class
