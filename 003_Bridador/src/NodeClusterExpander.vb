''' <summary>
''' Spreads nodes that sit at nearly the same display position around a picked node out along a
''' circle of screen directions. FindCluster sets a search radius from the pixel size and the
''' nearest element neighbour, and finds nearby nodes through a one-axis sorted index that
''' BuildSearchIndex builds only when it is needed. It then gives each node a screen angle from the
''' direction of its elements, evens the angles out and stores a world-space offset per node. Delta
''' hands those offsets to callers, Clear drops them, and both building and clearing invalidate
''' cached geometry so the display is rebuilt. MouseOut needs FindCluster to have run first.
''' </summary>
Class NodeClusterExpander
	Private Model As ModelData
	''' <summary>
	''' Offset per node id as a world-space vector; an empty dictionary means no fan-out is active.
	''' </summary>
	Private ReadOnly NodeDeltas As New Dictionary(Of Integer, VectorDouble)
	''' <summary>
	''' Display position of the picked node; the fan-out directions and the MouseOut test are both
	''' measured from it.
	''' </summary>
	Private InitialNodePosition As VectorDouble
	''' <summary>
	''' Fan-out radius in screen units before scaling: with a common scale and symbol size factor of
	''' 1, each node moves 30 units.
	''' </summary>
	Const ExpansionRadiusCoefficient As Double = 30
	''' <summary>
	''' Exit radius divided by the zoom at FindCluster time, so MouseOut can rescale it to whatever
	''' zoom is current.
	''' </summary>
	Private MouseOutRadiusWorld As Double

	Public Sub New(model As ModelData)
		Me.Model = model
	End Sub

	Public Sub FindCluster(initialNodeId As Integer, displayInfo As ViewSettings)
		Dim expansionRadius = ExpansionRadiusCoefficient * displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor
		' With coefficient 30, scale 1, symbol factor 1 and zoom 2, the radius is 30 and the
		' stored exit radius is 30 × 1.5 / 2 = 22.5.
		Me.MouseOutRadiusWorld = expansionRadius * 1.5 / displayInfo.ZoomFactor
		Model.DeformEnabled = True
		Me.InitialNodePosition = Model.NodeCoordinatesDisplay(initialNodeId)

		'now collect nodes which are similarly close
		Dim shortestAdjacentElementLength = Double.MaxValue
		' The shortest distance to any node that shares a usable element caps the search radius,
		' so the nodes of those elements stay outside the cluster. Gaps, six-DOF springs and
		' elements with geometry errors are skipped. With no usable element the value stays
		' Double.MaxValue and only the pixel limit applies.
		For Each [eNum] In Model.Mesh.ElementsConnectedToNode(initialNodeId)
			Dim element = Model.Element([eNum])
			If element.IsGap() Or element.IsSixDofSpring Then
				Continue For
			End If
			If Model.GeometryError([eNum], Model.DisplayCache.Pose([eNum])) Then
				Continue For
			End If
			For nodeNumLocal = 1 To element.Etype
				Dim nodeNumGlobal = element(nodeNumLocal)
				If nodeNumGlobal <> initialNodeId Then
					shortestAdjacentElementLength = Math.Min(shortestAdjacentElementLength, Model.NodeCoordinatesDisplay(nodeNumGlobal).DistanceFrom(Me.InitialNodePosition))
				End If
			Next
		Next

		Dim searchDistancePixels As Double = 2
		' Example: 0.01 world units per pixel gives 0.02, and a shortest element of 0.1 gives
		' 0.01, so the search radius is 0.01.
		Dim searchDistanceWorld As Double = Math.Min(displayInfo.WorldUnitsPerPixel * searchDistancePixels, 0.1 * shortestAdjacentElementLength)
		EventTimer?.BeginSection("node search")
		Dim nodeIdsInRange = NodesWithinDistance(Me.InitialNodePosition, searchDistanceWorld)
		EventTimer?.EndSection()
		' Any earlier fan-out is dropped before the new result is used, even when no new fan-out
		' follows.
		Clear()
		' The picked node is normally in the list itself, so a count of one means there is nothing
		' to fan out and no new fan-out is drawn.
		If nodeIdsInRange.Count > 1 Then
			Dim meanNodeDirections = New Dictionary(Of Integer, VectorDouble)
			' Each node's direction is the sum of unit vectors from the picked node's position to
			' the midpoints of its elements. LINE2 elements shorter than the search radius are
			' left out, and a zero sum gives the node no entry.
			For Each nodeId In nodeIdsInRange
				Dim meanDir As New VectorDouble
				For Each enum0 In Model.ElementsConnectedToNode(nodeId)
					Dim element = Model.Element(enum0)
					If element.Shape = ShapeType.LINE2 AndAlso element.LinearSize() < searchDistanceWorld Then
						Continue For
					End If
					Dim textCentre = element.MidpointOfNodesForDisplay(Nothing)
					Dim textDir = textCentre.Minus(InitialNodePosition).Normalized
					meanDir = meanDir.Plus(textDir)
				Next
				If meanDir.IsZero Then
					Continue For
				End If
				meanNodeDirections(nodeId) = meanDir.NormalizedReally
			Next
			Dim screenCoordinatesAtNodeCentre = New Dictionary(Of Integer, VectorDouble)
			For Each nodeId In nodeIdsInRange
				screenCoordinatesAtNodeCentre(nodeId) = New VectorDouble(Project.DisplayInfo.ProjectPoint(Model.NodeCoordinatesDisplay(nodeId).ToVector3))
			Next
			Dim nodeAnglesClose = New Dictionary(Of Integer, Double)
			' Directions are projected to the screen and turned into radians by Atan2, so the
			' fan-out lies in the view plane.
			For Each nodeId In meanNodeDirections.Keys
				Dim meanDir = Project.DisplayInfo.ProjectVector(meanNodeDirections(nodeId).ToVector3)
				nodeAnglesClose(nodeId) = Math.Atan2(meanDir.Y, meanDir.X)
			Next
			Dim nodeAnglesAll = New Dictionary(Of Integer, Double)
			' Nodes are visited in ascending id, so a node with no direction takes the bisector of
			' the widest gap among angles already assigned to lower ids only. If there are none
			' yet, BiggestAngularGap returns 0.
			For Each nodeId In nodeIdsInRange
				Dim angle As Double
				If nodeAnglesClose.ContainsKey(nodeId) Then
					angle = nodeAnglesClose(nodeId)
				Else
					'the node may be attached by very small links so it has no direction, just punt on this one by considering the other angles in isolation.
					angle = BiggestAngularGap(nodeAnglesAll.Values.ToList)
				End If
				nodeAnglesAll(nodeId) = angle
			Next
			SpreadAngles(nodeAnglesAll)
			' Each angle becomes a screen-plane offset of length expansionRadius, which is
			' converted back to a world-space vector for storage.
			For Each nodeId In nodeIdsInRange
				Dim angle = nodeAnglesAll(nodeId)
				Dim delta As VectorDouble = New VectorDouble(expansionRadius * Math.Cos(angle), expansionRadius * Math.Sin(angle), 0)
				NodeDeltas(nodeId) = New VectorDouble(Project.DisplayInfo.UnProjectVector(delta.ToVector3))
			Next
			' Display caches are invalidated here only when a new fan-out was built; Clear already
			' handled the old one.
			InvalidateDisplay()
		End If
		Me.Model.DeformEnabled = False
	End Sub

	Public Sub InvalidateSearchIndex()
		' Dropping the arrays forces the next NodesWithinDistance call to rebuild the index.
		SearchKeys = Nothing
		SearchNodeIds = Nothing
		SearchCoords = Nothing
	End Sub

	''' <summary>
	''' Sorts node coordinates by their value along the axis of greatest extent, with node ids and
	''' coordinates permuted alongside the keys. Ties between spans favour X, then Y. With no nodes
	''' every span is negative infinity and X is chosen.
	''' </summary>
	Private Sub BuildSearchIndex()
		Dim numNodes = Model.NumNodes
		Dim coords(numNodes - 1) As VectorDouble
		Dim nodeIds(numNodes - 1) As Integer
		Dim minX = Double.MaxValue
		Dim minY = Double.MaxValue
		Dim minZ = Double.MaxValue
		Dim maxX = Double.MinValue
		Dim maxY = Double.MinValue
		Dim maxZ = Double.MinValue
		For i = 1 To numNodes
			Dim coord = Model.NodeCoordinatesDisplay(i)
			coords(i - 1) = coord
			nodeIds(i - 1) = i
			minX = Math.Min(minX, coord.X)
			maxX = Math.Max(maxX, coord.X)
			minY = Math.Min(minY, coord.Y)
			maxY = Math.Max(maxY, coord.Y)
			minZ = Math.Min(minZ, coord.Z)
			maxZ = Math.Max(maxZ, coord.Z)
		Next

		Dim spanX = maxX - minX
		Dim spanY = maxY - minY
		Dim spanZ = maxZ - minZ
		If spanX >= spanY AndAlso spanX >= spanZ Then
			SearchAxis = 0
		ElseIf spanY >= spanZ Then
			SearchAxis = 1
		Else
			SearchAxis = 2
		End If

		Dim keys(numNodes - 1) As Double
		For i = 0 To numNodes - 1
			keys(i) = AxisValue(coords(i), SearchAxis)
		Next

		Dim order(numNodes - 1) As Integer
		For i = 0 To numNodes - 1
			order(i) = i
		Next
		' Array.Sort reorders the index array together with the keys, so each sorted slot maps
		' back to its original node.
		Array.Sort(keys, order)

		Dim sortedCoords(numNodes - 1) As VectorDouble
		Dim sortedNodeIds(numNodes - 1) As Integer
		For i = 0 To numNodes - 1
			sortedCoords(i) = coords(order(i))
			sortedNodeIds(i) = nodeIds(order(i))
		Next

		SearchKeys = keys
		SearchCoords = sortedCoords
		SearchNodeIds = sortedNodeIds
		' Recording whether the coordinates were deformed lets NodesWithinDistance notice a switch
		' and rebuild.
		SearchIndexDeformed = Model.NodeCoordinatesDisplayAreDeformed
	End Sub

	Private Shared Function AxisValue(v As VectorDouble, axis As Integer) As Double
		Select Case axis
			Case 0
				Return v.X
			Case 1
				Return v.Y
			Case Else
				Return v.Z
		End Select
	End Function

	Private Function NodesWithinDistance(center As VectorDouble, distance As Double) As List(Of Integer)
		' The index is rebuilt when it is absent, when the node count has changed, or when the
		' deformed state of the display coordinates differs from the state it was built with.
		If SearchKeys Is Nothing OrElse SearchKeys.Length <> Model.NumNodes OrElse SearchIndexDeformed <> Model.NodeCoordinatesDisplayAreDeformed Then
			BuildSearchIndex()
		End If

		Dim result As New List(Of Integer)
		Dim centerKey = AxisValue(center, SearchAxis)
		'binary search for the first key >= centerKey - distance
		Dim lo = 0, hi = SearchKeys.Length
		Dim lowerBound = centerKey - distance
		While lo < hi
			Dim mid = lo + (hi - lo) \ 2
			If SearchKeys(mid) <= lowerBound Then
				lo = mid + 1
			Else
				hi = mid
			End If
		End While

		Dim upperBound = centerKey + distance
		' Example: keys 0, 1, 2, 3 with centre key 1.5 and distance 1 give lowerBound 0.5 and
		' upperBound 2.5, so only slots 1 and 2 get the full distance check.
		For i = lo To SearchKeys.Length - 1
			If SearchKeys(i) >= upperBound Then
				Exit For
			End If
			If SearchCoords(i).Minus(center).Magnitude < distance Then
				result.Add(SearchNodeIds(i))
			End If
		Next
		' Sorting by id makes the result order independent of the index's axis order; FindCluster
		' assigns its fallback angles in this order.
		result.Sort()
		Return result
	End Function

	''' <summary>Finds the angle that bisects the widest empty sector given the angles already used</summary>
	''' <returns>The angle that bisects the widest empty sector, in radians</returns>
	Private Shared Function BiggestAngularGap(angles As List(Of Double)) As Double
		If angles Is Nothing OrElse angles.Count = 0 Then
			Return 0
		End If

		' Angles are first brought into [0, 2π) so that the sorted order runs round the circle
		' once.
		Dim sorted As New List(Of Double)(angles.Count)
		For Each a In angles
			Dim normalized = a Mod (2 * Math.PI)
			If normalized < 0 Then
				normalized += 2 * Math.PI
			End If
			sorted.Add(normalized)
		Next
		sorted.Sort()

		Dim biggestGap As Double = -1
		Dim biggestGapStart As Double = 0
		For i = 0 To sorted.Count - 1
			Dim startAngle = sorted(i)
			Dim endAngle As Double
			If i < sorted.Count - 1 Then
				endAngle = sorted(i + 1)
			Else
				' The last gap wraps round to the first angle plus 2π. Example: angles 0 and π/2
				' give gaps of π/2 and 3π/2, so the result is π/2 + 3π/4 = 5π/4. A single angle
				' gives the opposite direction, and the first of several equal gaps wins.
				endAngle = sorted(0) + 2 * Math.PI
			End If
			Dim gap = endAngle - startAngle
			If gap > biggestGap Then
				biggestGap = gap
				biggestGapStart = startAngle
			End If
		Next

		Return (biggestGapStart + biggestGap / 2) Mod (2 * Math.PI)
	End Function

	''' <summary>Given a list of angles for each node, this spreads them out to be as even as possible</summary>
	''' <param name="angles">The angles input angle of each node and output angle. This should contain all nodes which should be considered for the spread. Passed by ref to save memory.</param>
	Private Shared Sub SpreadAngles(angles As Dictionary(Of Integer, Double))
		' Fewer than two angles have nothing to spread against, so the dictionary is left
		' unchanged.
		Dim n = angles.Count
		If n < 2 Then
			Return
		End If

		Dim nodeIds(n - 1) As Integer
		Dim sortedAngles(n - 1) As Double
		Dim idx = 0
		For Each kvp In angles
			Dim a = kvp.Value Mod (2 * Math.PI) 'make all angles positive
			If a < 0 Then
				a += 2 * Math.PI
			End If
			nodeIds(idx) = kvp.Key
			sortedAngles(idx) = a
			idx += 1
		Next
		' Sorting the angles with their node ids alongside keeps each id paired with its angle
		' while neighbours are found by position round the circle.
		Array.Sort(sortedAngles, nodeIds)

		Dim newAngles(n - 1) As Double
		For step_ = 1 To 2 'two relaxation steps nudges toward even spacing when there are more than two nodes
			' Every angle moves halfway toward the midpoint of its two neighbours, read from the
			' previous pass because results go into newAngles. Neighbours across the 0/2π seam are
			' shifted by 2π. Example: 0, 0.2 and 0.4 become about −1.421, 0.2 and 1.821 after the
			' first pass.
			For i = 0 To n - 1
				Dim prev = If(i = 0, sortedAngles(n - 1) - 2 * Math.PI, sortedAngles(i - 1))
				Dim nxt = If(i = n - 1, sortedAngles(0) + 2 * Math.PI, sortedAngles(i + 1))
				Dim targetAngle = (prev + nxt) / 2
				newAngles(i) = sortedAngles(i) + 0.5 * (targetAngle - sortedAngles(i))
			Next
			Array.Copy(newAngles, sortedAngles, n)
		Next

		' Results are wrapped back into [0, 2π) and written into the caller's dictionary by node
		' id.
		For i = 0 To n - 1
			Dim a = sortedAngles(i) Mod (2 * Math.PI)
			If a < 0 Then
				a += 2 * Math.PI
			End If
			angles(nodeIds(i)) = a
		Next
	End Sub

	Public Sub Clear()
		' Display caches are invalidated only when a fan-out existed, so clearing an empty
		' expander triggers no rebuild.
		If Has() Then
			InvalidateDisplay()
		End If
		NodeDeltas.Clear()
	End Sub

	Public Function Has() As Boolean
		Return NodeDeltas.Count > 0
	End Function

	''' <summary>
	''' Nodes outside the fan-out get the default VectorDouble value, so callers can ask for any
	''' node id.
	''' </summary>
	Public Function Delta(nodeId As Integer) As VectorDouble
		Dim result As VectorDouble
		Dim stored As VectorDouble
		If NodeDeltas.TryGetValue(nodeId, stored) Then
			result = stored
		End If
		Return result
	End Function

	Private Sub InvalidateDisplay()
		' Deformed coordinates, the bounding box and mesh geometry are all marked stale, so the
		' next draw reflects the added or removed offsets.
		Model.InvalidateDeformedCoordinates()
		Project.InvalidateBoundingBox()
		SlimDXCommon.InvalidateMeshGeometry()
	End Sub

	''' <summary>
	''' Compares the pointer's pixel distance from the picked node's projection with the stored exit
	''' radius times the current zoom; depth is zeroed so only screen position counts. At the zoom
	''' FindCluster used, this is 1.5 times the fan-out radius, for example 22.5 × 2 = 45 for a
	''' radius of 30.
	''' </summary>
	Public Function MouseOut(x As Integer, y As Integer, displayInfo As ViewSettings) As Boolean
		Dim screenDistance As SlimDX.Vector3 = displayInfo.ProjectPoint(Me.InitialNodePosition.ToVector3)
		screenDistance.Z = 0
		Dim initialMouseScreenDistance = New SlimDX.Vector3(x, y, 0) - screenDistance
		Return initialMouseScreenDistance.Length > Me.MouseOutRadiusWorld * displayInfo.ZoomFactor
	End Function

	''' <summary>
	''' Sorted index arrays filled by BuildSearchIndex: keys along SearchAxis, with the matching
	''' coordinates and node ids in the same slot.
	''' </summary>
	Private SearchKeys As Double()
	Private SearchCoords As VectorDouble()
	Private SearchNodeIds As Integer()
	Private SearchAxis As Integer
	Private SearchIndexDeformed As Boolean

End Class
