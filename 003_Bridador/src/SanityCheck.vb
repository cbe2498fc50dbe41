''' <summary>
''' Places a model's overall size, and its time period when the model has time steps, on scales of
''' familiar objects. The constructor fills ObjectNames and measures the diagonal of the model
''' bounding box. It passes each quantity with a matching pair of object and value arrays to
''' FindComparison. The resulting Proportion objects are read through UsedProportions, which leaves
''' out the time period when it was not set.
''' </summary>
Class SanityCheck
    ''' <summary>
    ''' None has no entry, so indexing with it throws KeyNotFoundException.
    ''' </summary>
    Public ReadOnly ObjectNames As New Dictionary(Of ComparisonObjectType, String)

    Private Sub InitializeComparisonObjects()
        ObjectNames(ComparisonObjectType.HairWidth) = "width of human hair"
        ObjectNames(ComparisonObjectType.Flea) = "flea"
        ObjectNames(ComparisonObjectType.Key) = "key"
        ObjectNames(ComparisonObjectType.SoccerBall) = "soccer ball"
        ObjectNames(ComparisonObjectType.Umbrella) = "umbrella"
        ObjectNames(ComparisonObjectType.Car) = "car"
        ObjectNames(ComparisonObjectType.TrainCar) = "train car"
        ObjectNames(ComparisonObjectType.EiffelTower) = "Eiffel Tower"
        ObjectNames(ComparisonObjectType.Earth) = "Earth"

        ObjectNames(ComparisonObjectType.Second) = "second"
        ObjectNames(ComparisonObjectType.Minute) = "minute"
        ObjectNames(ComparisonObjectType.Hour) = "hour"
        ObjectNames(ComparisonObjectType.Day) = "day"
        ObjectNames(ComparisonObjectType.Month) = "month"
        ObjectNames(ComparisonObjectType.Year) = "year"

        ObjectNames(ComparisonObjectType.ZincPlating) = "zinc plating"
        ObjectNames(ComparisonObjectType.Paper) = "paper"
        ObjectNames(ComparisonObjectType.PCB) = "printed circuit board"
        ObjectNames(ComparisonObjectType.Drywall) = "drywall"

    End Sub
    Enum ComparisonObjectType
        None
        HairWidth
        Flea
        Key
        SoccerBall
        Umbrella
        Car
        TrainCar
        EiffelTower
        Earth

        Second
        Minute
        Hour
        Day
        Month
        Year

        ZincPlating
        Paper
        PCB
        Drywall
    End Enum

    ''' <summary>
    ''' Places a value between two neighbouring reference objects. LowObject or HighObject stays
    ''' None when the value lies below or above the whole scale, and Fraction then stays 0.
    ''' </summary>
    Class Proportion
        Public Name As String
        Public LowObject As ComparisonObjectType
        Public HighObject As ComparisonObjectType
        Public Fraction As Double
    End Class

    Public Size As Proportion
    Public TimePeriod As Proportion

    ''' <summary>
    ''' Each object array pairs by index with the value array after it, and the values ascend, which
    ''' FindComparison relies on.
    ''' </summary>
    Private SizeObjects() As ComparisonObjectType = {
                             ComparisonObjectType.HairWidth,
                             ComparisonObjectType.Flea,
                             ComparisonObjectType.Key,
                             ComparisonObjectType.SoccerBall,
                             ComparisonObjectType.Umbrella,
                             ComparisonObjectType.Car,
                             ComparisonObjectType.TrainCar,
                             ComparisonObjectType.EiffelTower,
                             ComparisonObjectType.Earth}
    Private SizeValues() As Double = {0.000075, 0.0024, 0.06, 0.22, 0.8, 4.8, 20.0, 324.0, 12742000.0}

    Private TimeObjects() As ComparisonObjectType = {
                                 ComparisonObjectType.Second,
                                 ComparisonObjectType.Minute,
                                 ComparisonObjectType.Hour,
                                 ComparisonObjectType.Day,
                                 ComparisonObjectType.Month,
                                 ComparisonObjectType.Year}
    Dim TimeValues() As Double = {1.0, 60.0, 3600.0, 86400.0, 2629800.0, 31557600.0}

    Private ThicknessObjects() As ComparisonObjectType = {
                             ComparisonObjectType.ZincPlating,
                             ComparisonObjectType.Paper,
                             ComparisonObjectType.PCB,
                             ComparisonObjectType.Drywall}
    Private ThicknessValues() As Double = {0.00001, 0.0001, 0.001, 0.01}

    Public Sub New(model As ModelData)
        InitializeComparisonObjects()

        Dim ModelStart As VectorDouble
        Dim ModelFinish As VectorDouble
        Dim modelBox As AxisAlignedBoundingBox = model.BoundingBox(True)
        ModelStart = modelBox.Min()
        ModelFinish = modelBox.Max()
        ' The measured size is the diagonal from the box minimum to its maximum.
        Size = FindComparison("model size", ModelStart.DistanceFrom(ModelFinish), SizeObjects, SizeValues)
        If model.HasTime() Then
            TimePeriod = FindComparison("time period", model.TimeStepSettings.TimePeriod, TimeObjects, TimeValues)
        End If

        For Each m In model.Materials.GetItems()
            Dim mw As New MaterialWrapper(m)
        Next
    End Sub

    ''' <summary>
    ''' LowIndex ends at the last value not above the input, and HighIndex at the first value above
    ''' it, because the downward loop keeps overwriting. On the size scale, 1.0 gives Umbrella (0.8)
    ''' and Car (4.8), with Fraction = (1.0 - 0.8) / (4.8 - 0.8) = 0.05, a linear position between
    ''' them. A value equal to an entry becomes the LowObject.
    ''' </summary>
    Private Function FindComparison(name As String, value As Double, objects() As ComparisonObjectType, values() As Double) As Proportion
        Dim LowIndex As Integer?
        Dim HighIndex As Integer?

        For index = 0 To objects.Length - 1
            If value >= values(index) Then
                LowIndex = index
            End If
        Next

        For index = objects.Length - 1 To 0 Step -1
            If value < values(index) Then
                HighIndex = index
            End If
        Next

        Dim ret As New Proportion
        If LowIndex.HasValue Then
            ret.LowObject = objects(LowIndex.Value)
        End If
        If HighIndex.HasValue Then
            ret.HighObject = objects(HighIndex.Value)
        End If
        If LowIndex.HasValue And HighIndex.HasValue Then
            ret.Fraction = (value - values(LowIndex.Value)) / (values(HighIndex.Value) - values(LowIndex.Value))
        End If
        ret.Name = name

        Return ret
    End Function

    Public Function UsedProportions() As IList(Of Proportion)
        Dim ret As New List(Of Proportion)
        ' Size is always set by the constructor; TimePeriod stays Nothing for models without time.
        For Each prop In {Size, TimePeriod}
            If prop IsNot Nothing Then
                ret.Add(prop)
            End If
        Next
        Return ret
    End Function

End Class
