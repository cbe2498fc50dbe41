Partial Class ProjectClass

    ''' <summary>
    ''' Changes the program's unit system to newSystem. With convertValues every value keeps its
    ''' amount and is shown in the new units; without it the numbers stay and now mean the new
    ''' units, node coordinates included.
    ''' </summary>
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ModelerModel.ChangeUnits(DefaultUnitSystem(QuantityType.Length), newSystem, convertValues)
        For quantity = QuantityType.First To QuantityType.Last
            DefaultUnitSystem(quantity) = newSystem(quantity)
        Next
        UpdateUnitSystem()
    End Sub

End Class
