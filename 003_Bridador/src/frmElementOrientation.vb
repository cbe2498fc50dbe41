''' <summary>
''' Edits an element orientation given by a U axis, a V axis with an angle about U, or both. The
''' components are formulas that may use the position, in the position unit chosen here.
''' </summary>
Partial Friend Class frmElementOrientation

    ''' <summary>
    ''' These hold the editors passed in; the caller reads the orientation from them after the form
    ''' closes.
    ''' </summary>
    Public ux, uy, uz, vx, vy, vz, angleU As LoadComponentEditorSimple
    Public PositionUnitControl As UnitChooserControl

    Public Sub SetOrientationComponents(way As OrientationType, ux As LoadComponentEditorSimple, uy As LoadComponentEditorSimple, uz As LoadComponentEditorSimple,
                                        vx As LoadComponentEditorSimple, vy As LoadComponentEditorSimple, vz As LoadComponentEditorSimple,
                                        angleU As LoadComponentEditorSimple, positionUnit As UnitClass)
        Me.ux = ux : Me.uy = uy : Me.uz = uz
        Me.vx = vx : Me.vy = vy : Me.vz = vz
        Me.angleU = angleU
        ' The V group also holds the angle about U, below the three V components.
        Stack(grpU, ux, uy, uz)
        Stack(grpV, vx, vy, vz, angleU)

        ' Placed 6 px right of its label and 3 px higher, so the chooser lines up with the label
        ' text.
        PositionUnitControl = positionUnit.UIEditControl()
        PositionUnitControl.Visible = True
        PositionUnitControl.Location = New Point(lblPositionUnit.Right + 6, lblPositionUnit.Top - 3)
        Controls.Add(PositionUnitControl)

        ' OrientationType values other than VectorV and VectorUV select U only.
        Select Case way
            Case OrientationType.VectorV : optV.Checked = True
            Case OrientationType.VectorUV : optUandV.Checked = True
            Case Else : optU.Checked = True
        End Select
        UpdateEnabled()
    End Sub

    Private Shared Sub Stack(group As GroupBox, ParamArray editors() As LoadComponentEditorSimple)
        ' Editors start 20 px below the group's top with 4 px gaps. For three editors 30 px high,
        ' the tops are 20, 54 and 88, and the group height becomes 122 + 4 = 126.
        Dim top = 20
        For Each editor In editors
            group.Controls.Add(editor)
            editor.Location = New Point(8, top)
            top = editor.Bottom + 4
        Next
        group.Height = top + 4
    End Sub

    Private Sub UpdateEnabled()
        ' The option buttons can change before SetOrientationComponents has run.
        If ux Is Nothing Then Return
        ' U and V enables both groups.
        grpU.Enabled = optU.Checked OrElse optUandV.Checked
        grpV.Enabled = optV.Checked OrElse optUandV.Checked
    End Sub

    Private Sub Way_CheckedChanged(sender As Object, e As EventArgs) Handles optU.CheckedChanged, optV.CheckedChanged, optUandV.CheckedChanged
        UpdateEnabled()
    End Sub
End Class
