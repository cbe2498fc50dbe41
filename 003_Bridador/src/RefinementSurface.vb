''' <summary>
''' Describes a mesh refinement over a set of CAD surface sides and turns it into sized refine
''' points for the mesher. The surfaces and maximum element size come from the public constructor, a
''' copy, or a "refinesurface" XML element, and WriteLimlFile writes the same attribute layout back.
''' PointsForMesher lays a square grid with spacing MaxSize/1.6 over each triangle of the chosen
''' surfaces. It works in a per-triangle frame whose x axis runs along the longest side. Edits raise
''' the ViewChanges flags, and ManagerTreeNode and Render clear them, so the caller can poll whether
''' the tree or the graphics need redrawing.
''' </summary>
Friend Class RefinementSurface
	Implements IRefinement
	Public Shared ReadOnly DisplayName As String = "surface refinement"

	Public ReadOnly SurfaceIds() As ASurfaceId
	Public ReadOnly MaxSize As ValueWithUnit

	Public Sub New(surfaceIds As IList(Of ASurfaceId))
		Me.SurfaceIds = New List(Of ASurfaceId)(surfaceIds).ToArray
		MaxSize = New ValueWithUnit(QuantityType.First)
	End Sub
	''' <summary>
	''' Gives the copy its own surface array and its own MaxSize, so editing one refinement leaves
	''' the other unchanged.
	''' </summary>
	Private Sub New(source As RefinementSurface)
		ReDim SurfaceIds(source.SurfaceIds.Length - 1)
		Array.Copy(source.SurfaceIds, SurfaceIds, source.SurfaceIds.Length)
		MaxSize = source.MaxSize.DeepCopy
		_Suppressed = source._Suppressed
	End Sub
	Public Sub New(xpiter As System.Xml.XPath.XPathNodeIterator)
		MaxSize = New ValueWithUnit(QuantityType.First)
		MaxSize.FromLimlFileString(xpiter.Current.GetAttribute("maxsize", ""))

		Dim surfaceIds As New List(Of ASurfaceId)
		' Walks the "surface" children and then returns to the parent. The suppressed attribute
		' below belongs to the refinesurface element itself, so it must be read after
		' MoveToParent.
		If xpiter.Current.MoveToChild("surface", "") Then
			Do
				Dim surfacenum = ValInt(xpiter.Current.GetAttribute("surfaceid", ""))
				Dim isFront = Not WordToBool(xpiter.Current.GetAttribute("back", ""))
				surfaceIds.Add(New ASurfaceId(surfacenum, isFront))
			Loop Until Not xpiter.Current.MoveToNext("surface", "")
			xpiter.Current.MoveToParent()
		End If
		Me.SurfaceIds = surfaceIds.ToArray
		_Suppressed = WordToBool(xpiter.Current.GetAttribute("suppressed", ""))
		ViewChanges.LightGraphics = True
	End Sub

	Public Function DeepCopy() As IRefinement Implements IRefinement.DeepCopy
		Return New RefinementSurface(Me)
	End Function

	Public Function ManagerTreeNode(
	 geometry As GeometryCad,
	 meshParameters As MesherParameters,
	 afterChange As DelegateParameterlessSub) As System.Windows.Forms.TreeNode Implements IRefinement.ManagerTreeNode

		Dim treeNode = New ManagerCustomTreeNode(DisplayName, New MeshRefinementOperations(Me, geometry, meshParameters, afterChange), "")
		SelectionPropertyHelper.ShowSuppressState(treeNode, _Suppressed)
		ViewChanges.Manager = False
		Return treeNode
	End Function

	Public Function EditUI() As Boolean Implements IRefinement.EditUI
		Dim control = MaxSize.GetEditControlFormula()
		Dim result = CommonCode.CustomInputBox(
		 DisplayName, Nothing, NThings(SurfaceIds.Length, "surface"), Nothing, Nothing,
		 "Maximum element size", control, Nothing)
		' A Nothing result means the dialog was cancelled, and MaxSize is left untouched.
		If result Is Nothing Then Return False
		MaxSize.UpdateFromControl(control, False)
		ViewChanges.LightGraphics = True
		Return True
	End Function

	Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements IRefinement.WriteLimlFile
		Writer.WriteStartElement("refinesurface")
		' Suppressed and back are written only when true. This matches the constructor, which
		' reads their absence through WordToBool.
		If _Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
		Writer.WriteAttributeString("maxsize", "", MaxSize.ToString())
		For Each surface In SurfaceIds
			Writer.WriteStartElement("surface")
			Writer.WriteAttributeString("surfaceid", "", surface.SurfaceNumber)
			If Not surface.FrontFace Then Writer.WriteAttributeString("back", "", BoolToWord(True))
			Writer.WriteEndElement()
		Next
		Writer.WriteEndElement()
	End Sub

	Public Function PointsForMesher(triangulation As GeometryTriangulation) As List(Of RefinePoint) Implements IRefinement.PointsForMesher
		Dim result As New List(Of RefinePoint)
		If triangulation Is Nothing Then Throw New Exception("E038963")
		' A suppressed refinement, or one whose estimate is over the limit, returns an empty list
		' rather than throwing.
		If Not Suppressed Then
			Dim size = MaxSize.NativeValue
			Dim maxNumber = 5000000
			Dim est = EstimatedNumberOfElements(triangulation)
			If est > maxNumber Then
				MsgBox("Error in " & DisplayName & ". The estimated number of surface elements is " & est & " . It must be less than " & maxNumber & ".")
				Return result
			End If

			For Each surface In SurfaceIds
				For Each tri In triangulation.TrianglesInSurface(surface.SurfaceNumber)
					' With side = i, the side runs from vertex i to vertex i Mod 3 + 1. A and B
					' are the ends of the longest side and C is the opposite vertex. Because A to
					' B is the longest side, C projects between them in local x.
					Dim side = LongestSide(tri)
					Dim local As LittleMatrix = TriangleLocalAxes(tri, side)
					' The rotation's columns are orthonormal, so the transpose maps world points
					' to local coordinates. A and B share a local y and all three share a local z,
					' because x runs along AB and z is normal to the plane.
					Dim localA = local.TransposeTimes(tri((side - 1) Mod 3 + 1))
					Dim localB = local.TransposeTimes(tri((side) Mod 3 + 1))
					Dim localC = local.TransposeTimes(tri((side + 1) Mod 3 + 1))
					Dim localPoints As New List(Of VectorDouble)
					' Columns step along AB by size/1.6. At each x, the top edge is interpolated
					' along A to C before C's x and along C to B after it. For example, size 1.6
					' gives a step of 1, so AB from x = 0 to x = 3 gives columns 0, 1, 2 and 3.
					For x = localA.X To localB.X Step size / 1.6
						Dim y As Double
						If x < localC.X Then
							Dim a = (x - localA.X) / (localC.X - localA.X)
							y = localA.Y * (1 - a) + localC.Y * a
						Else
							Dim a = (x - localC.X) / (localB.X - localC.X)
							y = localC.Y * (1 - a) + localB.Y * a
						End If
						' C has positive local y because the y axis is built from the normal and
						' the AB direction, so rows grow upward from the AB side toward the A–C–B
						' edge.
						For y1 = localA.Y To y Step size / 1.6
							localPoints.Add(New VectorDouble(x, y1, localA.Z))
						Next
					Next

					For Each point In localPoints
						Dim absolute = New VectorDouble
						' Maps each local point back to world space with the same rotation, and
						' every point carries size as its target element size.
						local.TimesVector(point.X, point.Y, point.Z, absolute.X, absolute.Y, absolute.Z)
						result.Add(New RefinePoint(absolute, size))
					Next
				Next
			Next
		End If
		Return result
	End Function

	Public Function RequiresTriangulation() As Boolean Implements IRefinement.RequiresTriangulation
		'true in case meshing parameters have been changed 
		Return True
	End Function

	''' <summary>
	''' Returns the first vertex of the longest side. Ties keep the earlier side, and a degenerate
	''' triangle with all lengths zero returns 1.
	''' </summary>
	Private Function LongestSide(triangle As GeometryTriangulation.TriangulationTriangle) As Integer
		Dim length = 0.0
		Dim index = 1
		For i = 1 To 3
			Dim newlength = triangle((i - 1) Mod 3 + 1).DistanceFrom(triangle((i) Mod 3 + 1))
			If newlength > length Then
				length = newlength
				index = i
			End If
		Next
		Return index
	End Function

	''' <summary>
	''' The frame's x axis is the unit vector from the first vertex to the next one, and z is the
	''' unit normal of x with the direction to the third vertex. z cross x is already unit length
	''' because z and x are perpendicular unit vectors, which gives a right-handed orthonormal
	''' frame.
	''' </summary>
	Private Function TriangleLocalAxes(triangle As GeometryTriangulation.TriangulationTriangle, firstPoint As Integer) As LittleMatrix
		Dim xaxis = triangle((firstPoint) Mod 3 + 1).Minus(triangle((firstPoint - 1) Mod 3 + 1)).Normalized
		Dim yaxis = triangle((firstPoint + 1) Mod 3 + 1).Minus(triangle((firstPoint - 1) Mod 3 + 1))
		Dim zaxis = xaxis.Cross(yaxis).Normalized
		Dim xaxis2 = zaxis.Cross(xaxis)
		Dim local = New LittleMatrix(3, 3)
		local.ColumnVector(1) = xaxis
		local.ColumnVector(2) = xaxis2
		local.ColumnVector(3) = zaxis
		Return local
	End Function

	''' <summary>
	''' Divides the total area by the area of a right triangle with legs of the maximum size. For
	''' example, an area of 100 with size 1 estimates 200 elements. A zero size gives infinity, and
	''' any non-finite, negative or too-large result reports Integer.MaxValue.
	''' </summary>
	Private Function EstimatedNumberOfElements(triangulation As GeometryTriangulation) As Integer
		Dim size = MaxSize.NativeValue
		Dim sumArea = 0.0
		For Each surface In SurfaceIds
			For Each tri In triangulation.TrianglesInSurface(surface.SurfaceNumber)
				sumArea += tri.Area
			Next
		Next
		Dim result = sumArea / (size ^ 2 / 2)
		Return If(result >= Integer.MaxValue Or IsNaNOrInfinity(result) Or result < 0, Integer.MaxValue, CInt(result))
	End Function

