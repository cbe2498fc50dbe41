''' <summary>
''' Base overlay control that shows a text box with a unit chooser placed at its lower right corner.
''' Subclasses supply Display, and the protected SetSize sizes the overlay to fit the measured text
''' and an optional bottom text. It then places the overlay near Position inside the main form's
''' render panel.
''' </summary>
Friend MustInherit Class TextBoxOverlay
	Inherits UserControl

	Protected WithEvents UnitChooser As UnitChooserControl

	Public Position As Point

	Public MustOverride Sub Display()

	Public Sub New()
		InitializeComponent()
		' The chooser is built from the default unit system's entry for the first quantity type.
		UnitChooser = CommonCode.DefaultUnitSystem(QuantityType.First).UIEditControl()
		Controls.Add(UnitChooser)
		UnitChooser.BringToFront()
	End Sub

	Protected Sub SetSize()
		Dim textSize As Size = txtContent.Size
		Dim messageSize As Size = TextRenderer.MeasureText(txtContent.Text, txtContent.Font)
		' The text width is widened by 30%, so 100 px of measured text gives 130 px. The chooser's
		' width then acts as a minimum.
		messageSize.Width *= 1.3
		messageSize.Width = Math.Max(messageSize.Width, UnitChooser.Width)
		messageSize.Height += 10
		messageSize.Height += UnitChooser.Height
		messageSize.Width = Math.Max(messageSize.Width, textSize.Width)
		messageSize.Height = Math.Max(messageSize.Height, textSize.Height)
		txtContent.Size = messageSize ' So it is visible ...

		Dim buttonSize As Size
		If Not String.IsNullOrEmpty(TxtBottom.Text) Then
			buttonSize = TextRenderer.MeasureText(TxtBottom.Text, TxtBottom.Font)
			buttonSize.Width *= 1.2
			buttonSize.Height += 10
		Else
			buttonSize = New Size(0, 0)
		End If

		Me.Width = Math.Max(messageSize.Width, buttonSize.Width)
		Me.Height = messageSize.Height + buttonSize.Height

		' The overlay is offset 20 px from Position but kept inside the panel. For example, with a
		' panel width of 800, an overlay width of 300 and Position.X of 600, Left becomes Min(620,
		' 500) = 500.
		Left = Math.Min(frmMain.pnlRender.ClientRectangle.Left + Me.Position.X + 20, frmMain.pnlRender.Width - Width)
		Top = Math.Min(frmMain.pnlRender.ClientRectangle.Top + Me.Position.Y + 20, frmMain.pnlRender.Height - Height)

		' Aligns the chooser's bottom with the text box's bottom and its right edge with the
		' overlay's right edge.
		UnitChooser.Top = txtContent.Bottom - UnitChooser.Height
		UnitChooser.Left = Width - UnitChooser.Width
	End Sub

	Private Sub UnitChooser_Changed(sender As Object, e As EventArgs) Handles UnitChooser.SelectedIndexChanged
		CommonCode.DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {UnitChooser})

	End Sub
End Class
