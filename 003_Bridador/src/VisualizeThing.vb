''' <summary>
''' What a field value is shown on: nothing yet, the nodes or the elements.
''' </summary>
Friend Enum VisualizeThing
    None = 0
    Node = 1
    Element = 2
End Enum
