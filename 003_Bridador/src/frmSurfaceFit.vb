''' <summary>
''' Dialog that moves the selected model nodes onto a sphere, torispherical dome, cylinder or cone.
''' On load it builds value editors for the text boxes and applies the current shape choice. The
''' shape handler then shows and enables only the editors and axis or move options that shape uses.
''' On OK it reads the editors, takes one undo snapshot, runs the matching fit routine on each
''' selected node (chosen by shape and move option), suggests display units, and refreshes the
''' views.
''' </summary>
Friend Class frmSurfaceFit

    ''' <summary>
    ''' Assigned only in Load by AddValueEditorControl; the shape handler and the OK handler both
    ''' read them.
    ''' </summary>
    Public CenterXControl, CenterYControl, CenterZControl As ValueEditor
    Public RadiusControl As ValueEditor
    Public AngleControl As ValueEditor
    Public CrownRadiusControl As ValueEditor
    Public KnuckleRadiusControl As ValueEditor

    Private Sub frmSurfaceFit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AddValueEditorControl(grpCenterVertex.Controls, CenterXControl, txtCenterX, QuantityType.First, 0)
        AddValueEditorControl(grpCenterVertex.Controls, CenterYControl, txtCenterY, QuantityType.First, 0)
        AddValueEditorControl(grpCenterVertex.Controls, CenterZControl, txtCenterZ, QuantityType.First, 0)
        ' Radius and angle editors share txtRadiusAngle; the shape handler shows just one of them
        ' and relabels lblRadiusAngle to match.
        AddValueEditorControl(Controls, RadiusControl, txtRadiusAngle, QuantityType.First, 0)
        AddValueEditorControl(Controls, AngleControl, txtRadiusAngle, QuantityType.Angle, 0)
        AddValueEditorControl(Controls, CrownRadiusControl, txtCrownRadius, QuantityType.First, 0)
        AddValueEditorControl(Controls, KnuckleRadiusControl, txtKnuckleRadius, QuantityType.First, 0)

        ' Called directly with Nothing arguments so the form opens laid out for whichever shape
        ' option is already checked.
        Call optShape_CheckedChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' optAxisX and optAxisY are not in the Handles list, but checking either one unchecks
    ''' optAxisZ, which raises its CheckedChanged and reruns this handler.
    ''' </summary>
    Private Sub optShape_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCylinder.CheckedChanged, optCone.CheckedChanged, optSphere.CheckedChanged, optAxisZ.CheckedChanged, optTorispherical.CheckedChanged
        ' CheckedChanged can be raised before Load has created the editors; until then there is
        ' nothing to show or hide.
        If AngleControl Is Nothing Then Return

        ' Layout is suspended so the many visibility changes below are applied in one pass at
        ' ResumeLayout.
        Me.SuspendLayout()

        'Hide and show things
        AngleControl.Visible = False
        ' Everything starts hidden or disabled, and each branch turns back on only what its shape
        ' needs; if no shape is checked, all stay off.
        RadiusControl.Visible = False
        CrownRadiusControl.Visible = False
        KnuckleRadiusControl.Visible = False
        optAxisX.Enabled = False
        optAxisY.Enabled = False
        optMoveRadial.Enabled = False
        optMoveZ.Enabled = False
        lblCrownRadius.Visible = False
        lblKnuckleRadius.Visible = False
        If optSphere.Checked Then
            grpCenterVertex.Text = "Center"
            lblRadiusAngle.Text = "Radius"
            optMoveZ.Enabled = True
            optMoveRadial.Enabled = True
            RadiusControl.Visible = True
        ElseIf optTorispherical.Checked Then
            grpCenterVertex.Text = "Center"
            lblRadiusAngle.Text = "Radius"
            optMoveZ.Enabled = True
            optMoveZ.Checked = True
            RadiusControl.Visible = True
            CrownRadiusControl.Visible = True
            KnuckleRadiusControl.Visible = True
            lblCrownRadius.Visible = True
            lblKnuckleRadius.Visible = True
        ElseIf optCylinder.Checked Then
            optAxisX.Enabled = True
            optAxisY.Enabled = True
            grpCenterVertex.Text = "Center"
            lblRadiusAngle.Text = "Radius"
            ' A Z-axis cylinder forces radial movement and leaves Z movement disabled; X or Y axes
            ' allow either mode.
            If optAxisZ.Checked Then
                optMoveRadial.Checked = True
            Else
                optMoveZ.Enabled = True
            End If
            optMoveRadial.Enabled = True
            RadiusControl.Visible = True
        ElseIf optCone.Checked Then
            grpCenterVertex.Text = "Vertex"
            lblRadiusAngle.Text = "Angle"
            ' Cone forces the Z axis and Z movement, because the OK handler fits cones only when
            ' the Z axis is checked.
            optAxisZ.Checked = True
            optMoveZ.Enabled = True
            optMoveZ.Checked = True
            AngleControl.Visible = True
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' All values are read whatever shape is chosen; the branches below use only the ones their
        ' shape needs.
        Dim CenterPoint As New VectorDouble(CenterXControl.NativeValue, CenterYControl.NativeValue, CenterZControl.NativeValue)
        Dim Radius = RadiusControl.NativeValue
        Dim Angle = AngleControl.NativeValue
        Dim Axis As AxisType
        ' If no axis option is checked, Axis keeps its default value.
        If optAxisX.Checked Then
            Axis = AxisType.X
        ElseIf optAxisY.Checked Then
            Axis = AxisType.Y
        ElseIf optAxisZ.Checked Then
            Axis = AxisType.Z
        End If

        ' One snapshot before any node moves, so the whole fit is undone as a single step.
        Project.SaveForUndo()

        If optSphere.Checked Then
            If optMoveRadial.Checked Then
                For Each Node In Project.ModelerModel.SelectedNodes(True, True)
                    FitToSphereRadial(Project.ModelerModel, Node, Radius, CenterPoint)
                Next
            ElseIf optMoveZ.Checked Then
                For Each Node In Project.ModelerModel.SelectedNodes(True, True)
                    FitToSphere(Project.ModelerModel, Node, Radius, CenterPoint)
                Next
            End If
            DefaultUnitSystem.SuggestUnits(CenterXControl, CenterYControl, CenterZControl, RadiusControl)
        ElseIf optTorispherical.Checked Then
            For Each Node In Project.ModelerModel.SelectedNodes(True, True)
                FitToTorisphericalDome(Project.ModelerModel, Node, CrownRadiusControl.NativeValue, KnuckleRadiusControl.NativeValue, Radius, CenterPoint)
            Next
            DefaultUnitSystem.SuggestUnits(CenterXControl, CenterYControl, CenterZControl, RadiusControl, CrownRadiusControl, KnuckleRadiusControl)
        ElseIf optCylinder.Checked Then
            If optMoveRadial.Checked Then
                For Each Node In Project.ModelerModel.SelectedNodes(True, True)
                    ' The radial cylinder fit takes the axis as a unit vector, while the Z-move
                    ' cylinder fit below takes the AxisType value itself.
                    FitToCylinderRadial(Project.ModelerModel, Node, Radius, VectorDouble.UnitAxis(Axis), CenterPoint)
                Next
            ElseIf optMoveZ.Checked Then
                For Each Node In Project.ModelerModel.SelectedNodes(True, True)
                    FitToCylinder(Project.ModelerModel, Node, Radius, Axis, CenterPoint)
                Next
            End If
            DefaultUnitSystem.SuggestUnits(CenterXControl, CenterYControl, CenterZControl, RadiusControl)
        ElseIf optCone.Checked Then
            ' Since the shape handler forces the Z axis for cones, this check normally holds.
            If optAxisZ.Checked Then
                For Each Node In Project.ModelerModel.SelectedNodes(True, True)
                    FitToCone(Project.ModelerModel, Node, Angle, CenterPoint)
                Next
                DefaultUnitSystem.SuggestUnits(CenterXControl, CenterYControl, CenterZControl, AngleControl)
            End If

        End If

        ' Views are redrawn once, after every selected node has been moved.
        Call CommonCode.WindowView.RefreshAll(False, True, Nothing)
    End Sub
End Class
