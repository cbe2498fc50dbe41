''' <summary>
''' Edits a stress linearization line: its two end points (or the two selected nodes), the local y
''' direction, and which stresses to linearize as membrane, membrane plus bending, peak and total.
''' </summary>
Partial Friend Class frmStressLinearization

    ''' <summary>
    ''' The order matters. cmdOK takes entries 1 to 5 (YY, ZZ, XY, YZ, ZX) as the components that
    ''' need a local y axis, so an insertion before StressZX changes that test.
    ''' </summary>
    Private Shared ReadOnly StressVariables() As FieldVariableType = {
        FieldVariableType.StressXX, FieldVariableType.StressYY, FieldVariableType.StressZZ,
        FieldVariableType.StressXY, FieldVariableType.StressYZ, FieldVariableType.StressZX,
        FieldVariableType.StressVonMises, FieldVariableType.StressTresca,
        FieldVariableType.StressPrincipal1, FieldVariableType.StressPrincipal2, FieldVariableType.StressPrincipal3}

    ''' <summary>
    ''' Each key pairs one stress variable with one linearization type, so the constructor fills 11
    ''' × 4 = 44 entries, one check box for each.
    ''' </summary>
    Public ReadOnly CheckBoxLookup As New Dictionary(Of StressLinearizationForModel.StressVariableId, CheckBox)
    Private X1Control, Y1Control, Z1Control, X2Control, Y2Control, Z2Control As LoadComponentEditorSimple
    Private _UnitControl As UnitChooserControl
    Private _Linearizer As StressLinearization

    Sub New()
        InitializeComponent()
        ' The editors are built in the constructor rather than on Load, so FirstPoint, LastPoint
        ' and SetPointsFromNodes work before the form is shown.
        X1Control = CoordinateEditor(lblX1, "X")
        Y1Control = CoordinateEditor(lblY1, "Y")
        Z1Control = CoordinateEditor(lblZ1, "Z")
        X2Control = CoordinateEditor(lblX2, "X")
        Y2Control = CoordinateEditor(lblY2, "Y")
        Z2Control = CoordinateEditor(lblZ2, "Z")

        Dim linearizations = {StressLinearizationForModel.LinearizationType.Membrane, StressLinearizationForModel.LinearizationType.MembranePlusBending,
                              StressLinearizationForModel.LinearizationType.Peak, StressLinearizationForModel.LinearizationType.Total}
        For column = 0 To 3
            ' The column headers sit at x = 150, 255, 360 and 465, the same x positions as the
            ' check boxes below them.
            pnlVariables.Controls.Add(New Label With {.AutoSize = True, .Text = StressLinearizationForModel.LinearizationDisplayNames(linearizations(column)), .Location = New Point(150 + column * 105, 4)})
        Next
        Dim top = 26
        For Each variable In StressVariables
            ' Rows start at y = 26 and are 24 pixels apart. Each label sits 2 pixels below its row
            ' so that it lines up with the check-box text, and the eleventh row is at 26 + 10 × 24
            ' = 266.
            pnlVariables.Controls.Add(New Label With {.AutoSize = True, .Text = FieldVariableNames.GetInstance.FieldVariableName(variable), .Location = New Point(4, top + 2)})
            For column = 0 To 3
                Dim box As New CheckBox With {.AutoSize = True, .Location = New Point(150 + column * 105, top)}
                pnlVariables.Controls.Add(box)
                CheckBoxLookup(New StressLinearizationForModel.StressVariableId(variable, linearizations(column))) = box
            Next
            top += 24
        Next
    End Sub

    Private Function CoordinateEditor(locator As Label, title As String) As LoadComponentEditorSimple
        Dim editor As LoadComponentEditorSimple = Nothing
        ' The helper fills editor and adds it to the form's controls next to locator, with a
        ' length quantity and a start value of 0.
        CommonCode.AddFormulaEditorControl(Controls, editor, locator, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
        editor.lblTitle.Text = title
        Return editor
    End Function

    Public Property FirstPoint As VectorDouble
        Get
            ' A new vector is built from the editors on every read, so it always reflects what is
            ' typed at that moment.
            Return New VectorDouble(X1Control.NativeValueConstant, Y1Control.NativeValueConstant, Z1Control.NativeValueConstant)
        End Get
        Set(value As VectorDouble)
            X1Control.NativeValueConstant = value.X
            Y1Control.NativeValueConstant = value.Y
            Z1Control.NativeValueConstant = value.Z
        End Set
    End Property

    Public Property LastPoint As VectorDouble
        Get
            Return New VectorDouble(X2Control.NativeValueConstant, Y2Control.NativeValueConstant, Z2Control.NativeValueConstant)
        End Get
        Set(value As VectorDouble)
            X2Control.NativeValueConstant = value.X
            Y2Control.NativeValueConstant = value.Y
            Z2Control.NativeValueConstant = value.Z
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the local y axis is chosen automatically.
    ''' </summary>
    Public Property LocalYAxisDirection As VectorDouble?
        Get
            ' While the box is unchecked, the three text boxes are ignored whatever they hold.
            If Not chkLocalY.Checked Then Return Nothing
            Return New VectorDouble(ValDbl(txtLocalYX.Text), ValDbl(txtLocalYY.Text), ValDbl(txtLocalYZ.Text))
        End Get
        Set(value As VectorDouble?)
            ' Setting Nothing only clears the check box. The old texts stay, ready if the box is
            ' checked again.
            chkLocalY.Checked = value.HasValue
            If value.HasValue Then
                txtLocalYX.Text = value.Value.X.ToString
                txtLocalYY.Text = value.Value.Y.ToString
                txtLocalYZ.Text = value.Value.Z.ToString
            End If
        End Set
    End Property

    Public Property UnitControl As UnitChooserControl
        Get
            Return _UnitControl
        End Get
        Set(value As UnitChooserControl)
            ' The previous chooser is removed first, so only one stays on the form. The new one is
            ' placed 8 pixels to the right of lblUnit and 3 pixels above it.
            If _UnitControl IsNot Nothing Then Controls.Remove(_UnitControl)
            _UnitControl = value
            value.Visible = True
            value.Location = New Point(lblUnit.Right + 8, lblUnit.Top - 3)
            Controls.Add(value)
        End Set
    End Property

    ''' <summary>
    ''' The line fitted to the mesh of the active solution when OK was pressed.
    ''' </summary>
    Public ReadOnly Property Linearizer As StressLinearization
        Get
            ' Stays Nothing until OK passes all its checks.
            Return _Linearizer
        End Get
    End Property

    Public Sub SetPointsFromNodes(node1 As VectorDouble, node2 As VectorDouble)
        FirstPoint = node1
        LastPoint = node2
    End Sub

    Private Sub chkLocalY_CheckedChanged(sender As Object, e As EventArgs) Handles chkLocalY.CheckedChanged
        ' The three text boxes can be edited only while a direction is being given.
        txtLocalYX.Enabled = chkLocalY.Checked
        txtLocalYY.Enabled = chkLocalY.Checked
        txtLocalYZ.Enabled = chkLocalY.Checked
    End Sub

    ''' <summary>
    ''' The two points must differ and a given local y direction must not be zero. The line is then
    ''' fitted to the mesh of the active solution.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Only an exact zero length is refused.
        If FirstPoint.Minus(LastPoint).Magnitude = 0 Then
            MsgBox("The first and last points must be different.", MsgBoxStyle.Exclamation)
            Return
        End If
        ' Each use of LocalYAxisDirection re-reads the text boxes, so the value checked here is
        ' the same one passed to the linearizer below.
        If LocalYAxisDirection.HasValue AndAlso LocalYAxisDirection.Value.Magnitude = 0 Then
            MsgBox("The local y axis direction must not be zero.", MsgBoxStyle.Exclamation)
            Return
        End If
        ' Without a local y axis only XX of the stress components has a meaning (see
        ' StressLinearization.GeneralStress).
        If Not LocalYAxisDirection.HasValue AndAlso CheckBoxLookup.Any(Function(pair) pair.Value.Checked AndAlso StressVariables.Skip(1).Take(5).Contains(pair.Key.FieldVariableId)) Then
            MsgBox("Stress components other than XX need a local y axis direction.", MsgBoxStyle.Exclamation)
            Return
        End If
        ' The line is built on the solution model of the configuration active at this moment.
        _Linearizer = New StressLinearization(CommonCode.Project.Configurations.ActiveConfiguration.SolutionModel, FirstPoint, LastPoint,
                                              chkIgnoreTBending.Checked, LocalYAxisDirection, False)
        ' DialogResult is set only here, so each refused case above leaves it unchanged and the
        ' dialog stays open for correction.
        DialogResult = DialogResult.OK
    End Sub
End Class
