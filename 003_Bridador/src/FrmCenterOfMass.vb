''' <summary>
''' Shows the center of mass found for the selection and marks it in the model with three lines
''' while the window is open.
''' </summary>
Partial Friend Class FrmCenterOfMass

    ''' <summary>
    ''' Kept so that FormClosed can clear the marker this constructor set on the model.
    ''' </summary>
    Private ReadOnly Model As ModelData

    Sub New(coMFinder As CenterOfMass, model As ModelData)
        InitializeComponent()
        Me.Model = model
        ' Coordinates are held in native units. They are converted to the user's length unit and
        ' written with "G6", six significant digits; for example, 1234.5678 shows as 1234.57.
        Dim lengthUnit = CommonCode.DefaultUnitSystem(QuantityType.First)
        If coMFinder.Value.HasValue Then
            Dim com = coMFinder.Value.Value
            TxtX.Text = lengthUnit.MakeString(lengthUnit.ConvertToUser(com.X), "G6")
            TxtY.Text = lengthUnit.MakeString(lengthUnit.ConvertToUser(com.Y), "G6")
            TxtZ.Text = lengthUnit.MakeString(lengthUnit.ConvertToUser(com.Z), "G6")
            LblDetails.Text = CommonUtilities.NThings(coMFinder.NumberOfElements, "element") & ", " &
                CommonUtilities.NThings(coMFinder.NumberOfPointMasses, "point mass", "point masses")
            ' The zero-mass warning is added only when at least one such element was counted.
            If coMFinder.NumberOfZeroMassElements > 0 Then
                LblDetails.Text &= vbNewLine & "Warning: " & CommonUtilities.NThings(coMFinder.NumberOfZeroMassElements, "element has", "elements have") & " zero mass."
            End If
            ' The marker is set only when a value was found. In the error branch nothing is drawn,
            ' and FormClosed still clears the marker harmlessly.
            model.CoMDisplay = New CenterOfMassDisplayer(com, model)
        Else
            LblDetails.Text = "Error: " & coMFinder.ErrorMessage
        End If
    End Sub

    Private Sub FrmCenterOfMass_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clearing the marker before refreshing the view makes its three lines disappear once the
        ' window closes.
        Model.CoMDisplay = Nothing
        CommonCode.WindowView.RefreshAll(False, False, Nothing, True)
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub
End Class
