Imports SlimDX.Direct3D9

Partial Friend Class FieldMacroVector

    ''' <summary>
    ''' With neither a component nor a field variable chosen, the whole vector is drawn as arrows
    ''' coloured by its magnitude. Otherwise the base class draws the contour.
    ''' </summary>
    Public Overrides Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double)
        If isActive AndAlso maxAndMin IsNot Nothing AndAlso ActiveComponent Is Nothing AndAlso ActiveFieldVariableId(activeFieldVariables) = FieldVariableType.None Then
            Dim magnitudeId As FieldVariableType = VectorMagnitude()
            activeFieldVariables.RenderGraphicsVectorFieldArrows(model, displayInfo, slimDXDevice, magnitudeId, VectorXComponent(magnitudeId), VectorYComponent(magnitudeId), VectorZComponent(magnitudeId), maxAndMin)
            RenderColorKey(model, displayInfo, slimDXDevice, activeFieldVariables, maxAndMin, magnitudeId)
        Else
            MyBase.RenderGraphics(model, displayInfo, slimDXDevice, activeFieldVariables, maxAndMin, isActive, phase)
        End If
    End Sub
End Class
