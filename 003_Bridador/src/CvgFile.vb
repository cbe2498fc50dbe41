''' <summary>
''' Holds convergence records and a read-error flag. Each record carries step, increment, attempt
''' and iteration numbers, a contact element count, and force, displacement, flux and temperature
''' residuals or corrections.
''' </summary>
Friend Class CvgFile

  Public Structure CvgRecord
    Public StepNumber As Integer
    Public IncNumber As Integer
    Public AttNumber As Integer
    Public IterNumber As Integer
    Public NumContactElements As Integer
    Public ResidualForce As Double
    Public CorrDisplacement As Double
    Public ResidualFlux As Double
    Public CorrTemperature As Double
  End Structure

  Public ReadOnly Records As List(Of CvgRecord)
  Public ReadOnly ReadError As Boolean

End Class
