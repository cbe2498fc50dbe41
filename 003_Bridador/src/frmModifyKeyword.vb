''' <summary>
''' Chooses a CCX keyword and what to do when the input deck would contain it: omit the block,
''' set a parameter on it, or omit a parameter from it.
''' </summary>
Partial Friend Class frmModifyKeyword

    ''' <summary>
    ''' The keywords Bridador writes into a CCX input deck, in alphabetical order.
    ''' </summary>
    Public Shared ReadOnly CcxKeywords() As String = {
        "AMPLITUDE", "BEAM GENERAL SECTION", "BEAM SECTION", "BOUNDARY", "BUCKLE", "CFLUX", "CLOAD",
        "CONDUCTIVITY", "CONTACT FILE", "CONTACT OUTPUT", "CONTACT PAIR", "CONTROLS", "COUPLING", "CYCLIC SYMMETRY MODEL",
        "DAMPING", "DASHPOT", "DENSITY", "DEFORMATION PLASTICITY", "DISTRIBUTING", "DLOAD", "DSLOAD", "DYNAMIC",
        "EL FILE", "EL PRINT", "ELASTIC", "ELEMENT", "ELSET", "END STEP", "EQUATION", "EXPANSION", "FILM",
        "FLUID CONSTANTS", "FLUID SECTION", "FREQUENCY", "FRICTION", "GAP", "GAP CONDUCTANCE", "HEAT TRANSFER",
        "INITIAL CONDITIONS", "KINEMATIC", "MASS", "MATERIAL", "MEMBRANE SECTION", "MODAL DAMPING", "MODAL DYNAMIC",
        "NODE", "NODE FILE", "NODE PRINT", "NSET", "ORIENTATION", "PHYSICAL CONSTANTS", "PLASTIC", "PRE-TENSION SECTION",
        "RADIATE", "RIGID BODY", "SHELL SECTION", "SOLID SECTION", "SPECIFIC GAS CONSTANT", "SPECIFIC HEAT", "SPRING",
        "STATIC", "STEP", "SURFACE", "SURFACE BEHAVIOR", "SURFACE INTERACTION", "TEMPERATURE", "TIE", "TIME POINTS",
        "TRANSFORM"}

    ''' <summary>
    ''' Fills the list and selects selectedKeyword, or the first entry when it is not listed. A
    ''' keyword from a file that is not in the list is added so it can stay selected.
    ''' </summary>
    Public Shared Sub PopulateKeywordList(list As ListBox, singleSelect As Boolean, selectedKeyword As String)
        list.Items.Clear()
        list.Items.AddRange(CcxKeywords)
        If Not String.IsNullOrEmpty(selectedKeyword) AndAlso Not list.Items.Contains(selectedKeyword.ToUpperInvariant) Then
            list.Items.Add(selectedKeyword.ToUpperInvariant)
        End If
        list.SelectionMode = If(singleSelect, SelectionMode.One, SelectionMode.MultiExtended)
        list.SelectedIndex = 0
        If Not String.IsNullOrEmpty(selectedKeyword) Then
            list.SelectedIndex = list.Items.IndexOf(selectedKeyword.ToUpperInvariant)
        End If
    End Sub

    Public Sub PopulateList(singleSelect As Boolean, selectedKeyword As String)
        PopulateKeywordList(lstKeywords, singleSelect, selectedKeyword)
    End Sub

    ''' <summary>
    ''' Only valid for single-select lists; returns Nothing when no item is selected.
    ''' </summary>
    Public Shared Function SelectedKeyword(list As ListBox) As String
        If list.SelectionMode <> SelectionMode.One Then
            Throw New Exception("E043429")
        End If
        If list.SelectedItems.Count = 1 Then
            Return list.SelectedItem.ToString
        Else
            Return Nothing
        End If
    End Function

    Private Sub Option_CheckedChanged(sender As Object, e As EventArgs) Handles RdoOmit.CheckedChanged, RdoSetParameter.CheckedChanged, RdoOmitParameter.CheckedChanged
        TxtParameterName.Enabled = RdoSetParameter.Checked
        TxtValue.Enabled = RdoSetParameter.Checked
        TxtParameterNameRemove.Enabled = RdoOmitParameter.Checked
    End Sub

    ''' <summary>
    ''' A parameter action needs the parameter's name.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If RdoSetParameter.Checked AndAlso TxtParameterName.Text.Trim = "" OrElse
           RdoOmitParameter.Checked AndAlso TxtParameterNameRemove.Text.Trim = "" Then
            MsgBox("Enter the parameter name.", MsgBoxStyle.Exclamation)
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
