''' <summary>
''' Shows a dialog for choosing a unit, optionally listing a bounding box's X, Y and Z sizes. The
''' constructor builds a unit editor from a UnitClass that starts as "mm" or follows
''' DefaultUnitSystem, and places the editor on the form. LengthUnit reads the chosen unit back from
''' that editor. OK passes it to DefaultUnitSystem as a suggestion, except when the "mm" default was
''' requested.
''' </summary>
Friend Class frmLengthUnit
    Dim UnitChooser As UnitChooserControl
    Dim defaultToMm As Boolean
    Public Sub New(boundingBoxSize As VectorDouble?, Optional defaultToMm As Boolean = False)
        InitializeComponent()
        Me.defaultToMm = defaultToMm
        If boundingBoxSize.HasValue Then
            Label2.Visible = True
            Me.lblboundingBoxX.Text = "X: " & boundingBoxSize.Value.X
            Me.lblboundingBoxY.Text = "Y: " & boundingBoxSize.Value.Y
            Me.lblboundingBoxZ.Text = "Z: " & boundingBoxSize.Value.Z
        Else
            Label2.Visible = False
            Me.lblboundingBoxX.Visible = False
            Me.lblboundingBoxY.Visible = False
            Me.lblboundingBoxZ.Visible = False
        End If

        Dim units As New UnitClass(QuantityType.First)
        If defaultToMm Then
            units.SetFromFileString("mm")
        Else
            units.ChangeUnit(DefaultUnitSystem)
        End If
        UnitChooser = units.UIEditControl()
        ' The editor takes txtUnitsLocation's position, and BringToFront keeps it drawn above that
        ' control.
        UnitChooser.Location = txtUnitsLocation.Location
        Me.Controls.Add(UnitChooser)
        UnitChooser.BringToFront()
    End Sub
    Public Function LengthUnit() As UnitClass
        Dim result As New UnitClass(QuantityType.First)
        ' If there is no editor, a fresh, unchanged UnitClass is returned.
        If UnitChooser IsNot Nothing Then result.UpdateFromControl(UnitChooser)
        Return result
    End Function

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' With the "mm" default, DefaultUnitSystem is left as it was.
        If Not defaultToMm Then
            DefaultUnitSystem.StartSuggestingUnits(True)
            DefaultUnitSystem.SuggestUnit(QuantityType.First, LengthUnit())
            DefaultUnitSystem.FinishSuggestingUnits()
        End If
    End Sub
End Class
