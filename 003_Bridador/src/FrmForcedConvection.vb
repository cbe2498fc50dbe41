' Swaps the load component editor controls shown on the form, removing the previous set before
' adding the new one.
Imports System.Windows.Forms
Imports System.Collections.Generic

Friend Class FrmForcedConvection
    Public LoadControls As IList(Of ILoadComponentEditor)

    Public Sub SetLoadComponents(loadControls As IList(Of ILoadComponentEditor))
        ' swap out controls
        If Me.LoadControls IsNot Nothing Then
            For Each c As LoadComponentEditor In Me.LoadControls
                Me.Controls.Remove(c)
            Next
        End If
        Me.LoadControls = loadControls
        If loadControls IsNot Nothing Then
            ' Each new editor is aligned to pnlTied's left edge; passing Nothing leaves no editors
            ' shown.
            For Each c As Control In Me.LoadControls
                Me.Controls.Add(c)
                c.Left = pnlTied.Left
            Next
        End If

    End Sub

End Class
