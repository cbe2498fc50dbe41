''' <summary>
''' Makes the in-plane orientation of a connected set of shell elements consistent, starting from
''' one element whose orientation is kept. Go rejects any non-flat element, resets the rest to the
''' default way and then walks outward through shared edges. SetOrientation gives each reached
''' neighbour an explicit U vector carried over from the element it was reached from. The default
''' way also marks an element as not yet visited, so the reset in Go must come before the walk.
''' </summary>
Class PropagateShellOrientation

	Sub Go(ByVal model As ModelData, ByVal elements As IEnumerable(Of Integer), ByVal startElemId As Integer)
		For Each elemId In elements
			If Not model.Element(elemId).IsFlat Then
				MsgBox("Error: Element " & elemId & " is not a shell element.")
				Return
			End If
		Next
		' Only the keys are read: they define which elements the walk may enter.
		Dim allElements = New Dictionary(Of Integer, Integer)
		For Each elemId In elements
			allElements(elemId) = 0
		Next
		For Each elemId In elements
			If elemId <> startElemId Then
				model.Element(elemId).OrientationWay = OrientationType.DefaultWay
			End If
		Next
		PropagateToNeighbors(model, startElemId, allElements)
	End Sub

	''' <summary>
	''' Recursive and depth-first, so the depth can reach the size of the set. Each neighbour is
	''' entered once, because SetOrientation switches it from the default way to VectorU before the
	''' recursive call.
	''' </summary>
	Sub PropagateToNeighbors(ByVal model As ModelData, ByVal currentElemId As Integer, ByVal elements As Dictionary(Of Integer, Integer))
		Dim meshInfo = model.Mesh
		For Each faceId In meshInfo.Element(currentElemId).FaceIDs
			If faceId <= 4 Then
				Dim neighbor As New AFace
				' If several adjacent faces belong to other elements, the last one enumerated
				' wins; an empty AFace means none was found.
				For Each neighborG In meshInfo.AdjacentFaces(New AFace(currentElemId, faceId), False)
					If neighborG.elemID <> currentElemId Then
						neighbor = neighborG
					End If
				Next
				If neighbor <> New AFace() Then
					If elements.ContainsKey(neighbor.elemID) Then
						If model.Element(neighbor.elemID).Orientation.Way = OrientationType.DefaultWay Then
							SetOrientation(model.Element(currentElemId), model.Element(neighbor.elemID))
							PropagateToNeighbors(model, neighbor.elemID, elements)
						End If
					End If
				End If
			End If
		Next
	End Sub

	Private Sub SetOrientation(ByVal startElement As ElementWrapper, ByVal nextElement As ElementWrapper)

		Dim crossNormals As VectorDouble
		Dim normal1 As VectorDouble
		Select Case startElement.Shape
			Case ShapeType.TRI3, ShapeType.TRI6
				' Normals are taken at parametric point (1/3, 1/3) for triangles and (1/2, 1/2)
				' for quadrilaterals.
				normal1 = startElement.Face(FaceType.Top).NormalAtPoint(1 / 3, 1 / 3, startElement.GetAllCoordinates())
			Case ShapeType.QUAD4, ShapeType.QUAD8
				normal1 = startElement.Face(FaceType.Top).NormalAtPoint(1 / 2, 1 / 2, startElement.GetAllCoordinates())
		End Select
		Dim normal2 As VectorDouble
		Select Case nextElement.Shape
			Case ShapeType.TRI3, ShapeType.TRI6
				normal2 = nextElement.Face(FaceType.Top).NormalAtPoint(1 / 3, 1 / 3, nextElement.GetAllCoordinates())
			Case ShapeType.QUAD4, ShapeType.QUAD8
				normal2 = nextElement.Face(FaceType.Top).NormalAtPoint(1 / 2, 1 / 2, nextElement.GetAllCoordinates())
		End Select
		Dim startU = ElementMatrices.ShellUAxis(normal1.Normalized(), startElement.PerElementOrientation, startElement.Shape, startElement.GetAllCoordinates())
		crossNormals = normal1.Cross(normal2)
		crossNormals.Normalize()
		' Parallel normals give a zero cross product, so the start's U axis becomes the axis. For
		' equal normals phi is then 0, and for opposite normals pi; either way U is copied
		' unchanged and stays in the shared plane.
		If (CommonUtilities.isNaNOrInfinity(crossNormals.X)) Or (CommonUtilities.isNaNOrInfinity(crossNormals.Y)) Or (CommonUtilities.isNaNOrInfinity(crossNormals.Z)) Or (crossNormals.Magnitude = 0) Then
			crossNormals = startU
		End If
		Dim phi As Double
		phi = Math.Acos(normal1.Dot(normal2))
		' Rounding can push the dot product just past 1 or -1, and Acos then returns NaN, so no
		' rotation is applied.
		If CommonUtilities.isNaNOrInfinity(phi) Then
			phi = 0
		End If

		nextElement.OrientationWay = OrientationType.VectorU
		' Rotates the start U axis about the common line of both shells by the angle between their
		' normals. For normals (0,0,1) and (0,1,0), the axis is (-1,0,0) and phi is pi/2, so
		' U=(1,0,0) stays unchanged and lies in the neighbour's plane.
		Dim newOrientation = startU.RotateAxisAngle(crossNormals, phi)
		nextElement.OrientationVectorUX = newOrientation.X
		nextElement.OrientationVectorUY = newOrientation.Y
		nextElement.OrientationVectorUZ = newOrientation.Z
	End Sub
End Class
