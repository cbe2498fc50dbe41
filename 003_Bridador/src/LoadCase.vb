''' <summary>
''' One named load case: its loads and constraints. The load-case tree node
''' (LoadCaseWithFieldValuesOperations) activates it and keeps its expanded state.
''' </summary>
Friend Class LoadCase
    Public SelectionProperties As SelectionPropertyCollection
    Private ManagerNodeWithFieldValuesExpanded As Boolean = False

    Public Sub New()
        SelectionProperties = New SelectionPropertyCollection
    End Sub

    Public Sub StoreExpandedStateWithFieldValues(ByVal isExpanded As Boolean)
        ManagerNodeWithFieldValuesExpanded = isExpanded
    End Sub
End Class
