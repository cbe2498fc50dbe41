''' <summary>
''' Docks unit chooser controls beneath the list text box, lining them up from right to left along
''' the bottom edge.
''' </summary>
Class ListEditorControl
    Dim UnitControls As New List(Of UnitChooserControl)
    Public Sub AddUnitControl(newUnitControl As UnitChooserControl)
        UnitControls.Add(newUnitControl)
        Controls.Add(newUnitControl)
        'OK...a quick and dirty solution just for just 2 units....
        txtList.Height = Me.ClientSize.Height * 100 \ 130
        newUnitControl.Top = txtList.Height
        For i = 0 To UnitControls.Count - 2
            ' Earlier controls shift left by the new control's width, so the newest one sits at
            ' the right edge.
            UnitControls(i).Left -= newUnitControl.Width
        Next
        newUnitControl.Left = Me.ClientSize.Width - newUnitControl.Width
        ' The anchors keep the control in the bottom-right corner when the editor is resized.
        newUnitControl.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom
    End Sub
    Public Function GetUnitControl(index As Integer) As UnitChooserControl
        Return UnitControls(index)
    End Function

End Class
