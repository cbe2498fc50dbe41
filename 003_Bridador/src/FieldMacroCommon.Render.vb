Imports SlimDX.Direct3D9

Partial Class FieldMacroCommon

    ''' <summary>
    ''' Bending moments and shear forces with no single field variable chosen are drawn as beam
    ''' diagrams of their V and W components, over the combined range. Everything else is drawn by
    ''' the base class.
    ''' </summary>
    Public Overrides Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double)
        Dim diagram As Boolean = MacroId = FieldVariableType.BendingMomentV Or MacroId = FieldVariableType.SectionForceV
        If isActive AndAlso maxAndMin IsNot Nothing AndAlso diagram AndAlso ActiveFieldVariableId(activeFieldVariables) = FieldVariableType.None Then
            Dim bendingMoments As Boolean = MacroId = FieldVariableType.BendingMomentV
            If bendingMoments Then
                activeFieldVariables.RenderBeamForceDiagrams(model, displayInfo, slimDXDevice, FieldVariableType.BendingMomentV, FieldVariableType.BendingMomentW, maxAndMin, True)
            Else
                activeFieldVariables.RenderBeamForceDiagrams(model, displayInfo, slimDXDevice, FieldVariableType.SectionForceV, FieldVariableType.SectionForceW, maxAndMin, False)
            End If
            RenderColorKey(model, displayInfo, slimDXDevice, activeFieldVariables, maxAndMin, MacroId)
        Else
            MyBase.RenderGraphics(model, displayInfo, slimDXDevice, activeFieldVariables, maxAndMin, isActive, phase)
        End If
    End Sub
End Class
