' Drives the interactive parts of the material editing form. Several handlers keep paired matrix
' text boxes equal, and others refresh derived values and pictures. A save command writes the
' edited material, plus any ply materials it uses, into a separate library project file. The rest
' manages the composite ply grid: filling it, numbering plies, creating new ply materials from the
' combo box, moving rows, and copying or pasting tab-separated rows. Every grid change ends in
' UpdateCompositePlyColumn, and the combo column's item list is the shared set of names that every
' material cell must come from.
Imports mecwayg.Ui

Partial Friend Class frmMaterial
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' First combo item; choosing it creates a new material instead of naming an existing one, and
    ''' paste turns it into the none entry so pasting never starts that dialog.
    ''' </summary>
    Private Const NewPlyMaterialText As String = "<New...>"
    ''' <summary>
    ''' Shown for a ply with no material; copy writes it as empty text and paste falls back to it
    ''' for any name not in the combo list.
    ''' </summary>
    Private Const NonePlyMaterialText As String = "<None>"
    ''' <summary>
    ''' Suffixes for the ply number in column 0, added only when there are at least two plies;
    ''' CopyCompositeTable strips them again so copied text holds bare numbers.
    ''' </summary>
    Private Const BottomPlyIdText As String = " (bottom)"
    Private Const TopPlyIdText As String = " (top, W+)"

    ''' <summary>
    ''' NaN or infinite ratios show as an empty box rather than as non-numeric text.
    ''' </summary>
    Private Function PoissonRatioText(ByVal poissonsRatio As Double) As String
        If IsNaNOrInfinity(poissonsRatio) Then
            Return ""
        Else
            Return poissonsRatio.ToString(MediumNumberFormat)
        End If
    End Function

    ''' <summary>
    ''' Both recalculations run only once all of their input controls exist, so the handler does
    ''' nothing if it fires before they are assigned. The neo-Hooke case passes 0 as the second
    ''' constant because that model has only C10 and D1.
    ''' </summary>
    Private Sub UpdateHyperElasticPoissonsRatio(ByVal sender As Object, ByVal e As System.EventArgs)
        If ControlHyperelasticC10NeoHooke IsNot Nothing AndAlso ControlHyperelasticD1NeoHooke IsNot Nothing Then
            Dim PoissonsRatio As Double = PoissonsRatioFromCandD(ControlHyperelasticC10NeoHooke.NativeValue, 0, ControlHyperelasticD1NeoHooke.NativeValue)
            txtNeoHookeNu.Text = PoissonRatioText(PoissonsRatio)
        End If
        If ControlHyperelasticC10MooneyRivlin IsNot Nothing AndAlso ControlHyperelasticC01MooneyRivlin IsNot Nothing AndAlso ControlHyperelasticD1MooneyRivlin IsNot Nothing Then
            Dim PoissonsRatio As Double = PoissonsRatioFromCandD(ControlHyperelasticC10MooneyRivlin.NativeValue, ControlHyperelasticC01MooneyRivlin.NativeValue, ControlHyperelasticD1MooneyRivlin.NativeValue)
            txtMooneyRivlinNu.Text = PoissonRatioText(PoissonsRatio)
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh curve from the hardening control on each call. GetValueOrDefault turns "no
    ''' modulus could be computed" into the numeric default, zero, rather than leaving the old
    ''' value.
    ''' </summary>
    Private Sub UpdatePlasticYoungsModulus(ByVal sender As Object, ByVal e As System.EventArgs)
        If ControlPlasticYoungsModulus IsNot Nothing Then
            Dim ssc As New StressStrainCurve
            ssc.UpdateFromUI(ControlPlasticHardening)
            ControlPlasticYoungsModulus.NativeValue = ssc.CalcYoungsModulus().GetValueOrDefault()
        End If
    End Sub

    ''' <summary>
    ''' Each handler below copies an upper-triangle entry ij into its mirror ji, keeping the
    ''' displayed 6x6 matrix symmetric. Only the upper box drives the copy, so typing into a lower
    ''' box is overwritten on the next upper edit.
    ''' </summary>
    Private Sub txtAniso3D12_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D12.TextChanged
        txtAniso3D21.Text = txtAniso3D12.Text
    End Sub

    Private Sub txtAniso3D13_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D13.TextChanged
        txtAniso3D31.Text = txtAniso3D13.Text
    End Sub

    Private Sub txtAniso3D14_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D14.TextChanged
        txtAniso3D41.Text = txtAniso3D14.Text
    End Sub

    Private Sub txtAniso3D15_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D15.TextChanged
        txtAniso3D51.Text = txtAniso3D15.Text
    End Sub

    Private Sub txtAniso3D16_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D16.TextChanged
        txtAniso3D61.Text = txtAniso3D16.Text
    End Sub

    Private Sub txtAniso3D23_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D23.TextChanged
        txtAniso3D32.Text = txtAniso3D23.Text
    End Sub

    Private Sub txtAniso3D24_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D24.TextChanged
        txtAniso3D42.Text = txtAniso3D24.Text
    End Sub

    Private Sub txtAniso3D25_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D25.TextChanged
        txtAniso3D52.Text = txtAniso3D25.Text
    End Sub

    Private Sub txtAniso3D26_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D26.TextChanged
        txtAniso3D62.Text = txtAniso3D26.Text
    End Sub

    Private Sub txtAniso3D34_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D34.TextChanged
        txtAniso3D43.Text = txtAniso3D34.Text
    End Sub

    Private Sub txtAniso3D35_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D35.TextChanged
        txtAniso3D53.Text = txtAniso3D35.Text
    End Sub

    Private Sub txtAniso3D36_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D36.TextChanged
        txtAniso3D63.Text = txtAniso3D36.Text
    End Sub

    Private Sub txtAniso3D45_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D45.TextChanged
        txtAniso3D54.Text = txtAniso3D45.Text
    End Sub

    Private Sub txtAniso3D46_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D46.TextChanged
        txtAniso3D64.Text = txtAniso3D46.Text
    End Sub

    Private Sub txtAniso3D56_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAniso3D56.TextChanged
        txtAniso3D65.Text = txtAniso3D56.Text
    End Sub

    ''' <summary>
    ''' Same mirroring for the 6x6 matrix of S boxes.
    ''' </summary>
    Private Sub txtS12_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS12.TextChanged
        txtS21.Text = txtS12.Text
    End Sub

    Private Sub txtS13_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS13.TextChanged
        txtS31.Text = txtS13.Text
    End Sub

    Private Sub txtS14_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS14.TextChanged
        txtS41.Text = txtS14.Text
    End Sub

    Private Sub txtS15_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS15.TextChanged
        txtS51.Text = txtS15.Text
    End Sub

    Private Sub txtS16_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS16.TextChanged
        txtS61.Text = txtS16.Text
    End Sub

    Private Sub txtS23_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS23.TextChanged
        txtS32.Text = txtS23.Text
    End Sub

    Private Sub txtS24_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS24.TextChanged
        txtS42.Text = txtS24.Text
    End Sub

    Private Sub txtS25_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS25.TextChanged
        txtS52.Text = txtS25.Text
    End Sub

    Private Sub txtS26_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS26.TextChanged
        txtS62.Text = txtS26.Text
    End Sub

    Private Sub txtS34_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS34.TextChanged
        txtS43.Text = txtS34.Text
    End Sub

    Private Sub txtS35_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS35.TextChanged
        txtS53.Text = txtS35.Text
    End Sub

    Private Sub txtS36_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS36.TextChanged
        txtS63.Text = txtS36.Text
    End Sub

    Private Sub txtS45_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS45.TextChanged
        txtS54.Text = txtS45.Text
    End Sub

    Private Sub txtS46_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS46.TextChanged
        txtS64.Text = txtS46.Text
    End Sub

    Private Sub txtS56_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS56.TextChanged
        txtS65.Text = txtS56.Text
    End Sub

    ''' <summary>
    ''' Same mirroring for the 3x3 permittivity matrix.
    ''' </summary>
    Private Sub txtPermittivity12_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPermittivity12.TextChanged
        txtPermittivity21.Text = txtPermittivity12.Text
    End Sub

    Private Sub txtPermittivity13_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPermittivity13.TextChanged
        txtPermittivity31.Text = txtPermittivity13.Text
    End Sub

    Private Sub txtPermittivity23_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPermittivity23.TextChanged
        txtPermittivity32.Text = txtPermittivity23.Text
    End Sub

    ''' <summary>
    ''' The horizontal picture is chosen only when Iyy is strictly greater than Izz, so equal values
    ''' show the upright one.
    ''' </summary>
    Private Sub UpdateGeneralSectionPicture(ByVal sender As Object, ByVal e As System.EventArgs)
        If EditingControls(MaterialProp.Iyy).NativeValue > EditingControls(MaterialProp.Izz).NativeValue Then
            picGeneralSection.Image = My.Resources.GeneralHorizontal
        Else
            picGeneralSection.Image = My.Resources.GeneralUpright
        End If
    End Sub

    ''' <summary>
    ''' Writes the current form data as one material into a new project file chosen by the user,
    ''' starting in the library folder from settings.
    ''' </summary>
    Private Sub CmdSaveToLibrary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSaveToLibrary.Click
        Dim err As Boolean = False

        Dim d As New SaveFileDialog
        Try
            ' The Throw is caught by the same Try, so a missing folder and any error while
            ' checking it both end in one message box and stop the save.
            If (IO.Directory.Exists(My.Settings.LibraryPath)) Then
                d.InitialDirectory = My.Settings.LibraryPath
            Else
                Throw New Exception
            End If
        Catch ex As Exception
            MsgBox("Error accessing library location: """ & My.Settings.LibraryPath & """")
            err = True
        End Try

        If Not err Then
            d.Filter = "Bridador files|*.liml"
            d.FilterIndex = 1
            ' Suggests a file name made from the material's name, but the stored material is named
            ' after the file the user finally picks.
            d.FileName = FileNameify(Material.Name)
            If d.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim outputfile As String = d.FileName
                ' For example, choosing "Steel A.liml" names the saved material "Steel A".
                Dim matName As String = IO.Path.GetFileNameWithoutExtension(outputfile)

                ' A separate project holds only what is being saved, so the rest of the open model
                ' is not written to the library file.
                Dim p = New ProjectClass

                ' For a composite, ply materials named in the grid are copied into the new project
                ' first, with one matdict passed to every AddDuplicate call. Rows whose name finds
                ' no material, such as the none entry, are skipped.
                If RdoComposite.Checked Then
                    Dim matdict As New ObjectDictionary(Of MaterialProperties, MaterialProperties)

                    For Each row As DataGridViewRow In DgvComposite.Rows
                        If Not row.IsNewRow Then
                            Dim mname As String = CType(row.Cells(1).Value, String)
                            Dim m As MaterialProperties = Project.ModelerModel.Materials.GetByName(mname)
                            If m IsNot Nothing Then
                                p.ModelerModel.Materials.AddDuplicate(m, matdict)
                            End If
                        End If
                    Next
                End If

                Dim mat = p.ModelerModel.Materials.Add(matName)

                ' Receives the new project's material collection, which at this point holds the
                ' copied ply materials.
                StoreFormData(mat, p.ModelerModel.Materials)

                p.SaveToFile(outputfile, False, False, False, False, New SlowThreadBgw())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Trims spaces, then any leading slashes, before converting. For example, " /12 " becomes
    ''' "12".
    ''' </summary>
    Private Function ParseRadiossUnitId() As Integer
        Return ValInt(TxtUnitId.Text.Trim().TrimStart("/"c))
    End Function

    ''' <summary>
    ''' Shows the material id between slashes, with a trailing slash only when the unit id parses
    ''' above zero. With RadiossMatId 2, unit "/5" gives "/2/" and a blank unit gives "/2".
    ''' </summary>
    Private Sub TxtUnitId_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtUnitId.TextChanged
        Dim op As String

        If (ParseRadiossUnitId() > 0) Then
            op = "/"
        Else
            op = ""
        End If

        TxtMatId.Text = "/" & RadiossMatId.ToString & op
    End Sub

    ''' <summary>
    ''' Fills the ply grid from Material. Combo items are built before any rows are added, because a
    ''' combo cell's value must be one of the column's items.
    ''' </summary>
    Private Sub PopulateComposite(ByVal model As ModelData)
        Dim names As New List(Of String)
        names.Add(NewPlyMaterialText)
        For Each pm As MaterialProperties In model.Materials.AllSorted()
            ' Leaves out this material itself and all composites, so a ply can never refer to a
            ' composite.
            If pm IsNot Material AndAlso pm.GeometricType <> MaterialTypeType.Composite Then
                names.Add(pm.Name)
            End If
        Next
        names.Add(NonePlyMaterialText)

        CType(DgvComposite.Columns.Item(1), DataGridViewComboBoxColumn).Items.AddRange(names.ToArray)

        DgvComposite.Rows.Clear()
        ' Plies are numbered from 1. A ply with no material shows the none entry, and column 0 is
        ' left blank for UpdateCompositePlyColumn to fill.
        For i As Integer = 1 To Material.NumberOfPlies
            DgvComposite.Rows.Add("", If(Material.PlyMaterial(i)?.Name, NonePlyMaterialText), Material.UserPlyThickness(i).ToString, Material.UserPlyAngle(i).ToString)
        Next
        UpdateCompositePlyColumn()

        ' Unit editors sit right-aligned under the grid, with the length unit to the left of the
        ' angle unit and first in tab order.
        ControlCompositeAngleUnit = Material.CompositeAngleUnit.UIEditControl()
        GrpComposite.Controls.Add(ControlCompositeAngleUnit)
        ControlCompositeAngleUnit.Top = DgvComposite.Bottom
        ControlCompositeAngleUnit.Left = DgvComposite.Right - ControlCompositeAngleUnit.Width
        ControlCompositeAngleUnit.TabIndex = 61

        ControlCompositeLengthUnit = Material.CompositeLengthUnit.UIEditControl()
        GrpComposite.Controls.Add(ControlCompositeLengthUnit)
        ControlCompositeLengthUnit.Top = ControlCompositeAngleUnit.Top
        ControlCompositeLengthUnit.Left = ControlCompositeAngleUnit.Left - ControlCompositeLengthUnit.Width
        ControlCompositeLengthUnit.TabIndex = 60
    End Sub

    ''' <summary>
    ''' A new row starts with the material of the current last ply. With 3 plies, Rows.Count is 4,
    ''' lastrowi is 3, and row 2's material is copied; an empty grid starts with the none entry.
    ''' </summary>
    Private Sub DgvComposite_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DgvComposite.DefaultValuesNeeded
        Dim lastrowi As Integer = DgvCompositeNumRows()
        Dim lastplymat As String
        If lastrowi > 0 Then
            lastplymat = CType(DgvComposite.Rows(lastrowi - 1).Cells(1).Value, String)
        Else
            lastplymat = NonePlyMaterialText
        End If

        e.Row.Cells(1).Value = lastplymat
    End Sub

    ''' <summary>
    ''' The grid can reuse one editing combo across cells, so the handler is detached from the
    ''' previous combo before attaching, or one commit would run it more than once. Text cells give
    ''' Nothing here.
    ''' </summary>
    Private Sub DgvComposite_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DgvComposite.EditingControlShowing
        If CurrentCombo IsNot Nothing Then
            RemoveHandler CurrentCombo.SelectionChangeCommitted, AddressOf CurrentCombo_SelectionChangeCommitted
        End If
        CurrentCombo = TryCast(e.Control, ComboBox)
        If CurrentCombo IsNot Nothing Then
            AddHandler CurrentCombo.SelectionChangeCommitted, AddressOf CurrentCombo_SelectionChangeCommitted
        End If
    End Sub

    ''' <summary>
    ''' Picking the new entry adds a blank material with the default units and opens its editor.
    ''' Cancelling deletes it and cancels the cell edit; accepting adds its name to the live combo
    ''' and to the column's items, so the value stays valid after editing and in other rows.
    ''' </summary>
    Private Sub CurrentCombo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmb As ComboBox = CType(sender, ComboBox)
        If cmb.SelectedItem = NewPlyMaterialText Then
            Dim model = Project.ModelerModel()

            Dim mat As MaterialProperties = model.Materials.Add("")
            mat.ChangeUnits(DefaultUnitSystem, False)

            If Not mat.EditUI(True) Then
                model.DeleteMaterial(mat)
                DgvComposite.CancelEdit()
            Else
                Dim matname As Object = mat.Name

                cmb.Items.Add(matname)
                cmb.SelectedItem = matname
                CType(DgvComposite.Columns.Item(1), DataGridViewComboBoxColumn).Items.Add(matname)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Numbers the non-placeholder rows from 1 in grid order. A single ply gets just "1"; three
    ''' plies get "1 (bottom)", "2" and "3 (top, W+)".
    ''' </summary>
    Private Sub UpdateCompositePlyColumn()
        Dim lastrowi As Integer = DgvCompositeNumRows()
        Dim i As Integer = 1
        For Each row As DataGridViewRow In DgvComposite.Rows
            If Not row.IsNewRow Then
                Dim plyText As String = i.ToString
                If lastrowi >= 2 Then
                    If i = 1 Then
                        plyText &= BottomPlyIdText
                    End If
                    If i = lastrowi Then
                        plyText &= TopPlyIdText
                    End If
                End If

                row.Cells(0).Value = plyText
                i += 1
            End If
        Next
    End Sub

    Private Sub DgvComposite_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DgvComposite.RowsAdded
        UpdateCompositePlyColumn()
    End Sub

    Private Sub DgvComposite_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles DgvComposite.RowsRemoved
        UpdateCompositePlyColumn()
    End Sub

    ''' <summary>
    ''' Works only with exactly one selected row and moves the current cell's row. The remove and
    ''' insert fire RowsRemoved and RowsAdded, which renumber the plies; the current cell follows
    ''' the row, so repeated clicks keep moving it.
    ''' </summary>
    Private Sub CmdCompositeRowUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCompositeRowUp.Click
        If (DgvComposite.SelectedRows.Count = 1) Then
            Dim i As Integer = DgvComposite.CurrentCell.RowIndex
            If i > 0 Then
                Dim row As DataGridViewRow = DgvComposite.Rows(i)
                If Not row.IsNewRow Then
                    Dim ui As Integer = i - 1
                    DgvComposite.Rows.RemoveAt(i)
                    DgvComposite.Rows.Insert(ui, row)
                    DgvComposite.CurrentCell = DgvComposite.Rows(ui).Cells(0)
                End If
            End If
        End If
    End Sub

    Private Sub CmdCompositeRowDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCompositeRowDown.Click
        If (DgvComposite.SelectedRows.Count = 1) Then
            Dim i As Integer = DgvComposite.CurrentCell.RowIndex
            ' The bound keeps the last ply below the new-row placeholder and never moves the
            ' placeholder itself.
            If i < DgvCompositeNumRows() - 1 Then
                Dim row As DataGridViewRow = DgvComposite.Rows(i)
                If Not row.IsNewRow Then
                    Dim ui As Integer = i + 1
                    DgvComposite.Rows.RemoveAt(i)
                    DgvComposite.Rows.Insert(ui, row)
                    DgvComposite.CurrentCell = DgvComposite.Rows(ui).Cells(0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts plies by leaving out the trailing new-row placeholder that the other methods skip
    ''' through IsNewRow.
    ''' </summary>
    Private Function DgvCompositeNumRows() As Integer
        Return DgvComposite.Rows.Count - 1
    End Function

    Private Sub DgvComposite_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DgvComposite.KeyDown
        ' SuppressKeyPress stops the grid's own handling of Ctrl+V and Ctrl+C, so only the table
        ' versions below run.
        If e.Control AndAlso e.KeyCode = Keys.V Then
            e.SuppressKeyPress = True
            PasteCompositeTable()
        ElseIf e.Control AndAlso e.KeyCode = Keys.C Then
            e.SuppressKeyPress = True
            CopyCompositeTable()
        End If
    End Sub

    ''' <summary>
    ''' Pastes tab-separated lines starting at the current cell, or at the top-left when no cell is
    ''' current, adding rows as needed.
    ''' </summary>
    Private Sub PasteCompositeTable()
        Dim firstrowi As Integer = If(DgvComposite.CurrentCell IsNot Nothing, DgvComposite.CurrentCell.RowIndex, 0)

        Dim lineends() As String = New String() {vbCrLf, vbLf}

        Dim s() As String = Clipboard.GetText.Split(lineends, StringSplitOptions.None)
        ' Drops trailing empty lines, such as the one left by a final CRLF. An empty clipboard
        ' leaves i at -1, and ReDim gives an empty array, so nothing is pasted.
        Dim i As Integer = s.Length - 1
        While i >= 0 AndAlso String.IsNullOrEmpty(s(i))
            i -= 1
        End While
        ReDim Preserve s(i)

        Dim r As Integer = 0
        Dim c As Integer = 0
        If DgvComposite.CurrentCell IsNot Nothing Then
            r = firstrowi
            c = DgvComposite.CurrentCell.ColumnIndex
        End If

        DgvComposite.ClearSelection()

        For Each line As String In s
            ' Reaching the placeholder index means the grid is full, so a real row is added and
            ' its index is used.
            If r = DgvCompositeNumRows() Then
                r = DgvComposite.Rows.Add()
            End If
            Dim lines As String() = line.Split(vbTab)
            ' Values past the fourth column are dropped. Pasting three values from column 2 fills
            ' only columns 2 and 3.
            For iCol As Integer = 0 To Math.Min(lines.GetLength(0), 4 - c) - 1
                Dim ci = c + iCol
                Dim v As String = lines(iCol).Trim
                ' Unknown names, including the empty text that copy writes for no material, become
                ' the none entry, so a cell is never set to a value outside the combo items.
                If ci = 1 Then
                    'column 1 is material
                    If Not CType(DgvComposite.Columns.Item(ci), DataGridViewComboBoxColumn).Items.Contains(v) Then
                        v = NonePlyMaterialText
                    ElseIf v = NewPlyMaterialText Then
                        v = NonePlyMaterialText
                    End If
                End If
                DgvComposite.Rows(r).Cells(ci).Value = v
                DgvComposite.Rows(r).Selected = True
            Next
            r += 1
        Next

        UpdateCompositePlyColumn()
    End Sub

    ''' <summary>
    ''' Copies the selected rows in grid order, not selection order, as tab-separated lines ending
    ''' in CRLF. Ply suffixes are removed and the none entry becomes empty, which paste maps back to
    ''' the none entry.
    ''' </summary>
    Private Sub CopyCompositeTable()
        Dim sb As New System.Text.StringBuilder
        For i As Integer = 0 To DgvCompositeNumRows() - 1
            Dim row As DataGridViewRow = DgvComposite.Rows(i)
            If DgvComposite.SelectedRows.Contains(row) Then
                Dim tt As String = CType(row.Cells(0).Value, String)
                tt = tt.Replace(BottomPlyIdText, "")
                tt = tt.Replace(TopPlyIdText, "")
                sb.Append(tt)
                sb.Append(vbTab)

                Dim mt As String = CType(row.Cells(1).Value, String)
                If mt = NonePlyMaterialText Then
                    mt = ""
                End If
                sb.Append(mt)
                sb.Append(vbTab)

                sb.Append(row.Cells(2).Value)
                sb.Append(vbTab)
                sb.Append(row.Cells(3).Value)
                sb.Append(vbCrLf)
            End If
        Next
        ' With no rows selected the clipboard is left unchanged.
        If sb.Length > 0 Then
            Clipboard.SetText(sb.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Swaps the axis picture, then runs UpdateTheta directly with Nothing for sender and event
    ''' args.
    ''' </summary>
    Private Sub ChkLAxisAligned_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkLAxisAligned.CheckedChanged
        If ChkLAxisAligned.Checked Then
            PictureBox2.Image = My.Resources.LAxisAligned
        Else
            PictureBox2.Image = My.Resources.L
        End If
        UpdateTheta(Nothing, Nothing)
    End Sub
End Class
