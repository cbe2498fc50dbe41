''' <summary>
''' Kinds of message that solver code without a SolverProgressWindow at hand passes to SolverMsg.
''' </summary>
Friend Enum SolverMsgTypes
    Warning
End Enum

''' <summary>
''' For solver code that is not given a SolverProgressWindow, such as ISelectionProperty.ApplyMatrices.
''' The message goes to the program's debug log.
''' </summary>
Friend Module SolverMsgModule
    Public Sub SolverMsg(type As SolverMsgTypes, message As String)
        If type = SolverMsgTypes.Warning Then DebugLog.GetInstance.AppendLine(message, DebugLog.LogLevel.Warn)
    End Sub
End Module
