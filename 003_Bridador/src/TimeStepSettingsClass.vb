' Holds an analysis's time-stepping and output-time settings and stores them as a "timesteps" XML
' element. That element carries attributes and an optional "timepoints" child.
' WriteLimlFileSettings writes only values that differ from their defaults and writes nothing when
' all of them are at default. ReadLimlFileSettings fills the fields back from those attributes and
' adjusts files of format version 27 or earlier. OutputTimesNames is the shared table of attribute
' words used by both directions. Listed output times live in a SortedSet, so they stay ascending
' and free of duplicates, and callers get copies through ListTimePointsUser.
Imports System.Xml
Imports System.Xml.XPath

Class TimeStepSettingsClass
    ''' <summary>
    ''' Shared, so changing it alters both the default for new instances and the value the writer
    ''' treats as default.
    ''' </summary>
    Public Shared KeepEveryNthTimeStepDefaultValue As Integer = 1
    Private _TimePeriod As New ValueWithUnit(QuantityType.Time)
    Public RequestedTimeStepSize As New ValueWithUnit(QuantityType.Time)
    Public AutomaticIncrementation As Boolean
    Public MinTimeStep As ValueWithUnit 'leave nothing means program default
    Public MaxTimeStep As ValueWithUnit 'leave nothing means program default
    Public KeepEveryNthTimeStep As Integer
    ''' <summary>
    ''' EveryN is enum value 0, the value the writer skips.
    ''' </summary>
    Public OutputTimes As OutputTimesType = OutputTimesType.EveryN
    Public OutputTimesNames As Dictionary(Of OutputTimesType, String)
    Public RegularTimePointsStart As New ValueWithUnit(QuantityType.Time)
    Public RegularTimePointsIncrement As New ValueWithUnit(QuantityType.Time)
    ''' <summary>
    ''' Values are held in ListTimePointsUnit rather than native units.
    ''' </summary>
    Private ListTimePoints As New SortedSet(Of Double)()
    Public ListTimePointsUnit As New UnitClass(QuantityType.Time)


    Sub New()
        KeepEveryNthTimeStep = KeepEveryNthTimeStepDefaultValue
        OutputTimesNames = New Dictionary(Of OutputTimesType, String)
        OutputTimesNames(OutputTimesType.EveryN) = "everyn"
        OutputTimesNames(OutputTimesType.Regular) = "regular"
        OutputTimesNames(OutputTimesType.List) = "list"
    End Sub


    ''' <summary>
    ''' OutputTimesNames is not copied here because the constructor already rebuilds it.
    ''' </summary>
    Public Function DeepCopy() As TimeStepSettingsClass
        Dim answer As New TimeStepSettingsClass
        answer._TimePeriod = Me._TimePeriod.DeepCopy()
        answer.RequestedTimeStepSize = Me.RequestedTimeStepSize.DeepCopy()
        If Me.MinTimeStep IsNot Nothing Then answer.MinTimeStep = Me.MinTimeStep.DeepCopy()
        If Me.MaxTimeStep IsNot Nothing Then answer.MaxTimeStep = Me.MaxTimeStep.DeepCopy()
        answer.AutomaticIncrementation = AutomaticIncrementation
        answer.OutputTimes = Me.OutputTimes
        answer.KeepEveryNthTimeStep = Me.KeepEveryNthTimeStep
        answer.RegularTimePointsStart = Me.RegularTimePointsStart.DeepCopy()
        answer.RegularTimePointsIncrement = Me.RegularTimePointsIncrement.DeepCopy()
        ' A new set is built so that the copy and the source do not share one list.
        answer.ListTimePoints = New SortedSet(Of Double)(ListTimePoints)
        answer.ListTimePointsUnit = Me.ListTimePointsUnit.DeepCopy()
        Return answer
    End Function

    Public Sub WriteLimlFileSettings(ByRef Writer As XmlWriter)
        ' Writes the element only if at least one setting differs from its default; OutputTimes =
        ' 0 is the same test as EveryN.
        If TimePeriod <> 0 OrElse TimeStepSizeWithUnit.NativeValue <> 0 OrElse AutomaticIncrementation OrElse Not MinTimeStep Is Nothing OrElse Not MaxTimeStep Is Nothing OrElse Not KeepEveryNthTimeStep = KeepEveryNthTimeStepDefaultValue OrElse Not OutputTimes = 0 OrElse Not RegularTimePointsStart.NativeValue = 0 OrElse Not RegularTimePointsIncrement.NativeValue = 0 OrElse Me.ListTimePointsUser.Count > 0 Then
            Writer.WriteStartElement("timesteps")
            If TimePeriod <> 0 Then Writer.WriteAttributeString("timeperiod", TimePeriodWithUnit.ToString())
            If TimeStepSizeWithUnit.NativeValue <> 0 Then Writer.WriteAttributeString("stepsize", TimeStepSizeWithUnit.ToString())
            If AutomaticIncrementation Then Writer.WriteAttributeString("automatictimestepping", BoolToWord(True))
            If MinTimeStep IsNot Nothing Then Writer.WriteAttributeString("minstepsize", MinTimeStep.ToString())
            If MaxTimeStep IsNot Nothing Then Writer.WriteAttributeString("maxstepsize", MaxTimeStep.ToString())
            If Not OutputTimes = OutputTimesType.EveryN Then Writer.WriteAttributeString("outputtimes", OutputTimesNames(OutputTimes))
            If Not KeepEveryNthTimeStep = KeepEveryNthTimeStepDefaultValue Then Writer.WriteAttributeString("keepeverynthtimestep", KeepEveryNthTimeStep)
            ' Start and increment are always written together when either one is nonzero.
            If Not RegularTimePointsStart.NativeValue = 0 OrElse Not RegularTimePointsIncrement.NativeValue = 0 Then
                Writer.WriteAttributeString("timepointsstart", RegularTimePointsStart.ToString())
                Writer.WriteAttributeString("timepointsincrement", RegularTimePointsIncrement.ToString())
            End If

            If ListTimePointsUser.Count > 0 Then
                Writer.WriteStartElement("timepoints")
                ' Each value is written with the list's unit, in ascending order.
                For Each tp As Double In ListTimePointsUser
                    Writer.WriteElementString("time", ListTimePointsUnit.MakeString(tp, ""))
                Next
                Writer.WriteEndElement()
            End If

            Writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Each MoveToChild is paired with a MoveToParent, so the navigator ends where it started.
    ''' </summary>
    Public Sub ReadLimlFileSettings(xpiter As XPathNodeIterator, fileFormatVersion As Integer, analysisType As AnalysisTypeType, solver As SolverType)
        If xpiter.Current.MoveToChild("timesteps", "") Then
            TimeStepSizeWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("stepsize", ""))
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("timeperiod", "")) Then TimePeriodWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("timeperiod", ""))

            AutomaticIncrementation = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("automatictimestepping", ""))
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("minstepsize", "")) Then
                MinTimeStep = New ValueWithUnit(QuantityType.Time)
                MinTimeStep.FromLimlFileString(xpiter.Current.GetAttribute("minstepsize", ""))
            End If
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("maxstepsize", "")) Then
                MaxTimeStep = New ValueWithUnit(QuantityType.Time)
                MaxTimeStep.FromLimlFileString(xpiter.Current.GetAttribute("maxstepsize", ""))
            End If
            ' A missing or unknown word falls back to EveryN.
            Select Case xpiter.Current.GetAttribute("outputtimes", "")
                Case OutputTimesNames(OutputTimesType.Regular)
                    OutputTimes = OutputTimesType.Regular
                Case OutputTimesNames(OutputTimesType.List)
                    OutputTimes = OutputTimesType.List
                Case Else
                    OutputTimes = OutputTimesType.EveryN
            End Select

            ' Legacy files may have "timepointsend". When it is nonzero, below the time period,
            ' the solver is CCX, the property is useful and output is Regular, the period is
            ' replaced by that end time after a warning. For example, a period of 10 s with an end
            ' of 8 s becomes 8 s. This test relies on OutputTimes having been read above.
            If fileFormatVersion <= 27 Then
                Dim timePointsEnd As New ValueWithUnit(QuantityType.Time)
                timePointsEnd.FromLimlFileString(xpiter.Current.GetAttribute("timepointsend", ""))
                If Not timePointsEnd.UserValue = 0 AndAlso timePointsEnd.NativeValue < TimePeriod AndAlso
                    solver = SolverType.CCX AndAlso
                    GlobalPropertyValidity.Useful(PropID.RegularTimePoints, analysisType, solver) AndAlso
                    OutputTimes = OutputTimesType.Regular Then
                    FileReadError("End time for 'Regular time points' is no longer available. Time period will be changed from " & _
                                      TimePeriodWithUnit.ToString() & " to the value of End time, " & timePointsEnd.ToString() & " which will omit the final time step.")
                    TimePeriodWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("timepointsend", ""))
                End If
            End If


            ' When the attribute is absent, the constructor default is kept.
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("keepeverynthtimestep", "")) Then KeepEveryNthTimeStep = ValInt(xpiter.Current.GetAttribute("keepeverynthtimestep", ""))
            If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("timepointsstart", "")) Then
                RegularTimePointsStart.FromLimlFileString(xpiter.Current.GetAttribute("timepointsstart", ""))
                ' The increment is read only when a start is present.
                RegularTimePointsIncrement.FromLimlFileString(xpiter.Current.GetAttribute("timepointsincrement", ""))
            End If
            If xpiter.Current.MoveToChild("timepoints", "") Then
                Dim u As UnitClass = Nothing
                Dim mixedUnits As Boolean = False
                ' Each time is compared with the unit of the previous one. Any difference reports
                ' an error, and the whole list is discarded below.
                If xpiter.Current.MoveToChild("time", "") Then
                    Do
                        Dim dbl As New ValueWithUnit(QuantityType.Time)
                        dbl.FromLimlFileString(xpiter.Current.ToString())
                        If Not u Is Nothing AndAlso Not dbl.Unit.IsEquivalentTo(u) Then
                            mixedUnits = True
                            FileReadError("Error: Different units in <timepoints>.")
                        End If
                        u = dbl.Unit.DeepCopy()
                        ListTimePoints.Add(dbl.UserValue)
                    Loop While xpiter.Current.MoveToNext("time", "")
                    ' Returns from the last <time> to <timepoints>; the next two MoveToParent
                    ' calls climb back to <timesteps> and then to the starting node.
                    xpiter.Current.MoveToParent()
                    ' Set only when at least one <time> exists; it is the unit of the last entry.
                    ListTimePointsUnit = u
                End If
                If mixedUnits Then
                    ListTimePoints.Clear()
                End If
                xpiter.Current.MoveToParent()
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub


    Enum OutputTimesType
        EveryN
        Regular
        List
        ''' <summary>
        ''' An alias for EveryN, since both equal 0.
        ''' </summary>
        DefaultType = 0 'The default type of output times - equiped for smallest file size
    End Enum

    Public ReadOnly Property HasTimePeriod As Boolean
        Get
            ' True whenever the period's native value is nonzero, including negative values.
            Return Not _TimePeriod.NativeValue = 0
        End Get
    End Property

    Public ReadOnly Property TimePeriod As Double
        Get
            Return _TimePeriod.NativeValue
        End Get
    End Property

    Public Property TimePeriodWithUnit As ValueWithUnit
        Get
            ' Returns the stored object itself, so changes the reader makes through it alter this
            ' instance.
            Return _TimePeriod
        End Get
        Set(value As ValueWithUnit)
            _TimePeriod = value
        End Set
    End Property

    ''' <summary>
    ''' Another way to reach the public field RequestedTimeStepSize.
    ''' </summary>
    Public Property TimeStepSizeWithUnit As ValueWithUnit
        Get
            Return RequestedTimeStepSize
        End Get
        Set(value As ValueWithUnit)
            RequestedTimeStepSize = value
        End Set
    End Property

    Public Property ListTimePointsUser As IList(Of Double)
        Get
            ' Returns a fresh sorted copy each time, so changing the result does not change the
            ' settings.
            Return New List(Of Double)(ListTimePoints)
        End Get
        Set(value As IList(Of Double))
            ' Replaces all contents; the set re-sorts the values and collapses duplicates.
            ListTimePoints.Clear()
            For Each item As Double In value
                ListTimePoints.Add(item)
            Next
        End Set
    End Property

    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ' Only the step size is converted; the period, min/max steps, regular points and listed
        ' times are left unchanged.
        RequestedTimeStepSize.ChangeUnits(newSystem, convertValues)
    End Sub

    Public Sub UpdateUnitSystem(system As UnitSystem)
        ' As in ChangeUnits, only the step size is updated.
        RequestedTimeStepSize.UpdateUnitSystem(system)
    End Sub


End Class
