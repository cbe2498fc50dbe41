''' <summary>
''' ElementWrapper: integration-point tables, parent node coordinates and shape functions.
''' </summary>
Partial Friend Class ElementWrapper

#Region "Number of Gaussian points"
    ''' <summary>
    ''' Weights are given in each shape's parent domain, so for the standard rules the weights sum
    ''' to the parent size. That size is 1/2 for the triangle, 1 for the unit square, 1/6 for the
    ''' tetrahedron, 4/3 for the pyramid, 1 for the wedge and 8 for the brick. Pass the same reduced
    ''' and extended flags here as to GP_R, GP_S, GP_T and NumberOfGaussianPoints. A point number
    ''' outside the rule matches no case and returns 0.0.
    ''' </summary>
    Public Function GaussWeight(ByRef Gaussint As Integer, Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Double
        ' The five locals are used only by the PYR13 and HEX20 branches, which build each weight
        ' as a product of one-dimensional weights; every other branch returns a literal. A shape
        ' with no case here, such as LINE2 or LINE3, skips every branch, and the function then
        ' ends with the Double default 0.0. That is the same result as an out-of-range point
        ' number, so a zero weight does not tell the two cases apart.
        Dim c1, c2, c3, a1, a2 As Double
        Select Case Shape
            Case ShapeType.TRI3
                ' TRI3 looks only at extended. Passing reduced:=True gives the same one-point rule
                ' as the default. In the one-point branch Gaussint is never read, so any number
                ' passed there returns 1/2, the whole area of the parent triangle.
                If extended Then
                    Select Case Gaussint
                        ' This is the 4-point triangle rule with one negative weight: -27/96 + 3 x
                        ' 25/96 = 48/96 = 1/2. TRI6 uses this same rule when reduced.
                        Case 1 : Return -27.0 / 48.0 / 2.0
                        ' Points 2 to 4 share one weight because GP_R and GP_S place them at (1/5,
                        ' 3/5), (1/5, 1/5) and (3/5, 1/5). With the implied third coordinate 1 - R
                        ' - S, each is a permutation of the barycentric triple 3/5, 1/5, 1/5; for
                        ' example, 1 - 1/5 - 3/5 = 1/5 for point 2.
                        Case 2 : Return 25.0 / 48.0 / 2.0
                        Case 3 : Return 25.0 / 48.0 / 2.0
                        Case 4 : Return 25.0 / 48.0 / 2.0
                        Case Else
                    End Select
                Else
                    Return 1 / 2.0
                End If
            Case ShapeType.TRI6
                ' TRI6 looks only at reduced, the opposite flag from TRI3, so a caller passing
                ' extended:=True for a TRI6 still gets the seven-point rule. The reduced branch
                ' repeats the TRI3 extended table entry for entry, and GP_R and GP_S repeat the
                ' same coordinates, so both shapes share one four-point rule. An edit to one copy
                ' must be made to the other.
                If reduced Then
                    Select Case Gaussint
                        Case 1 : Return -27.0 / 48.0 / 2.0
                        Case 2 : Return 25.0 / 48.0 / 2.0
                        Case 3 : Return 25.0 / 48.0 / 2.0
                        Case 4 : Return 25.0 / 48.0 / 2.0
                        Case Else
                    End Select
                Else
                    Select Case Gaussint
                        ' Seven-point rule. It sums to 0.1125 + 3 x 0.0662 + 3 x 0.0630, which is
                        ' about 0.5.
                        Case 1 : Return 9.0 / 80.0
                        ' Points 2 to 4 carry 0.0662 and points 5 to 7 carry 0.0630. The split
                        ' follows the two groups in GP_R and GP_S: points 2 to 4 have barycentric
                        ' coordinates built from 0.4701 and 0.0597, and points 5 to 7 from 0.1013
                        ' and 0.7974. A weight moved to another point number would attach it to
                        ' the wrong group.
                        Case 2 : Return 0.0661970764
                        Case 3 : Return 0.0661970764
                        Case 4 : Return 0.0661970764
                        Case 5 : Return 0.0629695903
                        Case 6 : Return 0.0629695903
                        Case 7 : Return 0.0629695903
                    End Select
                End If
            Case ShapeType.QUAD4
                ' QUAD4 ignores extended. In the full rule each of the four points gets 1/4
                ' whatever number is passed, so both branches sum to 1, the area of the [0,1]
                ' square.
                If reduced Then
                    ' One point at the centre of the unit square, carrying the whole area of 1.
                    Return 1
                Else
                    Return 1 / 4.0
                End If
            Case ShapeType.QUAD8
                ' Reduced QUAD8 uses the same 2x2 layout as full QUAD4, with 1/4 per point and no
                ' check on the point number. NumberOfGaussianPoints returns 4 for this case, so
                ' the caller's count, not this method, limits the points to four.
                If reduced Then
                    Return 1.0 / 4.0
                Else
                    Select Case Gaussint
                        ' 3x3 product rule on [0,1]^2. The 1D weights are 5/18 and 8/18, giving
                        ' 25/324 at corners, 40/324 at edge points and 64/324 at the centre.
                        ' Together these sum to 324/324 = 1.
                        Case 1 : Return 0.07716049382716049
                        ' In the 3x3 table, points 1, 3, 7 and 9 are the corners of the grid
                        ' (0.0772), points 2, 4, 6 and 8 are edge points (0.1235), and point 5 is
                        ' the centre (0.1975). This matches GP_R and GP_S, where R changes fastest
                        ' and point 5 is (1/2, 1/2), so the centre takes both centre factors.
                        Case 2 : Return 0.12345679012345678
                        Case 3 : Return 0.07716049382716049
                        Case 4 : Return 0.12345679012345678
                        Case 5 : Return 0.19753086419753085
                        Case 6 : Return 0.12345679012345678
                        Case 7 : Return 0.07716049382716049
                        Case 8 : Return 0.12345679012345678
                        Case 9 : Return 0.07716049382716049
                    End Select
                End If
            Case ShapeType.TET4
                ' TET4 reacts only to extended. Without it, the single point at the centroid (1/4,
                ' 1/4, 1/4) takes the whole parent volume, 1/6 written to 13 digits, and Gaussint
                ' is not read.
                If extended Then
                    Select Case Gaussint
                        ' Five-point tet rule, also the default for TET10: -2/15 + 4 x 3/40 = 1/6.
                        ' The first weight is negative.
                        Case 1 : Return -0.13333333333336
                        Case 2 : Return 0.075000000000015
                        Case 3 : Return 0.075000000000015
                        Case 4 : Return 0.075000000000015
                        Case 5 : Return 0.075000000000015
                        Case Else
                    End Select
                Else
                    Return 0.1666666666667
                End If
            Case ShapeType.TET10
                ' TET10 also reacts only to extended; reduced has no effect on either tetrahedron
                ' in this method, in GP_R, GP_S, GP_T or in NumberOfGaussianPoints. Extended gives
                ' 14 points, and the default gives 5.
                If extended Then
                    Select Case Gaussint
                        ' Fourteen points summing to 6 x 0.00709 + 4 x 0.01878 + 4 x 0.01225,
                        ' which is about 1/6.
                        Case 1 : Return 0.007091003462847
                        Case 2 : Return 0.007091003462847
                        Case 3 : Return 0.007091003462847
                        Case 4 : Return 0.007091003462847
                        Case 5 : Return 0.007091003462847
                        Case 6 : Return 0.007091003462847
                        ' Points 7 to 10 and points 11 to 14 each form a group of four. Within a
                        ' group, the coordinates from GP_R, GP_S and GP_T are permutations of one
                        ' barycentric quadruple, so every member shares the weight given here.
                        ' Points 1 to 6 are the six arrangements of two 0.4545 values and two
                        ' 0.0455 values.
                        Case 7 : Return 0.018781320953003
                        Case 8 : Return 0.018781320953003
                        Case 9 : Return 0.018781320953003
                        Case 10 : Return 0.018781320953003
                        Case 11 : Return 0.012248840519394
                        Case 12 : Return 0.012248840519394
                        Case 13 : Return 0.012248840519394
                        Case 14 : Return 0.012248840519394
                        Case Else
                    End Select
                Else
                    Select Case Gaussint
                        ' The non-extended TET10 table repeats the five weights of the TET4
                        ' extended rule exactly. A change to one must be made in both places,
                        ' along with the matching GP_R, GP_S and GP_T tables.
                        Case 1 : Return -0.13333333333336
                        Case 2 : Return 0.075000000000015
                        Case 3 : Return 0.075000000000015
                        Case 4 : Return 0.075000000000015
                        Case 5 : Return 0.075000000000015

                        Case Else
                    End Select
                End If
            Case ShapeType.PYR5
                ' PYR5 ignores both flags and uses eight points, four per layer. The layer at t =
                ' 0.544, nearer the apex, carries the smaller weight 0.1008; the layer at t =
                ' 0.1225 carries 0.2325.
                Select Case Gaussint
                    ' Two layers of four points each: 4 x 0.1008 + 4 x 0.2325, which is about 4/3.
                    Case 1, 2, 3, 4 : Return 0.100785882079825
                    Case 5, 6, 7, 8 : Return 0.232547451253508
                    Case Else
                End Select
            Case ShapeType.PYR13
                ' Here c1 is the off-centre 1D weight and c2 the centre one. This is the reverse
                ' of MaxShape below. The layer weights a1, a2 and c3 sum to 1/3, and the 3x3
                ' in-plane sum is (c1 + c2 + c1)^2 = 4, so the total is 4/3.
                c1 = 0.555555555555556 : c2 = 0.888888888888889
                ' a1, a2 and c3 are the layer weights for the T layers of GP_T at 0.705, 0.347 and
                ' 0.073, in that order. The top layer, nearest the apex, gets the smallest weight,
                ' 0.0300, and the bottom layer the largest, 0.1571.
                a1 = 0.029950703008581
                a2 = 0.146246269259866
                c3 = 0.157136361064887
                Select Case Gaussint
                    ' Within each 9-point layer, R changes slowest and S fastest. Points 1, 3, 7
                    ' and 9 sit at (±, ±), where both 1D weights are c1.
                    Case 1, 3, 7, 9 : Return a1 * c1 * c1 '- Corners
                    ' Points 2, 4, 6 and 8 have one in-plane coordinate at 0 and the other at ±,
                    ' so each takes one off-centre factor and one centre factor. Point 5 sits at
                    ' (0, 0) and takes c2 twice. With c1 = 5/9 and c2 = 8/9, the in-layer factors
                    ' are 25/81, 40/81 and 64/81 of 4, times the layer weight.
                    Case 2, 4, 6, 8 : Return a1 * c1 * c2 '- Mid

                    Case 5 : Return a1 * c2 * c2 '- Center

                    ' The second and third layers repeat the first layer's nine-point pattern at
                    ' offsets 9 and 18. Points k + 9 and k + 18 therefore sit in the same in-plane
                    ' slot as point k, matching the case lists in GP_R and GP_S.
                    Case 10, 12, 16, 18 : Return a2 * c1 * c1 '- Corners
                    Case 11, 13, 15, 17 : Return a2 * c1 * c2 '- Mid
                    Case 14 : Return a2 * c2 * c2 '- Center

                    Case 19, 21, 25, 27 : Return c3 * c1 * c1 '- Corners
                    Case 20, 22, 24, 26 : Return c3 * c1 * c2 '- Mid
                    Case 23 : Return c3 * c2 * c2 '- Center
                    Case Else
                End Select
            Case ShapeType.WEDGE6
                ' WEDGE6 ignores both flags. Points 1 to 3, 4 to 6 and 7 to 9 are the same three
                ' triangle points on the T layers -0.7746, 0 and +0.7746. The two end layers share
                ' one weight, and the middle layer gets the larger one.
                Select Case Gaussint
                    ' Three triangle points of weight 1/6, times the 3-point rule in T: 5/54 for
                    ' the end layers and 8/54 for the middle layer. These sum to 54/54 = 1.
                    Case 1, 2, 3, 7, 8, 9 : Return 0.092592592592593
                    Case 4, 5, 6 : Return 0.148148148148148
                    Case Else
                End Select
            Case ShapeType.WEDGE15
                ' WEDGE15 also ignores the flags. Each layer has six points: the first three in
                ' GP_R/GP_S are interior, and the next three lie on triangle edges at (0, 1/2),
                ' (1/2, 0) and (1/2, 1/2). For both kinds, the end-layer and middle-layer weights
                ' keep a ratio of 5 to 8: 0.0833 / 0.1333 = 0.00926 / 0.01481 = 0.625.
                Select Case Gaussint
                    ' Layer sums are 3/12 + 3/108 = 5/18 for each end layer and 3 x 2/15 + 3 x
                    ' 2/135 = 4/9 for the middle layer. The total is 1.
                    Case 1, 2, 3, 13, 14, 15 : Return 0.083333333333333
                    Case 4, 5, 6, 16, 17, 18 : Return 0.009259259259259
                    Case 7, 8, 9 : Return 0.133333333333333
                    Case 10, 11, 12 : Return 0.014814814814815
                    Case Else
                End Select
            ' HEX8 reads neither flag nor point number. Each of the eight points at (±0.5774,
            ' ±0.5774, ±0.5774) returns 1.0, so a number outside 1 to 8 still gets a weight here
            ' and only GP_R/S/T return 0.0 for it.
            Case ShapeType.HEX8
                ' This is the 2x2x2 rule with unit weights, covering the volume 8 of the [-1,1]
                ' cube.
                Return 1.0
            Case ShapeType.HEX20
                ' Here c1 is the centre weight and c2 the off-centre weight, the reverse of PYR13
                ' above. The total is (c2 + c1 + c2)^3 = 8.
                c1 = 0.888888888888889 : c2 = 0.555555555555555
                ' The HEX20 weights follow the same R-fastest order as GP_R/S/T. Point 14, the
                ' centre (0, 0, 0), is the only point with three centre factors, c1^3 = 0.7023.
                ' The eight grid corners 1, 3, 7, 9, 19, 21, 25 and 27 take c2^3 = 0.1715. Point
                ' 15 writes c1 * c2 * c1, which is the same product as c2 * c1 * c1.
                Select Case Gaussint
                    Case 1 : Return c2 * c2 * c2
                    Case 2 : Return c1 * c2 * c2
                    Case 3 : Return c2 * c2 * c2
                    Case 4 : Return c1 * c2 * c2
                    Case 5 : Return c1 * c1 * c2
                    Case 6 : Return c1 * c2 * c2
                    Case 7 : Return c2 * c2 * c2
                    Case 8 : Return c1 * c2 * c2
                    Case 9 : Return c2 * c2 * c2
                    Case 10 : Return c1 * c2 * c2
                    Case 11 : Return c1 * c1 * c2
                    Case 12 : Return c1 * c2 * c2
                    Case 13 : Return c1 * c1 * c2
                    Case 14 : Return c1 * c1 * c1
                    Case 15 : Return c1 * c2 * c1
                    Case 16 : Return c1 * c2 * c2
                    Case 17 : Return c1 * c1 * c2
                    Case 18 : Return c1 * c2 * c2
                    Case 19 : Return c2 * c2 * c2
                    Case 20 : Return c1 * c2 * c2
                    Case 21 : Return c2 * c2 * c2
                    Case 22 : Return c1 * c2 * c2
                    Case 23 : Return c1 * c1 * c2
                    Case 24 : Return c1 * c2 * c2
                    Case 25 : Return c2 * c2 * c2
                    Case 26 : Return c1 * c2 * c2
                    Case 27 : Return c2 * c2 * c2
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Parent coordinate ranges: lines, triangles and quads (use
    ''' [0,1], tets use the unit simplex, pyramids use a [-1,1] base with the apex at t = 1, wedges
    ''' use r, s in [0,1] and t in [-1,1], and bricks use [-1,1]^3.
    ''' </summary>
    Public Function GP_R(ByVal GaussianPointNumber As Integer, Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Double
        ' GP_R, GP_S and GP_T are called with the same point number and flags, and each returns
        ' one coordinate of that point. Their case lists must therefore keep the point order used
        ' by GaussWeight. A shape or number with no case ends the function with 0.0, which is also
        ' a valid coordinate, so an out-of-range point is not detected here.
        Select Case Shape
            Case ShapeType.TRI3
                If extended Then
                    ' Paired with GP_S, the extended TRI3 points are (1/3, 1/3), (1/5, 3/5), (1/5,
                    ' 1/5) and (3/5, 1/5). Point 1 is the centroid, and it carries the negative
                    ' weight in GaussWeight.
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 1.0 / 5.0
                        Case 3 : Return 1.0 / 5.0
                        Case 4 : Return 3.0 / 5.0
                        Case Else
                    End Select
                Else
                    ' Without extended, the one TRI3 point is the centroid (1/3, 1/3) whatever
                    ' number is passed, matching the single weight of 1/2.
                    Return 1.0 / 3.0
                End If
            Case ShapeType.TRI6
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 1.0 / 5.0
                        Case 3 : Return 1.0 / 5.0
                        Case 4 : Return 3.0 / 5.0
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        ' Combined with GP_S, point 1 is the centroid. Points 2 to 4 are (0.4701,
                        ' 0.4701), (0.0597, 0.4701) and (0.4701, 0.0597), and points 5 to 7 are
                        ' (0.1013, 0.1013), (0.7974, 0.1013) and (0.1013, 0.7974). Within each
                        ' group, the implied third coordinate completes the same triple; for
                        ' example, 1 - 0.4701 - 0.4701 = 0.0597.
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 0.470142064
                        Case 3 : Return 0.059715872
                        Case 4 : Return 0.470142064
                        Case 5 : Return 0.101286507
                        Case 6 : Return 0.797426985
                        Case 7 : Return 0.101286507
                    End Select
                End If

            Case ShapeType.QUAD4
                ' A reduced QUAD4 returns the centre 1/2 before the point number is read. GP_S
                ' does the same, giving (1/2, 1/2), which pairs with the single weight of 1 in
                ' GaussWeight.
                If reduced Then Return 1.0 / 2.0
                Select Case GaussianPointNumber
                    ' QUAD4 points go row by row, not around the element: (a,a), (b,a), (a,b),
                    ' (b,b), where a = 0.2113 and b = 0.7887. Point 3 is therefore nearest node 4.
                    Case 1 : Return 1.0 / 2.0 - 1.0 / 2.0 / Math.Sqrt(3.0)
                    ' 0.5 ± 0.5/Math.Sqrt(3) is the [-1,1] point ±1/Math.Sqrt(3) moved to [0,1] by
                    ' x -> (x + 1)/2: (1 - 0.5774)/2 = 0.2113 and (1 + 0.5774)/2 = 0.7887. HEX8
                    ' uses the same point without the mapping, as ±0.5774.
                    Case 2 : Return 1.0 / 2.0 + 1.0 / 2.0 / Math.Sqrt(3.0)
                    Case 3 : Return 1.0 / 2.0 - 1.0 / 2.0 / Math.Sqrt(3.0)
                    Case 4 : Return 1.0 / 2.0 + 1.0 / 2.0 / Math.Sqrt(3.0)
                End Select
            Case ShapeType.QUAD8
                ' Reduced QUAD8 reuses the QUAD4 2x2 order: points 1 and 2 form the lower row and
                ' points 3 and 4 the upper row. GaussWeight's 1/4 per point then applies to each
                ' of the four.
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 2.0 - 1.0 / 2.0 / Math.Sqrt(3.0)
                        Case 2 : Return 1.0 / 2.0 + 1.0 / 2.0 / Math.Sqrt(3.0)
                        Case 3 : Return 1.0 / 2.0 - 1.0 / 2.0 / Math.Sqrt(3.0)
                        Case 4 : Return 1.0 / 2.0 + 1.0 / 2.0 / Math.Sqrt(3.0)
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        ' 0.5 ± 0.5 * Math.Sqrt(3/5) gives 0.1127 and 0.8873. R changes fastest, and
                        ' point 5 is the centre.
                        Case 1 : Return 1.0 / 2.0 - 1.0 / 2.0 * Math.Sqrt(3.0 / 5.0)
                        ' The middle column, points 2, 5 and 8, sits at R = 1/2. In GaussWeight
                        ' these points take the centre one-dimensional factor 8/18 in R, which is
                        ' why 2 and 8 are edge weights and 5 is the centre weight.
                        Case 2 : Return 1.0 / 2.0
                        Case 3 : Return 1.0 / 2.0 + 1.0 / 2.0 * Math.Sqrt(3.0 / 5.0)
                        Case 4 : Return 1.0 / 2.0 - 1.0 / 2.0 * Math.Sqrt(3.0 / 5.0)
                        Case 5 : Return 1.0 / 2.0
                        Case 6 : Return 1.0 / 2.0 + 1.0 / 2.0 * Math.Sqrt(3.0 / 5.0)
                        Case 7 : Return 1.0 / 2.0 - 1.0 / 2.0 * Math.Sqrt(3.0 / 5.0)
                        Case 8 : Return 1.0 / 2.0
                        Case 9 : Return 1.0 / 2.0 + 1.0 / 2.0 * Math.Sqrt(3.0 / 5.0)
                    End Select
                End If
            Case ShapeType.TET4
                ' As in GaussWeight, TET4 ignores reduced here; only extended selects the
                ' five-point table, and otherwise the centroid 1/4 is returned for any number.
                If extended Then
                    Select Case GaussianPointNumber
                        ' Extended tet points: the centroid, then three points at 1/2 along each
                        ' axis, then (1/6, 1/6, 1/6). 0.16666667 is 1/6 rounded.
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 1.0 / 2.0
                        Case 3 : Return 0.16666667
                        Case 4 : Return 0.16666667
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                Else
                    Return 1.0 / 4.0
                End If
            Case ShapeType.TET10
                If extended Then
                    Select Case GaussianPointNumber
                        ' For TET10 extended, points 1 to 6 use 0.4545 and 0.0455, which add to
                        ' exactly 0.5. With GP_S and GP_T, each point has two barycentric
                        ' coordinates of 0.4545 and two of 0.0455. For example, point 1 is
                        ' (0.4545, 0.4545, 0.0455) with 1 - R - S - T = 0.0455.
                        Case 1 : Return 0.45449629587435
                        Case 2 : Return 0.45449629587435
                        Case 3 : Return 0.45449629587435
                        Case 4 : Return 0.04550370412565
                        Case 5 : Return 0.04550370412565
                        Case 6 : Return 0.04550370412565
                        ' Points 7 to 10 place the small value 0.0673 on the implied fourth
                        ' coordinate (point 7, where 1 - 3 x 0.3109 = 0.0673), then on R (point
                        ' 8), S (point 9) and T (point 10). Points 11 to 14 repeat this pattern
                        ' with 0.7218 as the odd value and 0.0927 for the rest.
                        Case 7 : Return 0.310885919263301
                        Case 8 : Return 0.067342242210098
                        Case 9 : Return 0.310885919263301
                        Case 10 : Return 0.310885919263301
                        Case 11 : Return 0.092735250310891
                        Case 12 : Return 0.721794249067326
                        Case 13 : Return 0.092735250310891
                        Case 14 : Return 0.092735250310891
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        ' Non-extended TET10 repeats the TET4 extended points entry for entry, so
                        ' the two tables must change together.
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 1.0 / 2.0
                        Case 3 : Return 0.16666667
                        Case 4 : Return 0.16666667
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                End If
            Case ShapeType.PYR5
                ' Paired with GP_S, points 1 to 4 and points 5 to 8 each visit the quadrants in
                ' the order (+,+), (+,-), (-,-), (-,+). This order differs from the base node
                ' order in Node_R/Node_S, so point k is not the point nearest node k.
                Select Case GaussianPointNumber
                    ' In-plane points shrink with height: 0.2632 is about 0.5774 x (1 - 0.5442),
                    ' and 0.5066 is about 0.5774 x (1 - 0.1225). This keeps them inside the
                    ' pyramid cross-section.
                    Case 1 : Return 0.26318405556971386
                    Case 2 : Return 0.26318405556971386
                    Case 3 : Return -0.26318405556971386
                    Case 4 : Return -0.26318405556971386
                    Case 5 : Return 0.5066163033497878
                    Case 6 : Return 0.5066163033497878
                    Case 7 : Return -0.5066163033497878
                    Case 8 : Return -0.5066163033497878
                End Select
            Case ShapeType.PYR13
                ' The three blocks of nine are the T layers of GP_T, top first: points 1 to 9 at
                ' 0.705, 10 to 18 at 0.347 and 19 to 27 at 0.073. Going down, R widens from
                ' ±0.2285 to ±0.5058 to ±0.7181, and within a block R changes slowest.
                Select Case GaussianPointNumber
                    ' Each layer scales the 3-point abscissa by (1 - t). For example, 0.7746 x (1
                    ' - 0.7050) is about 0.2285.
                    Case 1, 2, 3 : Return -0.22850430565396754
                    Case 4, 5, 6 : Return 0.0
                    Case 7, 8, 9 : Return 0.22850430565396754

                    Case 10, 11, 12 : Return -0.5058087078539246
                    Case 13, 14, 15 : Return 0.0
                    Case 16, 17, 18 : Return 0.5058087078539246

                    Case 19, 20, 21 : Return -0.7180557413198884
                    Case 22, 23, 24 : Return 0.0
                    Case 25, 26, 27 : Return 0.7180557413198884
                End Select

            Case ShapeType.WEDGE6
                ' With GP_S, points 1 to 3 give the triangle points (1/6, 1/6), (2/3, 1/6) and
                ' (1/6, 2/3). Points 4 to 6 and 7 to 9 repeat them on the other two T layers. Each
                ' point's barycentric triple is 2/3, 1/6, 1/6 in some order; for example, 1 - 1/6
                ' - 1/6 = 2/3 for point 1.
                Select Case GaussianPointNumber
                    Case 1 : Return 1.0 / 6.0
                    Case 2 : Return 2.0 / 3.0
                    Case 3 : Return 1.0 / 6.0
                    Case 4 : Return 1.0 / 6.0
                    Case 5 : Return 2.0 / 3.0
                    Case 6 : Return 1.0 / 6.0
                    Case 7 : Return 1.0 / 6.0
                    Case 8 : Return 2.0 / 3.0
                    Case 9 : Return 1.0 / 6.0
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1 : Return 1.0 / 6.0
                            Case 2 : Return 2.0 / 3.0
                            Case 3 : Return 1.0 / 6.0
                            Case 4 : Return 1.0 / 6.0
                            Case 5 : Return 2.0 / 3.0
                            Case 6 : Return 1.0 / 6.0
                        End Select
                End Select
            Case ShapeType.WEDGE15
                ' WEDGE15 orders six points per layer: 1 (1/6, 1/6), 2 (1/6, 2/3), 3 (2/3, 1/6),
                ' then the edge points 4 (0, 1/2), 5 (1/2, 0) and 6 (1/2, 1/2). Points 7 to 12 and
                ' 13 to 18 repeat this layout. Interior points 2 and 3 are swapped relative to
                ' WEDGE6, which has no effect on the result because those points share one weight.
                Select Case GaussianPointNumber
                    Case 1, 2, 7, 8, 13, 14 : Return 0.166666666666667
                    Case 3, 9, 15 : Return 0.666666666666667
                    Case 4, 10, 16 : Return 0.0
                    Case 5, 6, 11, 12, 17, 18 : Return 1.0 / 2.0
                    Case Else
                End Select
            Case ShapeType.HEX8
                ' HEX8 points follow the node order of Node_R, Node_S and Node_T. Point k has the
                ' same signs as node k, at ±0.5774 instead of ±1; for example, point 3 is (+, +,
                ' -), next to node 3 at (1, 1, -1).
                Select Case GaussianPointNumber
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return 0.577350269189626
                    Case 3 : Return 0.577350269189626
                    Case 4 : Return -0.577350269189626
                    Case 5 : Return -0.577350269189626
                    Case 6 : Return 0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return -0.577350269189626
                End Select
            Case ShapeType.HEX20
                Select Case GaussianPointNumber
                    ' The brick's 27 points run with R fastest, then S, then T, matching the
                    ' weight table above.
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return 0.0
                    Case 3 : Return 0.774596669241483
                    Case 4 : Return -0.774596669241483
                    Case 5 : Return 0.0
                    Case 6 : Return 0.774596669241483
                    Case 7 : Return -0.774596669241483
                    Case 8 : Return 0.0
                    Case 9 : Return 0.774596669241483
                    Case 10 : Return -0.774596669241483
                    Case 11 : Return 0.0
                    Case 12 : Return 0.774596669241483
                    Case 13 : Return -0.774596669241483
                    Case 14 : Return 0.0
                    Case 15 : Return 0.774596669241483
                    Case 16 : Return -0.774596669241483
                    Case 17 : Return 0.0
                    Case 18 : Return 0.774596669241483
                    Case 19 : Return -0.774596669241483
                    Case 20 : Return 0.0
                    Case 21 : Return 0.774596669241483
                    Case 22 : Return -0.774596669241483
                    Case 23 : Return 0.0
                    Case 24 : Return 0.774596669241483
                    Case 25 : Return -0.774596669241483
                    Case 26 : Return 0.0
                    Case 27 : Return 0.774596669241483
                End Select
        End Select
    End Function
    Public Function GP_S(ByVal GaussianPointNumber As Integer, Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Double
        ' GP_S mirrors GP_R case for case, including which flags each shape reads. An edit made to
        ' only one of them would pair the R of one point with the S of another while GaussWeight
        ' still weights the first.
        Select Case Shape
            Case ShapeType.TRI3
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 3.0 / 5.0
                        Case 3 : Return 1.0 / 5.0
                        Case 4 : Return 1.0 / 5.0
                        Case Else
                    End Select
                Else
                    Return 1.0 / 3.0
                End If
            Case ShapeType.TRI6
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 3.0 / 5.0
                        Case 3 : Return 1.0 / 5.0
                        Case 4 : Return 1.0 / 5.0
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 0.470142064
                        Case 3 : Return 0.470142064
                        Case 4 : Return 0.059715872
                        Case 5 : Return 0.101286507
                        Case 6 : Return 0.101286507
                        Case 7 : Return 0.797426985
                    End Select
                End If

            Case ShapeType.QUAD4
                If reduced Then Return 1.0 / 2.0
                Select Case GaussianPointNumber
                    Case 1 : Return 1.0 / 2.0 - 1.0 / 2.0 / Math.Sqrt(3.0)
                    Case 2 : Return 1.0 / 2.0 - 1.0 / 2.0 / Math.Sqrt(3.0)
                    Case 3 : Return 1.0 / 2.0 + 1.0 / 2.0 / Math.Sqrt(3.0)
                    Case 4 : Return 1.0 / 2.0 + 1.0 / 2.0 / Math.Sqrt(3.0)
                End Select

            Case ShapeType.QUAD8
                If reduced Then
                    Select Case GaussianPointNumber
                        ' 0.211325 and 0.788675 are 0.5 ∓ 0.5/Math.Sqrt(3) rounded to six places, while
                        ' GP_R computes the same points in full precision.
                        Case 1 : Return 0.211325
                        Case 2 : Return 0.211325
                        Case 3 : Return 0.788675
                        Case 4 : Return 0.788675
                        Case Else
                    End Select
                Else
                    ' In full QUAD8, S changes slowest: points 1 to 3 at 0.1127, 4 to 6 at 1/2,
                    ' and 7 to 9 at 0.8873. GP_R supplies the fastest-changing index. These
                    ' literals are written to ten digits, while GP_R computes the same values with
                    ' Math.Sqrt.
                    Select Case GaussianPointNumber
                        Case 1 : Return 0.1127016654
                        Case 2 : Return 0.1127016654
                        Case 3 : Return 0.1127016654
                        Case 4 : Return 1.0 / 2.0
                        Case 5 : Return 1.0 / 2.0
                        Case 6 : Return 1.0 / 2.0
                        Case 7 : Return 0.8872983346
                        Case 8 : Return 0.8872983346
                        Case 9 : Return 0.8872983346
                    End Select
                End If
            Case ShapeType.TET4
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 0.16666667
                        Case 3 : Return 1.0 / 2.0
                        Case 4 : Return 0.16666667
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                Else
                    Return 1.0 / 4.0
                End If
            Case ShapeType.TET10
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 0.45449629587435
                        Case 2 : Return 0.04550370412565
                        Case 3 : Return 0.04550370412565
                        Case 4 : Return 0.45449629587435
                        Case 5 : Return 0.45449629587435
                        Case 6 : Return 0.04550370412565
                        Case 7 : Return 0.310885919263301
                        Case 8 : Return 0.310885919263301
                        Case 9 : Return 0.067342242210098
                        Case 10 : Return 0.310885919263301
                        Case 11 : Return 0.092735250310891
                        Case 12 : Return 0.092735250310891
                        Case 13 : Return 0.721794249067326
                        Case 14 : Return 0.092735250310891
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 0.16666667
                        Case 3 : Return 1.0 / 2.0
                        Case 4 : Return 0.16666667
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                End If
            Case ShapeType.PYR5
                Select Case GaussianPointNumber
                    Case 1 : Return 0.26318405556971386
                    Case 2 : Return -0.26318405556971386
                    Case 3 : Return -0.26318405556971386
                    Case 4 : Return 0.26318405556971386
                    Case 5 : Return 0.5066163033497878
                    Case 6 : Return -0.5066163033497878
                    Case 7 : Return -0.5066163033497878
                    Case 8 : Return 0.5066163033497878
                End Select

            Case ShapeType.PYR13
                Select Case GaussianPointNumber
                    ' Within each run of three points, S takes the left, middle and right values
                    ' in turn, so S changes fastest and R slowest. This is the order the PYR13
                    ' weight table in GaussWeight assumes for its corner, mid and centre cases.
                    Case 1, 4, 7 : Return -0.22850430565396754
                    Case 2, 5, 8 : Return 0.0
                    Case 3, 6, 9 : Return 0.22850430565396754

                    Case 10, 13, 16 : Return -0.5058087078539246
                    Case 11, 14, 17 : Return 0.0
                    Case 12, 15, 18 : Return 0.5058087078539246

                    Case 19, 22, 25 : Return -0.7180557413198884
                    Case 20, 23, 26 : Return 0.0
                    Case 21, 24, 27 : Return 0.7180557413198884
                End Select


            Case ShapeType.WEDGE6
                Select Case GaussianPointNumber
                    Case 1 : Return 1.0 / 6.0
                    Case 2 : Return 1.0 / 6.0
                    Case 3 : Return 2.0 / 3.0
                    Case 4 : Return 1.0 / 6.0
                    Case 5 : Return 1.0 / 6.0
                    Case 6 : Return 2.0 / 3.0
                    Case 7 : Return 1.0 / 6.0
                    Case 8 : Return 1.0 / 6.0
                    Case 9 : Return 2.0 / 3.0
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1 : Return 1.0 / 6.0
                            Case 2 : Return 1.0 / 6.0
                            Case 3 : Return 2.0 / 3.0
                            Case 4 : Return 1.0 / 6.0
                            Case 5 : Return 1.0 / 6.0
                            Case 6 : Return 2.0 / 3.0
                        End Select
                End Select
            Case ShapeType.WEDGE15
                Select Case GaussianPointNumber
                    ' Together with GP_R, S gives the in-plane pattern (1/6, 1/6), (1/6, 2/3),
                    ' (2/3, 1/6), (0, 1/2), (1/2, 0), (1/2, 1/2) in each layer, so points 4 to 6
                    ' lie on the three triangle edges.
                    Case 1, 3, 7, 9, 13, 15 : Return 0.166666666666667
                    Case 2, 8, 14 : Return 0.666666666666667
                    Case 4, 6, 10, 12, 16, 18 : Return 1.0 / 2.0
                    Case 5, 11, 17 : Return 0.0
                    Case Else
                End Select
            Case ShapeType.HEX8
                Select Case GaussianPointNumber
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return -0.577350269189626
                    Case 3 : Return 0.577350269189626
                    Case 4 : Return 0.577350269189626
                    Case 5 : Return -0.577350269189626
                    Case 6 : Return -0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return 0.577350269189626
                End Select
            Case ShapeType.HEX20
                Select Case GaussianPointNumber
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return -0.774596669241483
                    Case 3 : Return -0.774596669241483
                    Case 4 : Return 0.0
                    Case 5 : Return 0.0
                    Case 6 : Return 0.0
                    Case 7 : Return 0.774596669241483
                    Case 8 : Return 0.774596669241483
                    Case 9 : Return 0.774596669241483
                    Case 10 : Return -0.774596669241483
                    Case 11 : Return -0.774596669241483
                    Case 12 : Return -0.774596669241483
                    Case 13 : Return 0.0
                    Case 14 : Return 0.0
                    Case 15 : Return 0.0
                    Case 16 : Return 0.774596669241483
                    Case 17 : Return 0.774596669241483
                    Case 18 : Return 0.774596669241483
                    Case 19 : Return -0.774596669241483
                    Case 20 : Return -0.774596669241483
                    Case 21 : Return -0.774596669241483
                    Case 22 : Return 0.0
                    Case 23 : Return 0.0
                    Case 24 : Return 0.0
                    Case 25 : Return 0.774596669241483
                    Case 26 : Return 0.774596669241483
                    Case 27 : Return 0.774596669241483
                End Select
        End Select
    End Function
    Public Function GP_T(ByVal GaussianPointNumber As Integer, Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Double
        Select Case Shape
            ' Flat shapes lie in the t = 0 plane. The line shapes have no case and fall
            ' through to the default return of 0.0.
            Case ShapeType.TRI3 : Return 0.0
            Case ShapeType.TRI6 : Return 0.0
            Case ShapeType.QUAD4 : Return 0.0
            Case ShapeType.QUAD8 : Return 0.0
            Case ShapeType.TET4
                ' In the TET4 extended table, point 4 is the one at T = 1/2. This completes the
                ' set begun in GP_R (point 2) and GP_S (point 3), and point 5 leaves the fourth
                ' barycentric coordinate at 1 - 3/6 = 1/2.
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 0.16666667
                        Case 3 : Return 0.16666667
                        Case 4 : Return 1.0 / 2.0
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                Else
                    Return 1.0 / 4.0
                End If
            Case ShapeType.TET10
                If extended Then
                    ' With GP_R and GP_S, the four barycentric coordinates of each point sum to 1
                    ' up to rounding. For example, point 14 is (0.0927, 0.0927, 0.7218), leaving 1
                    ' - 0.9073 = 0.0927 for the implied fourth coordinate.
                    Select Case GaussianPointNumber
                        Case 1 : Return 0.04550370412565
                        Case 2 : Return 0.45449629587435
                        Case 3 : Return 0.04550370412565
                        Case 4 : Return 0.45449629587435
                        Case 5 : Return 0.04550370412565
                        Case 6 : Return 0.45449629587435
                        Case 7 : Return 0.310885919263301
                        Case 8 : Return 0.310885919263301
                        Case 9 : Return 0.310885919263301
                        Case 10 : Return 0.067342242210098
                        Case 11 : Return 0.092735250310891
                        Case 12 : Return 0.092735250310891
                        Case 13 : Return 0.092735250310891
                        Case 14 : Return 0.721794249067326
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 0.16666667
                        Case 3 : Return 0.16666667
                        Case 4 : Return 1.0 / 2.0
                        Case 5 : Return 0.16666667
                    End Select
                End If
            Case ShapeType.PYR5
                ' Neither PYR5 layer reaches T = 1; the higher one leaves 1 - 0.544 = 0.456. The
                ' division by (1 - T) in the pyramid shape functions therefore stays finite at all
                ' eight points.
                Select Case GaussianPointNumber
                    Case 1, 2, 3, 4 : Return 0.544151844011225
                    Case 5, 6, 7, 8 : Return 0.122514822655441
                End Select
            Case ShapeType.PYR13
                ' Layer T falls as the point number rises, so point 1 is nearest the apex. That is
                ' the reverse of WEDGE6, WEDGE15 and HEX20, where T rises from -0.7746 to +0.7746
                ' with the point number.
                Select Case GaussianPointNumber
                    Case 1, 2, 3, 4, 5, 6, 7, 8, 9 : Return 0.705002209888498
                    Case 10, 11, 12, 13, 14, 15, 16, 17, 18 : Return 0.347003766038352
                    Case 19, 20, 21, 22, 23, 24, 25, 26, 27 : Return 0.07299402407315
                End Select

            Case ShapeType.WEDGE6
                Select Case GaussianPointNumber
                    ' Each block of three points shares one T. The values ±0.7746 are the same
                    ' offsets that QUAD8 maps to [0,1] as 0.5 ± 0.5 * Math.Sqrt(3/5), here used
                    ' directly on the wedge's [-1,1] range.
                    Case 1, 2, 3 : Return -0.774596669241483
                    Case 4, 5, 6 : Return 0.0
                    Case 7, 8, 9 : Return 0.774596669241483
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1, 2, 3 : Return -0.5773502691896257
                            Case 4, 5, 6 : Return 0.5773502691896257
                        End Select
                End Select
            Case ShapeType.WEDGE15
                Select Case GaussianPointNumber
                    Case 1, 2, 3, 4, 5, 6 : Return -0.7745966692414834
                    Case 7, 8, 9, 10, 11, 12 : Return 0.0
                    Case 13, 14, 15, 16, 17, 18 : Return 0.7745966692414834
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1, 2, 3, 4, 5, 6, 7 : Return -0.7745966692414834
                            Case 8, 9, 10, 11, 12, 13, 14 : Return 0.0
                            Case 15, 16, 17, 18, 19, 20, 21 : Return 0.7745966692414834
                        End Select
                End Select
            Case ShapeType.HEX8
                Select Case GaussianPointNumber
                    ' Points 1 to 4 lie at T = -0.5774 and points 5 to 8 at +0.5774, matching
                    ' nodes 1 to 4 at T = -1 and nodes 5 to 8 at T = +1.
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return -0.577350269189626
                    Case 3 : Return -0.577350269189626
                    Case 4 : Return -0.577350269189626
                    Case 5 : Return 0.577350269189626
                    Case 6 : Return 0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return 0.577350269189626
                End Select
            Case ShapeType.HEX20
                ' T changes slowest for HEX20: points 1 to 9 lie in the bottom layer, 10 to 18 in
                ' the middle and 19 to 27 in the top. Each block of nine is a full 3x3 grid in R
                ' and S.
                Select Case GaussianPointNumber
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return -0.774596669241483
                    Case 3 : Return -0.774596669241483
                    Case 4 : Return -0.774596669241483
                    Case 5 : Return -0.774596669241483
                    Case 6 : Return -0.774596669241483
                    Case 7 : Return -0.774596669241483
                    Case 8 : Return -0.774596669241483
                    Case 9 : Return -0.774596669241483
                    Case 10 : Return 0.0
                    Case 11 : Return 0.0
                    Case 12 : Return 0.0
                    Case 13 : Return 0.0
                    Case 14 : Return 0.0
                    Case 15 : Return 0.0
                    Case 16 : Return 0.0
                    Case 17 : Return 0.0
                    Case 18 : Return 0.0
                    Case 19 : Return 0.774596669241483
                    Case 20 : Return 0.774596669241483
                    Case 21 : Return 0.774596669241483
                    Case 22 : Return 0.774596669241483
                    Case 23 : Return 0.774596669241483
                    Case 24 : Return 0.774596669241483
                    Case 25 : Return 0.774596669241483
                    Case 26 : Return 0.774596669241483
                    Case 27 : Return 0.774596669241483
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Parent coordinates of each local node. When overrideShape is 0, the element's own shape is
    ''' used, so a ShapeType whose value is 0 cannot be requested as an override. An unlisted node
    ''' number returns 0.0; an unlisted shape throws.
    ''' </summary>
    Public Function Node_R(ByVal NodeNo As Integer) As Double
        ' The instance form passes the element's Shape to the Shared table. Node_S, Node_T,
        ' ShapeFunctions and ShapeFunctionDerivatives use the same pairing, so the tables can also
        ' be read without an element.
        Return Node_R(Shape, NodeNo)
    End Function

    ''' <summary>
    ''' Each node coordinate is the point where ShapeFunctions gives 1 for that node and 0 for every
    ''' other node of the shape. For example, TRI3 node 2 at (1, 0) gives N = 1 - 1 - 0, 1, 0 = (0,
    ''' 1, 0). A node number past the shape's count returns 0.0, which is also a valid coordinate.
    ''' </summary>
    Public Shared Function Node_R(ByVal overrideShape As ShapeType, ByVal NodeNo As Integer) As Double
        Select Case overrideShape
            Case ShapeType.LINE2
                ' Line shapes use only R. Node_S and Node_T return 0.0 for them whatever node
                ' number is passed.
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                End Select
            Case ShapeType.LINE3
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0 / 2.0
                    Case 3 : Return 1.0
                End Select
            Case ShapeType.TRI3
                ' TRI3 node 1 is the origin, node 2 lies on the R axis and node 3 on the S axis.
                ' These are the points where N = 1 - R - S, R and S each reach 1.
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                End Select
            Case ShapeType.TRI6
                ' Combined with Node_S, TRI6 runs 1 (0,0), 2 (1/2,0), 3 (1,0), 4 (1/2,1/2), 5
                ' (0,1), 6 (0,1/2). Each even node sits midway between its odd neighbours, and
                ' node 6 closes the ring between nodes 5 and 1.
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0 / 2.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0 / 2.0
                    Case 5 : Return 0.0
                    Case 6 : Return 0.0
                End Select
            Case ShapeType.QUAD4
                ' Combined with Node_S, the QUAD4 corners run counterclockwise from the origin:
                ' (0,0), (1,0), (1,1), (0,1).
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0

                End Select
            ' In 8- and 9-node quads, corners are the odd nodes 1, 3, 5 and 7, with midsides
            ' between them and node 9 at the centre. In QUAD4, the corners are 1 to 4. TRI6
            ' follows the same pattern, with corners at 1, 3 and 5.
            Case ShapeType.QUAD8
                ' Combined with Node_S, nodes 1 to 8 walk counterclockwise around the square:
                ' (0,0), (1/2,0), (1,0), (1,1/2), (1,1), (1/2,1), (0,1), (0,1/2). ShapeFunctions
                ' writes slots 1 to 8 in this same order.
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0 / 2.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0 / 2.0
                    Case 7 : Return 0.0
                    Case 8 : Return 0.0
                    Case 9 : Return 1.0 / 2.0
                End Select
            Case ShapeType.TET4
                ' TET4 vertex 1 is the origin, and vertices 2 to 4 lie on the R, S and T axes.
                ' This matches N = 1 - R - S - T, R, S, T in ShapeFunctions.
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                End Select
            Case ShapeType.TET10
                ' The TET10 midsides are 5 on edge 1-2, 6 on 2-3, 7 on 1-3, 8 on 1-4, 9 on 2-4 and
                ' 10 on 3-4. For example, N(5) = 4R(1 - R - S - T) is 4 x 1/2 x 1/2 = 1 at node 5
                ' (1/2, 0, 0).
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                    Case 5 : Return 1.0 / 2.0
                    Case 6 : Return 1.0 / 2.0
                    Case 7 : Return 0.0
                    Case 8 : Return 0.0
                    Case 9 : Return 1.0 / 2.0
                    Case 10 : Return 0.0
                End Select

            ' The base runs (1,1), (-1,1), (-1,-1), (1,-1), counterclockwise seen from the apex,
            ' and node 5 is the apex at t = 1.
            Case ShapeType.PYR5
                Select Case NodeNo
                    Case 1 : Return 1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 0.0
                End Select
            Case ShapeType.PYR13
                ' Nodes 6 to 9 are the base midsides (0,1), (-1,0), (0,-1), (1,0), so node 6 lies
                ' between nodes 1 and 2. Nodes 10 to 13 sit at (±1/2, ±1/2, 1/2), halfway from
                ' each base corner to the apex; for example, node 10 is halfway from (1, 1, 0) to
                ' (0, 0, 1).
                Select Case NodeNo
                    Case 1 : Return 1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 0.0
                    Case 6 : Return 0.0
                    Case 7 : Return -1.0
                    Case 8 : Return 0.0
                    Case 9 : Return 1.0
                    Case 10 : Return 1.0 / 2.0
                    Case 11 : Return -1.0 / 2.0
                    Case 12 : Return -1.0 / 2.0
                    Case 13 : Return 1.0 / 2.0


                End Select

            Case ShapeType.WEDGE6
                ' Nodes 1 to 3 form the triangle (0,0), (1,0), (0,1) at T = -1, and nodes 4 to 6
                ' repeat it at T = +1, so node k + 3 lies directly above node k.
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                    Case 5 : Return 1.0
                    Case 6 : Return 0.0
                End Select
            Case ShapeType.WEDGE15
                ' WEDGE15 corners 1 to 6 are placed as in WEDGE6. Nodes 7 to 9 are the bottom
                ' midsides on edges 1-2, 2-3 and 3-1. Nodes 10 to 12 sit at T = 0 above nodes 1, 2
                ' and 3, and nodes 13 to 15 are the top midsides. For example, node 8 at (1/2,
                ' 1/2) lies between (1, 0) and (0, 1).
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                    Case 5 : Return 1.0
                    Case 6 : Return 0.0
                    Case 7 : Return 1.0 / 2.0
                    Case 8 : Return 1.0 / 2.0
                    Case 9 : Return 0.0
                    Case 10 : Return 0.0
                    Case 11 : Return 1.0
                    Case 12 : Return 0.0
                    Case 13 : Return 1.0 / 2.0
                    Case 14 : Return 1.0 / 2.0
                    Case 15 : Return 0.0
                End Select

            Case ShapeType.HEX8
                ' HEX8 corners run counterclockwise around the bottom face at T = -1, then repeat
                ' in the same order at T = +1, so node k + 4 lies above node k.
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return 1.0
                    Case 3 : Return 1.0
                    Case 4 : Return -1.0
                    Case 5 : Return -1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return -1.0
                End Select
            Case ShapeType.HEX20
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return 1.0
                    Case 3 : Return 1.0
                    Case 4 : Return -1.0
                    Case 5 : Return -1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return -1.0
                    ' In the 20-node brick, nodes 9 to 12 are bottom-edge midsides, 13 to 16 are
                    ' vertical-edge midsides at t = 0, and 17 to 20 are top-edge midsides.
                    Case 9 : Return 0.0
                    Case 10 : Return 1.0
                    Case 11 : Return 0.0
                    Case 12 : Return -1.0
                    Case 13 : Return -1.0
                    Case 14 : Return 1.0
                    Case 15 : Return 1.0
                    Case 16 : Return -1.0
                    Case 17 : Return 0.0
                    Case 18 : Return 1.0
                    Case 19 : Return 0.0
                    Case 20 : Return -1.0
                End Select
            Case Else
                Throw New System.Exception("E315192")
        End Select
    End Function
    Public Function Node_S(ByVal NodeNo As Integer) As Double
        Return Node_S(Shape, NodeNo)
    End Function

    Public Shared Function Node_S(ByVal overrideShape As ShapeType, ByVal NodeNo As Integer) As Double
        ' Both line shapes return 0.0 before NodeNo is read, so any node number is accepted.
        Select Case overrideShape
            Case ShapeType.LINE2 : Return 0.0
            Case ShapeType.LINE3 : Return 0.0
            Case ShapeType.TRI3
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                End Select
            Case ShapeType.TRI6
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 1.0 / 2.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0 / 2.0
                End Select
            Case ShapeType.QUAD4
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0
                End Select
            Case ShapeType.QUAD8
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 1.0 / 2.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0 / 2.0
                    Case 9 : Return 1.0 / 2.0
                End Select
            Case ShapeType.TET4
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0
                End Select
            Case ShapeType.TET10
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0
                    Case 5 : Return 0.0
                    Case 6 : Return 1.0 / 2.0
                    Case 7 : Return 1.0 / 2.0
                    Case 8 : Return 0.0
                    Case 9 : Return 0.0
                    Case 10 : Return 1.0 / 2.0
                End Select
            Case ShapeType.PYR5
                Select Case NodeNo
                    Case 1 : Return 1.0
                    Case 2 : Return 1.0
                    Case 3 : Return -1.0
                    Case 4 : Return -1.0
                    Case 5 : Return 0.0
                End Select
            Case ShapeType.PYR13
                Select Case NodeNo
                    Case 1 : Return 1.0
                    Case 2 : Return 1.0
                    Case 3 : Return -1.0
                    Case 4 : Return -1.0
                    Case 5 : Return 0.0
                    Case 6 : Return 1.0
                    Case 7 : Return 0.0
                    Case 8 : Return -1.0
                    Case 9 : Return 0.0
                    Case 10 : Return 1.0 / 2.0
                    Case 11 : Return 1.0 / 2.0
                    Case 12 : Return -1.0 / 2.0
                    Case 13 : Return -1.0 / 2.0
                End Select

            Case ShapeType.WEDGE6
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0
                    Case 5 : Return 0.0
                    Case 6 : Return 1.0
                End Select
            Case ShapeType.WEDGE15
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0
                    Case 5 : Return 0.0
                    Case 6 : Return 1.0
                    Case 7 : Return 0.0
                    Case 8 : Return 1.0 / 2.0
                    Case 9 : Return 1.0 / 2.0
                    Case 10 : Return 0.0
                    Case 11 : Return 0.0
                    Case 12 : Return 1.0
                    Case 13 : Return 0.0
                    Case 14 : Return 1.0 / 2.0
                    Case 15 : Return 1.0 / 2.0
                End Select

            Case ShapeType.HEX8
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0
                    Case 5 : Return -1.0
                    Case 6 : Return -1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0
                End Select
            Case ShapeType.HEX20
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0
                    Case 5 : Return -1.0
                    Case 6 : Return -1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0
                    Case 9 : Return -1.0
                    Case 10 : Return 0.0
                    Case 11 : Return 1.0
                    Case 12 : Return 0.0
                    Case 13 : Return -1.0
                    Case 14 : Return -1.0
                    Case 15 : Return 1.0
                    Case 16 : Return 1.0
                    Case 17 : Return -1.0
                    Case 18 : Return 0.0
                    Case 19 : Return 1.0
                    Case 20 : Return 0.0
                End Select
            Case Else
                Throw New System.Exception("E315193")
        End Select
    End Function
    ''' <summary>
    ''' Unlike Node_R and Node_S, this has no overrideShape, so it always follows the element's own
    ''' shape.
    ''' </summary>
    Public Function Node_T(ByVal NodeNo As Integer) As Double
        Return Node_T(Shape, NodeNo)
    End Function

    Public Shared Function Node_T(ByVal overrideShape As ShapeType, ByVal NodeNo As Integer) As Double
        ' Lines and flat shapes return 0.0 for any node number. For the solids, a number past the
        ' shape's node count also returns 0.0, so a caller has to keep NodeNo within the shape's
        ' range itself.
        Select Case overrideShape
            Case ShapeType.LINE2 : Return 0.0
            Case ShapeType.LINE3 : Return 0.0
            Case ShapeType.TRI3 : Return 0.0
            Case ShapeType.TRI6 : Return 0.0
            Case ShapeType.QUAD4 : Return 0.0
            Case ShapeType.QUAD8 : Return 0.0
            Case ShapeType.TET4
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 1.0
                End Select
            Case ShapeType.TET10
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 1.0
                    Case 5 : Return 0.0
                    Case 6 : Return 0.0
                    Case 7 : Return 0.0
                    Case 8 : Return 1.0 / 2.0
                    Case 9 : Return 1.0 / 2.0
                    Case 10 : Return 1.0 / 2.0
                End Select

            Case ShapeType.PYR5
                ' PYR5 base corners lie at T = 0 and the apex, node 5, at T = 1. At the apex the
                ' (1 - T) divisor in the pyramid shape functions becomes zero.
                Select Case NodeNo
                    Case 1, 2, 3, 4 : Return 0.0
                    Case 5 : Return 1.0
                End Select
            Case ShapeType.PYR13
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                    Case 5 : Return 1.0
                    Case 6 : Return 0.0
                    Case 7 : Return 0.0
                    Case 8 : Return 0.0
                    Case 9 : Return 0.0
                    Case 10 : Return 1.0 / 2.0
                    Case 11 : Return 1.0 / 2.0
                    Case 12 : Return 1.0 / 2.0
                    Case 13 : Return 1.0 / 2.0
                End Select

            Case ShapeType.WEDGE6
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                End Select
            Case ShapeType.WEDGE15
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                    Case 7 : Return -1.0
                    Case 8 : Return -1.0
                    Case 9 : Return -1.0
                    Case 10 : Return 0.0
                    Case 11 : Return 0.0
                    Case 12 : Return 0.0
                    Case 13 : Return 1.0
                    Case 14 : Return 1.0
                    Case 15 : Return 1.0
                End Select

            Case ShapeType.HEX8
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return -1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0
                End Select
            Case ShapeType.HEX20
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return -1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0
                    Case 9 : Return -1.0
                    Case 10 : Return -1.0
                    Case 11 : Return -1.0
                    Case 12 : Return -1.0
                    Case 13 : Return 0.0
                    Case 14 : Return 0.0
                    Case 15 : Return 0.0
                    Case 16 : Return 0.0
                    Case 17 : Return 1.0
                    Case 18 : Return 1.0
                    Case 19 : Return 1.0
                    Case 20 : Return 1.0
                End Select
            Case Else
                Throw New System.Exception("E315194")
        End Select
    End Function
    ''' <summary>
    ''' Must agree with the case lists in GaussWeight and GP_R/S/T for the same flags. TRI3 and TET4
    ''' react only to extended, and TRI6, QUAD4 and QUAD8/9 react only to reduced. Line shapes are
    ''' not listed and get 0.
    ''' </summary>
    Public Function NumberOfGaussianPoints(Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Integer
        ' The layered solids ignore both flags. PYR13 and HEX20 give 27 (3 x 9 and 3 x 3 x 3),
        ' WEDGE6 gives 9 = 3 x 3, WEDGE15 gives 18 = 3 x 6, PYR5 gives 8 = 2 x 4 and HEX8 gives 8
        ' = 2 x 2 x 2. Each count equals the highest point number listed for that shape in
        ' GaussWeight.
        Select Case Shape
            Case ShapeType.TRI3
                If extended Then
                    Return 4
                Else
                    Return 1
                End If
            Case ShapeType.TRI6
                ' Reduced TRI6 gives 4, the same count as extended TRI3, because the two share one
                ' rule.
                If reduced Then Return 4
                Return 7
            Case ShapeType.QUAD4
                If reduced Then Return 1
                Return 4
            Case ShapeType.QUAD8
                If reduced Then Return 4
                Return 9
            Case ShapeType.TET4
                If extended Then
                    Return 5
                Else
                    Return 1
                End If
            Case ShapeType.TET10
                If extended Then
                    ' Extended TET10 gives the 14-point table. The default 5 matches the TET10
                    ' tables copied from the TET4 extended rule.
                    Return 14
                Else
                    Return 5
                End If
            Case ShapeType.PYR5 : Return 8
            Case ShapeType.PYR13 : Return 27
            Case ShapeType.WEDGE6 : Return 9
            Case ShapeType.WEDGE15 : Return 18
            Case ShapeType.HEX8 : Return 8
            Case ShapeType.HEX20 : Return 27
        End Select
    End Function
#End Region

#Region "Shape functions"
    ''' <summary>
    ''' Writes dN/dR, dN/dS and dN/dT for each local node into 1-based arrays of at least EType + 1
    ''' entries. Only the entries and directions the shape uses are written: lines leave NS and NT
    ''' alone, and flat shapes leave NT alone. Reused arrays keep stale values in the rest. NT is
    ''' declared ByVal, but as an array reference the writes into it still reach the caller's array.
    ''' </summary>
    Public Sub ShapeFunctionDerivatives(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByVal NR() As Double, ByVal NS() As Double, ByVal NT() As Double)
        ShapeFunctionDerivatives(R, S, T, NR, NS, NT, Shape)
    End Sub

    ''' <summary>
    ''' Each block differentiates the matching functions in ShapeFunctions term by term, so a change
    ''' to one shape's N must be mirrored here. Where a shape's functions sum to 1, its derivatives
    ''' in any one direction sum to 0, which gives a quick check; for example, TRI3 NR = -1 + 1 + 0
    ''' = 0. A shape with no case leaves all three arrays untouched.
    ''' </summary>
    Public Shared Sub ShapeFunctionDerivatives(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByVal NR() As Double, ByVal NS() As Double, ByVal NT() As Double, ByVal overrideShape As ShapeType)
        Select Case overrideShape
            Case ShapeType.LINE2
                ' Linear and quadratic lines use only R, with nodes at R = 0, 1/2 and 1.
                NR(1) = -1.0
                NR(2) = 1.0
            Case ShapeType.LINE3
                ' LINE3 derivatives: d/dR of (1 - R)(1 - 2R) is 4R - 3. At R = 0 the three values
                ' are -3, 4 and -1, which sum to 0.
                NR(1) = 4.0 * R - 3.0
                NR(2) = 4.0 - 8.0 * R
                NR(3) = 4.0 * R - 1.0
            Case ShapeType.TRI3
                ' The TRI3 derivatives are constant, so R and S are not read. NR and NS each sum
                ' to 0.
                NR(1) = -1.0
                NR(2) = 1.0
                NR(3) = 0.0
                NS(1) = -1.0
                NS(2) = 0.0
                NS(3) = 1.0
            Case ShapeType.TRI6
                ' TRI6 slots follow Node_R/Node_S, with corners in the odd slots; for example,
                ' NR(3) = 4R - 1 is d/dR of N(3) = R(2R - 1). At the centroid R = S = 1/3, NR is
                ' -1/3, 0, 1/3, 4/3, 0, -4/3, which sum to 0.
                NR(1) = -3.0 + 4.0 * R + 4.0 * S
                NR(2) = 4.0 - 8.0 * R - 4.0 * S
                NR(3) = 4.0 * R - 1.0
                NR(4) = 4.0 * S
                NR(5) = 0.0
                NR(6) = -4.0 * S
                ' NS(1) is written in a longer form, but it expands to -(1 - 2R - 2S) - 2(1 - R -
                ' S) = -3 + 4R + 4S, the same as NR(1), since N(1) is symmetric in R and S. NS(5)
                ' likewise reduces to 4S - 1.
                NS(1) = -(1.0 - R - S + (1.0 - R - S) - 1.0) - 2.0 * (1.0 - R - S)
                NS(2) = -4.0 * R
                NS(3) = 0.0
                NS(4) = 4.0 * R
                NS(5) = S + S - 1.0 + 2.0 * S
                NS(6) = 4.0 * (1.0 - R - S) - 4.0 * S

            Case ShapeType.QUAD4
                ' In bilinear QUAD4, NR depends only on S and NS only on R. At (0, 0), NR is -1,
                ' 1, 0, 0 and NS is -1, 0, 0, 1, each summing to 0.
                NR(1) = (S - 1.0)
                NR(2) = (1.0 - S)
                NR(3) = (S)
                NR(4) = (-S)
                NS(1) = (R - 1.0)
                NS(2) = (-R)
                NS(3) = (R)
                NS(4) = (1.0 - R)
            Case ShapeType.QUAD8

                ' a and b are the 1 - R and 1 - S factors. c, d, e and f are the third factors of
                ' the corner functions N(1), N(3), N(5) and N(7) in ShapeFunctions; for example, d
                ' = 1 - 2R + 2S and e = 3 - 2R - 2S.
                Dim a As Double = 1.0 - R
                Dim b As Double = 1.0 - S
                Dim c As Double = 1.0 - (2.0 * R + 2.0 * S)
                Dim d As Double = 1.0 - (2.0 * R - 2.0 * S)
                Dim e As Double = 3.0 - (2.0 * R + 2.0 * S)
                Dim f As Double = 1.0 + (2.0 * R - 2.0 * S)


                ' Each corner derivative applies the product rule. For N(1) = a·b·c, d/dR = -b·c +
                ' a·b·(-2) = -b(c + 2a). Odd slots are filled before even ones, but each index is
                ' written once, so the order has no effect.
                NR(1) = -b * (c + 2.0 * a)
                NR(3) = -b * (d - 2.0 * R)
                NR(5) = -S * (e - 2.0 * R)
                NR(7) = -S * (2.0 * a - f)

                NR(2) = 4.0 * b * (a - R)
                NR(4) = 4.0 * S * b
                NR(6) = 4.0 * S * (a - R)
                NR(8) = -4.0 * S * b


                ' The NS rows repeat the same product rule with R and S swapped. For example,
                ' NS(1) = -a(c + 2b) because d(b)/dS = -1 and d(c)/dS = -2.
                NS(1) = -a * (c + 2.0 * b)
                NS(3) = -R * (2.0 * b - d)
                NS(5) = -R * (e - 2.0 * S)
                NS(7) = -a * (f - 2.0 * S)

                NS(2) = -4.0 * R * a
                NS(4) = 4.0 * R * (b - S)
                NS(6) = 4.0 * R * a
                NS(8) = 4.0 * a * (b - S)

            Case ShapeType.TET4
                ' The TET4 derivatives are constants, so R, S and T are not read. In each
                ' direction one vertex gets +1, vertex 1 gets -1, and the rest get 0.
                NR(1) = -1.0
                NR(2) = 1.0
                NR(3) = 0.0
                NR(4) = 0.0
                NS(1) = -1.0
                NS(2) = 0.0
                NS(3) = 1.0
                NS(4) = 0.0
                NT(1) = -1.0
                NT(2) = 0.0
                NT(3) = 0.0
                NT(4) = 1.0

            Case ShapeType.TET10
                ' _4R, _4S and _4T hold 4R, 4S and 4T, reused across all three arrays. At the
                ' origin, NR(1) = -3, NR(2) = -1 and NR(5) = 4, with the rest 0, so the sum is 0.
                Dim _4R As Double, _4S As Double, _4T As Double
                _4R = 4.0 * R
                _4S = 4.0 * S
                _4T = 4.0 * T

                NR(1) = _4R + _4S + _4T - 3.0
                NR(2) = _4R - 1.0
                NR(3) = 0.0
                NR(4) = 0.0
                ' NR(5) comes from the product rule on N(5) = 4R(1 - R - S - T): 4(1 - R - S - T)
                ' - 4R = 4 - 8R - 4S - 4T.
                NR(5) = 4.0 - 2.0 * _4R - _4S - _4T
                NR(6) = _4S
                NR(7) = -_4S
                NR(8) = -_4T
                NR(9) = _4T
                NR(10) = 0.0

                NS(1) = _4S + _4R + _4T - 3.0
                NS(2) = 0.0
                NS(3) = _4S - 1.0
                NS(4) = 0.0
                NS(5) = -_4R
                NS(6) = _4R
                NS(7) = 4.0 - _4R - 2.0 * _4S - _4T
                NS(8) = -_4T
                NS(9) = 0.0
                NS(10) = _4T

                NT(1) = _4T + _4R + _4S - 3.0
                NT(2) = 0.0
                NT(3) = 0.0
                NT(4) = _4T - 1.0
                NT(5) = -_4R
                NT(6) = 0.0
                NT(7) = -_4S
                NT(8) = 4.0 - _4R - _4S - 2.0 * _4T
                NT(9) = _4R
                NT(10) = _4S

            Case ShapeType.PYR5
                ' The general pyramid formulas divide by (1 - T). At the apex, T = 1, so fixed
                ' derivative values are used instead. Only T exactly equal to 1.0 takes this
                ' branch; values just below 1 still divide by a small number.
                If T = 1.0 Then
                    NR(1) = 1.0 / 4.0
                    NR(2) = -1.0 / 4.0
                    NR(3) = -1.0 / 4.0
                    NR(4) = 1.0 / 4.0
                    NR(5) = 0.0

                    NS(1) = 1.0 / 4.0
                    NS(2) = 1.0 / 4.0
                    NS(3) = -1.0 / 4.0
                    NS(4) = -1.0 / 4.0
                    NS(5) = 0.0

                    NT(1) = -1.0 / 4.0
                    NT(2) = -1.0 / 4.0
                    NT(3) = -1.0 / 4.0
                    NT(4) = -1.0 / 4.0
                    NT(5) = 1.0
                Else
                    ' Each term is the R derivative of N(k) in ShapeFunctions. The R·S·T/(1 - T)
                    ' term contributes ±S·T/(1 - T). At the base T = 0 these reduce to ±(1 ± S)/4,
                    ' as for a bilinear square, and NR(5) is 0 because N(5) = T does not depend on
                    ' R.
                    NR(1) = 1.0 / 4.0 * (1.0 + S + S * T / (1.0 - T))
                    NR(2) = 1.0 / 4.0 * (-1.0 * (1.0 + S) - S * T / (1.0 - T))
                    NR(3) = 1.0 / 4.0 * (-1.0 * (1.0 - S) + S * T / (1.0 - T))
                    NR(4) = 1.0 / 4.0 * (1.0 - S - S * T / (1.0 - T))
                    NR(5) = 0.0

                    NS(1) = 1.0 / 4.0 * ((1.0 + R) * 1.0 + R * T / (1.0 - T))
                    NS(2) = 1.0 / 4.0 * ((1.0 - R) * 1.0 - R * T / (1.0 - T))
                    NS(3) = 1.0 / 4.0 * ((1.0 - R) * -1.0 + R * T / (1.0 - T))
                    NS(4) = 1.0 / 4.0 * ((1.0 + R) * -1.0 - R * T / (1.0 - T))
                    NS(5) = 0.0

                    ' The R·S·T/(1 - T) term differentiates in T to R·S/(1 - T)^2, so these values
                    ' grow as T nears 1. At T = 0.9, for example, (1 - T)^2 = 0.01 multiplies R·S
                    ' by 100. NT(5) = 1 matches the fixed value used in the apex branch.
                    NT(1) = 1.0 / 4.0 * (-1.0 + (R * S) / ((1.0 - T) ^ 2))
                    NT(2) = 1.0 / 4.0 * (-1.0 - (R * S) / ((1.0 - T) ^ 2))
                    NT(3) = 1.0 / 4.0 * (-1.0 + (R * S) / ((1.0 - T) ^ 2))
                    NT(4) = 1.0 / 4.0 * (-1.0 - (R * S) / ((1.0 - T) ^ 2))
                    NT(5) = 1.0
                End If

            Case ShapeType.PYR13
                ' This is the same apex guard for the 13-node pyramid. None of the PYR13 Gauss
                ' points reach T = 1; the highest layer is at 0.705.
                If T = 1.0 Then
                    NR(1) = (-1.0 / 4.0)
                    NR(2) = (1.0 / 4.0)
                    NR(3) = (1.0 / 4.0)
                    NR(4) = (-1.0 / 4.0)
                    NR(5) = (0.0)
                    NR(6) = (0.0)
                    NR(7) = (0.0)
                    NR(8) = (0.0)
                    NR(9) = (0.0)
                    NR(10) = (1.0)
                    NR(11) = (-1.0)
                    NR(12) = (-1.0)
                    NR(13) = (1.0)

                    NS(1) = (-1.0 / 4.0)
                    NS(2) = (-1.0 / 4.0)
                    NS(3) = (1.0 / 4.0)
                    NS(4) = (1.0 / 4.0)
                    NS(5) = (0.0)
                    NS(6) = (0.0)
                    NS(7) = (0.0)
                    NS(8) = (0.0)
                    NS(9) = (0.0)
                    NS(10) = (1.0)
                    NS(11) = (1.0)
                    NS(12) = (-1.0)
                    NS(13) = (-1.0)

                    NT(1) = (1.0 / 4.0)
                    NT(2) = (1.0 / 4.0)
                    NT(3) = (1.0 / 4.0)
                    NT(4) = (1.0 / 4.0)
                    NT(5) = (3.0)
                    NT(6) = (0.0)
                    NT(7) = (0.0)
                    NT(8) = (0.0)
                    NT(9) = (0.0)
                    NT(10) = (-1.0)
                    NT(11) = (-1.0)
                    NT(12) = (-1.0)
                    NT(13) = (-1.0)
                Else
                    ' Xp, Xm, Yp, Ym and Zm are shorthand for 1 ± R, 1 ± S and 1 - T. Zm is the
                    ' divisor in almost every term, so every formula in this branch needs T
                    ' different from 1.
                    Dim Xp As Double, Xm As Double, Yp As Double, Ym As Double, Zp As Double, Zm As Double
                    Xp = (1.0 + R)
                    Xm = (1.0 - R)
                    Yp = (1.0 + S)
                    Ym = (1.0 - S)
                    Zp = (1.0 + T)
                    Zm = (1.0 - T)

                    ' NR(1) applies the product rule to N(1) = (R + S - 1)/4 · B, where B is the
                    ' PYR5 bracket. The first part is B/4, from differentiating the prefactor; the
                    ' second is (R + S - 1)/4 times dB/dR = Yp + S·T/Zm.
                    NR(1) = 1.0 / 4.0 * (Xp * Yp - T + R * S * T / (Zm)) + 1.0 / 4.0 * (Yp + S * T / (Zm)) * (R + S - 1.0)
                    NR(2) = -1.0 / 4.0 * (Xm * Yp - T - R * S * T / (Zm)) + 1.0 / 4.0 * (-Yp - S * T / (Zm)) * (-R + S - 1.0)
                    NR(3) = -1.0 / 4.0 * (Xm * Ym - T + R * S * T / (Zm)) + 1.0 / 4.0 * (-Ym + S * T / (Zm)) * (-R - S - 1.0)
                    NR(4) = 1.0 / 4.0 * (Xp * Ym - T - R * S * T / (Zm)) + 1.0 / 4.0 * (Ym - S * T / (Zm)) * (R - S - 1.0)
                    NR(5) = 0.0
                    ' In NR(6), (Zm - R) - (Zm + R) reduces to -2R, so NR(6) = -R(Zm + S)/Zm. At
                    ' node 6 (0, 1, 0) this is 0, as expected at the node's own peak.
                    NR(6) = (Zm + S) / (2.0 * Zm) * (Zm - R - (Zm + R))
                    NR(7) = -(Zm + S) * (Zm - S) / (2.0 * Zm)
                    NR(8) = (Zm - S) / (2.0 * Zm) * (Zm - R - (Zm + R))
                    NR(9) = (Zm + S) * (Zm - S) / (2.0 * Zm)
                    ' NR(10) comes from N(10) = T(1 + R - T)(1 + S - T)/(1 - T), where 1 + S - T
                    ' is Zm + S. At node 10 (1/2, 1/2, 1/2) it gives 0.5 x 1 / 0.5 = 1.
                    NR(10) = T * (Zm + S) / Zm
                    NR(11) = -T * (Zm + S) / Zm
                    NR(12) = -T * (Zm - S) / Zm
                    NR(13) = T * (Zm - S) / Zm

                    NS(1) = 1.0 / 4.0 * (Xp * Yp - T + R * S * T / (Zm)) + 1.0 / 4.0 * (Xp + R * T / (Zm)) * (R + S - 1.0)
                    NS(2) = 1.0 / 4.0 * (Xm * Yp - T - R * S * T / (Zm)) + 1.0 / 4.0 * (Xm - R * T / (Zm)) * (-R + S - 1.0)
                    NS(3) = -1.0 / 4.0 * (Xm * Ym - T + R * S * T / (Zm)) + 1.0 / 4.0 * (-Xm + R * T / (Zm)) * (-R - S - 1.0)
                    NS(4) = -1.0 / 4.0 * (Xp * Ym - T - R * S * T / (Zm)) + 1.0 / 4.0 * (-Xp - R * T / (Zm)) * (R - S - 1.0)
                    NS(5) = 0.0
                    NS(6) = (Zm + R) * (Zm - R) / (2.0 * Zm)
                    NS(7) = (Zm - R) / (2.0 * Zm) * (Zm - S - (Zm + S))
                    NS(8) = -(Zm + R) * (Zm - R) / (2.0 * Zm)
                    NS(9) = (Zm + R) / (2.0 * Zm) * (Zm - S - (Zm + S))
                    NS(10) = T * (Zm + R) / Zm
                    NS(11) = T * (Zm - R) / Zm
                    NS(12) = -T * (Zm - R) / Zm
                    NS(13) = -T * (Zm + R) / Zm

                    NT(1) = 1.0 / 4.0 * (R + S - 1.0) * (-1.0 + (R * S * Zm + R * S * T) / (Zm ^ 2))
                    NT(2) = 1.0 / 4.0 * (-R + S - 1.0) * (-1.0 - (R * S * Zm + R * S * T) / (Zm ^ 2))
                    NT(3) = 1.0 / 4.0 * (-R - S - 1.0) * (-1.0 + (R * S * Zm + R * S * T) / (Zm ^ 2))
                    NT(4) = 1.0 / 4.0 * (R - S - 1.0) * (-1.0 - (R * S * Zm + R * S * T) / (Zm ^ 2))
                    ' NT(5) = 4T - 1 is d/dT of N(5) = T(2T - 1). At T = 1 it equals 3, the fixed
                    ' value used in the apex branch.
                    NT(5) = 4.0 * T - 1.0
                    ' NT(6) to NT(9) apply the quotient rule to numerator/(2·Zm), with both terms
                    ' written over 4·Zm^2. Here (-2 + 2T) is -2·Zm, the T derivative of (Zm +
                    ' R)(Zm - R), and the last term comes from d(2·Zm)/dT = -2.
                    NT(6) = (((-2.0 + 2.0 * T) * (Zm + S) - (Zm + R) * (Zm - R)) * 2.0 * Zm + 2.0 * (Zm + R) * (Zm - R) * (Zm + S)) / (4.0 * Zm ^ 2)
                    NT(7) = (((-2.0 + 2.0 * T) * (Zm - R) - (Zm + S) * (Zm - S)) * 2.0 * Zm + 2.0 * (Zm + S) * (Zm - S) * (Zm - R)) / (4.0 * Zm ^ 2)
                    NT(8) = (((-2.0 + 2.0 * T) * (Zm - S) - (Zm + R) * (Zm - R)) * 2.0 * Zm + 2.0 * (Zm + R) * (Zm - R) * (Zm - S)) / (4.0 * Zm ^ 2)
                    NT(9) = (((-2.0 + 2.0 * T) * (Zm + R) - (Zm + S) * (Zm - S)) * 2.0 * Zm + 2.0 * (Zm + S) * (Zm - S) * (Zm + R)) / (4.0 * Zm ^ 2)
                    NT(10) = (((1.0 + R - 2.0 * T) * (Zm + S) - T - R * T + (T ^ 2)) * Zm + T * (Zm + R) * (Zm + S)) / (Zm ^ 2)
                    NT(11) = (((1.0 - R - 2.0 * T) * (Zm + S) - T + R * T + (T ^ 2)) * Zm + T * (Zm - R) * (Zm + S)) / (Zm ^ 2)
                    NT(12) = (((1.0 - R - 2.0 * T) * (Zm - S) - T + R * T + (T ^ 2)) * Zm + T * (Zm - R) * (Zm - S)) / (Zm ^ 2)
                    NT(13) = (((1.0 + R - 2.0 * T) * (Zm - S) - T - R * T + (T ^ 2)) * Zm + T * (Zm + R) * (Zm - S)) / (Zm ^ 2)

                End If
            Case ShapeType.WEDGE6
                ' The wedge is the triangle functions times linear functions in t. Nodes 1 to 3
                ' sit at t = -1 and nodes 4 to 6 at t = +1.
                NR(1) = -0.5 * (1.0 - T)
                ' The R and S derivatives split into 0.5(1 - T) for the bottom triangle and 0.5(1
                ' + T) for the top one. At T = -1 the top-layer terms vanish and the bottom ones
                ' become the TRI3 values -1, 1, 0.
                NR(2) = 0.5 * (1.0 - T)
                NR(3) = 0.0
                NR(4) = -0.5 * (1.0 + T)
                NR(5) = 0.5 * (1.0 + T)
                NR(6) = 0.0
                NS(1) = -0.5 * (1.0 - T)
                NS(2) = 0.0
                NS(3) = 0.5 * (1.0 - T)
                NS(4) = -0.5 * (1.0 + T)
                NS(5) = 0.0
                NS(6) = 0.5 * (1.0 + T)
                ' Each NT is ±1/2 times the triangle function of its node. NT(k) + NT(k + 3) = 0,
                ' because nodes k and k + 3 share one triangle function and differ only in the
                ' sign of T.
                NT(1) = -(1.0 - R - S) / 2.0
                NT(2) = -R / 2.0
                NT(3) = -S / 2.0
                NT(4) = (1.0 - R - S) / 2.0
                NT(5) = R / 2.0
                NT(6) = S / 2.0

            Case ShapeType.WEDGE15
                NR(1) = -0.5 * (1.0 - T) * (-T - 2.0 * R - 2.0 * S) - (1.0 - R - S) * (1.0 - T)
                NR(2) = 0.5 * (1.0 - T) * (-T + 2.0 * R - 2.0) + R * (1.0 - T)
                NR(3) = 0.0
                NR(4) = 0.5 * (1.0 + T) * (4.0 * R + 4.0 * S - T - 2.0)
                NR(5) = 0.5 * (1.0 + T) * (T + 2.0 * R - 2.0) + R * (1.0 + T)
                NR(6) = 0.0
                ' NR(7) is d/dR of N(7) = 2R(1 - R - S)(1 - T), the factored form of the long
                ' polynomial in ShapeFunctions. The result is 2(1 - R - S)(1 - T) - 2R(1 - T).
                NR(7) = 2.0 * (1.0 - R - S) * (1.0 - T) - 2.0 * R * (1.0 - T)
                NR(8) = 2.0 * S * (1.0 - T)
                NR(9) = -2.0 * S * (1.0 - T)
                ' N(10) = (1 - R - S)(1 - T^2), so its R derivative is -(1 - T^2). N(11) = R(1 -
                ' T^2) gives +(1 - T^2), and N(12) does not depend on R.
                NR(10) = -(1.0 - T ^ 2)
                NR(11) = 1.0 - T ^ 2
                NR(12) = 0.0
                NR(13) = 2.0 * (1.0 - R - S) * (1.0 + T) - 2.0 * R * (1.0 + T)
                NR(14) = 2.0 * S * (1.0 + T)
                NR(15) = -2.0 * S * (1.0 + T)


                NS(1) = -0.5 * (1.0 - T) * (-T - 2.0 * R - 2.0 * S) - (1.0 - T) * (1.0 - R - S)
                NS(2) = 0.0
                NS(3) = 0.5 * (1.0 - T) * (-T + 2.0 * S - 2.0) + S * (1.0 - T)
                NS(4) = -0.5 * (1.0 + T) * (T - 2.0 * R - 2.0 * S) - (1.0 - R - S) * (1.0 + T)
                NS(5) = 0.0
                NS(6) = 0.5 * (1.0 + T) * (T + 2.0 * S - 2.0) + S * (1.0 + T)

                NS(7) = -2.0 * R * (1.0 - T)
                NS(8) = 2.0 * R * (1.0 - T)
                NS(9) = 2.0 * (1.0 - T) * (1.0 - R - S) - 2.0 * S * (1.0 - T)
                NS(10) = -(1.0 - T ^ 2)
                NS(11) = 0.0
                NS(12) = 1.0 - T ^ 2
                NS(13) = -2.0 * R * (1.0 + T)
                NS(14) = 2.0 * R * (1.0 + T)
                NS(15) = 2.0 * (1.0 + T) * (1.0 - R - S) - 2.0 * S * (1.0 + T)

                NT(1) = -0.5 * (1.0 - R - S) * (-T - 2.0 * R - 2.0 * S) - 0.5 * (1.0 - R - S) * (1.0 - T)
                NT(2) = -0.5 * R * (-T + 2.0 * R - 2.0) - 0.5 * R * (1.0 - T)
                NT(3) = -0.5 * S * (-T + 2.0 * S - 2.0) - 0.5 * S * (1.0 - T)
                NT(4) = 0.5 * (1.0 - R - S) * (T - 2.0 * R - 2.0 * S) + 0.5 * (1.0 - R - S) * (1.0 + T)
                NT(5) = 0.5 * R * (T + 2.0 * R - 2.0) + 0.5 * R * (1.0 + T)
                NT(6) = -0.5 * S + 0.5 * S * 2.0 * T + S ^ 2

                ' NT(7) = -2R(1 - R - S) is d/dT of the same N(7). NT(13) has the opposite sign
                ' because N(13) carries (1 + T) instead of (1 - T).
                NT(7) = -2.0 * R * (1.0 - R - S)
                NT(8) = -2.0 * R * S
                NT(9) = -2.0 * S * (1.0 - R - S)
                NT(10) = -2.0 * T * (1.0 - R - S)
                NT(11) = -2.0 * T * R
                NT(12) = -2.0 * T * S
                NT(13) = 2.0 * R * (1.0 - R - S)
                NT(14) = 2.0 * R * S
                NT(15) = 2.0 * S * (1.0 - R - S)

            Case ShapeType.HEX8
                ' Each term is ±1/8 times the product of (1 ± s) and (1 ± t). The signs match the
                ' node corner coordinates in Node_R, Node_S and Node_T.
                NR(1) = -0.125 * (1.0 + S * -1.0) * (1.0 + T * -1.0)
                NR(2) = 0.125 * (1.0 + S * -1.0) * (1.0 + T * -1.0)
                NR(3) = 0.125 * (1.0 + S * 1.0) * (1.0 + T * -1.0)
                NR(4) = -0.125 * (1.0 + S * 1.0) * (1.0 + T * -1.0)
                NR(5) = -0.125 * (1.0 + S * -1.0) * (1.0 + T * 1.0)
                NR(6) = 0.125 * (1.0 + S * -1.0) * (1.0 + T * 1.0)
                NR(7) = 0.125 * (1.0 + S * 1.0) * (1.0 + T * 1.0)
                NR(8) = -0.125 * (1.0 + S * 1.0) * (1.0 + T * 1.0)
                NS(1) = 0.125 * (1.0 + R * -1.0) * -1.0 * (1.0 + T * -1.0)
                NS(2) = 0.125 * (1.0 + R * 1.0) * -1.0 * (1.0 + T * -1.0)
                NS(3) = 0.125 * (1.0 + R * 1.0) * 1.0 * (1.0 + T * -1.0)
                NS(4) = 0.125 * (1.0 + R * -1.0) * 1.0 * (1.0 + T * -1.0)
                NS(5) = 0.125 * (1.0 + R * -1.0) * -1.0 * (1.0 + T * 1.0)
                NS(6) = 0.125 * (1.0 + R * 1.0) * -1.0 * (1.0 + T * 1.0)
                NS(7) = 0.125 * (1.0 + R * 1.0) * 1.0 * (1.0 + T * 1.0)
                NS(8) = 0.125 * (1.0 + R * -1.0) * 1.0 * (1.0 + T * 1.0)
                NT(1) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * -1.0) * -1.0
                NT(2) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * -1.0) * -1.0
                NT(3) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * 1.0) * -1.0
                NT(4) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * 1.0) * -1.0
                NT(5) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * -1.0) * 1.0
                NT(6) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * -1.0) * 1.0
                NT(7) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * 1.0) * 1.0
                NT(8) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * 1.0) * 1.0

            Case ShapeType.HEX20
                ' XR, XRm, XS, XSm, XT and XTm are 1 ± R, 1 ± S and 1 ± T. RR, SS and TT are 1 -
                ' R^2, 1 - S^2 and 1 - T^2. XR2, XS2 and XT2 are -2R, -2S and -2T, the derivatives
                ' of RR, SS and TT.
                Dim XR As Double, XRm As Double, XS As Double, XSm As Double, XT As Double, XTm As Double
                Dim RR As Double, SS As Double, TT As Double
                Dim XR2 As Double, XS2 As Double, XT2 As Double

                XR = 1.0 + R
                XRm = 1.0 - R
                XS = 1.0 + S
                XSm = 1.0 - S
                XT = 1.0 + T
                XTm = 1.0 - T
                RR = 1.0 - (R * R)
                SS = 1.0 - (S * S)
                TT = 1.0 - (T * T)
                XR2 = -2.0 * R
                XS2 = -2.0 * S
                XT2 = -2.0 * T

                ' The corner rows apply the product rule to N(1) = RM·SM·TM - RM·SS·TM - RR·SM·TM
                ' - RM·SM·TT. At corner 1 (-1, -1, -1), where XSm = XTm = 2, SS = TT = 0 and XR2 =
                ' 2, NR(1) = 0.125(-4 - 8) = -1.5.
                NR(1) = (0.125 * (-XSm * XTm + SS * XTm - XR2 * XSm * XTm + XSm * TT))
                NR(2) = (0.125 * (XSm * XTm - XR2 * XSm * XTm - SS * XTm - XSm * TT))
                NR(3) = (0.125 * (XS * XTm - XR2 * XS * XTm - SS * XTm - XS * TT))
                NR(4) = (0.125 * (-XS * XTm - XR2 * XS * XTm + SS * XTm + XS * TT))
                NR(5) = (0.125 * (-XSm * XT + SS * XT - XR2 * XSm * XT + XSm * TT))
                NR(6) = (0.125 * (XSm * XT - XR2 * XSm * XT - SS * XT - XSm * TT))
                NR(7) = (0.125 * (XS * XT - XR2 * XS * XT - SS * XT - XS * TT))
                NR(8) = (0.125 * (-XS * XT - XR2 * XS * XT + SS * XT + XS * TT))
                NR(9) = (0.25 * (XR2 * XSm * XTm))
                NR(10) = (0.25 * (SS * XTm))
                NR(11) = (0.25 * (XR2 * XS * XTm))
                NR(12) = (0.25 * (-SS * XTm))
                NR(13) = (0.25 * (-XSm * TT))
                NR(14) = (0.25 * (XSm * TT))
                NR(15) = (0.25 * (XS * TT))
                NR(16) = (0.25 * (-XS * TT))
                NR(17) = (0.25 * (XR2 * XSm * XT))
                NR(18) = (0.25 * (SS * XT))
                NR(19) = (0.25 * (XR2 * XS * XT))
                NR(20) = (0.25 * (-SS * XT))

                ' The NS and NT rows are written in the order 7, 8, 5, 6, 3, 4, 1, 2, followed by
                ' midside pairs. Each index from 1 to 20 is assigned exactly once, so the order
                ' has no effect on the result.
                NS(7) = (0.125 * (XR * XT - RR * XT - XR * XS2 * XT - XR * TT))
                NS(8) = (0.125 * (XRm * XT - RR * XT - XRm * XS2 * XT - XRm * TT))
                NS(5) = (0.125 * (-XRm * XT - XRm * XS2 * XT + RR * XT + XRm * TT))
                NS(6) = (0.125 * (-XR * XT + RR * XT - XR * XS2 * XT + XR * TT))

                NS(3) = (0.125 * (XR * XTm - RR * XTm - XR * XS2 * XTm - XR * TT))
                NS(4) = (0.125 * (XRm * XTm - RR * XTm - XRm * XS2 * XTm - XRm * TT))
                NS(1) = (0.125 * (-XRm * XTm - XRm * XS2 * XTm + RR * XTm + XRm * TT))
                NS(2) = (0.125 * (-XR * XTm + RR * XTm - XR * XS2 * XTm + XR * TT))

                NS(19) = (0.25 * (RR * XT))
                NS(20) = (0.25 * (XRm * XS2 * XT))
                NS(17) = (0.25 * (-RR * XT))
                NS(18) = (0.25 * (XR * XS2 * XT))

                NS(11) = (0.25 * (RR * XTm))
                NS(12) = (0.25 * (XRm * XS2 * XTm))
                NS(9) = (0.25 * (-RR * XTm))
                NS(10) = (0.25 * (XR * XS2 * XTm))

                NS(15) = (0.25 * (XR * TT))
                NS(16) = (0.25 * (XRm * TT))
                NS(13) = (0.25 * (-XRm * TT))
                NS(14) = (0.25 * (-XR * TT))

                NT(7) = (0.125 * (XR * XS - RR * XS - XR * SS - XR * XS * XT2))
                NT(8) = (0.125 * (XRm * XS - RR * XS - XRm * SS - XRm * XS * XT2))

                NT(5) = (0.125 * (XRm * XSm - XRm * SS - RR * XSm - XRm * XSm * XT2))
                NT(6) = (0.125 * (XR * XSm - RR * XSm - XR * SS - XR * XSm * XT2))
                NT(3) = (0.125 * (-XR * XS + RR * XS + XR * SS - XR * XS * XT2))
                NT(4) = (0.125 * (-XRm * XS + RR * XS + XRm * SS - XRm * XS * XT2))

                NT(1) = (0.125 * (-XRm * XSm + XRm * SS + RR * XSm - XRm * XSm * XT2))
                NT(2) = (0.125 * (-XR * XSm + RR * XSm + XR * SS - XR * XSm * XT2))
                NT(19) = (0.25 * (RR * XS))
                NT(20) = (0.25 * (XRm * SS))

                NT(17) = (0.25 * (RR * XSm))
                NT(18) = (0.25 * (XR * SS))

                NT(11) = (0.25 * (-RR * XS))
                NT(12) = (0.25 * (-XRm * SS))

                NT(9) = (0.25 * (-RR * XSm))
                NT(10) = (0.25 * (-XR * SS))

                ' NT(15) = 0.25·XR·XS·XT2 is d/dT of N(15) = 0.25·RP·SP·TT, because d(1 - T^2)/dT
                ' = -2T.
                NT(15) = (0.25 * (XR * XS * XT2))
                NT(16) = (0.25 * (XRm * XS * XT2))

                NT(13) = (0.25 * (XRm * XSm * XT2))
                NT(14) = (0.25 * (XR * XSm * XT2))
        End Select


    End Sub
    ''' <summary>
    ''' Writes shape-function values into a 1-based N of at least EType + 1 entries. At any point
    ''' the values sum to 1. At the centre of HEX8, for example, each of the 8 values is 0.125.
    ''' </summary>
    Public Sub ShapeFunctions(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByVal N() As Double)
        ShapeFunctions(R, S, T, N, Shape)
    End Sub

    ''' <summary>
    ''' Uses the same shape switch as the derivative routine. A shape with no case, such as
    ''' ShapeType.None, leaves N untouched rather than throwing, so stale values from an earlier
    ''' call would remain in a reused array.
    ''' </summary>
    Public Shared Sub ShapeFunctions(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByVal N() As Double, ByVal overrideShape As ShapeType)
        Select Case overrideShape
            Case ShapeType.LINE2
                N(1) = 1.0 - R
                N(2) = R

            Case ShapeType.LINE3
                ' LINE3 nodes sit at R = 0, 1/2 and 1. At R = 1/2 the values are 1/2 x 0 = 0, 4 x
                ' 1/2 x 1/2 = 1 and -1/2 x 0 = 0.
                N(1) = (1.0 - R) * (1.0 - 2.0 * R)
                N(2) = 4.0 * R * (1.0 - R)
                N(3) = -R * (1.0 - 2.0 * R)

            Case ShapeType.TRI3
                N(1) = 1.0 - R - S
                N(2) = R
                N(3) = S

            Case ShapeType.TRI6
                ' Corner functions go to the odd slots 1, 3 and 5, and edge functions to 2, 4 and
                ' 6, following the node numbering.
                N(1) = (1.0 - R - S) * (1.0 - R - S - R - S)
                N(3) = R * (R + R - 1.0)
                N(5) = S * (S + S - 1.0)
                N(2) = 4.0 * (1.0 - R - S) * R
                N(4) = 4.0 * R * S
                N(6) = 4.0 * S * (1.0 - R - S)

            Case ShapeType.QUAD4
                ' QUAD4 is bilinear on [0,1]^2. At the centre (1/2, 1/2) each of the four values
                ' is 1/4.
                N(1) = (1.0 - R) * (1.0 - S)
                N(2) = R * (1.0 - S)
                N(3) = R * S
                N(4) = S * (1.0 - R)

            Case ShapeType.QUAD8
                ' QUAD8 corner functions vanish at the midsides; for example, N(1) at node 2 (1/2,
                ' 0) is (1/2)(1)(1 - 1) = 0. At the centre (1/2, 1/2) each corner value is -1/4
                ' and each midside value 1/2, so the sum is -1 + 2 = 1.
                N(1) = (1.0 - R) * (1.0 - S) * (1.0 - 2.0 * R - 2.0 * S)
                N(2) = 4.0 * R * (1.0 - S) * (1.0 - R)
                N(3) = -R * (1.0 - S) * (1.0 - 2.0 * R + 2.0 * S)
                N(4) = 4.0 * R * S * (1.0 - S)
                N(5) = -R * S * (3.0 - 2.0 * R - 2.0 * S)
                N(6) = 4.0 * R * S * (1.0 - R)
                N(7) = -S * (1.0 - R) * (1.0 + 2.0 * R - 2.0 * S)
                N(8) = 4.0 * S * (1.0 - R) * (1.0 - S)

            Case ShapeType.TET4
                N(1) = 1.0 - R - S - T
                N(2) = R
                N(3) = S
                N(4) = T

            Case ShapeType.TET10
                ' At the centroid (1/4, 1/4, 1/4), the corner values are 2/16 - 1/4 = -1/8 each,
                ' and the midsides are 4 x 1/4 x 1/4 = 1/4 each. The sum is 4 x (-1/8) + 6 x (1/4)
                ' = 1.
                Dim _4R As Double, _4S As Double, _4T As Double
                _4R = 4.0 * R
                _4S = 4.0 * S
                _4T = 4.0 * T
                N(1) = 2.0 * R ^ 2 + 2.0 * S ^ 2 + 2.0 * T ^ 2 + 4.0 * R * S + 4.0 * R * T + 4.0 * S * T - 3.0 * R - 3.0 * S - 3.0 * T + 1.0
                N(2) = 2.0 * R ^ 2 - R
                N(3) = 2.0 * S ^ 2 - S
                N(4) = 2.0 * T ^ 2 - T
                N(5) = _4R * (1.0 - R - S - T)
                N(6) = 4.0 * R * S
                N(7) = _4S * (1.0 - R - S - T)
                N(8) = _4T * (1.0 - R - S - T)
                N(9) = 4.0 * R * T
                N(10) = 4.0 * S * T


            Case ShapeType.PYR5
                ' This has no apex branch, unlike the derivative routine. At T = 1, the R*S*T/(1 -
                ' T) term divides by zero, so callers must keep T below 1.
                N(1) = 1.0 / 4.0 * ((1.0 + R) * (1.0 + S) - T + R * S * T / (1.0 - T))
                N(2) = 1.0 / 4.0 * ((1.0 - R) * (1.0 + S) - T - R * S * T / (1.0 - T))
                N(3) = 1.0 / 4.0 * ((1.0 - R) * (1.0 - S) - T + R * S * T / (1.0 - T))
                N(4) = 1.0 / 4.0 * ((1.0 + R) * (1.0 - S) - T - R * S * T / (1.0 - T))
                N(5) = T

            Case ShapeType.PYR13
                ' Each corner function is (±R ± S - 1)/4 times the PYR5 bracket, and the prefactor
                ' vanishes at the midside nodes. At node 6 (0, 1, 0), for example, N(1)'s
                ' prefactor is (0 + 1 - 1)/4 = 0. N(5) = T(2T - 1) is 1 at the apex and 0 at T =
                ' 1/2, where nodes 10 to 13 sit.
                N(1) = 1.0 / 4.0 * (R + S - 1.0) * ((1.0 + R) * (1.0 + S) - T + R * S * T / (1.0 - T))
                N(2) = 1.0 / 4.0 * (-R + S - 1.0) * ((1.0 - R) * (1.0 + S) - T - R * S * T / (1.0 - T))
                N(3) = 1.0 / 4.0 * (-R - S - 1.0) * ((1.0 - R) * (1.0 - S) - T + R * S * T / (1.0 - T))
                N(4) = 1.0 / 4.0 * (R - S - 1.0) * ((1.0 + R) * (1.0 - S) - T - R * S * T / (1.0 - T))
                N(5) = T * (2.0 * T - 1.0)
                ' At node 6 (0, 1, 0), N(6) is 1 x 1 x 2 / 2 = 1. As with the other pyramid terms,
                ' the 2(1 - T) divisor requires T below 1.
                N(6) = (1.0 + R - T) * (1.0 - R - T) * (1.0 + S - T) / (2.0 * (1.0 - T))
                N(7) = (1.0 + S - T) * (1.0 - S - T) * (1.0 - R - T) / (2.0 * (1.0 - T))
                N(8) = (1.0 + R - T) * (1.0 - R - T) * (1.0 - S - T) / (2.0 * (1.0 - T))
                N(9) = (1.0 + S - T) * (1.0 - S - T) * (1.0 + R - T) / (2.0 * (1.0 - T))
                N(10) = T * (1.0 + R - T) * (1.0 + S - T) / (1.0 - T)
                N(11) = T * (1.0 - R - T) * (1.0 + S - T) / (1.0 - T)
                N(12) = T * (1.0 - R - T) * (1.0 - S - T) / (1.0 - T)
                N(13) = T * (1.0 + R - T) * (1.0 - S - T) / (1.0 - T)


            Case ShapeType.WEDGE6
                ' Each value is a TRI3 function times (1 ∓ T)/2. At the centre (1/3, 1/3, 0) each
                ' of the six values is 1/3 x 1/2 = 1/6.
                N(1) = (1.0 - R - S) / 2.0 * (1.0 - T)
                N(2) = R / 2.0 * (1.0 - T)
                N(3) = S / 2.0 * (1.0 - T)
                N(4) = (1.0 - R - S) / 2.0 * (1.0 + T)
                N(5) = R / 2.0 * (1.0 + T)
                N(6) = S / 2.0 * (1.0 + T)

            Case ShapeType.WEDGE15
                Dim RS As Double
                ' RS holds 1 - R - S, the triangle coordinate of nodes 1, 4 and 10. The corner
                ' polynomials are expanded forms. At node 1 (0, 0, -1), N(1) is -1 - 0.5 + 1 + 0.5
                ' + 1 = 1.
                RS = (1.0 - S - R)
                N(1) = -RS + 0.5 * RS * T + (RS ^ 2) + 0.5 * RS * (T ^ 2) - (RS ^ 2) * T
                N(2) = -R + 0.5 * R * T + (R ^ 2) + 0.5 * R * (T ^ 2) - (R ^ 2) * T
                N(3) = -S + 0.5 * S * T + (S ^ 2) + 0.5 * S * (T ^ 2) - (S ^ 2) * T
                N(4) = -RS - 0.5 * RS * T + (RS ^ 2) + 0.5 * RS * (T ^ 2) + (RS ^ 2) * T
                N(5) = -R - 0.5 * R * T + (R ^ 2) + 0.5 * R * (T ^ 2) + (R ^ 2) * T
                N(6) = -S - 0.5 * S * T + (S ^ 2) + 0.5 * S * (T ^ 2) + (S ^ 2) * T
                ' N(7) collects to 2·R·RS·(1 - T), which is 1 at node 7 (1/2, 0, -1): 2 x 1/2 x
                ' 1/2 x 2. N(13) to N(15) are the same products with (1 + T), and N(8), N(9),
                ' N(14) and N(15) use the other two coordinate pairs.
                N(7) = R - S + RS - R * T + S * T - RS * T - (R ^ 2) + (S ^ 2) - (RS ^ 2) + (R ^ 2) * T - (S ^ 2) * T + (RS ^ 2) * T
                N(8) = R + S - RS - R * T - S * T + RS * T - (R ^ 2) - (S ^ 2) + (RS ^ 2) + (R ^ 2) * T + (S ^ 2) * T - (RS ^ 2) * T
                N(9) = -R + S + RS + R * T - S * T - RS * T + (R ^ 2) - (S ^ 2) - (RS ^ 2) - (R ^ 2) * T + (S ^ 2) * T + (RS ^ 2) * T
                ' N(10) to N(12) are a triangle coordinate times 1 - T^2. They reach 1 at T = 0,
                ' where nodes 10 to 12 sit, and vanish on both end faces.
                N(10) = RS - RS * (T ^ 2)
                N(11) = R - R * (T ^ 2)
                N(12) = S - S * (T ^ 2)
                N(13) = R - S + RS + R * T - S * T + RS * T - (R ^ 2) + (S ^ 2) - (RS ^ 2) - (R ^ 2) * T + (S ^ 2) * T - (RS ^ 2) * T
                N(14) = R + S - RS + R * T + S * T - RS * T - (R ^ 2) - (S ^ 2) + (RS ^ 2) - (R ^ 2) * T - (S ^ 2) * T + (RS ^ 2) * T
                N(15) = -R + S + RS - R * T + S * T + RS * T + (R ^ 2) - (S ^ 2) - (RS ^ 2) + (R ^ 2) * T - (S ^ 2) * T - (RS ^ 2) * T

            Case ShapeType.HEX8
                ' Each HEX8 value is 1/8 times three factors of 1 ± coordinate, with signs taken
                ' from the node's corner. At (1, 1, 1) only N(7) is non-zero: 0.125 x 2 x 2 x 2 =
                ' 1.
                N(1) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * -1.0) * (1.0 + T * -1.0)
                N(2) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * -1.0) * (1.0 + T * -1.0)
                N(3) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * 1.0) * (1.0 + T * -1.0)
                N(4) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * 1.0) * (1.0 + T * -1.0)
                N(5) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * -1.0) * (1.0 + T * 1.0)
                N(6) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * -1.0) * (1.0 + T * 1.0)
                N(7) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * 1.0) * (1.0 + T * 1.0)
                N(8) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * 1.0) * (1.0 + T * 1.0)


            Case ShapeType.HEX20
                Dim RR As Double, SS As Double, TT As Double
                Dim RM As Double, RP As Double
                Dim SM As Double, SP As Double
                Dim TM As Double, TP As Double

                ' RP, RM, SP, SM, TP and TM are 1 ± R, 1 ± S and 1 ± T, and RR, SS and TT are 1 -
                ' R^2, 1 - S^2 and 1 - T^2. R2, S2 and T2 are set below, but no line of this block
                ' reads them.
                RP = (1.0 + R)
                RM = (1.0 - R)
                SP = (1.0 + S)
                SM = (1.0 - S)
                TP = (1.0 + T)
                TM = (1.0 - T)
                RR = (1.0 - R * R)
                SS = (1.0 - S * S)
                TT = (1.0 - T * T)

                Dim R2 As Double, S2 As Double, T2 As Double

                R2 = -2.0 * R
                S2 = -2.0 * S
                T2 = -2.0 * T

                ' Corner check: at node 1, (-1,-1,-1), RM = SM = TM = 2 and RR = SS = TT = 0, so
                ' N(1) = 0.125 x 8 = 1.
                N(7) = 0.125 * (RP * SP * TP - RR * SP * TP - RP * SS * TP - RP * SP * TT)
                ' Corner functions vanish at the midsides. For example, N(1) at midside node 9 (0,
                ' -1, -1), where RM = RR = 1, SM = TM = 2 and SS = TT = 0, is 0.125(4 - 0 - 4 - 0)
                ' = 0.
                N(8) = 0.125 * (RM * SP * TP - RR * SP * TP - RM * SS * TP - RM * SP * TT)
                N(5) = 0.125 * (RM * SM * TP - RM * SS * TP - RR * SM * TP - RM * SM * TT)
                N(6) = 0.125 * (RP * SM * TP - RR * SM * TP - RP * SS * TP - RP * SM * TT)

                N(3) = 0.125 * (RP * SP * TM - RR * SP * TM - RP * SS * TM - RP * SP * TT)
                N(4) = 0.125 * (RM * SP * TM - RR * SP * TM - RM * SS * TM - RM * SP * TT)
                N(1) = 0.125 * (RM * SM * TM - RM * SS * TM - RR * SM * TM - RM * SM * TT)
                N(2) = 0.125 * (RP * SM * TM - RR * SM * TM - RP * SS * TM - RP * SM * TT)

                ' Each midside function is 0.25 times one factor of the form 1 - x^2 and two
                ' linear factors. N(19) at node 19 (0, 1, 1) gives 0.25 x 1 x 2 x 2 = 1.
                N(19) = 0.25 * RR * SP * TP
                N(20) = 0.25 * RM * SS * TP
                N(17) = 0.25 * RR * SM * TP
                N(18) = 0.25 * RP * SS * TP

                N(11) = 0.25 * RR * SP * TM
                N(12) = 0.25 * RM * SS * TM
                N(9) = 0.25 * RR * SM * TM
                N(10) = 0.25 * RP * SS * TM

                N(15) = 0.25 * RP * SP * TT
                N(16) = 0.25 * RM * SP * TT
                N(13) = 0.25 * RM * SM * TT
                N(14) = 0.25 * RP * SM * TT
        End Select

    End Sub
    ' Inverts the node values for the given shape (i.e., counterclockwise to clockwise or vice versa)
    Public Sub InvertNodeValues(ByVal nodeValues() As Double, Optional ByVal overrideShape As ShapeType = ShapeType.None)
        ' Reverses the node order of a flat element's nodal values, which flips its orientation.
        ' Any other shape leaves nodeValues untouched.
        Dim N(20) As Double
        ' shiftArray stays True only for the four flat shapes listed below. For any other shape it
        ' is cleared, and nodeValues is returned as it came in.
        Dim shiftArray As Boolean = True
        ' The ShapeType.None default tells the method to use the element's own Shape. Any other
        ' value is used as given, even if it differs from the element's shape.
        If overrideShape = ShapeType.None Then overrideShape = Shape
        Select Case overrideShape
            Case ShapeType.TRI3
                ' TRI3 swaps nodes 1 and 2. Walking 2-1-3 reverses the direction around the
                ' triangle. QUAD4 swaps 1-2 and 3-4 in the same way.
                N(1) = nodeValues(2) : N(2) = nodeValues(1) : N(3) = nodeValues(3)
            Case ShapeType.TRI6
                ' Reading the ring 1-2-3-4-5-6 backward from corner 3 gives 3, 2, 1, 6, 5, 4.
                ' Corners stay in the odd slots and midsides in the even ones, and node 2, between
                ' corners 1 and 3, keeps slot 2.
                N(1) = nodeValues(3) : N(2) = nodeValues(2) : N(3) = nodeValues(1)
                N(4) = nodeValues(6) : N(5) = nodeValues(5) : N(6) = nodeValues(4)

            Case ShapeType.QUAD4
                N(1) = nodeValues(2) : N(2) = nodeValues(1) : N(3) = nodeValues(4)
                N(4) = nodeValues(3)
            Case ShapeType.QUAD8
                ' Higher-order shapes keep corner/midside alternation: the ring is read backwards
                ' starting at corner 3.
                N(1) = nodeValues(3) : N(2) = nodeValues(2) : N(3) = nodeValues(1)
                N(4) = nodeValues(8) : N(5) = nodeValues(7) : N(6) = nodeValues(6)
                N(7) = nodeValues(5) : N(8) = nodeValues(4)
            Case Else
                shiftArray = False
        End Select
        ' The new order is built in N and copied back, not swapped in place. In place, the first
        ' write would overwrite a value still needed; in TRI3, for example, slot 1 takes old value
        ' 2 while slot 2 needs old value 1.
        If shiftArray Then
            ' N has 21 slots, so nodeValues may hold at most 21 entries or Array.Copy throws.
            ' Index 0, and any slot past the shape's node count, is overwritten with 0.
            Array.Copy(N, nodeValues, nodeValues.Length)
        End If
    End Sub

    ' Returns whether or not the element is inverted

#End Region

End Class
