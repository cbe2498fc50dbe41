''' <summary>
''' Computes the mass-weighted mean position of a set of 3D elements plus any point masses on nodes,
''' in either original or deformed geometry. The constructor sums mass times position per element,
''' using the shell centre of mass for flat elements and the shared Centroid function for the
''' others. It then adds point masses at the requested nodes and divides by the total mass. Results
''' and counts are exposed through read-only fields. On failure Value stays Nothing and ErrorMessage
''' gives the reason.
''' </summary>
Friend Class CenterOfMass
   Public ReadOnly NumberOfElements As Integer
   Public ReadOnly NumberOfZeroMassElements As Integer
   Public ReadOnly NumberOfPointMasses As Integer
   Public ReadOnly ErrorMessage As String = ""
   Public ReadOnly Value As VectorDouble?   'Nothing on error.
   Public Sub New(ByVal model As ModelData, ByVal elements As IList(Of Integer), ByVal nodesForPointMass As IEnumerable(Of Integer),
                  ByVal deformed As Boolean, ByVal bgw As SlowThreadBgw)

      ' Returns before any counting, so every count stays zero and Value stays Nothing.
      If model.Is2D OrElse model.IsAxisymmetric Then
         ErrorMessage = "2D and axisymmetric analysis types are not supported."
         Return
      End If
      ' Contributions from elements.
      Dim nm As VectorDouble
      ' nm and totalMass start at zero and accumulate the first moment and the total mass; masses
      ' 2 at x=0 and 1 at x=3 give nm.X=3 and totalMass=3, so Value.X=1.
      Dim totalMass As Double
      NumberOfZeroMassElements = 0
      NumberOfElements = elements.Count
      ' Poses are fetched once and then indexed by element id for every element in the loop.
      Dim poses As List(Of ElementPose) = model.ElementPoses()
      Dim position As Integer = 0
      For Each elemNum In elements
         position += 1
         ' Reports the fraction of elements processed so far; the 3rd of 12 elements reports 0.25.
         bgw.ReportProgress(position / NumberOfElements)
         Try
            Dim mass As Double = model.ElementMass(elemNum, poses(elemNum))
            ' Zero-mass elements are still counted in totalMass and positioned, but they add
            ' nothing to nm.
            If mass = 0 Then
               NumberOfZeroMassElements += 1
            End If
            totalMass += mass
            Dim currentElement = model.Element(elemNum)
            Dim cc = model.DeformedElementCoordinates(currentElement, deformed, poses(elemNum))
            Dim cog As VectorDouble
            ' Flat elements take the shell's centre of mass, and all other elements use Centroid;
            ' both receive the same pose and coordinates.
            If currentElement.IsFlat Then
               Using shell = CurvedShell.Create(currentElement, poses(elemNum), cc)
                  cog = shell.CenterOfMass
               End Using
            Else
               cog = Centroid(model, currentElement, deformed, poses(elemNum), cc)
            End If
            nm = nm.Plus(cog.Times(mass))
         Catch ex As SolverException
            ' A SolverException from any element abandons the whole computation, leaving Value
            ' Nothing and the counts as far as they got; other exceptions are not caught here.
            ErrorMessage = ex.Message
            Return
         End Try
      Next

      ' Contributions from point masses.
      NumberOfPointMasses = 0
      ' Point masses are only examined when the first value returned by GetFirst is positive.
      If CommonCode.GetFirst(nodesForPointMass) > 0 Then
         ' Repeated node ids collapse to one entry, so the loop below only tests membership.
         Dim nodesSet As New Dictionary(Of Integer, Integer)   'used as a set.
         For Each nodeId In nodesForPointMass
            nodesSet(nodeId) = nodeId
         Next
         ' Only unsuppressed mass items with a node-type named selection are used; a node in
         ' several such selections contributes once per item, so NumberOfPointMasses counts
         ' node-item pairs.
         For Each mass In (From m In model.SelectionProperties.UnsuppressedItems(Of spMass) Where m.GetNamedSelection IsNot Nothing AndAlso m.GetNamedSelection.MatchesType(SelectionType.Nodes))
            Dim massPerNode = mass.MassPerNode
            For Each nodeId As Integer In mass.GetNamedSelection
               If nodesSet.ContainsKey(nodeId) Then
                  Dim coords As VectorDouble
                  If deformed Then
                     coords = model.DeformedPositions(nodeId)
                  Else
                     coords = model.Mesh.Coordinates(nodeId)
                  End If
                  nm = nm.Plus(coords.Times(massPerNode))
                  totalMass += massPerNode
                  NumberOfPointMasses += 1
               End If
            Next
         Next
      End If

      ' Guards the division below; it is reached when all contributing masses are zero, or when
      ' there are no elements and no matching point masses.
      If totalMass = 0 Then
         ErrorMessage = "Mass is zero."
         Return
      End If
      Value = nm.Times(1 / totalMass)
   End Sub
   Public Shared Function Centroid(ByVal model As ModelData, ByVal thisElement As ElementWrapper, ByVal deformed As Boolean,
                                    Optional ByVal pose As ElementPose = Nothing, Optional ByVal nodeCoordinates() As VectorDouble = Nothing) As VectorDouble
      ' The caller may pass pose and nodeCoordinates to avoid recomputing them, as the constructor
      ' does; otherwise both are derived from the model.
      If pose Is Nothing Then
         pose = model.ElementPoses()(thisElement.ElemId)
      End If
      If nodeCoordinates Is Nothing Then
         nodeCoordinates = model.DeformedElementCoordinates(thisElement, deformed, pose)
      End If
      Dim result As VectorDouble
      If thisElement.IsVolume Then
         Dim integrand As IIntegrandMatrix = New IntegrandCentroid(thisElement, nodeCoordinates)
         ' The integrated first column is divided by the element volume, so it acts as the
         ' integral of position and the quotient is the mean position.
         result = thisElement.IntegrateMatrix(integrand, False, nodeCoordinates).ColumnVector(1)

         Dim elementVolume As Double = model.ElementVolume(thisElement.ElemId, pose, deformed)
         result = result.Times(1 / elementVolume)
      ElseIf thisElement.IsLine Then
         ' Each coordinate is integrated along the element's first face and then divided by the
         ' length; a straight edge from (0,0,0) to (2,0,0) gives an X integral of 2 and a length
         ' of 2, so X=1.
         result.X = ElementMatrices.EdgeIntegral(thisElement.Face(1), ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar,
                                    Function(faceNode As Integer) As Double
                                       Return nodeCoordinates(faceNode).X
                                    End Function,
                                    Nothing, Nothing, False, nodeCoordinates)(1, 1)
         result.Y = ElementMatrices.EdgeIntegral(thisElement.Face(1), ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar,
                                    Function(faceNode As Integer) As Double
                                       Return nodeCoordinates(faceNode).Y
                                    End Function,
                                    Nothing, Nothing, False, nodeCoordinates)(1, 1)
         result.Z = ElementMatrices.EdgeIntegral(thisElement.Face(1), ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar,
                                    Function(faceNode As Integer) As Double
                                       Return nodeCoordinates(faceNode).Z
                                    End Function,
                                    Nothing, Nothing, False, nodeCoordinates)(1, 1)
         Dim length As Double = thisElement.Length(nodeCoordinates)

         result = result.Times(1 / length)
      ElseIf thisElement.IsFlat Then
         Using shell = CurvedShell.Create(thisElement, pose, nodeCoordinates)
            result = shell.Centroid
         End Using
      End If
      ' Elements that are not volume, line or flat return the default vector.
      Return result
   End Function
End Class
