''' <summary>
''' A 3-dimensional kd-tree with an algorithm for finding nearest neigbour(s)
''' to arbitrary locations. Duplicate coordinates are allowed.
''' </summary>
Friend Class KDTree
	Private Const Dimensions As Integer = 3
	Private Location As IKDTreePoint
	Private LeftChild, RightChild As KDTree
	Private Axis As AxisType

	''' <summary>
	''' Sorts the given list in place, so the caller sees its order change. Depth picks the split
	''' axis in turn: 0 is X, 1 is Y, 2 is Z, then 3 is X again.
	''' </summary>
	Public Sub New(ByVal points As List(Of IKDTreePoint), ByVal depth As Integer)
		'Select a dimension on which to divide
		Select Case depth Mod Dimensions
			Case 0
				Axis = AxisType.X
			Case 1
				Axis = AxisType.Y
			Case 2
				Axis = AxisType.Z
		End Select

		'Catch accidental attempt to create an empty node
		If points.Count = 0 Then
			Throw New Exception("E909854")
		End If

		'Sort according to the coordinate value of the current dimension
		points.Sort(New KDTreePointComparer(Axis))

		'Divide around the median point according to the current axis.
		'Note that points with a given coordinate value may be split between
		'the right and left sub-trees.
		Dim MedianIndex As Integer = points.Count \ 2
		' With 5 points the median index is 2, leaving 2 points on each side. With 4 points it is
		' also 2, leaving 2 left and 1 right.
		Dim MedianPoint As IKDTreePoint = points(MedianIndex)
		Location = MedianPoint

		'Add children if they are not empty

		If MedianIndex > 0 Then
			LeftChild = New KDTree(points.GetRange(0, MedianIndex), depth + 1)
		End If

		If (points.Count - (MedianIndex + 1)) > 0 Then
			RightChild = New KDTree(points.GetRange(MedianIndex + 1, points.Count - (MedianIndex + 1)), depth + 1)
		End If
	End Sub

	Public Function NearestNeighbor(ByVal target As VectorDouble) As IKDTreePoint
		'Descend to the lowest quadrant that could contain the point
		Dim bestChoice As IKDTreePoint
		Dim leftFirst As Boolean
		' A target equal to the split value goes right first.
		If target(Axis, 0) < Location.Coordinates(Axis, 0) Then
			leftFirst = True
			If LeftChild IsNot Nothing Then
				bestChoice = LeftChild.NearestNeighbor(target)
			Else
				bestChoice = Location
			End If
		Else
			If RightChild IsNot Nothing Then
				bestChoice = RightChild.NearestNeighbor(target)
			Else
				bestChoice = Location
			End If
		End If

		'Check whether the median point itself is a better choice
		If target.DistanceFrom(Location.Coordinates) < target.DistanceFrom(bestChoice.Coordinates) Then
			bestChoice = Location
		End If

		'If the split results in its closest point being further than the best
		'yet, there is no need to look for candidates here
		Dim otherChoice As IKDTreePoint
		' Less-or-equal still searches the other side on a tie, because equal split values can sit
		' in either subtree.
		If Math.Abs(target(Axis, 0) - Location.Coordinates(Axis, 0)) <= target.DistanceFrom(bestChoice.Coordinates) Then
			If leftFirst Then
				If RightChild IsNot Nothing Then
					otherChoice = RightChild.NearestNeighbor(target)
				End If
			Else
				If LeftChild IsNot Nothing Then
					otherChoice = LeftChild.NearestNeighbor(target)
				End If
			End If

			' A missing child leaves otherChoice as Nothing.
			If otherChoice IsNot Nothing AndAlso target.DistanceFrom(otherChoice.Coordinates) < target.DistanceFrom(bestChoice.Coordinates) Then
				bestChoice = otherChoice
			End If
		End If
		Return bestChoice

	End Function

End Class
