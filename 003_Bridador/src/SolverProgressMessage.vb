''' <summary>
''' Class representing a message to update the progress of a solve 
''' </summary>
''' <remarks></remarks>
Friend Class SolverProgressMessage
    Public Text As String = Nothing
    Public IterationNo As Integer
    ''' <summary>
    ''' These are nullable, so a message can leave a metric out instead of reporting it as zero.
    ''' </summary>
    Public DisplacementMetric As Double?
    Public ForceMetric As Double?
    Public WorkMetric As Double?
    Public TemperatureMetric As Double?

    Public NumberOfClosedContacts As Integer?
    Public NumberOfChangedContacts As Integer?

    Public Tolerance As Double

    ''' <summary>
    ''' A text-only message leaves IterationNo and Tolerance at 0 and every metric and contact count
    ''' as Nothing.
    ''' </summary>
    Public Sub New(ByVal text As String)
        Me.Text = text
    End Sub

    ''' <summary>
    ''' An iteration message leaves Text as Nothing. Any metric or contact count may be passed as
    ''' Nothing, but Tolerance must be given.
    ''' </summary>
    Public Sub New(ByVal iterationNo As Integer, ByVal displacementMetric As Double?, ByVal forceMetric As Double?, ByVal workMetric As Double?, ByVal temperatureMetric As Double?, ByVal numberOfClosedContacts As Integer?, ByVal numberOfChangedContacts As Integer?, ByVal tolerance As Double)
        Me.IterationNo = iterationNo
        Me.DisplacementMetric = displacementMetric
        Me.ForceMetric = forceMetric
        Me.WorkMetric = workMetric
        Me.TemperatureMetric = temperatureMetric
        Me.NumberOfClosedContacts = numberOfClosedContacts
        Me.NumberOfChangedContacts = numberOfChangedContacts
        Me.Tolerance = tolerance
    End Sub
End Class
