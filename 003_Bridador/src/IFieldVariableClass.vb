''' <summary>
''' One field variable: its id, its kind, its range, and a value for each mesh, element and local
''' node.
''' </summary>
Friend Interface IFieldVariableClass
  ReadOnly Property MaxAndMin As MaxAndMinClass
  ReadOnly Property FieldVariableId As FieldVariableType
  ReadOnly Property ThingType As SolutionVariableCollection.FieldVariableThingType
  Default ReadOnly Property Value(mesh As MeshClass, elemID As Integer, localNode As Integer) As Double
End Interface
