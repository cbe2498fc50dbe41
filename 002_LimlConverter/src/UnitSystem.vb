Option Explicit On


Imports System.Math
''' <summary>
''' The parameterless constructor leaves X, Y and Z at 0.
''' </summary>
Public Class VectorDouble
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub
    Public Sub New()

    End Sub
End Class
''' <summary>
''' This class stores a unit system that is used throughout the program. 
''' To change a unit system, you set an element in UnitsOfQuantity with the new unit and then call
'''   ChangeUnit.  This will change the values in the LimlDataObjects.  Now all that is left is
'''   to change the display within the ISelectionProperty.UnitChanged method.
''' </summary>
''' <remarks></remarks>
Friend Class UnitSystem

    ''' <summary>
    ''' Stores the count of equivalent units.  We need this in order to be able to guess which unit
    '''  system is being used for a loaded data file.
    '''  </summary>
    ''' <remarks></remarks>
    Public Class UnitCounter
        ''' <summary>
        ''' Units and Counts are parallel lists: Counts(i) is the number of suggestions equivalent
        ''' to Units(i), so both lists must always grow together.
        ''' </summary>
        Private Units As New List(Of UnitClass)
        Private Counts As New List(Of Integer)

        ''' <summary>
        ''' Adds a unit.  If it already has an equivalent unit, we increment that counter.  
        '''  Otherwise, we add it with initial counter of 1.
        ''' </summary>
        ''' <param name="newUnit"></param>
        ''' <remarks></remarks>
        Public Sub Add(ByVal newUnit As UnitClass)
            Dim i As Integer
            Dim foundIt As Boolean
            For i = 0 To Units.Count - 1
                ' The loop does not stop at a match. Add only appends when nothing matches.
                If Units(i).IsEquivalentTo(newUnit) Then
                    Counts(i) += 1
                    foundIt = True
                End If
            Next
            If Not foundIt Then
                ' Stores its own DeepCopy, not the caller's instance.
                Units.Add(newUnit.DeepCopy)
                Counts.Add(1)
            End If

        End Sub

        Public Function DeepCopy() As UnitCounter
            Dim newUC As New UnitCounter
            For Each unit In Units
                newUC.Units.Add(unit.DeepCopy)
            Next
            For Each count In Counts
                newUC.Counts.Add(count)
            Next
            Return newUC
        End Function

        ''' <summary>
        ''' Find out which unit has the largest increase in count from the passed UnitCounter to this
        '''   one.  This is so we can guess the unit system of a loaded file using the first guesses
        '''   from the liml file as a base.  They will only change when we find multiple levels of
        '''   increasing counts, which indicates that they are part of the same unit system.
        ''' </summary>
        ''' <param name="otherCounter"></param>
        ''' <returns>Nothing if none is greater</returns>
        ''' <remarks></remarks>
        Public Function LargestIncreaseFrom(ByVal otherCounter As UnitCounter) As UnitClass
            ' largestIncrease starts at 0 and the test is strict, so only a rise of at least 1
            ' counts, and on a tie the earliest unit wins. A unit missing from otherCounter counts
            ' up from 0. For example, previous {mm: 4} and current {mm: 4, in: 1} gives in.
            Dim largestIncrease As Integer
            Dim largestIndex As Integer
            For i = 0 To Units.Count - 1
                Dim curCount As Integer = Counts(i)
                Dim otherCount As Integer = 0
                For j = 0 To otherCounter.Units.Count - 1
                    If otherCounter.Units(j).IsEquivalentTo(Units(i)) Then
                        otherCount = otherCounter.Counts(j)
                    End If
                Next
                If curCount - otherCount > largestIncrease Then
                    largestIncrease = curCount - otherCount
                    largestIndex = i
                End If
            Next
            If largestIncrease > 0 Then
                Return Units(largestIndex)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the unit with the largest count
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function LargestCount() As UnitClass
            ' The test is >=, so on a tie the last unit wins. An empty counter reaches Units(0)
            ' and throws ArgumentOutOfRangeException.
            Dim maxCount As Integer
            Dim largestIndex As Integer
            For i = 0 To Units.Count - 1
                If Counts(i) >= maxCount Then
                    maxCount = Counts(i)
                    largestIndex = i
                End If
            Next
            Return Units(largestIndex)
        End Function
    End Class


    ''' <summary>
    ''' Stores the current unit system
    ''' </summary>
    ''' <remarks></remarks>
    Private UnitsOfQuantity As New Dictionary(Of QuantityType, UnitClass)

    ''' <summary>
    ''' Get a deep copy of the unit system so that when the user changes it, the old unit system
    '''  values are not damaged.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeepCopy() As UnitSystem
        ' PreviousUnitCounts is not copied, so the copy needs StartSuggestingUnits before
        ' FinishSuggestingUnits.
        Dim newCopy As New UnitSystem
        For Each key In UnitsOfQuantity.Keys
            newCopy.UnitsOfQuantity(key) = UnitsOfQuantity(key).DeepCopy
        Next
        If UnitCounts IsNot Nothing Then
            newCopy.UnitCounts = New Dictionary(Of QuantityType, UnitCounter)
            For Each key In UnitCounts.Keys
                newCopy.UnitCounts(key) = UnitCounts(key).DeepCopy
            Next
        End If
        Return newCopy
    End Function

    ''' <summary>
    ''' Get the unit of the passed quantity type.  If it doesn't exist in our current unit system,
    '''  find the unit system that has the most units in common with our current unit system.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property UnitOf(ByVal quantityId As QuantityType) As UnitClass
        Get
            If UnitsOfQuantity.ContainsKey(quantityId) Then
                ' Returns a copy, so changing the result does not change this system. A guessed
                ' unit from DecideUnitOf is not stored, and HasUnitOf stays False for it.
                Return UnitsOfQuantity(quantityId).DeepCopy
            Else
                Return DecideUnitOf(quantityId)
            End If
        End Get
        Set(ByVal Value As UnitClass)
            UnitsOfQuantity(quantityId) = Value.DeepCopy
        End Set
    End Property

    ''' <summary>
    ''' Decide on the new unit of a quantity type for units we don't have yet.  Get the unit system
    '''  with the most units in common with our current unit system and use the unit from that.
    ''' </summary>
    ''' <param name="quantityId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DecideUnitOf(ByVal quantityId As QuantityType) As UnitClass
        'Store the predefined systems in order of precedence
        Dim systems() As PredefinedSystemType = { _
          PredefinedSystemType.SI_deg, _
          PredefinedSystemType.SI, _
          PredefinedSystemType.MmNs_deg, _
          PredefinedSystemType.MmNs, _
          PredefinedSystemType.Mmgs_deg, _
          PredefinedSystemType.Mmgs, _
          PredefinedSystemType.Ips_deg, _
          PredefinedSystemType.Ips, _
          PredefinedSystemType.IpsMass_deg, _
          PredefinedSystemType.IpsMass, _
          PredefinedSystemType.Fps_deg, _
          PredefinedSystemType.Fps}
        'Setup a dictionary to track how many similarities each system has to the current one
        Dim systemCount As New Dictionary(Of PredefinedSystemType, Integer)
        For Each system As PredefinedSystemType In systems
            systemCount(system) = 0
        Next
        'Cycle through our units
        For Each key In UnitsOfQuantity.Keys
            'Cycle through the possible predefined systems
            For Each system As PredefinedSystemType In systems
                'If this is being used in that system (and for the same quantity)...
                If UnitClass.UnitOfPrefinedSystem(system, key).IsEquivalentTo( _
                 UnitsOfQuantity(key)) Then
                    systemCount(system) += 1 'Add that one to the count for that system
                End If
            Next
        Next
        ' If nothing matches, bestCount stays 0 and SI_deg is used. The test is strict, so a tie
        ' goes to the system listed first: three matches each for MmNs and Mmgs picks MmNs.
        Dim bestSystem As PredefinedSystemType = PredefinedSystemType.SI_deg
        Dim bestCount As Integer
        'Cycle through all the systems in precedence order
        For Each system As PredefinedSystemType In systems
            'If the system has more than the last system, then it becomes the new best system.
            If systemCount(system) > bestCount Then
                bestCount = systemCount(system)
                bestSystem = system
            End If
        Next
        'Now that we know the best system, get the unit of the requested quantity
        Return UnitClass.UnitOfPrefinedSystem(bestSystem, quantityId)
    End Function

    ''' <summary>
    ''' Unit suggestion is an indirect way to set what units are being used.  What we do is we set a
    '''  rank on each unit based on the unit assignments in the Limlfile.  Whichever one gets the most
    '''  assignments wins and becomes the current unit.  This should be used when cycling through
    '''  objects in the limlfile.
    '''  You call StartSuggestingUnits once to clear the counts.  Then for each value, you call
    '''   SuggestUnit.  At the end you call FinishSuggestingUnits.
    ''' </summary>
    ''' <param name="clearCurrent"></param>
    ''' <remarks></remarks>
    Private PreviousUnitCounts As Dictionary(Of QuantityType, UnitCounter)
    Private UnitCounts As Dictionary(Of QuantityType, UnitCounter)
    Public Sub StartSuggestingUnits(ByVal clearCurrent As Boolean)

        ' The snapshot is taken before clearing, so FinishSuggestingUnits compares against the
        ' counts as they stood at the start.
        PreviousUnitCounts = New Dictionary(Of QuantityType, UnitCounter)
        If UnitCounts IsNot Nothing Then
            For Each key In UnitCounts.Keys
                PreviousUnitCounts(key) = UnitCounts(key).DeepCopy
            Next
        End If
         
        ' If clearCurrent is False on a system that never had counts, UnitCounts stays Nothing and
        ' SuggestUnit throws NullReferenceException.
        If clearCurrent Then
            UnitCounts = New Dictionary(Of QuantityType, UnitCounter)
        End If
    End Sub

    ''' <summary>
    ''' Add the passed unit as a suggestion
    ''' </summary>
    ''' <param name="quantityId"></param>
    ''' <param name="unit"></param>
    ''' <remarks></remarks>
    Public Sub SuggestUnit(ByVal quantityId As QuantityType, ByVal unit As UnitClass)
        If Not UnitCounts.ContainsKey(quantityId) Then
            UnitCounts(quantityId) = New UnitCounter
        End If
        UnitCounts(quantityId).Add(unit)
    End Sub

    ''' <summary>
    ''' Decide on the new suggested unit system.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FinishSuggestingUnits()
        For Each key In UnitCounts.Keys
            Dim newUnit As UnitClass
            ' After a clear, fresh counts are compared with the old totals. A quantity therefore
            ' only changes unit when some unit gets more suggestions than it had before; otherwise
            ' the current unit stays.
            If PreviousUnitCounts.ContainsKey(key) Then
                newUnit = UnitCounts(key).LargestIncreaseFrom(PreviousUnitCounts(key))
            Else
                ' A quantity first seen in this round takes its most suggested unit outright.
                newUnit = UnitCounts(key).LargestCount
            End If
            If newUnit IsNot Nothing Then
                UnitsOfQuantity(key) = newUnit
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tells a stored unit apart from one that UnitOf would guess.
    ''' </summary>
    Public Function HasUnitOf(ByVal quantityId As QuantityType) As Boolean
        Return UnitsOfQuantity.ContainsKey(quantityId)
    End Function
End Class
