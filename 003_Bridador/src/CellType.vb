''' <summary>
''' Faces of an element named by what they are. A plane (2D) element's own surface is face 5;
''' its edges are faces 1 to 4, so the surface's corner count is the element's edge count.
''' </summary>
Friend Enum CellType
    planar = 5
End Enum
