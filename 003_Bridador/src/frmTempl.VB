Friend Class frmTempl

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button75.Click, Button76.Click, Button59.Click, Button58.Click, Button57.Click, Button56.Click, Button55.Click, Button54.Click, Button53.Click, Button52.Click, Button51.Click, Button50.Click, Button49.Click, Button48.Click, Button47.Click, Button46.Click, Button45.Click, Button44.Click, Button43.Click, Button42.Click, Button41.Click, Button40.Click, Button39.Click, Button38.Click, Button37.Click, Button7.Click, Button6.Click, Button5.Click, Button4.Click, Button3.Click, Button2.Click, Button1.Click
        Dim Temp As Integer
        If eventSender Is Button1 Then Temp = 1
        If eventSender Is Button2 Then Temp = 2
        If eventSender Is Button3 Then Temp = 3
        If eventSender Is Button4 Then Temp = 4
        If eventSender Is Button5 Then Temp = 5
        If eventSender Is Button6 Then Temp = 6
        If eventSender Is Button7 Then Temp = 7
        If eventSender Is Button75 Then Temp = 75
        If eventSender Is Button76 Then Temp = 76
        If eventSender Is Button37 Then Temp = 37
        If eventSender Is Button38 Then Temp = 38
        If eventSender Is Button39 Then Temp = 39
        If eventSender Is Button40 Then Temp = 40
        If eventSender Is Button41 Then Temp = 41
        If eventSender Is Button42 Then Temp = 42
        If eventSender Is Button43 Then Temp = 43
        If eventSender Is Button44 Then Temp = 44
        If eventSender Is Button45 Then Temp = 45
        If eventSender Is Button46 Then Temp = 46
        If eventSender Is Button47 Then Temp = 47
        If eventSender Is Button48 Then Temp = 48
        If eventSender Is Button49 Then Temp = 49
        If eventSender Is Button50 Then Temp = 50
        If eventSender Is Button51 Then Temp = 51
        If eventSender Is Button52 Then Temp = 52
        If eventSender Is Button53 Then Temp = 53
        If eventSender Is Button54 Then Temp = 54
        If eventSender Is Button55 Then Temp = 55
        If eventSender Is Button56 Then Temp = 56
        If eventSender Is Button57 Then Temp = 57
        If eventSender Is Button58 Then Temp = 58
        If eventSender Is Button59 Then Temp = 59
        Project.SaveForUndo()
        For Each element As Integer In Project.MDLModel.SelectedElements(False, True)
            ApplyTemplate(Project.MDLModel, element, Temp)
        Next

        WindowView.RefreshAll()
    End Sub

    Private Sub frmTempl_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Project.MDLModel.NamedSelections.CurrentType(Project.MDLModel) = SelectionType.Elements
        WindowView.RefreshAll()

        Dim Temp As Integer
        If Project.MDLModel.SelectedElements(False, True).Count > 0 Then
            Temp = Project.MDLModel.SelectedElements(False, True)(0)
        ElseIf Project.MDLModel.NEGESGlobal > 0 Then
            Temp = 1
        Else
            Temp = 0
        End If
        If Temp > 0 Then
            If Project.MDLModel.element(Temp).IsVolume() Then
                TabControl1.SelectedIndex = 1
            Else
                TabControl1.SelectedIndex = 0
            End If
        End If

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
