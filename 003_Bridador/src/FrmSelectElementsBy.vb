''' <summary>
''' Replaces the active model's selection with elements picked by number and by shape. The typed
''' compact list is parsed and added first, then every element whose shape box is ticked is also
''' marked, so the result is the union of both criteria. An undo snapshot is saved before the old
''' selection is cleared.
''' </summary>
Public Class FrmSelectElementsBy
   Private Sub cmdApply_Click(sender As System.Object, e As System.EventArgs) Handles cmdApply.Click
      If Not Project.AModelActive() Then Exit Sub
      Project.SaveForUndo()
      Dim objModel As ModelData = Project.ActiveModel()
      objModel.ClearSelection()
      objModel.NamedSelections.CurrentType(objModel) = SelectionType.Elements
      For Each elemNum As Integer In ParseCompactList(TxtElementNumbers.Text)
         objModel.NamedSelections.AddElement(objModel, Nothing, elemNum)
      Next
      ' Indexed by ShapeType's integer value; slots without a checkbox stay False, so their shapes
      ' are never selected.
      Dim ticked As Boolean() = New Boolean(14) {}
      ticked(ShapeType.LINE2) = ChkLine2.Checked
      ticked(ShapeType.TRI3) = ChkTri3.Checked
      ticked(ShapeType.QUAD4) = ChkQuad4.Checked
      ticked(ShapeType.TET4) = ChkTet4.Checked
      ticked(ShapeType.PYR5) = ChkPyr5.Checked
      ticked(ShapeType.WEDGE6) = ChkWedge6.Checked
      ticked(ShapeType.HEX8) = ChkHex8.Checked
      ticked(ShapeType.LINE3) = ChkLine3.Checked
      ticked(ShapeType.TRI6) = ChkTri6.Checked
      ticked(ShapeType.QUAD8) = ChkQuad8.Checked
      ticked(ShapeType.TET10) = ChkTet10.Checked
      ticked(ShapeType.PYR13) = ChkPyr13.Checked
      ticked(ShapeType.WEDGE15) = ChkWedge15.Checked
      ticked(ShapeType.HEX20) = ChkHex20.Checked

      ' Elements are numbered from 1 to NumElements; an element already added from the list is
      ' simply marked again.
      For elemNum As Integer = 1 To objModel.NumElements
         If ticked(CInt(objModel.Mesh.Element(elemNum).Shape)) Then
            objModel.NamedSelections.CurrentSelectionHasElement(elemNum) = True
         End If
      Next
      WindowView.RefreshAll(False, True, Nothing, True)
   End Sub

   Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
      Me.Close()
   End Sub

   Private Sub FrmSelectElementsBy_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
      If Not Project.AModelActive() Then Exit Sub
      ' Fills the box with the current element selection in compact form, so it can be edited
      ' rather than retyped.
      TxtElementNumbers.Text = GenerateCompactList(Project.ActiveModel.SelectedElements(False, False), 0)
   End Sub

End Class