#Region "Unit Dependent Methods"
	Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements IRefinement.ChangeUnits
		MaxSize.ChangeUnits(newSystem, convertValues)
		ViewChanges.LightGraphics = True
	End Sub

	Public Sub UpdateUnitSystem(system As UnitSystem) Implements IRefinement.UpdateUnitSystem
		MaxSize.UpdateUnitSystem(system)
	End Sub

	''' <summary>
	''' Holds the redraw flags that the caller polls through DoesItNeedToRefreshManager and
	''' DoesItNeedToRenderGraphics.
	''' </summary>
	Private ViewChanges As ViewInvalidation

	Private _Suppressed As Boolean
	Public Property Suppressed As Boolean Implements IRefinement.Suppressed
		Get
			Return _Suppressed
		End Get
		Set(value As Boolean)
			' The flags are raised only when the value actually changes, so setting the same value
			' again causes no redraw.
			If value <> _Suppressed Then
				ViewChanges.Manager = True
				ViewChanges.LightGraphics = True
			End If
			_Suppressed = value
		End Set
	End Property

	Public Function DoesItNeedToRefreshManager() As Boolean Implements IRefinement.DoesItNeedToRefreshManager
		Return ViewChanges.Manager
	End Function
	Public Function DoesItNeedToRenderGraphics() As Boolean Implements IRefinement.DoesItNeedToRenderGraphics
		Return ViewChanges.LightGraphics
	End Function

	Public Sub Render(geometry As GeometryCad, ByRef Display As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, offset As VectorDouble) Implements IRefinement.Render
		' Draws nothing and only clears the graphics flag, which marks the request as handled.
		ViewChanges.LightGraphics = False
	End Sub

#End Region

#Region "Activate items from manager help"
	Public Sub Activate(geometry As GeometryCad) Implements IRefinement.Activate
		' Clears the existing selection before selecting each stored surface side, so exactly this
		' refinement's surfaces end up selected.
		geometry.DeselectAll()
		For Each surface In SurfaceIds
			geometry(surface) = True
		Next
	End Sub
#End Region

End Class
