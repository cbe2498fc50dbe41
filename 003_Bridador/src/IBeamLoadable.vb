''' <summary>
''' Implementers adjust per-element load arrays, keyed by integer, for a model at an optional time.
''' </summary>
Friend Interface IBeamLoadable

  Sub BeamLoadCorrection(model As ModelData,
                     time As Double?, poses As List(Of ElementPose),
        elementLoads As Dictionary(Of Integer, Double()))

End Interface
