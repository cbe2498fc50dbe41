''' <summary>
''' Nodes, Faces and Elements are separate bits, so Or-ing them gives 3, 5, 6 or 7, and None is 0.
''' </summary>
<Flags()> Public Enum SelectionType
    None = 0
    Nodes = 1
    Faces = 2
    Elements = 4

End Enum
