''' <summary>
''' Tracks the largest and smallest value added for each component and turns them into the range
''' shown for a legend. Values arrive through AddingValue, CombineFrom or ReadLimlFile and land in a
''' growable store whose slot is the component id plus IdOffset. The overall data limits are cached
''' lazily and dropped on every accepted value. The display limits depend on the RangeType:
''' automatic over visible components, symmetric about zero, or user-set, with CapMax clipping the
''' automatic ones. Once finished, further values are refused.
''' </summary>
Friend Class MaxAndMinClass
    ''' <summary>
    ''' Three parallel arrays indexed by slot. An unfilled slot holds Double.MinValue as max and
    ''' Double.MaxValue as min, so any first value replaces both. maxIndex stays -1 while the arrays
    ''' are still Nothing.
    ''' </summary>
    Private Class ComponentMaxAndMin
        Private Max() As Double
        Private Min() As Double
        Private HasAValue() As Boolean
        Private maxIndex As Integer = -1

        Public Function DeepCopy() As ComponentMaxAndMin
            Dim c = New ComponentMaxAndMin()
            If Max IsNot Nothing Then
                c.Max = CType(Max.Clone(), Double())
                c.Min = CType(Min.Clone(), Double())
                c.HasAValue = CType(HasAValue.Clone(), Boolean())
            End If
            c.maxIndex = maxIndex
            Return c
        End Function

        ''' <summary>
        ''' Grows all three arrays with ReDim Preserve and fills only the new slots with sentinels.
        ''' For example, with maxIndex 1 and index 4, slots 2 to 4 are initialized and maxIndex
        ''' becomes 4. index must be 0 or more.
        ''' </summary>
        Private Sub EnsureIndexExists(index As Integer)
            If index > maxIndex Then
                ReDim Preserve Me.Max(index)
                ReDim Preserve Me.Min(index)
                ReDim Preserve HasAValue(index)
                For i = maxIndex + 1 To index
                    Me.Max(i) = Double.MinValue
                    Me.Min(i) = Double.MaxValue
                    HasAValue(i) = False
                Next
                maxIndex = index
            End If
        End Sub

        Public Sub AddValue(index As Integer, value As Double)
            EnsureIndexExists(index)
            If value > Me.Max(index) Then
                Me.Max(index) = value
            End If
            If value < Me.Min(index) Then
                Me.Min(index) = value
            End If
            Me.HasAValue(index) = True
        End Sub

        ''' <summary>
        ''' An unfilled or out-of-range slot returns Double.MinValue, which callers combining with
        ''' Math.Max simply pass over.
        ''' </summary>
        Public Function MaxValue(index As Integer) As Double
            If HasValue(index) Then
                Return Me.Max(index)
            Else
                Return Double.MinValue
            End If
        End Function

        Public Function MinValue(index As Integer) As Double
            If HasValue(index) Then
                Return Me.Min(index)
            Else
                Return Double.MaxValue
            End If
        End Function

        ''' <summary>
        ''' Unfilled slots still hold Double.MinValue, so they drop out of the maximum; an empty
        ''' store yields Double.MinValue. MinOfAll mirrors this with Double.MaxValue.
        ''' </summary>
        Public Function MaxOfAll() As Double
            Dim MaxVal As Double = Double.MinValue
            For i = 0 To maxIndex
                MaxVal = Math.Max(MaxVal, Me.Max(i))
            Next
            Return MaxVal
        End Function

        Public Function MinOfAll() As Double
            Dim MinVal As Double = Double.MaxValue
            For i = 0 To maxIndex
                MinVal = Math.Min(MinVal, Me.Min(i))
            Next
            Return MinVal
        End Function

        Public Function HighestIndex() As Integer
            Return maxIndex
        End Function

        Public Function HasValue(index As Integer) As Boolean
            If index > maxIndex Then
                Return False
            Else
                Return Me.HasAValue(index)
            End If
        End Function
    End Class


    Public Enum RangeType
        Automatic
        AutomaticSymmetric
        UserDefined
    End Enum

    'db max differs from windows max in that windows max should be symmetricalized,
    'and it may get set a bit higher for user friendliness.
    Private MaxOfAll As Double? = Nothing
    ''' <summary>
    ''' Nothing marks a stale cache; DataMax and DataMin fill these on demand and AddingValue clears
    ''' them.
    ''' </summary>
    Private MinOfAll As Double? = Nothing

    Private Values As New ComponentMaxAndMin
    ''' <summary>
    ''' Shifts ids by one so NoComponent, -1, lands in slot 0; component 3 is stored in slot 4.
    ''' </summary>
    Private Const IdOffset As Integer = 1

    Public Shared ReadOnly NoComponent As Integer = -1

    'user defined min and max, unused if range is automatic
    Private UserMax As Double
    Private UserMin As Double

    ''' <summary>
    ''' Raised by value additions and range changes; nothing in this class resets it to False.
    ''' </summary>
    Public ViewChanges As Boolean
    ''' <summary>
    ''' Double.MaxValue acts as no cap; the display and automatic limits are all clipped to at most
    ''' this value.
    ''' </summary>
    Private _CapMax As Double = Double.MaxValue

    'all values have been added, so optimization is possible
    Private _Finished As Boolean = False

    Private Range As RangeType = RangeType.Automatic

    ''' <summary>
    ''' Copies the store deeply along with every setting, but leaves the cached limits empty so the
    ''' copy recomputes them.
    ''' </summary>
    Public Function DeepCopy() As MaxAndMinClass
        Dim copy = New MaxAndMinClass With {
            .Values = Values.DeepCopy()}
        copy.MaxOfAll = Nothing
        copy.MinOfAll = Nothing
        copy.UserMax = UserMax
        copy.UserMin = UserMin
        copy.ViewChanges = ViewChanges
        copy._CapMax = _CapMax
        copy._Finished = _Finished
        copy.Range = Range
        Return copy
    End Function

    'unmodified max
    Public ReadOnly Property DataMax As Double
        Get
            If MaxOfAll Is Nothing Then MaxOfAll = Values.MaxOfAll
            Return MaxOfAll
        End Get
    End Property

    Public ReadOnly Property DataMin As Double
        Get
            If MinOfAll Is Nothing Then MinOfAll = Values.MinOfAll
            Return MinOfAll
        End Get
    End Property

    Public ReadOnly Property DisplayRangeMax As Double
        Get
            Return Math.Min(_CapMax, DataMax)
        End Get
    End Property
    Public ReadOnly Property DisplayRangeMin As Double
        Get
            ' The minimum is also clipped with Math.Min, so a data minimum of 150 under a cap of
            ' 100 gives 100.
            Return Math.Min(_CapMax, DataMin)
        End Get
    End Property
    Default ReadOnly Property DisplaySetMax(components As ComponentCollection) As Double
        Get
            Select Case Me.Range
                Case RangeType.Automatic
                    Return AutoMax(components)
                Case RangeType.AutomaticSymmetric
                    Return SymmetricMax(components)
                Case RangeType.UserDefined
                    Return Me.UserMax
            End Select
        End Get
    End Property
    ReadOnly Property DisplaySetMin(components As ComponentCollection) As Double
        Get
            Select Case Me.Range
                Case RangeType.Automatic
                    Return AutoMin(components)
                Case RangeType.AutomaticSymmetric
                    Return SymmetricMin(components)
                Case RangeType.UserDefined
                    Return Me.UserMin
            End Select
        End Get
    End Property
    'returns the largest of the visible values
    ReadOnly Property AutoMax(components As ComponentCollection) As Double
        Get
            Dim maxVal As Double = Double.MinValue
            ' Only visible components count. Because slot i + IdOffset is looked up, the
            ' NoComponent slot 0 is never included. Hidden or empty components yield
            ' Double.MinValue and change nothing.
            For i As Integer = 0 To components.Count() - 1
                If components.Visible(i) Then
                    maxVal = Math.Max(maxVal, Me.Values.MaxValue(i + IdOffset))
                End If
            Next
            ' No visible data gives 0 instead of the sentinel. Example: visible maxima 5 and 12
            ' with a cap of 10 give 10.
            If maxVal = Double.MinValue Then
                maxVal = 0
            End If
            maxVal = Math.Min(maxVal, _CapMax)
            Return maxVal
        End Get
    End Property

    ReadOnly Property AutoMin(components As ComponentCollection) As Double
        Get
            Dim minVal As Double = Double.MaxValue
            For i As Integer = 0 To components.Count() - 1
                If components.Visible(i) Then
                    minVal = Math.Min(minVal, Me.Values.MinValue(i + IdOffset))
                End If
            Next
            If minVal = Double.MaxValue Then
                minVal = 0
            End If
            minVal = Math.Min(minVal, _CapMax)
            Return minVal
        End Get
    End Property

    ''' <summary>
    ''' Example: max 3 and min -8 give 8, so the symmetric range runs from -8 to 8.
    ''' </summary>
    Public Shared Function Symmetricize(max As Double, min As Double) As Double
        'only to be used for drawing the +/- legend part
        Return Math.Max(Math.Abs(max), Math.Abs(min))
    End Function

    ReadOnly Property SymmetricMax(components As ComponentCollection) As Double
        Get
            Dim max As Double = AutoMax(components)
            Dim min As Double = AutoMin(components)
            Return Symmetricize(max, min)
        End Get
    End Property

    ReadOnly Property SymmetricMin(components As ComponentCollection) As Double
        'symmetricMin and symmetricMax should always be negatives of each other using doubles
        Get
            Return -SymmetricMax(components)
        End Get
    End Property

    Property CapMax As Double
        Get
            Return _CapMax
        End Get
        Set(value As Double)
            If value <> _CapMax Then
                ViewChanges = True
            End If
            _CapMax = value
        End Set
    End Property
    Property Finished As Boolean
        Get
            Return _Finished
        End Get
        Set(value As Boolean)
            ' Finished only moves from False to True, so an instance cannot be reopened for
            ' AddingValue.
            If Not value Then
                Throw New Exception("E043456")
            End If
            _Finished = value
        End Set
    End Property
    Property AutomaticRange As Boolean
        Get
            Return Range = RangeType.Automatic
        End Get
        Set(value As Boolean)
            ' ViewChanges is raised before the check, so even a rejected False leaves it set.
            ' Leaving automatic mode goes through SetUserRange or AutomaticSymmetricRange.
            ViewChanges = True
            If value Then
                Range = RangeType.Automatic
                Return
            End If
            Throw New Exception("E023746")
        End Set
    End Property

    Property AutomaticSymmetricRange As Boolean
        Get
            Return Range = RangeType.AutomaticSymmetric
        End Get
        Set(value As Boolean)
            ViewChanges = True
            If value Then
                Range = RangeType.AutomaticSymmetric
                Return
            End If
            Throw New Exception("E023747")
        End Set
    End Property

    ''' <summary>
    ''' DisplaySetMax and DisplaySetMin then return these limits directly, without CapMax applied.
    ''' </summary>
    Public Sub SetUserRange(newMax As Double, newMin As Double)
        ViewChanges = True
        Range = RangeType.UserDefined
        UserMax = newMax
        UserMin = newMin
    End Sub

    'returns true if it accepted it
    Public Function AddingValue(value As Double, componentId As Integer) As Boolean
        ' This also stops CombineFrom and ReadLimlFile, since both add values through here.
        If _Finished Then
            Throw New Exception("E045834")
        End If
        ViewChanges = True
        ' Values for which CommonUtilities.IsNaNOrInfinity is true, and this one constant, return
        ' False and leave the store and caches untouched.
        If Not CommonUtilities.IsNaNOrInfinity(value) And Not value = 1.0633823966279327E+37 Then
            Values.AddValue(componentId + IdOffset, value)
            ' The overall limits may have moved, so DataMax and DataMin must recompute.
            MaxOfAll = Nothing
            MinOfAll = Nothing
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when none of the requested field variables exist. Otherwise it returns a
    ''' new, unfinished instance spanning the ranges of every variable found.
    ''' </summary>
    Public Shared Function CombineMaxAndMin(fieldVariables As SolutionVariableCollection, thingId As SolutionVariableCollection.FieldVariableThingType, fieldVariableIds As IList(Of FieldVariableType)) As MaxAndMinClass
        Dim MaxAndMin As MaxAndMinClass = Nothing
        For Each fieldVarId In fieldVariableIds
            Dim fieldVar = fieldVariables.Item(fieldVarId, thingId)
            If fieldVar Is Nothing Then Continue For
            If MaxAndMin Is Nothing Then
                MaxAndMin = New MaxAndMinClass()
            End If
            MaxAndMin.CombineFrom(fieldVar.MaxAndMin)
        Next
        Return MaxAndMin
    End Function

    ''' <summary>
    ''' Each filled source slot adds its max and min as two ordinary values, so the target slot
    ''' widens to cover both; a target of [1,4] and a source of [0,3] give [0,4]. The slot is turned
    ''' back into a component id because AddingValue adds IdOffset again.
    ''' </summary>
    Public Sub CombineFrom(sourceMaxAndMin As MaxAndMinClass)
        For i = 0 To sourceMaxAndMin.Values.HighestIndex()
            If sourceMaxAndMin.Values.HasValue(i) Then
                Dim componentId = i - IdOffset
                AddingValue(sourceMaxAndMin.Values.MaxValue(componentId + IdOffset), componentId)
                AddingValue(sourceMaxAndMin.Values.MinValue(componentId + IdOffset), componentId)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds each component's max and min from a maxandmin child of the navigator's current node.
    ''' When that element is absent, nothing changes and Finished keeps its value.
    ''' </summary>
    Public Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator, components As ComponentCollection)
        If xpiter.Current.MoveToChild("maxandmin", "") Then
            If xpiter.Current.MoveToChild("component", "") Then
                Do
                    Dim componentName As String
                    componentName = xpiter.Current.GetAttribute("name", "")
                    Dim componentId As Integer = components.GetIdByName(componentName)
                    Dim tempMax As Double = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("max", ""))
                    Dim tempMin As Double = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("min", ""))
                    AddingValue(tempMax, componentId)
                    AddingValue(tempMin, componentId)
                Loop While xpiter.Current.MoveToNext("component", "")
                ' Each MoveToParent undoes one MoveToChild, returning the navigator to its
                ' starting node.
                xpiter.Current.MoveToParent()
            End If
            xpiter.Current.MoveToParent()
            ' Set directly and only after the values are added, because AddingValue throws once
            ' finished.
            _Finished = True
        End If
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, components As ComponentCollection)
        Writer.WriteStartElement("maxandmin")
        For i = 0 To Values.HighestIndex()
            If Values.HasValue(i) Then
                Dim componentId As Integer = i - IdOffset
                Writer.WriteStartElement("component")
                Dim componentname As String
                If componentId = NoComponent Then
                    componentname = ""
                Else
                    componentname = components.Name(componentId)
                End If
                Writer.WriteAttributeString("name", componentname)
                Writer.WriteAttributeString("max", Values.MaxValue(i))
                Writer.WriteAttributeString("min", Values.MinValue(i))
                Writer.WriteEndElement()
            End If
        Next
        Writer.WriteEndElement()
    End Sub
End Class
