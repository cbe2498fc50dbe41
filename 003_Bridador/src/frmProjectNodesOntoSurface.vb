''' <summary>
''' Dialog that takes a source set of nodes or faces and a target set of faces from the model's
''' current selection, then projects the source nodes onto the target surface. Both sets are held as
''' temporary named selections in the model. Load creates the target set, the nodes button replaces
''' the source set, and closing the form deletes both. RefreshForm updates the two status labels and
''' enables OK only when both sets are non-empty. OK saves an undo state before projecting,
''' refreshes the views and reports any nodes that were not moved.
''' </summary>
Friend Class frmProjectNodesOntoSurface
    Dim SourceNamedSelection As INamedSelection
    Dim TargetNamedSelection As INamedSelection
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Project.SaveForUndo()

        ' A face source is turned into a node selection, so both source kinds go through the same
        ' projection call.
        Dim sourceNodeSelection = SourceNamedSelection.ToNodeSelection(Project.ModelerModel)
        Dim nodesMissed = ProjectNodesOntoSurface.DoIt(Project.ModelerModel, sourceNodeSelection, TargetNamedSelection)

        WindowView.RefreshAll(False, True, Nothing)

        ' DoIt returns how many nodes it could not move. For example, 3 missed out of 10 shows "3
        ' of 10 nodes were not moved."
        If nodesMissed > 0 Then
            MsgBox(nodesMissed & " of " & sourceNodeSelection.Count() & " nodes were not moved.")
        End If

        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub UpdateStatus(namedSelection As INamedSelection, labelControl As System.Windows.Forms.Label)
        Dim count = 0
        Dim wordPlural = "nodes or faces"
        If namedSelection IsNot Nothing Then
            count = namedSelection.Count()
            wordPlural = namedSelection.TypeWordPlural(count)
        End If
        ' With no selection this reads "0 nodes or faces selected", shown in red.
        labelControl.Text() = count & " " & wordPlural & " selected"
        If count = 0 Then
            labelControl.ForeColor = System.Drawing.Color.Red
        Else
            labelControl.ForeColor = System.Drawing.Color.Green
        End If
    End Sub


    Private Sub RefreshForm()
        UpdateStatus(SourceNamedSelection, LblNodesStatus)
        UpdateStatus(TargetNamedSelection, LblSurfaceStatus)
        cmdOK.Enabled = SourceNamedSelection IsNot Nothing AndAlso TargetNamedSelection IsNot Nothing AndAlso SourceNamedSelection.Count() > 0 AndAlso TargetNamedSelection.Count() > 0
    End Sub

    ''' <summary>
    ''' ByRef sets the caller's field to Nothing, so a later call, such as from FormClosing, skips a
    ''' selection already deleted.
    ''' </summary>
    Private Sub DeleteNamedSelection(ByRef namedSelection As INamedSelection)
        If namedSelection IsNot Nothing Then
            Project.ModelerModel.NamedSelections.Delete(namedSelection)
            namedSelection = Nothing
        End If
    End Sub

    Private Sub CmdNodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdNodes.Click
        With Project.ModelerModel.NamedSelections
            ' The old source set is dropped and rebuilt from the current selection. A current
            ' selection that is neither nodes nor faces leaves the source unchanged.
            If .Current.MatchesType(SelectionType.Nodes) Then
                DeleteNamedSelection(SourceNamedSelection)
                SourceNamedSelection = .AddNodeSelection("", True)
                .AddCurrentToSelection(SourceNamedSelection)
                RefreshForm()
            ElseIf .Current.MatchesType(SelectionType.Faces) Then
                DeleteNamedSelection(SourceNamedSelection)
                SourceNamedSelection = .AddFaceSelection("", True)
                .AddCurrentToSelection(SourceNamedSelection)
                RefreshForm()
            End If
        End With
    End Sub

    Private Sub CmdSurface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSurface.Click
        If Project.ModelerModel.NamedSelections.Current.MatchesType(SelectionType.Faces) Then
            ' The target set was created in Load, so it is cleared and refilled in place rather
            ' than recreated.
            TargetNamedSelection.Clear()
            Project.ModelerModel.NamedSelections.AddCurrentToSelection(TargetNamedSelection)
            RefreshForm()
        End If
    End Sub

    Private Sub frmSweep_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing by OK or by Cancel both land here, so neither temporary selection stays in the
        ' model.
        DeleteNamedSelection(SourceNamedSelection)
        DeleteNamedSelection(TargetNamedSelection)
    End Sub

    Private Sub frmSweep_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TargetNamedSelection = Project.ModelerModel.NamedSelections.AddFaceSelection("", True)
        RefreshForm()
        UIState.SelectRectangleOrCircle(True)
    End Sub
End Class
