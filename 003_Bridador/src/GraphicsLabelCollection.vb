''' <summary>
''' Holds the labels in insertion order and renders them so that each one takes the next vertical
''' slot. RenderControls places a close button in the slot just after the last label and hides the
''' button when there are no labels.
''' </summary>
Class GraphicsLabelCollection
    Private Labels As New List(Of GraphicsLabel)
    Sub New()
    End Sub

    Public Sub Clear()
        Labels.Clear()
    End Sub

    Public Sub Add(text As String, nodeId As Integer)
        Labels.Add(New GraphicsLabel(text, nodeId))
    End Sub

    Public Sub Render(displayInfo As Bridador.ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, model As ModelData)
        Dim sequenceNumber As Integer = 0
        For Each label In Labels
            label.Render(displayInfo, slimDXDevice, sequenceNumber, model)
            sequenceNumber += 1
        Next
    End Sub

    Public Sub RenderControls(closeButton As Button, displayInfo As Bridador.ViewSettings)
        If Labels.Count > 0 Then
            ' Top returns a value divided by the scale factor, so it is multiplied back here; with
            ' 3 labels, the button takes slot 3.
            closeButton.Top = GraphicsLabel.Top(Labels.Count, displayInfo) * displayInfo.CommonScaleFactor
            closeButton.Visible = True
        Else
            closeButton.Visible = False
        End If
    End Sub
End Class
