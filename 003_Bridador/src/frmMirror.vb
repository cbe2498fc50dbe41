''' <summary>
''' Mirrors the selected nodes, or a copy of them with their elements, in a plane normal to X, Y
''' or Z. The mirrored elements are inverted so they are not turned inside out.
''' </summary>
Partial Friend Class frmMirror

    Private PositionControl As LoadComponentEditorSimple

    Private Sub frmMirror_Load(sender As Object, e As EventArgs) Handles Me.Load
        If PositionControl Is Nothing Then
            CommonCode.AddFormulaEditorControl(Controls, PositionControl, lblPosition, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            PositionControl.lblTitle.Text = "Position"
        End If
    End Sub

    Private Function Normal() As AxisType
        If optY.Checked Then Return AxisType.Y
        If optZ.Checked Then Return AxisType.Z
        Return AxisType.X
    End Function

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        If Not frmRotate.FormulaEditorsValid(PositionControl) Then Return
        Dim model = CommonCode.Project.ModelerModel
        If model.SelectedNodes(False, True).Count = 0 Then
            MsgBox("Select nodes or elements first.")
            Return
        End If
        CommonCode.Project.SaveForUndo()
        MirrorNodes(model, model.SelectedNodes(False, True), chkCopy.Checked, Normal(), PositionControl.NativeValueConstant)
        CommonCode.DefaultUnitSystem.SuggestUnits(PositionControl)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Reflects each coordinate on the normal axis about the plane at position, then inverts every
    ''' element whose nodes were all reflected.
    ''' </summary>
    Public Shared Sub MirrorNodes(model As ModelData, nodes As List(Of Integer), copy As Boolean, normal As AxisType, position As Double)
        Dim selection As IEnumerable(Of Integer) = nodes
        If copy Then selection = MeshTools.CopyMesh(model, nodes, Nothing)
        Dim moved As New HashSet(Of Integer)(selection)
        For Each nodeId In moved
            Dim c = model.Mesh.Coordinates(nodeId)
            Select Case normal
                Case AxisType.X : c.X = 2 * position - c.X
                Case AxisType.Y : c.Y = 2 * position - c.Y
                Case AxisType.Z : c.Z = 2 * position - c.Z
            End Select
            model.Mesh.Coordinates(nodeId) = c
        Next
        For elemId = 1 To model.NumElements
            Dim element = model.Element(elemId)
            Dim allMoved = True
            For localNode = 1 To element.Etype
                If Not moved.Contains(element(localNode)) Then
                    allMoved = False
                    Exit For
                End If
            Next
            If allMoved Then MeshTools.Invert(model, elemId)
        Next
    End Sub

    Private Sub frmMirror_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Hide()
    End Sub
End Class
