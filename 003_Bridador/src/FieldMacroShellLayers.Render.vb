Imports SlimDX.Direct3D9

Partial Friend Class FieldMacroShellLayers

    ''' <summary>
    ''' A whole component is drawn from its base variable, with the ply values of shells and the
    ''' section points of beams where the component has them. A single field variable is drawn by
    ''' the base class.
    ''' </summary>
    Public Overrides Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double)
        If isActive AndAlso maxAndMin IsNot Nothing AndAlso ActiveComponent IsNot Nothing AndAlso ActiveFieldVariableId(activeFieldVariables) = FieldVariableType.None Then
            Dim commonId As FieldVariableType = FieldVariableIdCommon(activeFieldVariables)
            Dim plyBaseId As FieldVariableType = MultiVariableBaseId(activeFieldVariables)
            If commonId = FieldVariableType.None And plyBaseId = FieldVariableType.None Then Return
            activeFieldVariables.RenderGraphicsContourPlot(model, displayInfo, slimDXDevice, maxAndMin, ActiveThing, ShowBeamPoints(), commonId, plyBaseId)
            RenderColorKey(model, displayInfo, slimDXDevice, activeFieldVariables, maxAndMin, commonId)
        Else
            MyBase.RenderGraphics(model, displayInfo, slimDXDevice, activeFieldVariables, maxAndMin, isActive, phase)
        End If
    End Sub
End Class
