''' <summary>
''' Stores dimension exponents, per-quantity unit choices and numbers tagged with a unit.
''' QuantityExponents turns its exponents into a compact signature string. UnitSystem maps each
''' QuantityType to a UnitClass and saves that map in My.Settings. When a quantity has no stored
''' unit, it falls back to the predefined system that agrees most with the units already chosen. It
''' also re-chooses units by counting the units seen on editor controls between StartSuggestingUnits
''' and FinishSuggestingUnits. ValueWithUnit keeps a number in user units with its own unit copy,
''' converts it to native units on demand, and both builds and reads ValueEditor and
''' LoadComponentEditorSimple controls.
''' </summary>
Friend Structure QuantityExponents

    ''' <summary>
    ''' Exponent of each base dimension; IdString joins them in the order they are declared here.
    ''' </summary>
    Private Length As Integer
    Private Mass As Integer
    Private Time As Integer
    Private Current As Integer
    Private Temperature As Integer

    Private Angle As Integer
    Private Cycle As Integer

    Private AbsoluteTemperature As Integer

    ''' <summary>
    ''' Set only by the Boolean constructor; IdString then yields "*".
    ''' </summary>
    Private Unknown As Boolean

    Sub New(ByVal lengthExp As Integer,
            Optional ByVal massExp As Integer = 0, Optional ByVal timeExp As Integer = 0,
            Optional ByVal CurrentExp As Integer = 0, Optional ByVal TemperatureExp As Integer = 0,
            Optional ByVal AngleExp As Integer = 0, Optional ByVal CycleExp As Integer = 0,
            Optional ByVal AbsoluteTemperatureExp As Integer = 0)
        'Create dimension object
        Length = lengthExp
        Mass = massExp
        Time = timeExp
        Current = CurrentExp
        Temperature = TemperatureExp
        Angle = AngleExp
        Cycle = CycleExp
        AbsoluteTemperature = AbsoluteTemperatureExp
    End Sub

    ''' <summary>
    ''' Only True is accepted; passing False throws.
    ''' </summary>
    Sub New(ByVal unknown As Boolean)
        'Create dimension object that is unknown (and probably wrong)
        If Not unknown Then Throw New Exception("182434")
        Me.Unknown = unknown
    End Sub

    Function IdString() As String
        If Not Unknown Then

            ' Zero and positive values use the first section, so 1 gives "+1", 0 gives "+0" and -2
            ' gives "-2".
            Dim exponentFormatString As String = "+0;-#"
            ' Example: length 1, time -2 and all others 0 give "+1+0-2+0+0+0+0+0", which the trim
            ' below reduces to "+1+0-2".
            IdString = Length.ToString(exponentFormatString) & Mass.ToString(exponentFormatString) &
        Time.ToString(exponentFormatString) & Current.ToString(exponentFormatString) &
        Temperature.ToString(exponentFormatString) & Angle.ToString(exponentFormatString) &
        Cycle.ToString(exponentFormatString) & AbsoluteTemperature.ToString(exponentFormatString)
        Else
            IdString = "*"
        End If

        'Remove trailing zeros or pluses.  Note the following entirely
        'removes the string "+0+0+0...".
        IdString = IdString.TrimEnd(New Char() {"+"c, "0"c})
    End Function

End Structure

Friend Class UnitSystem

    ''' <summary>
    ''' The unit chosen for each quantity; the UnitOf setter stores a deep copy.
    ''' </summary>
    Private UnitsOfQuantity As New Dictionary(Of QuantityType, UnitClass)

    ''' <summary>
    ''' Tallies how often each distinct unit was suggested, with equality decided by IsEquivalentTo.
    ''' Units and Counts are parallel lists indexed together.
    ''' </summary>
    Public Class UnitCounter

        Private Units As New List(Of UnitClass)
        Private Counts As New List(Of Integer)

        Sub Add(ByVal newUnit As UnitClass)
            Dim i As Integer
            Dim found As Boolean

            For i = 0 To Units.Count - 1
                If (Units(i).IsEquivalentTo(newUnit)) Then
                    Counts(i) += 1
                    found = True
                End If
            Next

            If Not found Then
                ' Stores a copy so that later changes to the caller's unit do not alter the tally.
                Units.Add(newUnit.DeepCopy)
                Counts.Add(1)
            End If
        End Sub

        Function DeepCopy() As UnitSystem.UnitCounter
            DeepCopy = New UnitSystem.UnitCounter
            For Each u In Units
                DeepCopy.Units.Add(u.DeepCopy)
            Next
            For Each c In Counts
                DeepCopy.Counts.Add(c)
            Next
        End Function

        ''' <summary>
        ''' Returns the unit whose count grew most compared with otherCounter; a unit missing there
        ''' counts from zero. Example: this {mm:3, in:1} against other {mm:2} gives increases of 1
        ''' and 1, and the strict &gt; keeps mm. Returns Nothing when no unit grew.
        ''' </summary>
        Function LargestIncreaseFrom(ByVal otherCounter As UnitSystem.UnitCounter) As UnitClass
            Dim i, k As Integer
            Dim thisCount, maxCount As Integer
            Dim maxI As Integer

            For i = 0 To Units.Count - 1

                thisCount = Counts(i)
                k = 0
                For j = 0 To otherCounter.Units.Count - 1
                    If otherCounter.Units(j).IsEquivalentTo(Units(i)) Then k = otherCounter.Counts(j)
                Next

                If thisCount - k > maxCount Then
                    maxCount = thisCount - k
                    maxI = i
                End If
            Next
            If maxCount > 0 Then
                LargestIncreaseFrom = Units(maxI)
            Else
                LargestIncreaseFrom = Nothing
            End If
        End Function

        Function LargestCount() As UnitClass
            Dim i As Integer
            Dim maxCount, maxI As Integer

            For i = 0 To Units.Count - 1
                ' The >= test makes ties go to the later unit. Through FinishSuggestingUnits the
                ' list is never empty, because keys are created only by SuggestUnit.
                If Counts(i) >= maxCount Then
                    maxCount = Counts(i)
                    maxI = i
                End If
            Next
            Return Units(maxI)
        End Function

        Function CountList() As String
            For i = 0 To Units.Count - 1
                ' Builds text such as "mm:3 in:1 ", with a trailing space.
                CountList &= Units(i).ToString & ":" & Counts(i).ToString & " "
            Next
        End Function

    End Class

    ''' <summary>
    ''' Current tallies per quantity; the counts carry over between rounds unless
    ''' StartSuggestingUnits is told to clear them.
    ''' </summary>
    Private UnitCounts As New Dictionary(Of QuantityType, UnitCounter)
    ''' <summary>
    ''' Snapshot taken by StartSuggestingUnits and compared against in FinishSuggestingUnits; it is
    ''' Nothing until the first round starts.
    ''' </summary>
    Private PreviousUnitCounts As Dictionary(Of QuantityType, UnitCounter)

    Sub New()
        MyBase.New()
    End Sub

    Sub LoadFromSettings()

        Dim unitList As System.Collections.Specialized.StringCollection = My.Settings.Units

        If Not unitList Is Nothing Then
            For Each s In unitList
                ' Each entry is "quantityId:unitText"; any entry that does not split into exactly
                ' two parts is skipped.
                Dim s2() As String = s.Split(":"c)
                If s2.GetUpperBound(0) = 1 Then
                    Dim newUnit = New UnitClass(s2(0))
                    newUnit.SetFromFileString(s2(1))
                    UnitOf(newUnit.Quantity) = newUnit
                End If
            Next
        End If
    End Sub

    Sub SaveToSettings()

        Dim unitList As New System.Collections.Specialized.StringCollection
        Dim quantity As QuantityType
        Dim s As String

        ' Writes every quantity from First to Last, including quantities never set, which take
        ' their unit from the DecideUnitOf fallback.
        For quantity = QuantityType.First To QuantityType.Last
            s = UnitClass.QuantityIdString(quantity) & ":" & UnitOf(quantity).ToString
            unitList.Add(s)
        Next

        My.Settings.Units = unitList

    End Sub

    ''' <summary>
    ''' Copies units and tallies but not PreviousUnitCounts, so a copy must start a new suggestion
    ''' round before finishing one.
    ''' </summary>
    Function DeepCopy() As UnitSystem
        DeepCopy = New UnitSystem
        For Each q In UnitsOfQuantity.Keys
            DeepCopy.UnitsOfQuantity(q) = UnitsOfQuantity(q).DeepCopy
        Next

        DeepCopy.UnitCounts = New Dictionary(Of QuantityType, UnitCounter)

        For Each q In UnitCounts.Keys
            DeepCopy.UnitCounts(q) = UnitCounts(q).DeepCopy
        Next
    End Function

    Default Property UnitOf(ByVal quantityId As QuantityType) As UnitClass
        Get
            If UnitsOfQuantity.ContainsKey(quantityId) Then
                ' Returns a copy, so editing the result does not change the system. The fallback
                ' below is recomputed on each read and never stored.
                Return UnitsOfQuantity(quantityId).DeepCopy
            Else
                Return DecideUnitOf(quantityId)
            End If
        End Get
        Set(ByVal u As UnitClass)
            UnitsOfQuantity(quantityId) = u.DeepCopy
        End Set
    End Property

    Private Function DecideUnitOf(ByVal quantityId As QuantityType) As UnitClass

        Dim systems() As PredefinedSystemType = {
                PredefinedSystemType.SI_deg,
                PredefinedSystemType.SI,
                PredefinedSystemType.MmNs_deg,
                PredefinedSystemType.MmNs,
                PredefinedSystemType.Mmgs_deg,
                PredefinedSystemType.Mmgs,
                PredefinedSystemType.Ips_deg,
                PredefinedSystemType.Ips,
                PredefinedSystemType.IpsMass_deg,
                PredefinedSystemType.IpsMass,
                PredefinedSystemType.Fps_deg,
                PredefinedSystemType.Fps}

        Dim systemCounts As New Dictionary(Of PredefinedSystemType, Integer)
        Dim maxCount As Integer
        Dim maxCountSystem As PredefinedSystemType

        'Find which pre-defined system has most units consistent with those 
        'already defined    
        For Each s As PredefinedSystemType In systems

            systemCounts(s) = 0

        Next

        ' Each stored unit votes for every predefined system whose unit for the same quantity is
        ' equivalent, so one unit can vote for several systems.
        For Each q In UnitsOfQuantity.Keys
            For Each s As PredefinedSystemType In systems
                If UnitsOfQuantity(q).IsEquivalentTo(UnitClass.UnitOfPrefinedSystem(s, q)) Then
                    systemCounts(s) += 1
                End If
            Next
        Next


        ' The strict > keeps the earlier system on a tie, and with no votes SI_deg stays. Example:
        ' if SI_deg and SI both have 2 votes, SI_deg wins.
        maxCountSystem = PredefinedSystemType.SI_deg
        maxCount = 0
        For Each s In systems
            If systemCounts(s) > maxCount Then
                maxCount = systemCounts(s)
                maxCountSystem = s
            End If
        Next

        DecideUnitOf = UnitClass.UnitOfPrefinedSystem(maxCountSystem, quantityId)
        ' When the winning system defines no unit for this quantity, a default UnitClass for it is
        ' used.
        If DecideUnitOf Is Nothing Then DecideUnitOf = New UnitClass(quantityId)

    End Function

    Sub StartSuggestingUnits(ByVal clearCurrent As Boolean)
        'clearCurrent determines whether a new unit is determined completely
        'afterwards, by only these suggestions, or whether the current setting
        'carries on depending on whether an increase in usage is earned.
        PreviousUnitCounts = New Dictionary(Of QuantityType, UnitSystem.UnitCounter)
        For Each q In UnitCounts.Keys
            ' Deep copies keep the snapshot fixed while SuggestUnit keeps changing UnitCounts.
            PreviousUnitCounts(q) = UnitCounts(q).DeepCopy
        Next

        If clearCurrent Then
            ' The cleared counts are still compared with the snapshot. A unit therefore wins only
            ' if this round suggests it more times than its whole earlier total.
            UnitCounts = New Dictionary(Of QuantityType, UnitCounter)
        End If
    End Sub
    ''' <summary>
    ''' Must be called between StartSuggestingUnits and FinishSuggestingUnits.
    ''' </summary>
    Sub SuggestUnit(ByVal quantityId As QuantityType, ByVal unit As UnitClass)
        If Not UnitCounts.ContainsKey(quantityId) Then
            UnitCounts.Add(quantityId, New UnitCounter)
        End If
        UnitCounts(quantityId).Add(unit)
    End Sub
    Sub FinishSuggestingUnits()

        For Each q In UnitCounts.Keys
            Dim suggestedUnit As UnitClass

            If PreviousUnitCounts.ContainsKey(q) Then
                ' If no unit gained, LargestIncreaseFrom returns Nothing and the quantity keeps
                ' its current unit. Example: previous {mm:2} and this round adds in once, giving
                ' {mm:2, in:1}, so in is chosen.
                suggestedUnit = UnitCounts(q).LargestIncreaseFrom(PreviousUnitCounts(q))
            Else
                ' A quantity first counted in this round takes its most frequent unit.
                suggestedUnit = UnitCounts(q).LargestCount
            End If

            If Not suggestedUnit Is Nothing Then
                UnitsOfQuantity(q) = suggestedUnit
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each overload runs a complete round without clearing, so counts accumulate across calls.
    ''' </summary>
    Sub SuggestUnits(ByVal ParamArray unitChoosers() As UnitChooserControl)
        StartSuggestingUnits(False)
        For Each c In unitChoosers
            If Not c Is Nothing Then SuggestUnit(c.QuantityId, c.GetUnit)
        Next
        FinishSuggestingUnits()
    End Sub

    Sub SuggestUnits(ByVal ParamArray valueEditors() As ValueEditor)
        StartSuggestingUnits(False)
        For Each c In valueEditors
            ' Editors whose native value fails NonZero do not vote, so empty or zero fields leave
            ' the choice alone.
            If Not c Is Nothing AndAlso NonZero(c.NativeValue) Then SuggestUnit(c.UnitChooser.QuantityId, c.UnitChooser.GetUnit)
        Next
        FinishSuggestingUnits()
    End Sub

    Sub SuggestUnits(ByVal ParamArray formulaEditors() As LoadComponentEditorSimple)
        StartSuggestingUnits(False)
        For Each c In formulaEditors
            If Not c Is Nothing AndAlso NonZero(c.NativeValueConstant) Then SuggestUnit(c.UnitControl.QuantityId, c.UnitControl.GetUnit)
        Next
        FinishSuggestingUnits()
    End Sub

    ''' <summary>
    ''' Quantities with a stored unit list it with their tallies. Others are indented by two spaces
    ''' and show the fallback unit.
    ''' </summary>
    Function TextList() As String
        Dim st As New System.Text.StringBuilder
        For quantity = QuantityType.First To QuantityType.Last
            If UnitsOfQuantity.ContainsKey(quantity) Then
                st.Append(UnitsOfQuantity(quantity).ToString)
                If UnitCounts.ContainsKey(quantity) Then
                    st.Append(" (" & UnitCounts(quantity).CountList & ")")
                End If
                st.Append(vbNewLine)
            Else
                st.Append("  " & DecideUnitOf(quantity).ToString & vbNewLine)
            End If
        Next
        TextList = st.ToString
    End Function
End Class

''' <summary>
''' Holds a number expressed in its own unit; the native value is derived from it on each access.
''' </summary>
Friend Class ValueWithUnit 'New improved version to replace ValueWithUnit

    Private _UserValue As Double
    Private ReadOnly _Unit As UnitClass

    Sub New(ByVal quantity As QuantityType)
        'Create a value and a unit that can be updated by a control.

        'NOTE: COMPENSATION NOT YET IMPLEMENTED AS IT WAS PREVIOUSLY ONLY SUPPORTED FOR LENGTH
        'AND CODE IS TIED TO CONTROLS DESIGNED TO DO THIS.  WILL MOST PROBABLY BE REWRITTEN TO
        'SUPPORT ANGLE, V/K, A
        _Unit = New UnitClass(quantity)
    End Sub

    Sub New(ByVal unit As UnitClass)
        _Unit = unit.DeepCopy
    End Sub

    Sub New(ByVal unit As UnitClass, ByVal userValue As Double)
        _Unit = unit.DeepCopy
        _UserValue = userValue
    End Sub

    Function DeepCopy() As ValueWithUnit
        ' The constructor copies _Unit again, and the initializer sets the private field, which is
        ' allowed inside the class.
        Return New ValueWithUnit(_Unit) With {._UserValue = _UserValue}
    End Function

    Function GetEditControl(Optional doublePrecision As Boolean = True) As ValueEditor
        ' The editor uses the unit's chooser and the shared solution number format, then shows the
        ' current number.
        Return New ValueEditor(_Unit.UIEditControl(), CommonCode.SolutionNumberFormat(doublePrecision)) With {.UserValue = _UserValue}
    End Function

    Function GetEditControlFormula() As LoadComponentEditorSimple
        Return New LoadComponentEditorSimple(_Unit, CStr(_UserValue), "", False) With {.DisplayStyle = LoadComponentEditorSimple.StyleType.ValueEditor}
    End Function

    Sub UpdateFromControl(ByVal editControl As ValueEditor, Optional blankIsZero As Boolean = False)
        'editControl doesn't have to match this unit's quantity, units or number format
        If blankIsZero OrElse editControl.txtValue.Text <> "" Then
            _UserValue = editControl.UserValue
        End If
        _Unit.UpdateFromControl(editControl.UnitChooser)
    End Sub

    Sub UpdateFromControl(ByVal editControl As LoadComponentEditorSimple, Optional blankIsZero As Boolean = False)
        'editControl doesn't have to match this unit's quantity, units
        If blankIsZero OrElse editControl.rtbData.Text <> "" Then
            ' The constant is converted to text and parsed again with ValDbl.
            _UserValue = ValDbl(CStr(editControl.UserValueConstant()))
        End If
        _Unit.UpdateFromControl(editControl.UnitControl)
    End Sub

    Property NativeValue As Double
        Get
            ' Converts on every read; the setter converts back, so a set followed by a get returns
            ' the same value up to conversion rounding.
            Return _Unit.ConvertToNative(_UserValue)
        End Get
        Set(value As Double)
            _UserValue = _Unit.ConvertToUser(value)
        End Set
    End Property

    ReadOnly Property Unit As UnitClass
        Get
            Return _Unit
        End Get
    End Property

    ReadOnly Property ValueInMillimeter As Double
        Get
            Return _Unit.ConvertToMillimeter(_UserValue)
        End Get
    End Property

    Property UserValue As Double
        Get
            Return _UserValue
        End Get
        Set(value As Double)
            _UserValue = value
        End Set
    End Property

    Overrides Function ToString() As String
        Return _Unit.MakeString(_UserValue, "")
    End Function

    Overloads Function ToString(format As String) As String
        Return _Unit.MakeString(_UserValue, format)
    End Function

    Function PrettyString(digits As Integer) As String
        Return _Unit.PrettyString(_UserValue, digits)
    End Function

    Sub FromLimlFileString(ByVal textValue As String)
        _UserValue = _Unit.ParseStringFromLimlFile(textValue)
    End Sub

    ''' <summary>
    ''' Only ArgumentException is caught. On that failure the number is unchanged and False is
    ''' returned, while other exceptions propagate.
    ''' </summary>
    Function FromString(ByVal textValue As String) As Boolean
        Try
            _UserValue = _Unit.ParseString(textValue)
            Return True
        Catch ex As ArgumentException

        End Try
        Return False
    End Function

    Shared Function GetMultiEditControl(ByVal values As IEnumerable(Of ValueWithUnit)) As ValueEditor

        ' The first value builds the editor, and any later value that differs blanks the text or
        ' the unit. Example: 5 mm, 5 mm, 7 mm blanks the number but keeps mm. An empty sequence
        ' returns Nothing.
        Dim first As Boolean = True

        Dim multiEditControl As ValueEditor
        Dim compareValue As Double
        Dim compareUnit As String

        For Each value In values
            If first Then
                multiEditControl = value.GetEditControl
                compareValue = value.UserValue
                compareUnit = value._Unit.ToString
                first = False
            End If

            'Blank all subsequent values that donot match the first
            If value.UserValue <> compareValue Then
                multiEditControl.txtValue.Text = ""
            End If
            ' Units are compared by their ToString text, not by IsEquivalentTo.
            If value._Unit.ToString <> compareUnit Then
                multiEditControl.UnitChooser.SelectedText = ""
                multiEditControl.UnitChooser.Text = ""
            End If
        Next

        Return multiEditControl
    End Function

    Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' The copy is taken before ChangeUnit changes _Unit in place, because the conversion needs
        ' the old unit. When convertValues is False the number stays the same, so its meaning
        ' follows the new unit.
        Dim oldUnit As UnitClass = _Unit.DeepCopy
        _Unit.ChangeUnit(newSystem)
        If convertValues Then _UserValue = oldUnit.ConvertToOther(_UserValue, _Unit)
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' A value that is zero in native units keeps its unit.
        If NativeValue <> 0.0 Then _Unit.UpdateUnitSystem(system)
    End Sub

End Class
