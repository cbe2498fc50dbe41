''' <summary>
''' Compares 3-dimensional data points on a given axis
''' </summary>
Friend Class KDTreePointComparer
	Implements IComparer(Of IKDTreePoint)
	Private Axis As AxisType
	Public Sub New(ByVal axis As AxisType)
		Me.Axis = axis
	End Sub

	Public Function Compare(ByVal x As IKDTreePoint, ByVal y As IKDTreePoint) As Integer Implements IComparer(Of IKDTreePoint).Compare
		If x IsNot Nothing Then
			If y IsNot Nothing Then
				' Only the component on the chosen axis is compared, so points equal on that axis
				' tie at zero and get no guaranteed order from the sort in KDTree.
				Return x.Coordinates(Axis, 0).CompareTo(y.Coordinates(Axis, 0))
			Else
				' Nothing sorts before any point, so null entries end up first.
				Return 1
			End If
		Else
			If y IsNot Nothing Then
				Return -1
			Else
				Return 0
			End If
		End If
	End Function
End Class
