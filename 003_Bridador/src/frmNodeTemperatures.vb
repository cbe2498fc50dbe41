''' <summary>
''' Edits the per-node values of a node-value load such as node temperatures: one row per node,
''' in the default unit of the load's quantity.
''' </summary>
Partial Friend Class frmNodeTemperatures

    Private NodeValues As SelectionPropertyNodeValuesBase
    Private DisplayUnit As UnitClass

    Public Sub setup(nodeValues As SelectionPropertyNodeValuesBase)
        Me.NodeValues = nodeValues
        Text = CommonUtilities.Capitalize(nodeValues.DefaultName)
        DisplayUnit = CommonCode.DefaultUnitSystem(nodeValues.Quantity)
        grdValues.Columns.Clear()
        grdValues.Columns.Add("Node", "Node")
        grdValues.Columns.Add("Value", "Value (" & DisplayUnit.ToString & ")")
        grdValues.Rows.Clear()
        For Each pair In nodeValues.NodesAndValuesNative.OrderBy(Function(p) p.Key)
            grdValues.Rows.Add(pair.Key.ToString, DisplayUnit.ConvertToUser(pair.Value).ToString)
        Next
    End Sub

    ''' <summary>
    ''' Every filled row needs a positive whole node number and a numeric value; the first faulty
    ''' row is reported and nothing is changed. Nodes no longer listed lose their value.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim values As New Dictionary(Of Integer, Double)
        For Each row As DataGridViewRow In grdValues.Rows
            If row.IsNewRow Then Continue For
            Dim nodeText = CStr(If(row.Cells(0).Value, "")).Trim
            Dim valueText = CStr(If(row.Cells(1).Value, "")).Trim
            If nodeText = "" AndAlso valueText = "" Then Continue For
            Dim nodeId As Integer
            Dim value As Double
            If Not Integer.TryParse(nodeText, nodeId) OrElse nodeId < 1 Then
                MsgBox("Row " & (row.Index + 1) & ": the node number must be a whole number greater than zero.", MsgBoxStyle.Exclamation)
                Return
            End If
            If Not Double.TryParse(valueText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, value) Then
                MsgBox("Row " & (row.Index + 1) & ": the value must be a number.", MsgBoxStyle.Exclamation)
                Return
            End If
            values(nodeId) = DisplayUnit.ConvertToNative(value)
        Next
        For Each nodeId In NodeValues.NodeListAll.ToList
            If Not values.ContainsKey(nodeId) Then NodeValues.RemoveNode(nodeId)
        Next
        For Each pair In values
            NodeValues.NativeValue(pair.Key) = pair.Value
        Next
        DialogResult = DialogResult.OK
    End Sub
End Class
