''' <summary>
''' Declares callbacks for reporting text messages, checking for cancellation, clearing messages and
''' recording per-iteration convergence metrics and contact counts.
''' </summary>
Interface ISolverProgress
    Function AddMessage(message As String) As Boolean
    Function Cancelled() As Boolean
    Sub ClearMessages()

    Sub AddConvergencePoint(iterationNo As Integer, displacementMetric As Double?, forceMetric As Double?, workMetric As Double?, temperatureMetric As Double?, numberOfClosedContacts As Integer?, numberOfChangedContacts As Integer?, tolerance As Double)
End Interface
