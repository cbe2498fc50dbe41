''' <summary>
''' Drop-down of units for one quantity type, hidden when dimensionless; GetUnit reads the selection
''' into a new unit, and SetUnit selects an equivalent listed item.
''' </summary>
Friend Class UnitChooserControl

    Inherits ComboBox

    Public ReadOnly QuantityId As QuantityType

    Public Sub New(ByVal newQuantityId As QuantityType)

        Me.QuantityId = newQuantityId

        Font = New Font("Segoe UI", 9.0F)
        Width = Height * 4

        DropDownStyle = ComboBoxStyle.DropDownList

        Visible = Not newQuantityId = QuantityType.Dimensionless

    End Sub

    Public Function GetUnit() As UnitClass

        Dim unit As UnitClass = New UnitClass(QuantityId)

        unit.UpdateFromControl(Me)

        Return unit

    End Function

    Public Sub SetUnit(ByVal newUnit As UnitClass)

        For Each unit As UnitClass In Items
            ' No match leaves the selection unchanged; several matches select the last.
            If unit.IsEquivalentTo(newUnit) Then
                SelectedItem = unit
            End If
        Next

    End Sub

End Class
