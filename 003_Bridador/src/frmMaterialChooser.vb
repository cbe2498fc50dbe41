''' <summary>
''' Dialog that lists material names for picking one: SetupForm fills the list and preselects the
''' default material by reference, and SelectedMaterial maps the chosen name back through
''' MaterialCollection.GetByName.
''' </summary>
Friend Class frmMaterialChooser

    Public Sub SetupForm(ByVal title As String, ByVal materials As MaterialCollection, ByVal defaultMaterial As MaterialProperties)

        Text = title

        lstMaterials.SuspendLayout()
        lstMaterials.Items.Clear()
        For Each existingMaterial In materials.GetItems()
            lstMaterials.Items.Add(existingMaterial.Name)
            If (existingMaterial Is defaultMaterial) Then
                lstMaterials.SelectedItem = lstMaterials.Items(lstMaterials.Items.Count - 1)
            End If
        Next
        lstMaterials.ResumeLayout()
    End Sub

    Public Function SelectedMaterial(ByVal materials As MaterialCollection) As MaterialProperties
        Return materials.GetByName(CStr(lstMaterials.SelectedItem))
    End Function

    ''' <summary>
    ''' Double-clicking an entry presses OK, accepting that entry.
    ''' </summary>
    Private Sub lstMaterials_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstMaterials.DoubleClick
        cmdOK.PerformClick()
    End Sub
End Class
