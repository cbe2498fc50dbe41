''' <summary>Class that decides which results to output from a solve.</summary>
Friend Class Decimator
    Private TotalTime As Double
    Private KeepEveryNth As Integer
    Private PreviousSequenceNumber As Integer
    Private IntervalCounter As Integer


    Public Sub New(ByVal duration As Double, ByVal keepEveryNth As Integer)
        TotalTime = duration
        ' MaxValue makes the first call count as a new step.
        PreviousSequenceNumber = Integer.MaxValue
        Me.KeepEveryNth = keepEveryNth
        ' Starting one below KeepEveryNth keeps the first step; with 3, steps 1, 4, 7 and so on
        ' are kept.
        IntervalCounter = keepEveryNth - 1
    End Sub
    ''' <summary>Returns true if the results are to be
    ''' kept.</summary>
    Public Function UseIt(ByVal timeStepSequenceNumber As Integer, ByVal time As Double) As Boolean

        If timeStepSequenceNumber <> PreviousSequenceNumber Then
            IntervalCounter += 1
        End If
        Dim ret As Boolean
        If IntervalCounter = KeepEveryNth Then
            ret = True
            IntervalCounter = 0
        Else
            ret = False
        End If

        ' Compared as Single so tiny Double differences still match; the step at the full duration
        ' is always kept.
        If CSng(time) = CSng(TotalTime) Then
            ret = True
        End If

        PreviousSequenceNumber = timeStepSequenceNumber
        Return ret
    End Function


End Class
