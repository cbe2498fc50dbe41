''' <summary>
''' The time shown by the view, its playback through the time steps of the solution, and the
''' graphs against time.
''' </summary>
Friend Class TimelineController

    ''' <summary>
    ''' The graphs shown on the time graph.
    ''' </summary>
    Public ReadOnly Graphs As New TimelineGraphCollection

    ''' <summary>
    ''' The project's configurations, whose solutions follow the active time.
    ''' </summary>
    Public Configurations As ConfigurationCollection

    ''' <summary>
    ''' The time steps and settings of the model being set up, which follow the active time too.
    ''' </summary>
    Public PreProcessorTimeSteps As TimeStepCollection
    Public PreProcessorTimeStepSettings As TimeStepSettingsClass

    ''' <summary>
    ''' Seconds taken to play from the first time step to the last.
    ''' </summary>
    Public Property AnimationDuration As Double = 5.0

    Private _ActiveTimeValue As Double
    ''' <summary>
    ''' The time shown (native units). Setting it moves the model being set up and every
    ''' solution to that time.
    ''' </summary>
    Public Property ActiveTimeValue As Double
        Get
            Return _ActiveTimeValue
        End Get
        Set(value As Double)
            _ActiveTimeValue = value
            If PreProcessorTimeSteps IsNot Nothing AndAlso PreProcessorTimeStepSettings IsNot Nothing Then
                PreProcessorTimeSteps.ActiveTimeValue(PreProcessorTimeStepSettings) = value
            End If
            If Configurations IsNot Nothing Then
                For Each config As ConfigurationClass In Configurations.Configurations
                    config.SolutionModel?.SetActiveTimeValue(value)
                Next
            End If
        End Set
    End Property

    Private _IsAnimating As Boolean
    Private AnimationPercent As Double
    Private AnimationPreviousRealTime As Date
    ''' <summary>
    ''' Whether the time is being played. Starting the playback starts it from the time shown.
    ''' </summary>
    Public Property IsAnimating As Boolean
        Get
            Return _IsAnimating
        End Get
        Set(value As Boolean)
            If value AndAlso Not _IsAnimating Then
                AnimationPreviousRealTime = Now
                Dim first, last As Double
                If TimeRange(first, last) AndAlso last > first Then
                    AnimationPercent = Math.Min(Math.Max((ActiveTimeValue - first) / (last - first), 0), 1)
                Else
                    AnimationPercent = 0
                End If
            End If
            _IsAnimating = value
        End Set
    End Property

    ''' <summary>
    ''' First and last time of the active solution's time steps; False when it has fewer than
    ''' two.
    ''' </summary>
    Private Function TimeRange(ByRef first As Double, ByRef last As Double) As Boolean
        Dim project = CommonCode.Project
        If project Is Nothing OrElse Not project.PostProActive Then Return False
        Dim model = project.ActiveSolutionModel
        If model Is Nothing Then Return False
        Dim ids As List(Of Integer) = model.TimeSteps.TimeStepIds()
        If ids Is Nothing OrElse ids.Count < 2 Then Return False
        first = Double.MaxValue
        last = Double.MinValue
        For Each id In ids
            Dim t As Double = model.TimeSteps.NativeTimeValue(id)
            first = Math.Min(first, t)
            last = Math.Max(last, t)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Moves the playback on by the real time passed since the last call (wrapping round at the
    ''' end), or to forcedPercent (0 to 1) of the way through when that is not negative. Returns
    ''' True when the time shown changed, so the view needs drawing.
    ''' </summary>
    Public Function AnimateUpdate(Optional ByVal forcedPercent As Double = -1) As Boolean
        If Not _IsAnimating Then Return False
        Dim first, last As Double
        If Not TimeRange(first, last) Then Return False
        If forcedPercent < 0 Then
            Dim realTime As Date = Now
            If AnimationDuration > 0 Then
                AnimationPercent = (AnimationPercent + realTime.Subtract(AnimationPreviousRealTime).TotalSeconds / AnimationDuration) Mod 1
            End If
            AnimationPreviousRealTime = realTime
        Else
            AnimationPercent = Math.Min(forcedPercent, 1)
        End If
        Dim previous = ActiveTimeValue
        ActiveTimeValue = first + AnimationPercent * (last - first)
        Return ActiveTimeValue <> previous
    End Function

    ''' <summary>
    ''' Brings the time graph up to date with the graphs.
    ''' </summary>
    Public Sub RenderControls(timeGraph As ZedGraph.ZedGraphControl)
        If Graphs.DoesItNeedToDrawGraphs() Then Graphs.DrawGraphs()
    End Sub

    ''' <summary>
    ''' Marks in the view the nodes whose values are graphed.
    ''' </summary>
    Public Sub RenderGraphics(slimDXDevice As SlimDX.Direct3D9.Device, model As ModelData)
        Graphs.RenderGraphics(slimDXDevice, model)
    End Sub

End Class
