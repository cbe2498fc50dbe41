''' <summary>
''' Computes the cross-section area of a beam from a negative shape code and up to four dimensions,
''' A to D, in meters. Shape_Area picks one formula per code. The ASCII sketches above two of the
''' codes show how A, B, C and D lie on those sections. Some shapes reuse the formula of another: T2
''' matches T, H matches I, and N matches U. A result of exactly zero, whether from zero dimensions
''' or an unknown code, is returned as 1.0.
''' </summary>
Module BeamShapes

    ''' <summary>
    ''' The codes are negative Shorts. Shape_Area compares its Integer ShapeID against them after
    ''' widening.
    ''' </summary>
    Public Const SHAPE_C As Short = -1
    Public Const SHAPE_T As Short = -2
    Public Const SHAPE_L As Short = -3
    Public Const SHAPE_I As Short = -4
    Public Const SHAPE_BOX As Short = -5
    Public Const SHAPE_RECT As Short = -6
    Public Const SHAPE_TUBE As Short = -7
    Public Const SHAPE_ROUND_BAR As Short = -8
    Public Const SHAPE_N As Short = -9
    Public Const SHAPE_U As Short = -10
    '/* T -section with different flange and web thickness which can have a gusset (except T=0)                               */
    '/*                       2C      \                                                                                     */
    '/*                      <------ >|\                                                                                    */
    '/*     1A                       | |        ---  ^                                                                      */
    '/*     ^   +--------------------+ |         ^   |                                                                      */
    '/*     |   |                    | |        4A   |                                                                      */
    '/*     |   |                    | |         v   |                                                                      */
    '/*   B |   +------+      +------+ |          ^  |3B                                                                    */
    '/*     |         2C\    /2C      |T        1B  |                                                                      */
    '/*     |           \    /        |          v  |                                                                      */
    '/*     |            \  /         |          ^  DY                                                                     */
    '/*     |             \/          |         3B  |                                                                      */
    '/*     v             /\          | ---      v  |                                                                      */
    '/*                  /  \         |          ^  |                                                                      */
    '/*                 <-- 2C                  4A  |                                                                      */
    '/*                  <-A->                  v   v                                                                      */
    Public Const SHAPE_T2 As Short = -11
    '/* H - section (Note H=0 definition differs from Oasys euro, aly etc.)                                                  */
    '/*                     <----------A--->                                                                                 */
    '/*                      ---+-----------+  ^                                                                             */
    '/* 1A                      |           | 4A|                                                                             */
    '/*  |                      |           | v|                                                                             */
    '/*  |                      +-----+-----+  | F                                                                           */
    '/*  |                            | 3B|   |                                                                             */
    '/*  |                            |   |   |                                                                             */
    '/*  | B                          |   |  H| DY                                                                          */
    '/*  |                            |   |   |                                                                             */
    '/*  |                            |   |   |                                                                             */
    '/*  |                      +-----+-----+  | F                                                                           */
    '/*  |                      |           | ^|                                                                             */
    '/*  v                      |           | 4A                                                                             */
    '/*                         ---+-----------+ v                                                                           */
    Public Const SHAPE_H As Short = -12

    ' Parameters are in meters
    Public Function Shape_Area(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double

        Dim retVal As Double
        Select Case ShapeID
            Case SHAPE_C
                ' Two flanges, each A wide and C thick, plus a web of thickness D over the
                ' remaining height B − 2C. For A=0.1, B=0.2, C=0.01 and D=0.005 this gives 0.002 +
                ' 0.18 × 0.005 = 0.0029.
                retVal = 2 * A * C + (B - 2 * C) * D
            Case SHAPE_T
                ' can handle any A=0 or B=0 or C=0 or D=0
                retVal = (A * C) + (B * D)
            Case SHAPE_L
                ' can handle any A=0 or B=0 or A=C or B=D or C=0 or D=0
                retVal = (A * C) + (B - C) * C
            Case SHAPE_I
                ' can handle any A=0 or B=0 or A=2C or C=0
                retVal = (A - 2 * C) * D + (2 * B * C)
            Case SHAPE_BOX
                ' can handle any A=0 or B=0 or C=0
                retVal = 2 * A * C + 2 * (B - 2 * C) * C
            Case SHAPE_RECT
                retVal = A * B
            Case SHAPE_TUBE
                ' A and B are used as the outer and inner radii. For A=0.05 and B=0.04 the area is
                ' π × (0.0025 − 0.0016) ≈ 0.002827.
                retVal = Math.PI * Math.Pow(A, 2) - Math.PI * Math.Pow(B, 2)
            Case SHAPE_ROUND_BAR
                ' A is the radius. For A=0.01 the area is π × 0.0001 ≈ 0.000314.
                retVal = Math.PI * Math.Pow(A, 2)
            Case SHAPE_N
                ' A base of B × C plus two legs of height A − C and thickness C. For A=0.05, B=0.1
                ' and C=0.005 this gives 0.0005 + 0.00045 = 0.00095.
                retVal = B * C + (A - C) * C * 2
            Case SHAPE_U
                retVal = B * C + (A - C) * C * 2
            Case SHAPE_T2
                retVal = (A * C) + (B * D)
            Case SHAPE_H
                retVal = (A - 2 * C) * D + (2 * B * C)
        End Select

        If retVal = 0.0 Then retVal = 1.0
        Return retVal
    End Function

End Module
