''' <summary>
''' Estimates a Reynolds-style number as the product of three values: the largest density ratio
''' among the model's components, the largest nodal velocity magnitude and the model's longest
''' dimension. The velocities come from a vector built with X, Y and Z velocity DOFs at every node,
''' and the model's MPCs are applied to it before it is read.
''' </summary>
Friend Class ReynoldsNumberCalculator
    Public Shared Function Estimate(ByVal model As ModelData) As Double
        ' Serves as a set of the distinct component ids in use; the stored zeros are never read.
        Dim densities As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)()
        For i As Integer = 1 To model.NumElements
            densities.Item(model.Element(i).ComponentId) = 0
        Next
        Dim maxDensity As Double = 0
        For Each key As Integer In densities.Keys
            Dim wrapper As MaterialWrapper = model.Components.MaterialWrapper(key)
            Dim density As Double = wrapper(MaterialProp.FirstDensity) / wrapper(MaterialProp.FirstFluid)
            ' Skips any component whose division gives NaN or infinity, such as one with a zero
            ' denominator.
            If Not CommonUtilities.IsNaNOrInfinity(density) Then
                maxDensity = Math.Max(maxDensity, density)
            End If
        Next
        Dim dofknower As GeneralDofKnower = New GeneralDofKnower(model.NumNodes)
        For i As Integer = 1 To model.NumNodes
            dofknower.AddElementToDofOrdering(1, New PointLoad.PointLoadType() {PointLoad.PointLoadType.VelX, PointLoad.PointLoadType.VelY, PointLoad.PointLoadType.VelZ}, New Integer() {0, i})
        Next
        Dim vector As LoadableVector = New LoadableVector(dofknower, False, False)
        vector.ApplyMpcs(model.ApplyMpcs().MpcsForSolver(), False)
        Dim maxFlow As Double = 0
        For j As Integer = 1 To model.NumNodes
            ' Z velocity is included, so (3, 4, 12) counts as 13.
            Dim flowPerNode As VectorDouble = New VectorDouble(vector.Vector.Value(j, PointLoad.PointLoadType.VelX), vector.Vector.Value(j, PointLoad.PointLoadType.VelY), vector.Vector.Value(j, PointLoad.PointLoadType.VelZ))
            maxFlow = Math.Max(maxFlow, flowPerNode.Magnitude())
        Next
        ' For example, a density ratio of 2, a flow of 13 and a longest dimension of 0.5 give 13.
        Return maxDensity * maxFlow * model.LongestDimension()
    End Function
End Class
