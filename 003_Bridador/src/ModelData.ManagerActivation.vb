Partial Friend Class ModelData

    ''' <summary>
    ''' Called when the Loads &amp; Constraints tree node (or one of its items) is activated: the
    ''' active load is drawn highlighted and the loads, not the initial conditions, are shown.
    ''' </summary>
    Public Sub ActivateLoadsNode()
        DeActivateAllNodes()
        LoadsActive = True
    End Sub

    ''' <summary>
    ''' Called when the Initial Conditions tree node (or one of its items) is activated: the
    ''' initial conditions are drawn instead of the loads.
    ''' </summary>
    Public Sub ActivateInitialConditionsNode()
        DeActivateAllNodes()
        _InitialConditionsActive = True
    End Sub

End Class
