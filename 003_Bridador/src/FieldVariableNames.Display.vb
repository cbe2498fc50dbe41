Partial Friend Class FieldVariableNames

    ''' <summary>
    ''' The name shown for a field variable: a user-defined variable's own name, otherwise the
    ''' combined name the macro that includes it gives it (e.g. "Stress XX"). A variable that no
    ''' macro includes is shown by its short name.
    ''' </summary>
    Public Function FieldVariableName(fieldVariableId As FieldVariableType) As String
        If IsUserDefined(fieldVariableId) Then Return FieldVariableShortName(fieldVariableId)
        ' The family is chosen as SolutionObjectCollection.AddMacro does, the last match winning.
        Dim macroId As FieldVariableType = SolutionObjectCollection.FindFieldMacroId(fieldVariableId)
        Dim macro As ISolutionVariableMacro = Nothing
        If FieldMacroShellLayers.MacroIds.Contains(macroId) Then macro = New FieldMacroShellLayers(macroId)
        If FieldMacroVector.MacroIds.Contains(macroId) Then macro = New FieldMacroVector(macroId)
        If FieldMacroCommon.MacroIds.Contains(macroId) Then macro = New FieldMacroCommon(macroId)
        If GlobalMacro.MacroIds.Contains(macroId) Then macro = New GlobalMacro(macroId)
        If macro Is Nothing Then Return FieldVariableShortName(fieldVariableId)
        Return macro.CombinedName(fieldVariableId)
    End Function

End Class
