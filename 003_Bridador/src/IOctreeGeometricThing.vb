' Lets an octree test whether an object touches, or lies fully within, a node of given center and
' width.
Imports SlimDX

Friend Interface IOctreeGeometricThing

  Function ExistsInNode(center As Vector3, width As Single) As Boolean
  Function FullyWithinNode(center As Vector3, width As Single) As Boolean

End Interface
