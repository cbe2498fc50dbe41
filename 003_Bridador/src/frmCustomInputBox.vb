' Builds a small input dialog from fixed designer slots: eleven labels lbl0 to lbl10, each paired
' with a placeholder txt0 to txt10 that only supplies a position. SetFieldNames shows a caption on
' the first labels, and SetFields puts caller-supplied LoadComponentEditorSimple editors at the
' placeholder positions, aligns the labels, and sizes the form. Both methods write NumberOfFields,
' so the later call sets the shared count. Editors from an earlier SetFields call are removed from
' the form before new ones are added.
Option Strict On
Friend Class frmCustomInputBox
    Inherits System.Windows.Forms.Form
    Dim FieldInputs2() As LoadComponentEditorSimple
    Dim NumberOfFields As Integer

    Sub SetFieldNames(ByVal ParamArray FieldNames() As String)
        NumberOfFields = FieldNames.Length
        'Hide all labels
        For Each c As Control In Me.Controls
            ' Every label on the form is hidden here, not only lbl0 to lbl10, and only the first
            ' names passed are shown again.
            If TypeOf c Is Label Then c.Visible = False
        Next

        For i As Integer = 0 To NumberOfFields - 1
            ' Only indexes 0 to 10 have a label, so any extra names are ignored.
            Select Case i
                Case 0
                    lbl0.Text = FieldNames(i)
                    lbl0.Visible = True
                Case 1
                    lbl1.Text = FieldNames(i)
                    lbl1.Visible = True
                Case 2
                    lbl2.Text = FieldNames(i)
                    lbl2.Visible = True
                Case 3
                    lbl3.Text = FieldNames(i)
                    lbl3.Visible = True
                Case 4
                    lbl4.Text = FieldNames(i)
                    lbl4.Visible = True
                Case 5
                    lbl5.Text = FieldNames(i)
                    lbl5.Visible = True
                Case 6
                    lbl6.Text = FieldNames(i)
                    lbl6.Visible = True
                Case 7
                    lbl7.Text = FieldNames(i)
                    lbl7.Visible = True
                Case 8
                    lbl8.Text = FieldNames(i)
                    lbl8.Visible = True
                Case 9
                    lbl9.Text = FieldNames(i)
                    lbl9.Visible = True
                Case 10
                    lbl10.Text = FieldNames(i)
                    lbl10.Visible = True
            End Select
        Next
    End Sub
    Sub SetFields(ByVal newPicture As Drawing.Image, ByVal ParamArray Fields() As LoadComponentEditorSimple)
        ' Without this removal, a second call would leave the old editors on the form under the
        ' new ones.
        If FieldInputs2 IsNot Nothing Then
            For Each x In FieldInputs2
                Controls.Remove(x)
            Next
        End If
        NumberOfFields = Fields.Length
        FieldInputs2 = Fields

        For i As Integer = 0 To NumberOfFields - 1
            ' An empty slot gets a hidden dimensionless editor, so indexing the array later in
            ' this method still finds a control.
            If FieldInputs2(i) Is Nothing Then
                FieldInputs2(i) = New LoadComponentEditorSimple(DefaultUnitSystem(QuantityType.Dimensionless), 0.ToString, "", False)
                FieldInputs2(i).Visible = False
            End If
            Controls.Add(FieldInputs2(i))
            ' Editors past index 10 are added but keep their default location.
            Select Case i
                Case 0
                    FieldInputs2(i).Location = txt0.Location
                Case 1
                    FieldInputs2(i).Location = txt1.Location
                Case 2
                    FieldInputs2(i).Location = txt2.Location
                Case 3
                    FieldInputs2(i).Location = txt3.Location
                Case 4
                    FieldInputs2(i).Location = txt4.Location
                Case 5
                    FieldInputs2(i).Location = txt5.Location
                Case 6
                    FieldInputs2(i).Location = txt6.Location
                Case 7
                    FieldInputs2(i).Location = txt7.Location
                Case 8
                    FieldInputs2(i).Location = txt8.Location
                Case 9
                    FieldInputs2(i).Location = txt9.Location
                Case 10
                    FieldInputs2(i).Location = txt10.Location
            End Select
        Next

        'Adjust label locations
        lbl0.Left = CInt(txt0.Left - lbl0.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl1.Left = CInt(txt1.Left - lbl1.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl2.Left = CInt(txt2.Left - lbl2.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl3.Left = CInt(txt3.Left - lbl3.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl4.Left = CInt(txt4.Left - lbl4.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl5.Left = CInt(txt5.Left - lbl5.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl6.Left = CInt(txt6.Left - lbl6.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl7.Left = CInt(txt7.Left - lbl7.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl8.Left = CInt(txt8.Left - lbl8.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl9.Left = CInt(txt9.Left - lbl9.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)
        lbl10.Left = CInt(txt10.Left - lbl10.Width - 6 * Me.CurrentAutoScaleDimensions.Width / 96)

        Dim fScale As Single = 1.07!
        ' The last editor sets the height, so at least one field must be passed; with its bottom
        ' at 320, cmdOK 23 tall and 96 DPI, 1.07 times 393 gives 421.
        Me.Height = CInt(fScale * (FieldInputs2(NumberOfFields - 1).Top + FieldInputs2(NumberOfFields - 1).Height + cmdOK.Height + 50 * Me.CurrentAutoScaleDimensions.Height / 96))
        ' Without a picture the width is fixed at a scaled 430; with one, the width is left alone
        ' and the height is kept at least a scaled 284 so the image fits.
        If newPicture Is Nothing Then
            Me.Width = CInt(fScale * 430 * Me.CurrentAutoScaleDimensions.Width / 96)
            pic1.Visible = False
        Else
            Me.Height = Math.Max(CInt(fScale * 284 * Me.CurrentAutoScaleDimensions.Height / 96), Me.Height)
            pic1.Image = newPicture
            pic1.Visible = True
        End If
    End Sub
End Class
