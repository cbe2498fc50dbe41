''' <summary>
''' Mesher settings. In Cad mode it is a dialog for a CAD part's meshing parameters, read back with
''' GetValues after OK. In the two Automesh modes it stays open beside the model: Mesh stores the
''' settings in the parameters object given to SetValues (so they carry over to the next window)
''' and remeshes the selected elements, as a 2D plane mesh or a 3D volume inside a closed surface.
''' </summary>
Partial Friend Class frmCADmesher

    Public Enum MesherMode
        Cad
        Automesh2D
        Automesh3D
    End Enum

    ''' <summary>
    ''' The CAD file meshed, shown in the title when set.
    ''' </summary>
    Public FileName As String

    Private Mode As MesherMode
    Private Parameters As MesherParameters
    Private Geometry As GeometryCad
    Private MaxSizeControl As ValueEditor
    Private MinSizeControl As ValueEditor

    Public Sub SetValues(mode As MesherMode, parameters As MesherParameters, geometry As GeometryCad)
        Me.Mode = mode
        Me.Parameters = parameters
        Me.Geometry = geometry

        Select Case parameters.Mesher
            Case MesherParameters.MesherType.Gmsh : optGmsh.Checked = True
            Case MesherParameters.MesherType.Netgen6 : optNetgen6.Checked = True
            Case Else : optNetgen.Checked = True
        End Select

        If MaxSizeControl IsNot Nothing Then Controls.Remove(MaxSizeControl)
        If MinSizeControl IsNot Nothing Then Controls.Remove(MinSizeControl)
        MaxSizeControl = parameters.MaxElementSize.GetEditControl()
        MinSizeControl = parameters.MinElementSize.GetEditControl()
        MaxSizeControl.Location = txtMaxSizeLocator.Location
        MinSizeControl.Location = txtMinSizeLocator.Location
        MaxSizeControl.TabIndex = txtMaxSizeLocator.TabIndex
        MinSizeControl.TabIndex = txtMinSizeLocator.TabIndex
        Controls.Add(MaxSizeControl)
        Controls.Add(MinSizeControl)

        txtGrading.Text = parameters.Grading.ToString
        chkSecondOrder.Checked = parameters.SecondOrder
        chkVolumeMesh.Checked = parameters.VolumeMesh
        chkQuadDominated.Checked = parameters.QuadDominated

        ' The automesh modes remesh with Netgen from selected elements, so the mesher choice and
        ' the surface/volume choice belong to CAD parts only.
        Dim isCad = mode = MesherMode.Cad
        grpMesher.Visible = isCad
        chkVolumeMesh.Visible = isCad
        chkQuadDominated.Visible = mode <> MesherMode.Automesh3D
        Select Case mode
            Case MesherMode.Cad
                Text = If(String.IsNullOrEmpty(FileName), "Meshing parameters", "Meshing parameters - " & IO.Path.GetFileName(FileName))
                cmdOK.Text = "OK"
            Case MesherMode.Automesh2D
                Text = "Automesh 2D"
                cmdOK.Text = "Mesh"
            Case MesherMode.Automesh3D
                Text = "Automesh 3D"
                cmdOK.Text = "Mesh"
        End Select
    End Sub

    ''' <summary>
    ''' A copy of the parameters given to SetValues with the form's settings applied; the
    ''' refinements come with the copy.
    ''' </summary>
    Public Function GetValues() As MesherParameters
        Dim result = Parameters.DeepCopy
        ApplyTo(result)
        Return result
    End Function

    Private Sub ApplyTo(target As MesherParameters)
        If optGmsh.Checked Then
            target.Mesher = MesherParameters.MesherType.Gmsh
        ElseIf optNetgen6.Checked Then
            target.Mesher = MesherParameters.MesherType.Netgen6
        Else
            target.Mesher = MesherParameters.MesherType.Netgen
        End If
        target.MaxElementSize.UpdateFromControl(MaxSizeControl)
        target.MinElementSize.UpdateFromControl(MinSizeControl)
        target.Grading = ValDbl(txtGrading.Text)
        target.SecondOrder = chkSecondOrder.Checked
        target.VolumeMesh = chkVolumeMesh.Checked
        target.QuadDominated = chkQuadDominated.Checked
    End Sub

    ''' <summary>
    ''' The grading must be a number from 0 to 1 and the maximum size must not be negative.
    ''' </summary>
    Private Function ValuesAreValid() As Boolean
        Dim grading As Double
        If Not Double.TryParse(txtGrading.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, grading) OrElse grading < 0 OrElse grading > 1 Then
            MsgBox("Grading must be a number from 0 to 1.", MsgBoxStyle.Exclamation)
            txtGrading.Focus()
            Return False
        End If
        If MaxSizeControl.NativeValue < 0 OrElse MinSizeControl.NativeValue < 0 Then
            MsgBox("Element sizes must not be negative.", MsgBoxStyle.Exclamation)
            Return False
        End If
        Return True
    End Function

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If Not ValuesAreValid() Then Return
        If Mode = MesherMode.Cad Then
            DialogResult = DialogResult.OK
            Return
        End If

        ApplyTo(Parameters)
        Dim model = CommonCode.Project.ModelerModel
        Dim elements = model.SelectedElements(True, True)
        If elements.Count = 0 Then
            MsgBox("Select elements first")
            Return
        End If
        CommonCode.Project.SaveForUndo()
        If Mode = MesherMode.Automesh2D Then
            AutoMesh.Remesh2D(model, elements, Parameters)
        Else
            AutoMesh.Remesh3D(model, elements, Parameters)
        End If
        ' UpdateUnitSystem must stay between StartSuggestingUnits and FinishSuggestingUnits.
        CommonCode.DefaultUnitSystem.StartSuggestingUnits(False)
        Parameters.UpdateUnitSystem(CommonCode.DefaultUnitSystem)
        CommonCode.DefaultUnitSystem.FinishSuggestingUnits()
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
        Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
        If Mode <> MesherMode.Cad Then Close()
    End Sub
End Class
