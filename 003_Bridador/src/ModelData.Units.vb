''' <summary>
''' ModelData: changing the unit system of the model's values.
''' </summary>
Partial Friend Class ModelData

    ''' <summary>The program's default units, which the model's values are shown in.</summary>
    Public ReadOnly Property DefaultUnitSystem As UnitSystem
        Get
            Return CommonCode.DefaultUnitSystem
        End Get
    End Property

    ''' <summary>
    ''' Moves every value with a unit to newSystem. With convertValues the amounts stay and the
    ''' numbers are converted; without it the numbers stay and are read in the new units, node
    ''' coordinates included (shown in oldLengthUnit until now).
    ''' </summary>
    Public Sub ChangeUnits(oldLengthUnit As UnitClass, newSystem As UnitSystem, convertValues As Boolean)
        Dim siLength = UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.First)
        If Not convertValues Then
            ' Mesh.ChangeUnits reads native (SI) coordinates as numbers in the new unit, so the
            ' numbers shown in the old unit are put in their place first.
            For nodeId = 1 To NumNodes
                Dim p As VectorDouble = Mesh.Coordinates(nodeId)
                Mesh.Coordinates(nodeId) = New VectorDouble(oldLengthUnit.ConvertToUser(p.X), oldLengthUnit.ConvertToUser(p.Y), oldLengthUnit.ConvertToUser(p.Z))
            Next
        End If
        Mesh.ChangeUnits(newSystem, convertValues, siLength)
        For Each material In Materials.GetItems()
            material.ChangeUnits(newSystem, convertValues)
        Next
        For Each sp In SelectionProperties.AllItems(Of ISelectionProperty)()
            sp.ChangeUnits(newSystem, convertValues)
        Next
        For Each sp In InitialConditions.SelectionProperties.AllItems(Of ISelectionProperty)()
            sp.ChangeUnits(newSystem, convertValues)
        Next
        TimeSteps.ChangeUnits(newSystem, convertValues)
    End Sub

End Class
