' Anything stored in a k-d tree exposes settable coordinates.
Imports SlimDX

Friend Interface IKDTreePoint
  Property Coordinates As VectorDouble
End Interface
