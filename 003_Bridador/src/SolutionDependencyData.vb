''' <summary>
''' Collects, once at construction, the temperature-related solution inputs for a model. These are
''' the element poses, a nodal temperature vector, and, for models without time, each node's
''' temperature difference. The temperature vector is built by applying the MPCs that unsuppressed
''' temperature and node-temperature properties add to one combiner, after cyclic symmetry is
''' initialised. The same Poses list is handed to every property call.
''' </summary>
Friend Class SolutionDependencyData
    Public ReadOnly Poses As List(Of ElementPose)
    Public ReadOnly NodeTemperatures As GlobalVector
    Public ReadOnly TemperatureDiffs() As Double

    Public Sub New(ByVal model As ModelData)
        Poses = model.ElementPoses(Nothing, Nothing)

        Dim vector As New LoadableVector(New GeneralDofKnower(model.NumNodes, PointLoad.PointLoadType.Temperature), model.IsAxisymmetric, False)
        model.CyclicSymmetryInitialiseForSolver()
        Dim combiner As New MpcCombiner
        For Each spTemp As ISelectionProperty In model.SelectionProperties.UnsuppressedItems(Of spTemperature)
            spTemp.ApplyMpcs(model, combiner, Poses)
        Next
        For Each spNodeTemp As ISelectionProperty In model.SelectionProperties.UnsuppressedItems(Of spNodeTemperature)
            spNodeTemp.ApplyMpcs(model, combiner, Poses)
        Next
        Dim mpcs = combiner.MpcsForSolver
        vector.ApplyMpcs(mpcs, True)
        NodeTemperatures = vector.Vector

        ' The upper bound NumNodes gives NumNodes+1 slots, so node ids index directly (4 nodes
        ' give indices 0 to 4, with 0 unused). For models with time, the entries stay zero.
        ReDim TemperatureDiffs(model.NumNodes)
        If Not model.HasTime Then
            Dim thermalStrainLoad As New LoadableThermalStrain(model.NumNodes)
            For Each prop As ISelectionProperty In model.SelectionProperties.UnsuppressedItems
                If TypeOf (prop) Is spThermalStress Or TypeOf (prop) Is spTemperature Or TypeOf (prop) Is spNodeTemperature Then
                    prop.ApplyLoads(model, thermalStrainLoad, Nothing, Nothing, Poses)
                End If
            Next
            For i = 1 To model.NumNodes
                TemperatureDiffs(i) = thermalStrainLoad.TemperatureDifference(i)
            Next
        End If
    End Sub
End Class
