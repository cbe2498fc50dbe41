Option Strict On
''' <summary>little class to take a set of key-value pairs and allow user to get a smooth interpolation of those key-value pairs
''' Interpolation is a linear interpolation between nearest values above and below
''' </summary>
Class InterpolationTable
	Implements IEnumerable(Of Double())

	Private Keys As Double(), Values As Double()
	Private NumPairs As Integer
	Private CurrentPos As Integer

	' used for dealing with unsorted keys
	Private SortedPairs As SortedDictionary(Of Double, Double)

	''' <summary>constructor to start (and fix "size" of) table</summary>
	''' <param name="size"></param>
	''' <remarks></remarks>
	Public Sub New(ByVal size As Integer)
		Me.NumPairs = size
		Me.Keys = New Double(NumPairs - 1) {}
		Me.Values = New Double(NumPairs - 1) {}
		Me.SortedPairs = New SortedDictionary(Of Double, Double)
		CurrentPos = 0
	End Sub

	Public Function DeepCopy() As InterpolationTable
		Dim toRet As New InterpolationTable(Me.NumPairs)
		Array.Copy(Keys, toRet.Keys, Keys.Length)
		Array.Copy(Values, toRet.Values, Values.Length)
		toRet.CurrentPos = Me.CurrentPos
		Return toRet
	End Function

	''' <summary>Add a new key-value pair </summary>
	''' <param name="key"></param>
	''' <param name="value"></param>
	''' <remarks></remarks>
	Public Sub AddNextPair(ByVal key As Double, ByVal value As Double)
		' Pairs must arrive in ascending key order. More than "size" pairs throws
		' IndexOutOfRangeException.
		Keys(CurrentPos) = key
		Values(CurrentPos) = value
		CurrentPos += 1
	End Sub
	
	Public Sub AddUnsortedPair(ByVal key As Double, ByVal value As Double)
		' A repeated key overwrites the earlier value, so each key appears only once.
		SortedPairs(key) = value
	End Sub
	
	Public Sub FinishAddingUnsortedPairs()
		'sort and then re-load the data into an array
		Me.NumPairs = SortedPairs.Count
		Me.Keys = New Double(NumPairs - 1) {}
		Me.Values = New Double(NumPairs - 1) {}
		Dim counter As Integer
		For Each key As Double In SortedPairs.Keys
			Keys(counter) = key
			Values(counter) = SortedPairs(key)
			counter += 1
		Next
		' After clearing, calling this again without new pairs leaves the table with zero pairs.
		SortedPairs.Clear()
	End Sub

	''' <summary>Count the number of key-value pairs</summary>
	''' <returns>Integer that should equal "Size" if this table is full</returns>
	''' <remarks></remarks>
	Public Function Count() As Integer
		Return NumPairs
	End Function

	''' <summary>return the value linearly interpolated from data</summary>
	''' <param name="desiredKey"></param>
	''' <returns></returns>
	''' <remarks>If there is no data then "0" is returned; if value is below the data then lowest value returned; if above then highest value returned</remarks>
	Public Function InterpolateLinear(ByVal desiredKey As Double) As Double
		Dim indexOfDesired As Integer
		Dim myInterp As Double

		' Keys must be ascending for BinarySearch. A miss returns the bitwise complement of the
		' insertion index, and Xor -1 recovers that index. Example: keys 10, 20, 30 and key 25
		' give -3, and -3 Xor -1 is 2.
		indexOfDesired = Array.BinarySearch(Me.Keys, desiredKey)
		If NumPairs = 0 Then
			myInterp = 0
		ElseIf indexOfDesired >= 0 Then
			myInterp = Me.Values(indexOfDesired)
		ElseIf (indexOfDesired < 0) And ((indexOfDesired Xor -1) >= Me.NumPairs) Then
			myInterp = Me.Values(Me.NumPairs - 1)
		ElseIf (indexOfDesired < 0) And ((indexOfDesired Xor -1) < Me.NumPairs) Then
			' An insertion index of 0 means the key is below all data, so the lowest value is
			' held.
			If (indexOfDesired Xor -1) = 0 Then
				myInterp = Me.Values(0)
			Else
				' This is the fraction of the way from the lower key to the upper key. Example:
				' keys 10 and 20 with values 1 and 3 at key 15 give modif 0.5 and a result of 2.
				Dim modif As Double = (desiredKey - Me.Keys(((indexOfDesired Xor -1) - 1))) / (Me.Keys((indexOfDesired Xor -1)) - Me.Keys(((indexOfDesired Xor -1) - 1)))
				myInterp = Values((indexOfDesired Xor -1) - 1) * (1 - modif) + Values((indexOfDesired Xor -1)) * modif
			End If
		End If
		Return myInterp
	End Function

	''' <summary>class to enumerate over interpolation table</summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetEnumerator() As IEnumerator(Of Double()) Implements IEnumerable(Of Double()).GetEnumerator
		Return New InterpolationTableEnumerator(Keys, Values)
	End Function

	Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
		Return GetEnumerator()
	End Function

	Default Public ReadOnly Property Key(ByVal index As Integer) As Double
		Get
			Return Keys(index)
		End Get
	End Property

	Public ReadOnly Property Value(ByVal index As Integer) As Double
		Get
			Return Values(index)
		End Get
	End Property

	''' <summary>Change the units of this interpolation table...with no concept connected to be converted (and no error checking) so use with caution!</summary>
	''' <remarks></remarks>
	Public Sub ChangeUnits(ByVal oldKeyUnit As UnitClass, ByVal newKeyUnit As UnitClass, ByVal oldValueUnit As UnitClass, ByVal newValueUnit As UnitClass)
		For counter As Integer = 0 To NumPairs - 1
			Keys(counter) = oldKeyUnit.ConvertToOther(Keys(counter), newKeyUnit)
			Values(counter) = oldValueUnit.ConvertToOther(Values(counter), newValueUnit)
		Next
	End Sub

	Public Function Plus(ByVal addend As InterpolationTable) As InterpolationTable
		Dim neededKeys As New Dictionary(Of Double, Integer)  ' "integer" values used simply because it was easy; only the keys matter here
		' The sum is evaluated at the union of both key sets. A shared key is used once.
		For Each key As Double In Me.Keys
			neededKeys(key) = 0
		Next
		For Each key As Double In addend.Keys
			neededKeys(key) = 0
		Next
		Dim keysForSum As New List(Of Double)(neededKeys.Keys)
		keysForSum.Sort()
		Dim toRet As New InterpolationTable(keysForSum.Count)
		For Each key As Double In keysForSum
			toRet.AddNextPair(key, InterpolateLinear(key) + addend.InterpolateLinear(key))
		Next
		Return toRet
	End Function

End Class
