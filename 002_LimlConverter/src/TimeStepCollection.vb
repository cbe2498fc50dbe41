Friend Class TimeStepCollection
    Implements IFieldValueGroup
    'This class contains the results from all time steps in a model
    Private Class TimeStep
        'This class contains all the FieldValues which represents all results corresponding to a time step
        Private FieldValues As FieldValueCollection
        Private TimeWithUnit As ValueWithUnit
        Public Default ReadOnly Property NodeFieldValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
            Get
                Return FieldValues.NodeValue(fieldValue, NodeID)
            End Get
        End Property
        Public ReadOnly Property ElementFieldValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
            Get
                Return FieldValues.ElementValue(fieldValue, elemID, localNode)
            End Get
        End Property
        Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal timeStepNo As Integer, ByVal model As ModelData, ByVal convertTemperatures As Boolean, ByVal fileFormatVersion As LimlFormatVersion)
            Writer.WriteStartElement("timestep")
            Writer.WriteAttributeString("id", CStr(timeStepNo))
            ' v7 files take a bare native number. Other versions take the value written together
            ' with its unit.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                'Time is written as a number for v7.*:
                Writer.WriteAttributeString("time", CStr(TimeWithUnit.NativeValue))
            Else
                Writer.WriteAttributeString("time", TimeWithUnit.ToString)
            End If
            FieldValues.WriteLimlFile(Writer, model, convertTemperatures)
            Writer.WriteEndElement()

        End Sub
        Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal convertTemperatures As Boolean)
            FieldValues.ReadLimlFile(xpiter, convertTemperatures, False)
        End Sub

        Public WriteOnly Property NativeTimeValue() As Double
            Set(ByVal value As Double)
                TimeWithUnit.NativeValue = value
            End Set
        End Property

        Public Sub UpdateSummary(ByVal fieldValuesSummary As FieldValueCollection)
            FieldValues.UpdateSummary(fieldValuesSummary)
        End Sub

        Public Sub CopyUnitsToSummary(ByVal fieldValuesSummary As FieldValueCollection)
            ' Same CopyUnits call as CopyUnitsFromOtherFieldValues, with the receiver and argument
            ' swapped.
            FieldValues.CopyUnits(fieldValuesSummary)
        End Sub
        Public Sub CopyUnitsFromOtherFieldValues(ByVal fieldValuesSummary As FieldValueCollection)
            'The units in the fieldValuesSummary is more correct than the units defined by FieldValues.
            'The need for unit changes done for this timestep is determined by the values in FieldValues.
            fieldValuesSummary.CopyUnits(FieldValues)
        End Sub
        Public Sub New()
            TimeWithUnit = New ValueWithUnit(QuantityType.Time)
            FieldValues = New FieldValueCollection()
        End Sub
        ''' <summary>
        ''' Only the time value changes here, not this step's field values.
        ''' </summary>
        Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
            TimeWithUnit.ChangeUnits(newSystem, convertValues)
        End Sub
    End Class
    Structure ViewNotificationType
        Dim Graphics As Boolean
        Dim Mesh As Boolean
    End Structure

    Private RequestedNumberOfTimeSteps As Integer            'Time step control parameter. Requested number of time steps.
    Private RequestedTimeStepSize As ValueWithUnit           'Time step control parameter. Requested length of each time step.
    Private _ActiveTimeValue As Double                       'The active time value
    Private Items As Generic.Dictionary(Of Integer, TimeStep)
    Private FieldValuesSummary As FieldValueCollection
    ''' <summary>
    ''' Sorted ascending by time, with at most one entry per distinct time value. ActiveTimeStep and
    ''' Duration rely on this order.
    ''' </summary>
    Private TimeValuesAndSteps As Generic.List(Of TimeValueStep)
    Private Structure TimeValueStep
        Implements IComparable(Of TimeValueStep), IEquatable(Of TimeValueStep)
        Public TimeValue As Double
        Public TimeStepID As Integer
        Public Sub New(ByVal timeValue As Double, ByVal timeStepID As Integer)
            Me.TimeValue = timeValue
            Me.TimeStepID = timeStepID
        End Sub
        ''' <summary>
        ''' Ordering and equality look only at TimeValue, so a search key can carry any TimeStepID,
        ''' such as 0.
        ''' </summary>
        Public Function CompareTo(ByVal other As TimeValueStep) As Integer Implements IComparable(Of TimeValueStep).CompareTo
            Return TimeValue.CompareTo(other.TimeValue)
        End Function
        Public Overloads Function Equals(ByVal other As TimeValueStep) As Boolean Implements IEquatable(Of TimeValueStep).Equals
            Return TimeValue = other.TimeValue
        End Function

    End Structure

    Private IsAnimating As Boolean
    Private AnimationPreviousRealTime As DateTime
    Private _AnimationDuration As TimeSpan

    Private ViewChanges As ViewNotificationType

    Public Sub New()
        Items = New Generic.Dictionary(Of Integer, TimeStep)
        TimeValuesAndSteps = New Generic.List(Of TimeValueStep)
        RequestedTimeStepSize = New ValueWithUnit(QuantityType.Time)
        FieldValuesSummary = New FieldValueCollection
        ViewChanges.Graphics = True
        ViewChanges.Mesh = True
    End Sub

    Private Sub AddTimeStep(ByVal timeStepID As Integer)
        'Adds  a time step based on the given id number.
        'If this time step already exists, nothing will be done
        If Not Items.ContainsKey(timeStepID) Then
            'If the time step doesn't exist, add it to the collection
            Items.Add(timeStepID, New TimeStep)
        End If
    End Sub

    Public Function Count() As Integer
        Return Items.Count
    End Function

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal model As ModelData, ByVal convertTemperatures As Boolean, ByVal fileFormatVersion As LimlFormatVersion)
        ' Steps are written in the dictionary's key order, which is not sorted by id or time.
        For Each timeStepNo As Integer In Items.Keys
            'Make sure all time steps use the correct units:
            Items(timeStepNo).CopyUnitsFromOtherFieldValues(FieldValuesSummary)
            'Then write the time step to file:
            Items(timeStepNo).WriteLimlFile(Writer, timeStepNo, model, convertTemperatures, fileFormatVersion)
        Next
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal convertTemperatures As Boolean)
        If xpiter.Current.MoveToChild("timestep", "") Then
            'Read this for each result value
            Do
                Dim timeStepID As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                AddTimeStep(timeStepID)
                Dim timeWithUnit As New ValueWithUnit(QuantityType.Time)
                timeWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("time", ""), False)
                Me.NativeTimeValue(timeStepID) = timeWithUnit.NativeValue
                ' The navigator is positioned on the current timestep element when the step reads
                ' its field values.
                Items(timeStepID).ReadLimlFile(xpiter, convertTemperatures)
            Loop While xpiter.Current.MoveToNext("timestep", "")
            ' The loop leaves the navigator on the last timestep element. This moves it back to
            ' the parent for the caller.
            xpiter.Current.MoveToParent()
        End If
        ' The summary is rebuilt from every step before units are copied. CopyUnitsToSummary needs
        ' the summary to hold every field value type that was read.
        UpdateSummary()
        'The value cache contains values in varying units. First they are all converted to native values, then they are converted to the correct units:
        For Each timeStep As TimeStep In Items.Values
            timeStep.CopyUnitsToSummary(FieldValuesSummary)
        Next
        'Then convert all field values to SI units:
        Dim siSystem As FieldValueCollection = FieldValuesSummary.DeepCopy()
        siSystem.ChangeUnits(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), True)
        For Each timeStep As TimeStep In Items.Values
            timeStep.CopyUnitsFromOtherFieldValues(siSystem)
        Next
    End Sub

    Public Function FieldValueTypes() As Generic.IEnumerable(Of FieldValueType) Implements IFieldValueGroup.FieldValueTypes
        Return FieldValuesSummary.FieldValueTypes
    End Function


    Public Default WriteOnly Property NativeTimeValue(ByVal timeStepNo As Integer) As Double
        Set(ByVal value As Double)
            AddTimeStep(timeStepNo)
            Items(timeStepNo).NativeTimeValue = value
            If TimeValuesAndSteps.Count > 0 Then
                'Check if the added time follows the last
                If value > TimeValuesAndSteps(TimeValuesAndSteps.Count - 1).TimeValue Then
                    ' Fast path: a time larger than the last one is appended, which keeps the list
                    ' sorted without searching.
                    TimeValuesAndSteps.Add(New TimeValueStep(value, timeStepNo))
                Else
                    'Check if the given time value exists:
                    Dim index As Integer = TimeValuesAndSteps.BinarySearch(New TimeValueStep(value, timeStepNo))
                    If index < 0 Then
                        'An value must be inserted at index taking the one it replaces:
                        index = index Xor -1
                        TimeValuesAndSteps.Insert(index, New TimeValueStep(value, timeStepNo))
                    End If
                End If
            Else
                TimeValuesAndSteps.Add(New TimeValueStep(value, timeStepNo))
            End If
        End Set
    End Property
    Private Sub UpdateSummary()
        FieldValuesSummary = New FieldValueCollection
        For Each timeStep As TimeStep In Items.Values
            timeStep.UpdateSummary(FieldValuesSummary)
        Next
    End Sub

    Public ReadOnly Property TimeStepSizeWithUnit() As ValueWithUnit
        Get
            Return RequestedTimeStepSize
        End Get
    End Property
    Public Property NumberOfTimeSteps() As Integer
        Get
            Return RequestedNumberOfTimeSteps
        End Get
        Set(ByVal Value As Integer)
            RequestedNumberOfTimeSteps = Value
        End Set
    End Property
    Private ReadOnly Property Duration() As Double
        Get
            ' The last entry in the sorted list holds the largest time. With no steps, the
            ' requested values give the length, e.g. 100 steps of 0.5 give 50.
            If Count() > 0 Then
                'There are time steps in this collection - use the last one as the length of the analysis
                Return TimeValuesAndSteps(TimeValuesAndSteps.Count - 1).TimeValue
            Else
                'There are no time steps in this collection - no analysis
                Return RequestedNumberOfTimeSteps * RequestedTimeStepSize.NativeValue
            End If
        End Get
    End Property
    Private Function ActiveTimeStep() As Integer
        ' -1 is returned when there is no duration, and callers then look it up as a key in Items.
        If Duration = 0 Then
            Return -1
        Else
            'Look for the active time value
            Dim index As Integer = TimeValuesAndSteps.BinarySearch(New TimeValueStep(ActiveTimeValue, 0))
            If index >= 0 Then
                'The active time value is an existing time:
                Return TimeValuesAndSteps(index).TimeStepID
            Else
                'The active time value is not an existing time: 
                '  Return the time step corresponding to the nearest time
                index = index Xor -1
                Dim nextTime As TimeValueStep
                ' When the active time lies beyond either end, the missing neighbour stays at its
                ' default value, which is time 0 and ID 0.
                If index < TimeValuesAndSteps.Count Then
                    nextTime = TimeValuesAndSteps(index)
                End If
                Dim previousTime As TimeValueStep
                If index > 0 Then
                    previousTime = TimeValuesAndSteps(index - 1)
                End If
                If index >= TimeValuesAndSteps.Count AndAlso index > 0 Then
                    Return previousTime.TimeStepID
                ElseIf index = 0 Then
                    Return nextTime.TimeStepID
                ElseIf (nextTime.TimeValue - ActiveTimeValue) > (ActiveTimeValue - previousTime.TimeValue) Then
                    Return previousTime.TimeStepID
                Else
                    Return nextTime.TimeStepID
                End If
            End If
        End If
    End Function
    Public ReadOnly Property ActiveTimeValue() As Double
        Get
            Return _ActiveTimeValue
        End Get
    End Property
    Public Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double Implements IFieldValueGroup.ActiveNodeValue
        If Items.ContainsKey(ActiveTimeStep()) Then
            Return Items(ActiveTimeStep())(fieldValue, nodeId)
        Else
            ' Fixed value returned when no stored time step matches the active one.
            Return NoValue
        End If
    End Function
    Public Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double Implements IFieldValueGroup.ActiveElementValue
        If Items.ContainsKey(ActiveTimeStep()) Then
            Return Items(ActiveTimeStep()).ElementFieldValue(fieldValue, elemId, localNode)
        Else
            Return NoValue
        End If
    End Function
    Public Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean Implements IFieldValueGroup.DoesItNeedToRebuildMesh
        'Returns true if mesh needs to be rebuilt
        Return ViewChanges.Mesh And isDeformed
    End Function
    Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh
        ' Clears the flag that DoesItNeedToRebuildMesh reports, so it returns False until Mesh is
        ' set again.
        ViewChanges.Mesh = False
    End Sub
    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement
        Return FieldValuesSummary.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
    End Function
    Public Function ActiveFieldValueType() As FieldValueType Implements IFieldValueGroup.ActiveFieldValueType
        Return FieldValuesSummary.ActiveFieldValueType
    End Function

    ''' <summary>
    ''' The step size, the time of each step and the summary are converted. Each step's field values
    ''' are not converted here.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        RequestedTimeStepSize.ChangeUnits(newSystem, convertValues)
        For Each timeStep As TimeStep In Items.Values
            timeStep.ChangeUnits(newSystem, convertValues)
        Next
        FieldValuesSummary.ChangeUnits(newSystem, convertValues)
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        RequestedTimeStepSize.UpdateUnitSystem(system)
        FieldValuesSummary.UpdateUnitSystem(system)
    End Sub

    Public Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass Implements IFieldValueGroup.DisplayUnit
        Return FieldValuesSummary.DisplayUnit(fieldValueId)
    End Function
End Class
