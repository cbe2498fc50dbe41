''' <summary>
''' Caches drawing data derived from a ModelData: elements with geometry errors, element poses with
''' their orientation and offset conflicts, the largest offset, model-edge vertex buffers and
''' rotatable-load vertex buffers. Each cache has a validity flag that an Invalidate method clears,
''' and the cache is rebuilt on its next read. BadElemIds reads Poses, so it rebuilds the poses
''' first if needed. NullDisplayDataInvalidator implements the same invalidation interface with
''' methods that have no effect.
''' </summary>
Class NullDisplayDataInvalidator
  Implements IDisplayDataInvalidator
  Public Sub InvalidateBadElemIds() Implements IDisplayDataInvalidator.InvalidateBadElemIds

  End Sub
  Public Sub InvalidatePoses() Implements IDisplayDataInvalidator.InvalidatePoses

  End Sub
  Public Sub InvalidateRotatableLoads() Implements IDisplayDataInvalidator.InvalidateRotatableLoads

  End Sub
End Class

''' <summary>
''' Stores data which relates to the elements, depends on the geometry, and is used for drawing.
''' </summary>
Class DisplayData
  Implements IDisplayDataInvalidator
  Implements IDisposable

  ''' <summary>
  ''' The model that every cache is derived from, set only by the constructor.
  ''' </summary>
  Dim DataModel As ModelData

  Sub New(ByVal model As ModelData)
    Me.DataModel = model
  End Sub

  Private _BadElemIds As List(Of Integer)
  Private BadElemIdsValid As Boolean
  Public Sub InvalidateBadElemIds() Implements IDisplayDataInvalidator.InvalidateBadElemIds
    BadElemIdsValid = False
  End Sub
  ''' <summary>
  ''' Lists the element ids from 1 to NumElements whose pose fails DataModel.GeometryError. It
  ''' depends on the poses but has its own flag, so InvalidatePoses alone leaves this list as it is.
  ''' </summary>
  Public Function BadElemIds() As List(Of Integer)
    If Not BadElemIdsValid Then
      BadElemIdsValid = True
      _BadElemIds = New List(Of Integer)
      ' Each GraphicsTimer BeginSection is paired with an EndSection, and sections are timed only
      ' when a timer exists.
      If GraphicsTimer IsNot Nothing Then GraphicsTimer.BeginSection("BadElemIds Poses")
      Dim elemPoses As List(Of ElementPose) = Me.Poses()
      If GraphicsTimer IsNot Nothing Then GraphicsTimer.EndSection()
      If GraphicsTimer IsNot Nothing Then GraphicsTimer.BeginSection("BadElemIds elem loop")
      For elemId As Integer = 1 To DataModel.NumElements
        If DataModel.GeometryError(elemId, elemPoses(elemId)) Then
          _BadElemIds.Add(elemId)
        End If
      Next elemId
      If GraphicsTimer IsNot Nothing Then GraphicsTimer.EndSection()
    End If
    Return _BadElemIds
  End Function

  Private _Poses As List(Of ElementPose)
  ''' <summary>
  ''' ElementPoses fills these lists during a rebuild. They back ElementOrientationConflict and
  ''' OffsetConflict.
  ''' </summary>
  Private _ElementOrientationConflicts As List(Of spElementOrientation)
  Private _OffsetConflicts As List(Of spElementOffset)
  Private PosesValid As Boolean
  ''' <summary>
  ''' The largest of twice the absolute Z offset of flat elements and the magnitudes of pose entries
  ''' 1 and 2. Example: a flat element with OffsetUVW.Z = -0.3 and entry magnitudes 0.1 and 0.5
  ''' gives 0.6.
  ''' </summary>
  Private MaxOffset As Double = 0
  Public Sub InvalidatePoses() Implements IDisplayDataInvalidator.InvalidatePoses
    PosesValid = False
  End Sub

  Private Sub RebuildPoses()
    If Not PosesValid Then
      If GraphicsTimer IsNot Nothing Then GraphicsTimer.BeginSection("DisplayData.RebuildPoses")
      ' The flag is set first. Fresh conflict lists are passed so ElementPoses fills them
      ' alongside the poses, replacing earlier conflicts.
      PosesValid = True
      _ElementOrientationConflicts = New List(Of spElementOrientation)
      _OffsetConflicts = New List(Of spElementOffset)
      _Poses = DataModel.ElementPoses(_ElementOrientationConflicts, _OffsetConflicts)

      If GraphicsTimer IsNot Nothing Then GraphicsTimer.BeginSection("Max offset")
      MaxOffset = 0
      ' The pose list is read at indices 1 to NumElements, matching element ids.
      For Eid As Integer = 1 To DataModel.NumElements
        Dim elem As ElementImplementation = DataModel.Mesh.Element(Eid)
        Dim elemPose As ElementPose = _Poses(Eid)

        If ElementWrapper.IsFlat(elem.Shape) Then
          MaxOffset = Math.Max(MaxOffset, Math.Abs(elemPose.OffsetUVW.Z * 2.0))
          MaxOffset = Math.Max(MaxOffset, Math.Abs(elemPose.OffsetUVW.Z * 2.0))
        End If

        MaxOffset = Math.Max(MaxOffset, elemPose(1).Magnitude())
        MaxOffset = Math.Max(MaxOffset, elemPose(2).Magnitude())

      Next
      If GraphicsTimer IsNot Nothing Then GraphicsTimer.EndSection()

      If GraphicsTimer IsNot Nothing Then GraphicsTimer.EndSection()
    End If
  End Sub

  ''' <summary>
  ''' Every pose reader calls RebuildPoses first, so the results reflect the latest InvalidatePoses.
  ''' </summary>
  Public Function Pose(ByVal elemId As Integer) As ElementPose
    RebuildPoses()
    Return _Poses(elemId)
  End Function
  Public Function Poses() As List(Of ElementPose)
    RebuildPoses()
    Return _Poses
  End Function

  Public Function MaximumOffset() As Double
    RebuildPoses()
    Return MaxOffset
  End Function

  Public Function ElementOrientationConflict(ByVal orientation As spElementOrientation) As Boolean
    RebuildPoses()
    Return _ElementOrientationConflicts.Contains(orientation)
  End Function
  Public Function OffsetConflict(ByVal offset As spElementOffset) As Boolean
    RebuildPoses()
    Return _OffsetConflicts.Contains(offset)
  End Function

  Private _ModelEdges As ModelEdgeNodes = Nothing
  Private ModelEdgesValid As Boolean
  ''' <summary>
  ''' Not part of IDisplayDataInvalidator, so only callers holding a DisplayData can clear this
  ''' cache.
  ''' </summary>
  Public Sub InvalidateModelEdges()
    ModelEdgesValid = False
  End Sub
  ''' <summary>
  ''' Only the edge-node set is cached. A new vertex buffer is made on every call, and this class
  ''' neither keeps nor disposes it.
  ''' </summary>
  Public Function ModelEdgesVertexBuffer(ByRef display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal lineColor As Integer) As VertexBufferWrapper
    If Not ModelEdgesValid Then
      ModelEdgesValid = True
      _ModelEdges = New ModelEdgeNodes(DataModel)
    End If
    Return _ModelEdges.MakeVertexBuffer(DataModel, display, slimDXDevice, lineColor)
  End Function
  ''' <summary>
  ''' Returns Nothing until edges have been built since the last invalidation.
  ''' </summary>
  Public Function ModelEdgesCount() As Integer?
    If ModelEdgesValid Then Return _ModelEdges.Count Else Return Nothing
  End Function

  Private _RotatableLoadsVertexBuffers As List(Of VertexBufferWrapper)
  Private RotatableLoadsValid As Boolean
  Public Sub InvalidateRotatableLoads() Implements IDisplayDataInvalidator.InvalidateRotatableLoads
    RotatableLoadsValid = False
  End Sub
  ''' <summary>
  ''' The cached list ignores later changes to Display, loadsActive or time until invalidated. A
  ''' rebuild disposes the previous buffers first. With initial conditions active, their selection
  ''' properties are used with loads forced active and no time.
  ''' </summary>
  Public Function RotatableLoadsVertexBuffers(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal loadsActive As Boolean, Optional ByVal time As Double = NoValue) As List(Of VertexBufferWrapper)
    If Not RotatableLoadsValid Then
      DisposeRotatableLoads()
      RotatableLoadsValid = True
      If DataModel.InitialConditionsActive Then
        _RotatableLoadsVertexBuffers = DataModel.InitialConditions.SelectionProperties.RotatableVertexBuffers(Display, DataModel, slimDXDevice, True, NoValue) ' InitialConditions are always active
      Else
        _RotatableLoadsVertexBuffers = DataModel.SelectionProperties.RotatableVertexBuffers(Display, DataModel, slimDXDevice, loadsActive, time)
      End If
    End If
    Return _RotatableLoadsVertexBuffers
  End Function

  ''' <summary>
  ''' Disposing also clears the flag, so the next RotatableLoadsVertexBuffers call rebuilds the
  ''' buffers.
  ''' </summary>
  Public Sub DisposeRotatableLoads()
    If _RotatableLoadsVertexBuffers IsNot Nothing Then
      For Each b In _RotatableLoadsVertexBuffers
        b.Dispose()
      Next
    End If
    InvalidateRotatableLoads()
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Only the rotatable-load buffers are released here. After the first call, disposedValue stops
    ' any repeat.
    If Not Me.disposedValue Then
      DisposeRotatableLoads()
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
