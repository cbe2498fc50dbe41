' Builds local coordinate frames for line and shell elements and integrates finite element loads
' into nodal load vectors and stiffness contributions. The orientation functions turn
' ElementWrapper node coordinates into 3x3 direction-cosine matrices. The shell frame is then
' reused by the body-load code to flatten a shell into local X-Y coordinates before a 2D
' integration. Body loads integrate a uniform source over lines, areas or solids using Gauss
' points supplied by the element. Face loads dispatch on the face shape to a point value, edge
' quadrature (EdgeLoad) or surface quadrature (SurfaceLoad). Arrays are 1-based throughout with
' index 0 unused, and three-component load vectors place node n's X, Y and Z at 3n-2, 3n-1 and 3n.
Imports System.Math
''' <summary>
''' Every method is Shared and the class declares no fields, so each result depends only on the
''' element, model and arguments passed in.
''' </summary>
Friend Class ElementMatrices


#Region " Orientation"
#Region " Orientation - Line-2"

    ''' <summary>Transformation matrix for any 2-node line</summary>
    ''' <remarks></remarks>
    Public Shared Function OrientationTransformMatrixLine2(ByVal ThisElement As ElementWrapper, ByVal is3d As Boolean) As LittleMatrix
        ' Rows of the returned 3x3 matrix are the local X, Y and Z axes in global components.
        ' Three cases are handled: a 3D element with a user V vector, any 2D element (rotation
        ' about global Z only), and a 3D element without a V vector, which falls back to the
        ' default frame.
        Dim SizeX, SSizeX, SSizeY, SSizeZ As Double
        Dim ReturnMatrix As LittleMatrix
        If is3d And ThisElement.Orientation.Way = OrientationType.VectorV Then
            ' Local X is the unit vector from node 1 to node 2, and SizeX is the element length.
            SizeX = Sqrt((ThisElement.GetX(2) - ThisElement.GetX(1)) ^ 2 + (ThisElement.GetY(2) - ThisElement.GetY(1)) ^ 2 + (ThisElement.GetZ(2) - ThisElement.GetZ(1)) ^ 2)
            SSizeX = (ThisElement.GetX(2) - ThisElement.GetX(1)) / SizeX
            SSizeY = (ThisElement.GetY(2) - ThisElement.GetY(1)) / SizeX
            SSizeZ = (ThisElement.GetZ(2) - ThisElement.GetZ(1)) / SizeX
            ' The arrays are sized 3 so that indices 1..3 hold the components and index 0 is
            ' unused. V and W are filled inside UVWfromUV; arrays are reference types, so writes
            ' there reach these arrays even though they are passed ByVal.
            Dim U(3) As Double
            Dim V(3) As Double
            Dim W(3) As Double
            U(1) = SSizeX : U(2) = SSizeY : U(3) = SSizeZ
            UVWfromUV(U, V, W, ThisElement)
            ReturnMatrix = New LittleMatrix(3, 3)
            ' The local axes are stored as rows, so multiplying this matrix by a global vector
            ' gives that vector's local components.
            ReturnMatrix(1, 1) = U(1) : ReturnMatrix(1, 2) = U(2) : ReturnMatrix(1, 3) = U(3)
            ReturnMatrix(2, 1) = V(1) : ReturnMatrix(2, 2) = V(2) : ReturnMatrix(2, 3) = V(3)
            ReturnMatrix(3, 1) = W(1) : ReturnMatrix(3, 2) = W(2) : ReturnMatrix(3, 3) = W(3)
        ElseIf Not is3d Then
            ' Planar rotation. Example: nodes (0,0) and (3,4) give length 5 and cosines 0.6 and
            ' 0.8, so the rows are (0.6, 0.8, 0), (-0.8, 0.6, 0) and (0, 0, 1), and the third row
            ' keeps global Z.
            SizeX = Math.Sqrt((ThisElement.GetX(2) - ThisElement.GetX(1)) ^ 2 + (ThisElement.GetY(2) - ThisElement.GetY(1)) ^ 2)
            SSizeX = (ThisElement.GetX(2) - ThisElement.GetX(1)) / SizeX
            SSizeY = (ThisElement.GetY(2) - ThisElement.GetY(1)) / SizeX
            ReturnMatrix = New LittleMatrix(3, 3)
            ReturnMatrix(1, 1) = SSizeX : ReturnMatrix(1, 2) = SSizeY : ReturnMatrix(1, 3) = 0
            ReturnMatrix(2, 1) = -SSizeY : ReturnMatrix(2, 2) = SSizeX : ReturnMatrix(2, 3) = 0
            ReturnMatrix(3, 1) = 0 : ReturnMatrix(3, 2) = 0 : ReturnMatrix(3, 3) = 1.0
        Else '    No vector, 3D
            ' Reached when is3d is True and Orientation.Way is anything other than VectorV.
            ReturnMatrix = OrientationTransformMatrixLine2Default3D(ThisElement.GetX(1), ThisElement.GetY(1), ThisElement.GetZ(1), ThisElement.GetX(2), ThisElement.GetY(2), ThisElement.GetZ(2))
        End If
        Return ReturnMatrix
    End Function
    ''' <summary>
    ''' Gets a default transform matrix for a line in 3D
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Function OrientationTransformMatrixLine2Default3D(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As LittleMatrix
        'Create a transform matrix for a link.
        Dim sizex As Double
        ' The first row is the unit direction of the line. The second row is kept horizontal (zero
        ' Z component) unless the line is nearly vertical. In that case it is built in the Y-Z
        ' plane instead, so that neither normalizing denominator approaches zero.
        Dim SSizeX As Double
        Dim SSizeY As Double
        Dim SSizeZ As Double
        Dim ReturnMatrix As LittleMatrix
        ReturnMatrix = New LittleMatrix(3, 3)
        sizex = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
        SSizeX = (x2 - x1) / sizex
        SSizeY = (y2 - y1) / sizex
        SSizeZ = (z2 - z1) / sizex
        ReturnMatrix(1, 1) = SSizeX
        ReturnMatrix(1, 2) = SSizeY
        ReturnMatrix(1, 3) = SSizeZ
        'Special case:  Line is parallel to Z
        If (IsParallelToZ(x1, y1, z1, x2, y2, z2)) Then
            ' Nearly vertical line. Example: (0,0,0) to (0,0,2) gives X row (0,0,1) and Y row
            ' (0,1,0). The reverse node order first gives (0,-1,0), and the sign flip for SSizeZ <
            ' 0 turns that back into (0,1,0), so local Y follows global +Y for either order.
            ReturnMatrix(2, 1) = 0
            ReturnMatrix(2, 2) = SSizeZ / Math.Sqrt(SSizeZ ^ 2 + SSizeY ^ 2)
            ReturnMatrix(2, 3) = -SSizeY / Math.Sqrt(SSizeZ ^ 2 + SSizeY ^ 2)
            If (SSizeZ < 0) Then
                ReturnMatrix(2, 2) = -ReturnMatrix(2, 2)
                ReturnMatrix(2, 3) = -ReturnMatrix(2, 3)
            End If
        Else
            'Y vector = Z cross X
            ReturnMatrix(2, 1) = -ReturnMatrix(1, 2) / Math.Sqrt(SSizeX ^ 2 + SSizeY ^ 2)
            ' Example: a line along global X gives the Y row (0,1,0). A line along (1,1,0)/sqrt(2)
            ' gives (-0.7071, 0.7071, 0), a horizontal axis perpendicular to the line.
            ReturnMatrix(2, 2) = ReturnMatrix(1, 1) / Math.Sqrt(SSizeX ^ 2 + SSizeY ^ 2)
            ReturnMatrix(2, 3) = 0
        End If
        'Z vector = X cross Y
        ReturnMatrix(3, 1) = -ReturnMatrix(1, 3) * ReturnMatrix(2, 2)
        ' The third row is formed from the first two rows. For a line along global X it becomes
        ' (0,0,1). For the upward vertical example it becomes (-1,0,0).
        ReturnMatrix(3, 2) = ReturnMatrix(1, 3) * ReturnMatrix(2, 1)
        ReturnMatrix(3, 3) = ReturnMatrix(1, 1) * ReturnMatrix(2, 2) - ReturnMatrix(1, 2) * ReturnMatrix(2, 1)
        Return ReturnMatrix
    End Function

    ''' <summary>
    ''' Completes an orthonormal frame from the unit local X vector U and the element's reference V
    ''' vector, then rolls the frame about U by Orientation.AngleDegrees. V and W are written in
    ''' place for the caller.
    ''' </summary>
    Private Shared Sub UVWfromUV(ByVal U() As Double, ByVal V() As Double, ByVal W() As Double, ByVal thisElement As ElementWrapper)
        Dim TEMP As Double, MAG_V As Double
        Dim VX As Double, VY As Double, VZ As Double
        Dim theta As Double    'Radians

        'First U x orientation vector
        Dim UCrossRef(3) As Double
        ' Takes U x ref here, then (U x ref) x U below, which leaves the part of the reference
        ' vector that is perpendicular to a unit U. Example: U = (1,0,0) and ref = (1,1,0) give U
        ' x ref = (0,0,1) and V = (0,1,0).
        UCrossRef(1) = U(2) * thisElement.Orientation.VectorVZ - U(3) * thisElement.Orientation.VectorVY
        UCrossRef(2) = U(3) * thisElement.Orientation.VectorVX - U(1) * thisElement.Orientation.VectorVZ
        UCrossRef(3) = U(1) * thisElement.Orientation.VectorVY - U(2) * thisElement.Orientation.VectorVX
        V(1) = UCrossRef(2) * U(3) - UCrossRef(3) * U(2)
        V(2) = UCrossRef(3) * U(1) - UCrossRef(1) * U(3)
        V(3) = UCrossRef(1) * U(2) - UCrossRef(2) * U(1)
        ' Before normalization, V's length equals the length of the reference vector times the
        ' sine of its angle to U.
        MAG_V = VectorMagnitude(V)
        VX = V(1) / MAG_V
        VY = V(2) / MAG_V
        VZ = V(3) / MAG_V
        theta = thisElement.Orientation.AngleDegrees * Math.PI / 180.0
        ' Rodrigues rotation of V about axis U by theta: V cos + (U x V) sin + U (U.V)(1 - cos).
        ' TEMP is close to zero because V is already perpendicular to U. Example: theta = 90
        ' degrees turns V = (0,1,0) about U = (1,0,0) into (0,0,1).
        TEMP = (U(1) * VX + U(2) * VY + U(3) * VZ) * (1.0 - Cos(theta))

        V(1) = U(1) * TEMP + VX * Cos(theta) + (-U(3) * VY + U(2) * VZ) * Sin(theta)
        V(2) = U(2) * TEMP + VY * Cos(theta) + (-U(1) * VZ + U(3) * VX) * Sin(theta)
        V(3) = U(3) * TEMP + VZ * Cos(theta) + (-U(2) * VX + U(1) * VY) * Sin(theta)
        ' W is produced from U and V by CommonUtilities.CrossProduct, which receives W's elements
        ' as its last three arguments.
        CommonUtilities.CrossProduct(U(1), U(2), U(3), V(1), V(2), V(3), W(1), W(2), W(3))
    End Sub

    ''' <summary>
    ''' Compares the horizontal projection of the segment with its vertical rise and returns True
    ''' when the ratio is below 0.0001, for example a drift of 0.00005 over a rise of 1. Abs makes
    ''' downward lines qualify too. When z2 equals z1 the division yields Infinity or NaN; neither
    ''' passes the test, so the result is False.
    ''' </summary>
    Public Shared Function IsParallelToZ( _
            ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
            ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As Boolean
        Return (Abs(Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2) / (z2 - z1)) < 0.0001)
    End Function

#End Region
#Region " Orientation - Shells"

    ''' <param name="B">The returned matrix</param>
    ''' <remarks></remarks>
    Public Shared Sub OrientationTransformMatrixShell(ByVal ThisElement As ElementWrapper, ByRef B(,) As Double)

#Region " Declare"
        ' Returns in B a matrix whose columns, not rows as in OrientationTransformMatrixLine2, are
        ' local X, local Y and the unit shell normal in global components. The caller dimensions B
        ' to at least (3,3). The normal comes from two vectors joining opposite side midpoints,
        ' and local X comes from the branch chosen by Orientation.Way.
        Dim NormalCrossU(3) As Double
        Dim SX2(3) As Double
        Dim VX1(3) As Double
        Dim VY2(3) As Double
        Dim ShellNormal(3) As Double
        Dim VX0(3) As Double
        Dim VY0(3) As Double
        ' x(component, node) holds up to 9 nodes, with index 0 unused in both dimensions.
        Dim x(3, 9) As Double
        Dim SY2(3) As Double
        Dim SX1(3) As Double
        Dim SY1(3) As Double
        Dim K As Integer
        Dim VX1Length, VY2Length, NormalLength, SUMMAG As Double
#End Region

        'Transform matrix is returned in B(3,3)
        For K = 1 To ThisElement.EType
            x(1, K) = ThisElement.GetX(K)
            x(2, K) = ThisElement.GetY(K)
            x(3, K) = ThisElement.GetZ(K)
        Next K 'Extract the node coord of the elem 
        'Midpoints of the element sides
        If ThisElement.Shape = ShapeType.QUAD4 Then
            ' Side midpoints of corners 1-2-3-4. VX1 later runs from the 4-1 midpoint to the 2-3
            ' midpoint, and VY2 runs from the 1-2 midpoint to the 3-4 midpoint.
            For K = 1 To 3
                SY2(K) = 0.5 * (x(K, 1) + x(K, 2))
                SX1(K) = 0.5 * (x(K, 2) + x(K, 3))
                SY1(K) = 0.5 * (x(K, 3) + x(K, 4))
                SX2(K) = 0.5 * (x(K, 4) + x(K, 1))
            Next K
        ElseIf ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9 Then
            ' Quadratic quads have their corners at odd node numbers 1, 3, 5 and 7, so the same
            ' midpoints are taken between those nodes.
            For K = 1 To 3
                SY2(K) = 0.5 * (x(K, 1) + x(K, 3))
                SX1(K) = 0.5 * (x(K, 3) + x(K, 5))
                SY1(K) = 0.5 * (x(K, 5) + x(K, 7))
                SX2(K) = 0.5 * (x(K, 7) + x(K, 1))
            Next K
        ElseIf ThisElement.Shape = ShapeType.TRI3 Then
            ' For a triangle the points are the vertices themselves, so VX1 becomes node 2 minus
            ' node 1 and VY2 becomes node 3 minus node 1.
            For K = 1 To 3
                SY2(K) = x(K, 1)
                SX1(K) = x(K, 2)
                SY1(K) = x(K, 3)
                SX2(K) = x(K, 1)
            Next K
        ElseIf ThisElement.Shape = ShapeType.TRI6 Then
            ' The six-node triangle uses corners 1, 3 and 5, and both VX1 and VY2 start at the
            ' midpoint of corners 1 and 3.
            For K = 1 To 3
                SY2(K) = 0.5 * (x(K, 1) + x(K, 3))
                SX1(K) = 0.5 * (x(K, 3) + x(K, 5))
                SY1(K) = 0.5 * (x(K, 5) + x(K, 1))
                SX2(K) = 0.5 * (x(K, 1) + x(K, 3))
            Next K
        End If

        For K = 1 To 3
            VX1(K) = SX1(K) - SX2(K)
            VY2(K) = SY1(K) - SY2(K)
        Next K

        VX1Length = VectorMagnitude(VX1)

        VY2Length = VectorMagnitude(VY2)
        'Normal to the shell
        ShellNormal(1) = VX1(2) * VY2(3) - VX1(3) * VY2(2)
        ShellNormal(2) = VX1(3) * VY2(1) - VX1(1) * VY2(3)
        ShellNormal(3) = VX1(1) * VY2(2) - VX1(2) * VY2(1)
        NormalLength = VectorMagnitude(ShellNormal)

        ' A degenerate face with collinear corners gives NormalLength = 0 and NaN components.
        ShellNormal(1) = ShellNormal(1) / NormalLength
        ShellNormal(2) = ShellNormal(2) / NormalLength
        ShellNormal(3) = ShellNormal(3) / NormalLength

        ' Selects how the in-plane local X direction VX0 is found before it is normalized below.
        Select Case ThisElement.Orientation.Way
            Case OrientationType.DefaultWay
                If ThisElement.Shape = ShapeType.QUAD4 Or ThisElement.Shape = ShapeType.TRI3 Then
                    ' The default X follows the first edge: node 1 to node 2 for linear faces, and
                    ' node 1 to node 3 for quadratic faces, whose second corner is node 3.
                    VX0(1) = ThisElement.GetX(2) - ThisElement.GetX(1)
                    VX0(2) = ThisElement.GetY(2) - ThisElement.GetY(1)
                    VX0(3) = ThisElement.GetZ(2) - ThisElement.GetZ(1)
                ElseIf ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9 Or ThisElement.Shape = ShapeType.TRI6 Then
                    VX0(1) = ThisElement.GetX(3) - ThisElement.GetX(1)
                    VX0(2) = ThisElement.GetY(3) - ThisElement.GetY(1)
                    VX0(3) = ThisElement.GetZ(3) - ThisElement.GetZ(1)
                End If
                'Project the first edge onto the shell plane
                Dim UnitNormal As New LittleMatrix(3, 3)
                ' I - n n^T removes the normal component of a vector. Example: with n = (0,0,1)
                ' the matrix is diag(1,1,0), so an edge (1,0,0.2) projects to (1,0,0). VX0's
                ' components are handed to MatrixVectorMultiply, and the normalization below
                ' treats VX0 as the projected edge.
                UnitNormal(1, 1) = 1 - ShellNormal(1) ^ 2
                UnitNormal(1, 2) = -ShellNormal(1) * ShellNormal(2)
                UnitNormal(1, 3) = -ShellNormal(1) * ShellNormal(3)
                UnitNormal(2, 1) = -ShellNormal(2) * ShellNormal(1)
                UnitNormal(2, 2) = 1 - ShellNormal(2) ^ 2
                UnitNormal(2, 3) = -ShellNormal(2) * ShellNormal(3)
                UnitNormal(3, 1) = -ShellNormal(3) * ShellNormal(1)
                UnitNormal(3, 2) = -ShellNormal(3) * ShellNormal(2)
                UnitNormal(3, 3) = 1 - ShellNormal(3) ^ 2
                UnitNormal.MatrixVectorMultiply(VX0(1), VX0(2), VX0(3))
            Case OrientationType.VectorU
                ' (n x u) x n is the projection of the user U vector onto the shell plane, the
                ' same projection the default branch performs with a matrix. Example: n = (0,0,1)
                ' and u = (1,0,1) give n x u = (0,1,0) and VX0 = (1,0,0).
                NormalCrossU(1) = ShellNormal(2) * ThisElement.Orientation.VectorUZ - ShellNormal(3) * ThisElement.Orientation.VectorUY
                NormalCrossU(2) = ShellNormal(3) * ThisElement.Orientation.VectorUX - ShellNormal(1) * ThisElement.Orientation.VectorUZ
                NormalCrossU(3) = ShellNormal(1) * ThisElement.Orientation.VectorUY - ShellNormal(2) * ThisElement.Orientation.VectorUX
                VX0(1) = NormalCrossU(2) * ShellNormal(3) - NormalCrossU(3) * ShellNormal(2)
                VX0(2) = NormalCrossU(3) * ShellNormal(1) - NormalCrossU(1) * ShellNormal(3)
                VX0(3) = NormalCrossU(1) * ShellNormal(2) - NormalCrossU(2) * ShellNormal(1)
        End Select
        ' Normalizing X makes VY0 = n x X unit length as well, because n and X are perpendicular
        ' unit vectors, so VY0 needs no further scaling.
        SUMMAG = VectorMagnitude(VX0)
        VX0(1) = VX0(1) / SUMMAG
        VX0(2) = VX0(2) / SUMMAG
        VX0(3) = VX0(3) / SUMMAG

        ' Cross product to find Y vector
        VY0(1) = ShellNormal(2) * VX0(3) - ShellNormal(3) * VX0(2)
        VY0(2) = ShellNormal(3) * VX0(1) - ShellNormal(1) * VX0(3)
        VY0(3) = ShellNormal(1) * VX0(2) - ShellNormal(2) * VX0(1)

        'Transformation matrix.
        B(1, 1) = VX0(1)        'X-local components
        B(1, 2) = VY0(1)        'Y-local components
        B(1, 3) = ShellNormal(1)       'Z-local components
        B(2, 1) = VX0(2)
        B(2, 2) = VY0(2)
        B(2, 3) = ShellNormal(2)
        B(3, 1) = VX0(3)
        B(3, 2) = VY0(3)
        B(3, 3) = ShellNormal(3)

    End Sub

    ''' <summary>
    ''' Derives a U orientation vector for quad shells from their geometry. The vector between side
    ''' midpoints is rotated in the global X-Y plane by half the amount the two midside vectors
    ''' deviate from a right angle, then normalized. Shapes other than QUAD4, QUAD8 and QUAD9 return
    ''' at once, leaving the three outputs as the caller passed them.
    ''' </summary>
    Public Shared Sub ConvertLegacyShellOrientationToUVector( _
            ByVal ThisElement As ElementWrapper, _
            ByRef orientationUx As Double, _
            ByRef orientationUy As Double, _
            ByRef orientationUz As Double)

        '
        ' Check if the element is a quad shell
        '
        If ThisElement.Shape = ShapeType.QUAD4 Or ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9 Then
        Else
            Exit Sub
        End If

#Region " Declare"
        Dim SX1(3) As Double
        Dim SY1(3) As Double
        Dim SX2(3) As Double
        Dim SY2(3) As Double
        Dim VX1(3) As Double
        Dim VY2(3) As Double
        Dim RotatedU(3) As Double
        Dim x(3, 9) As Double
        Dim K As Integer
        Dim VX1Length As Double
        Dim VY2Length As Double
        Dim TEM As Double
        Dim S_R As Double
        Dim SUMMAG As Double
        Dim SUMQUAD As Double
#End Region

        ' Gathers coordinates and midpoints the same way as OrientationTransformMatrixShell,
        ' without the triangle cases.
        For K = 1 To ThisElement.EType
            x(1, K) = ThisElement.GetX(K)
            x(2, K) = ThisElement.GetY(K)
            x(3, K) = ThisElement.GetZ(K)
        Next K

        'Midpoints of the element sides
        If ThisElement.Shape = ShapeType.QUAD4 Then
            For K = 1 To 3
                SY2(K) = 0.5 * (x(K, 1) + x(K, 2))
                SX1(K) = 0.5 * (x(K, 2) + x(K, 3))
                SY1(K) = 0.5 * (x(K, 3) + x(K, 4))
                SX2(K) = 0.5 * (x(K, 4) + x(K, 1))
            Next K
        ElseIf ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9 Then
            For K = 1 To 3
                SY2(K) = 0.5 * (x(K, 1) + x(K, 3))
                SX1(K) = 0.5 * (x(K, 3) + x(K, 5))
                SY1(K) = 0.5 * (x(K, 5) + x(K, 7))
                SX2(K) = 0.5 * (x(K, 7) + x(K, 1))
            Next K
        End If
        For K = 1 To 3
            VX1(K) = SX1(K) - SX2(K)
            VY2(K) = SY1(K) - SY2(K)
        Next K
        VX1Length = VectorMagnitude(VX1)
        VY2Length = VectorMagnitude(VY2)

        'Angle between the two midside vectors
        SUMQUAD = VX1(1) * VY2(1) + VX1(2) * VY2(2) + VX1(3) * VY2(3)
        ' Dividing by both lengths makes SUMQUAD the cosine of the angle between VX1 and VY2.
        SUMQUAD /= VX1Length * VY2Length
        ' Atan(-c/Sqrt(1-c^2)) + 2 Atan(1) is the arccosine of c, so TEM is the angle in radians
        ' and S_R is half its difference from pi/2. Example: a rectangle gives c = 0, TEM = pi/2
        ' and S_R = 0, so U is simply VX1 normalized. A 60-degree skew gives TEM = pi/3 and S_R =
        ' pi/12 (15 degrees).
        TEM = Atan(-SUMQUAD / Sqrt(-SUMQUAD * SUMQUAD + 1.0)) + 2.0 * Atan(1.0)
        S_R = 0.5 * (1.57079632679488 - TEM)

        'Rotate the first midside vector
        RotatedU(1) = Cos(S_R) * VX1(1) - Sin(S_R) * VX1(2)
        RotatedU(2) = Sin(S_R) * VX1(1) + Cos(S_R) * VX1(2)
        RotatedU(3) = VX1(3)
        SUMMAG = VectorMagnitude(RotatedU)

        orientationUx = RotatedU(1) / SUMMAG
        orientationUy = RotatedU(2) / SUMMAG
        orientationUz = RotatedU(3) / SUMMAG

    End Sub

#End Region
#End Region
    ''' <summary>
    ''' Length of a 1-based three-component vector; element 0 is ignored.
    ''' </summary>
    Private Shared Function VectorMagnitude(ByRef VECTOR() As Double) As Double
        Return Math.Sqrt(VECTOR(1) ^ 2 + VECTOR(2) ^ 2 + VECTOR(3) ^ 2)
    End Function

    ' Transforms the X and Y coordinates of the element nodes with TRANSF.
    Public Shared Sub SH_TRANSFM(ByVal ThisElement As ElementWrapper, _
                                 ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef TRANSF(,) As Double)
        ' Replaces each node's X and Y with its components along the first and second columns of
        ' TRANSF. With the matrix from OrientationTransformMatrixShell these are local in-plane
        ' coordinates, the same mapping Apply1DofBodyLoad writes out inline. Z is read but left
        ' unchanged.
        Dim B As Integer
        Dim Storage As Double
        For B = 1 To ThisElement.EType
            ' Storage keeps the original X, because X(B) is overwritten before the new Y, which
            ' needs the old value, is computed.
            Storage = X(B)
            X(B) = TRANSF(1, 1) * X(B) + TRANSF(2, 1) * Y(B) _
                   + TRANSF(3, 1) * Z(B)
            Y(B) = TRANSF(1, 2) * Storage + TRANSF(2, 2) * Y(B) _
                   + TRANSF(3, 2) * Z(B)
        Next B
    End Sub

#Region " Volumetric Loads"
    ''' <summary>
    ''' Consistent nodal load for a uniform volumetric source Q0. At each Gauss point, P1(J,1) gains
    ''' the weight times Q0 times N_J times the value InvertAndDet3x3 returns for the Jacobian.
    ''' Results are added into P1, so the caller starts from a cleared array, as Apply1DofBodyLoad
    ''' does.
    ''' </summary>
    Public Shared Sub BodyLoad1dof3D(ByVal ThisElement As ElementWrapper, ByVal Q0 As Double, _
            ByRef P1(,) As Double)
        Dim ARY3(3, 3) As Double
        Dim I As Integer, J As Integer
        Dim TEM As Double
        ' These arrays are sized by EType, so node-indexed entries run from 1 to EType.
        Dim s(ThisElement.EType) As Double
        Dim GradientR(ThisElement.EType) As Double
        Dim GradientS(ThisElement.EType) As Double
        Dim GradientT(ThisElement.EType) As Double
        ' The same (False, False) arguments go to the point count, coordinates and weights, so all
        ' three come from one rule.
        For I = 1 To ThisElement.NumberOfGaussianPoints(False, False)
            ThisElement.ShapeFunctions(ThisElement.GP_R(I, False, False), ThisElement.GP_S(I, False, False), ThisElement.GP_T(I, False, False), s, ShapeType.AnyTrue)

            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(I, False, False), ThisElement.GP_S(I, False, False), _
                                                 ThisElement.GP_T(I, False, False), GradientR, GradientS, GradientT, ShapeType.AnyTrue)

            Dim WE = ThisElement.GaussWeight(I, False, False)
            Dim DXDR As Double = 0.0
            Dim DXDS As Double = 0.0
            Dim DXDT As Double = 0.0
            Dim DYDR As Double = 0.0
            Dim DYDS As Double = 0.0
            Dim DYDT As Double = 0.0
            Dim DZDR As Double = 0.0
            Dim DZDS As Double = 0.0
            Dim DZDT As Double = 0.0
            ' Jacobian entries: the derivative of each global coordinate along r, s and t, summed
            ' over all nodes.
            For J = 1 To ThisElement.EType
                DXDR = DXDR + GradientR(J) * ThisElement.GetX(J)
                DXDS = DXDS + GradientS(J) * ThisElement.GetX(J)
                DXDT = DXDT + GradientT(J) * ThisElement.GetX(J)
                DYDR = DYDR + GradientR(J) * ThisElement.GetY(J)
                DYDS = DYDS + GradientS(J) * ThisElement.GetY(J)
                DYDT = DYDT + GradientT(J) * ThisElement.GetY(J)
                DZDR = DZDR + GradientR(J) * ThisElement.GetZ(J)
                DZDS = DZDS + GradientS(J) * ThisElement.GetZ(J)
                DZDT = DZDT + GradientT(J) * ThisElement.GetZ(J)
            Next J
            ' Rows hold the derivatives along r, s and t; columns hold x, y and z.
            ARY3(1, 1) = DXDR : ARY3(1, 2) = DYDR : ARY3(1, 3) = DZDR
            ARY3(2, 1) = DXDS : ARY3(2, 2) = DYDS : ARY3(2, 3) = DZDS
            ARY3(3, 1) = DXDT : ARY3(3, 2) = DYDT : ARY3(3, 3) = DZDT
            ' ARY3 is passed as both input and output. Only the returned value is used afterwards,
            ' as the volume scale at this point.
            TEM = CommonUtilities.InvertAndDet3x3(ARY3, ARY3)
            For J = 1 To ThisElement.EType
                P1(J, 1) = P1(J, 1) + WE * Q0 _
                           * s(J) * TEM
            Next J
        Next I
    End Sub

    ''' <summary>
    ''' 2D counterpart of BodyLoad1dof3D: the Jacobian determinant comes from X and Y only and is
    ''' multiplied by Thickness. X and Y are passed in explicitly so callers can supply projected
    ''' shell coordinates instead of the stored ones. Results are added into column 1 of LoadVector.
    ''' </summary>
    Public Shared Sub BodyLoad1dof2D(ByVal ThisElement As ElementWrapper, ByRef LoadVector(,) As Double, ByVal Q0 As Double, ByVal Thickness As Double, ByVal X() As Double, ByVal Y() As Double)
        Dim I As Integer, J As Integer
        Dim dblJacobianDeterminant As Double
        Dim GradientR(ThisElement.EType) As Double
        Dim GradientS(ThisElement.EType) As Double
        Dim s(ThisElement.EType) As Double

        For I = 1 To ThisElement.NumberOfGaussianPoints(False, False)
            Dim WE As Double = ThisElement.GaussWeight(I, False, False)
            ' t is 0 and its derivative array is Nothing, since only r and s vary on a surface
            ' element.
            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(I, False, False), ThisElement.GP_S(I, False, False),
                                                 0, GradientR, GradientS, Nothing, ShapeType.AnyTrue)
            ThisElement.ShapeFunctions(ThisElement.GP_R(I, False, False), ThisElement.GP_S(I, False, False), 0, s, ShapeType.AnyTrue)
            ' When Inverted is True for these coordinates, the shape values and both derivative
            ' arrays all pass through InvertNodeValues together. This keeps them consistent with
            ' each other before they are paired with X and Y.
            If ThisElement.Inverted(X, Y) Then
                ThisElement.InvertNodeValues(s, ShapeType.AnyTrue)
                ThisElement.InvertNodeValues(GradientR, ShapeType.AnyTrue)
                ThisElement.InvertNodeValues(GradientS, ShapeType.AnyTrue)
            End If
            ' NOW CALCULATE THE JACOBIAN
            Dim DXDR As Double = 0.0
            Dim DXDS As Double = 0.0
            Dim DYDR As Double = 0.0
            Dim DYDS As Double = 0.0
            For J = 1 To ThisElement.EType
                DXDR = DXDR + GradientR(J) * X(J)
                DYDR = DYDR + GradientR(J) * Y(J)
                DXDS = DXDS + GradientS(J) * X(J)
                DYDS = DYDS + GradientS(J) * Y(J)
            Next J
            ' Example: if x = r and y = s, then DXDR = DYDS = 1 and DXDS = DYDR = 0, so the
            ' determinant is 1 and each point adds WE * Q0 * N_J * Thickness.
            dblJacobianDeterminant = DXDR * DYDS - DYDR * DXDS
            For J = 1 To ThisElement.EType
                LoadVector(J, 1) = LoadVector(J, 1) + WE * Q0 * s(J) * dblJacobianDeterminant * Thickness
            Next J
        Next I
    End Sub

    ''' <summary>
    ''' Lumped load for a uniform source along a line. Entries are assigned, not accumulated, and
    ''' each is a share of Q0 times cross-section times ThisElement.Length3D.
    ''' </summary>
    Public Shared Sub BodyLoad1dofLine(ByVal ThisElement As ElementWrapper, ByRef A As Double, ByRef A2 As Double, ByRef Q0 As Double, ByRef P(,) As Double)
        Dim L As Double = ThisElement.Length3D
        ' Two-node line: half goes to each end, with node 2 using A2. Example: Q0 = 10, A = 2 and
        ' L = 3 give 30 at node 1.
        If ThisElement.Shape = ShapeType.LINE2 Then
            P(1, 1) = Q0 * A * L * 0.5
            P(2, 1) = Q0 * A2 * L * 0.5
        Else
            '  THREE-NODE BARS
            P(1, 1) = Q0 * A * L * 1.0 / 6.0
            ' Every shape other than LINE2 takes this branch, which shares Q0*A*L as 1/6, 4/6 and
            ' 1/6 with the middle share on node 2. Example: Q0*A*L = 60 gives 10, 40 and 10.
            P(2, 1) = Q0 * A * L * 4.0 / 6.0
            P(3, 1) = Q0 * A * L * 1.0 / 6.0
        End If
    End Sub

#Region " Apply 1D DOF Body Load "
    ''' <summary>
    ''' Computes the nodal load of a uniform body source on element elemId for one degree of freedom
    ''' and passes each node's share to equations.ApplyLoad. The shape selects line, area or solid
    ''' integration. Area shapes in a model that is not 2D are treated as shells and integrated in
    ''' their own plane.
    ''' </summary>
    Public Shared Sub Apply1DofBodyLoad(ByVal model As ModelData, ByVal equations As ILoadable,
                                        ByVal dof As PointLoad.PointLoadType,
                                        ByVal value As Double, ByVal elemId As Integer)
        ' One column with rows for up to 20 nodes, which covers the largest listed shape, HEX20;
        ' row 0 is unused.
        Dim bP1(20, 1) As Double

        Dim thisElement As ElementWrapper = model.element(elemId)
        Dim material As MaterialWrapper = thisElement.Material

        Array.Clear(bP1, 0, bP1.Length)             ' Zero it.

        Select Case thisElement.Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                ' For a DCCurrent3D model with an Extensive material no line load is computed, so
                ' bP1 stays zero and zero loads are passed on below.
                If model.AnalysisType = AnalysisTypeType.DCCurrent3D And
                    material.EMType = ElectromagneticPropertiesType.Extensive Then
                    'DC Current "line load" 3D cannot be done.
                Else
                    Dim A As Double = material.CalcArea1
                    Dim A2 As Double = material.CalcArea2
                    ElementMatrices.BodyLoad1dofLine(thisElement, A, A2, value, bP1)
                End If
            Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                If model.Is2D Then
                    Dim X(9) As Double
                    Dim Y(9) As Double
                    For I As Integer = 1 To thisElement.EType
                        X(I) = thisElement.GetX(I)
                        Y(I) = thisElement.GetY(I)
                    Next I
                    ' Material thickness scales the integral only for ElectroStatic2D and
                    ' PotentialFlow2D; other 2D analyses integrate with unit thickness.
                    If model.AnalysisType = AnalysisTypeType.ElectroStatic2D Or
                       model.AnalysisType = AnalysisTypeType.PotentialFlow2D Then
                        ElementMatrices.BodyLoad1dof2D(thisElement, bP1, value, material.CalcThickNess, X, Y)
                    Else
                        ElementMatrices.BodyLoad1dof2D(thisElement, bP1, value, 1.0, X, Y)
                    End If
                Else
                    'Shell case
                    'get orientation matrix/local X-Y only
                    Dim X(9) As Double
                    Dim Y(9) As Double
                    Dim UNIT_TO_LO(3, 3) As Double
                    ' Columns 1 and 2 of the shell transform are local X and Y, so the dot
                    ' products below give in-plane coordinates and the 2D integration sees the
                    ' shell's own flat area.
                    ElementMatrices.OrientationTransformMatrixShell(thisElement, UNIT_TO_LO)
                    For I As Integer = 1 To thisElement.EType
                        X(I) = UNIT_TO_LO(1, 1) * thisElement.GetX(I) + UNIT_TO_LO(2, 1) * thisElement.GetY(I) + _
                            UNIT_TO_LO(3, 1) * thisElement.GetZ(I)
                        Y(I) = UNIT_TO_LO(1, 2) * thisElement.GetX(I) + UNIT_TO_LO(2, 2) * thisElement.GetY(I) + _
                            UNIT_TO_LO(3, 2) * thisElement.GetZ(I)
                    Next I
                    ElementMatrices.BodyLoad1dof2D(thisElement, bP1, value, material.CalcThickNess, X, Y)
                End If

            ' All solid shapes are integrated in 3D.
            Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                ElementMatrices.BodyLoad1dof3D(thisElement, value, bP1)
            Case Else
                ' Any other shape raises an exception before any load is applied.
                Throw New Exception("E235534")
        End Select
        ' thisElement(I) supplies the node that receives local node I's share, and the final
        ' argument is 1 in every call.
        For I As Integer = 1 To thisElement.EType
            equations.ApplyLoad(thisElement(I), dof, bP1(I, 1), 1)
        Next I
    End Sub
#End Region
#End Region

#Region " FACE LOADS"
#Region " ForcePerArea"
    ''' <summary>Identifies a face load and dispatches to the matching integration</summary>
    Public Shared Function LoadVectorForcePerArea(ByVal thisElement As ElementWrapper, _
         ByVal faceID As Integer, _
         ByVal pX0 As Double, ByVal pY0 As Double, ByVal pZ0 As Double, _
         ByVal is2D As Boolean, ByVal isAxi As Boolean, _
         ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double) As Double()
        'Note: pX0, pY0... etc,... are the pressure magnitudes in global direction
        Dim results(3 * thisElement.EType) As Double
        ' Returns an array of 3*EType+1 entries with node n's X, Y and Z forces at 3n-2, 3n-1 and
        ' 3n. A point face puts the pressure times AreaOfFace on its single node. Edge faces are
        ' converted to force per length by the edge thickness. Other faces use SurfaceLoad with c0
        ' = 0 and c1 = -1, which makes THETA1 equal 1, so localTemp holds the integral of each
        ' shape function over the face.
        Select Case thisElement.FaceShape(faceID)
            Case FaceShapeType.Point
                Dim nodeNumber = thisElement.FaceCornerNode(1, faceID)
                Dim area = thisElement.AreaOfFace(faceID, False, Nothing, Nothing, Nothing)
                results(nodeNumber * 3 - 2) = pX0 * area
                results(nodeNumber * 3 - 1) = pY0 * area
                results(nodeNumber * 3 - 0) = pZ0 * area
            ' Example: a pressure of 5 on an edge of thickness 0.1 becomes 0.5 per unit length
            ' before LoadVectorForcePerLength integrates it.
            Case FaceShapeType.Line2, FaceShapeType.Line3
                Dim thickness = thisElement.ThicknessOfEdge(faceID, isAxi)
                results = LoadVectorForcePerLength(thisElement, faceID, pX0 * thickness,
                                                   pY0 * thickness, pZ0 * thickness, is2D, X, Y, Z)
            Case Else
                Dim localTemp(thisElement.EType) As Double
                ' isPressure is False, so localTemp receives one entry per node; the returned
                ' matrix is not kept.
                SurfaceLoad(thisElement, faceID, localTemp, 0.0, -1.0, is2D, 0.0, False, Nothing, X, Y, Z)
                For i As Integer = 1 To thisElement.EType
                    results(i * 3 - 2) = localTemp(i) * pX0
                    results(i * 3 - 1) = localTemp(i) * pY0
                    results(i * 3 - 0) = localTemp(i) * pZ0
                Next
        End Select
        Return results
    End Function
#End Region
#Region " Pressure Limit-to-2D"
    ''' <summary>
    ''' Force per length along an edge.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function LoadVectorForcePerLength(ByVal thisElement As ElementWrapper,
                                                    ByVal faceID As Integer,
                                                    ByVal pX0 As Double, ByVal pY0 As Double, ByVal pZ0 As Double,
                                                    ByVal is2D As Boolean, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double) As Double()
        'Note: pX0, pY0... etc,... are the pressure magnitudes in global direction
        Dim results As Double()
        ' Array.Resize on the unassigned array creates a zeroed array of 3*EType+1 entries, so
        ' faces that are not lines return all zeros.
        Array.Resize(results, 3 * thisElement.EType + 1)
        If thisElement.FaceShape(faceID) = FaceShapeType.Line2 Or thisElement.FaceShape(faceID) = FaceShapeType.Line3 Then
            Dim localTemp(thisElement.EType) As Double
            ' Thickness 1, perimeter 1, c0 = 0 and c1 = -1 make EdgeLoad fill localTemp with the
            ' length integral of each shape function. For a straight two-node edge of length 4
            ' that is 2 at each end node.
            EdgeLoad(thisElement, faceID, localTemp, 1.0, 1.0, 0.0, -1.0, is2D, 0.0, X, Y, Z)
            For i As Integer = 1 To thisElement.EType
                results(i * 3 - 2) = localTemp(i) * pX0
                results(i * 3 - 1) = localTemp(i) * pY0
                results(i * 3 - 0) = localTemp(i) * pZ0
            Next
        End If
        Return results
    End Function
    ''' <summary>
    ''' Adds a Robin face term for one degree of freedom: the c0 part goes in as a stiffness matrix
    ''' and the -c1 forcing goes in as nodal loads.
    ''' </summary>
    Public Shared Sub ApplyRobinBoundary( _
                    ByVal model As ModelData, _
                    ByVal equations As ILoadable, _
                    ByVal dof As PointLoad.PointLoadType, _
                    ByVal thisElement As ElementWrapper, _
                    ByVal material As MaterialWrapper, _
                    ByVal c0 As Double, _
                    ByVal c1 As Double, _
                    ByVal faceId As Integer)
        '
        ' Robin boundary conditions specify a linear combination
        ' of the values and derivatives of the dependent variable.
        '
        Dim f(20) As Double
        Dim thickness As Double
        Dim Area As Double = 0.0
        '
        ' Apply c0 as part of the element stiffness matrix,
        ' and build a load vector for the forcing term.
        '
        If (model.AnalysisType = AnalysisTypeType.MagnetoStatic2D) Then
            ' MagnetoStatic2D works per unit thickness; every other analysis uses the material
            ' thickness.
            thickness = 1
        Else
            thickness = material.CalcThickNess
        End If
        ' f has room for nodes 1 to 20, and only face-node entries carry values after the call.
        Dim stiffness = RobinBoundaryGeneral(thisElement, faceId, f, thickness, material.CalcArea1(), material.CalcPerimeter1(), c0, c1, model.Is2D, Area)
        equations.ApplyStiffnessMatrix(stiffness)
        For i As Integer = 1 To thisElement.EType
            equations.ApplyLoad(thisElement(i), dof, f(i), 1)
        Next
    End Sub
#End Region
#Region " Robin"
    '
    '  Robin boundary conditions specify a linear combination of the
    '  values and derivatives of the dependent variable.
    '  Returns the stiffness contribution of c0 and fills the load vector from c1.
    '
    Public Shared Function RobinBoundaryGeneral(ByVal thisElement As ElementWrapper,
                                                ByVal FaceID As Integer,
                                                ByRef P() As Double, ByVal Thickness As Double,
                                                ByVal endArea As Double, ByVal perimeter As Double,
                                                ByVal c0 As Double, ByVal c1 As Double,
                                                ByVal is2D As Boolean,
                                 Optional ByRef AreaOutput As Double = 0.0, Optional ByVal deformedX() As Double = Nothing,
                                 Optional ByVal deformedY() As Double = Nothing, Optional ByVal deformedZ() As Double = Nothing) As ElementMatrix
        ' A point face, the end of a line, uses the end area directly with no integration.
        ' Example: c0 = 2, c1 = 3 and endArea = 0.5 give a diagonal stiffness of 1 and a load of
        ' -1.5 on that node.
        If thisElement.FaceShape(FaceID) = FaceShapeType.Point Then
            '
            ' End coefficients
            '
            Dim stiffness As New ElementMatrix(thisElement.EType, thisElement.Dofs, thisElement.Links, False)
            stiffness(thisElement.FaceAnyNode(1, FaceID), thisElement.FaceAnyNode(1, FaceID)) = c0 * endArea
            P(thisElement.FaceAnyNode(1, FaceID)) = -endArea * c1
            '
            ' Store area and exit
            '
            AreaOutput = endArea
            Return stiffness
        ElseIf thisElement.FaceShape(FaceID) = FaceShapeType.Line2 Or thisElement.FaceShape(FaceID) = FaceShapeType.Line3 Then
            ' Edges and surfaces are delegated; both return the c0 matrix and fill P with the -c1
            ' term.
            Return EdgeLoad(thisElement, FaceID, P, Thickness, perimeter, c0, c1, is2D, AreaOutput, deformedX, deformedY, deformedZ)
        Else
            Return SurfaceLoad(thisElement, FaceID, P, c0, c1, is2D, AreaOutput, False, Nothing, deformedX, deformedY, deformedZ)
        End If
    End Function

#End Region
#Region " EDGE LOADS"
    ''' <summary>Integrates loads along an edge</summary>
    ''' <returns>the stiffness modification matrix</returns>
    ''' <remarks></remarks>
    Private Shared Function EdgeLoad(ByVal Thiselement As ElementWrapper, ByVal FaceID As Integer,
                    ByRef P() As Double, ByVal Thickness As Double, ByVal perimeter As Double,
                    ByVal c0 As Double, ByVal c1 As Double, ByVal is2D As Boolean,
             Optional ByRef AreaOutput As Double = 0.0, Optional ByVal deformedX() As Double = Nothing,
             Optional ByVal deformedY() As Double = Nothing, Optional ByVal deformedZ() As Double = Nothing) As ElementMatrix
        ' Gauss-integrates along one edge in a local coordinate on [0,1]. P at face node k gets
        ' the integral of -c1 * N_k * Thickness, and the returned matrix gets c0 * N_j * N_k *
        ' Thickness. Face-local results are scattered to element node numbers through kOut at the
        ' end, and AreaOutput returns length times thickness.
        Dim F(9) As Double
        Dim D1(9) As Double
        Dim GPoints(9) As Double
        Dim RR(9) As Double
        ' P2 and P3 are indexed by face-local node and P4 by element node; all are sized by EType,
        ' which is at least the number of face nodes.
        Dim P2(Thiselement.EType, Thiselement.EType) As Double
        Dim P3(Thiselement.EType) As Double
        Dim P4(Thiselement.EType, Thiselement.EType) As Double
        Dim nodeX(9) As Double
        Dim nodeY(9) As Double
        Dim nodeZ(9) As Double
        Dim dXdXi As Double
        Dim GP1 As Double
        Dim DL As Double
        Dim dZdXi As Double
        Dim N As Integer
        Dim ET As ShapeType
        Dim M As Integer
        Dim dYdXi As Double
        Dim I As Integer
        Dim IG As Integer
        Dim I1 As Integer
        Dim J1 As Integer
        Dim K1 As Integer
        N = Thiselement.NumFaceNodes(FaceID)
        Dim kOut(N) As Integer
        For I = 1 To N
            kOut(I) = Thiselement.FaceAnyNode(I, FaceID)
            ' deformedX, deformedY and deformedZ are indexed by element node number and replace
            ' the stored coordinates. In that branch Z comes from deformedZ even when is2D is set.
            If deformedX Is Nothing Then
                kOut(I) = Thiselement.FaceAnyNode(I, FaceID)
                nodeX(I) = Thiselement.GetX(kOut(I))
                nodeY(I) = Thiselement.GetY(kOut(I))
                If Not is2D Then
                    nodeZ(I) = Thiselement.GetZ(kOut(I))
                Else
                    nodeZ(I) = 0.0
                End If
            Else
                nodeX(I) = deformedX(Thiselement.FaceAnyNode(I, FaceID))
                nodeY(I) = deformedY(Thiselement.FaceAnyNode(I, FaceID))
                nodeZ(I) = deformedZ(Thiselement.FaceAnyNode(I, FaceID))
            End If
        Next I
        ' For line elements the perimeter takes the place of thickness, so the edge integral is
        ' scaled by the perimeter.
        If Thiselement.Shape = ShapeType.LINE2 Or Thiselement.Shape = ShapeType.LINE3 Then Thickness = perimeter
        Select Case Thiselement.FaceShape(FaceID)
            Case FaceShapeType.Line2
                'Two point integration
                ET = ShapeType.LINE2
                M = 2
                ' Two-point Gauss rule moved from [-1,1] to [0,1]: the points are 0.5 plus or
                ' minus 0.5/sqrt(3), with weights of 0.5 each summing to 1.
                GPoints(1) = 0.5 - 0.5 / Math.Sqrt(3)
                GPoints(2) = 0.5 + 0.5 / Math.Sqrt(3)
                RR(1) = 0.5
                RR(2) = 0.5
            Case FaceShapeType.Line3
                'Three point integration
                ET = ShapeType.LINE3
                M = 3
                ' Three-point Gauss rule on [0,1], with weights 5/18, 8/18 and 5/18.
                GPoints(1) = 0.112701665379258
                GPoints(2) = 0.5
                GPoints(3) = 0.887298334620741
                RR(1) = 0.277777777777778
                RR(2) = 0.444444444444444
                RR(3) = RR(1)
        End Select
        ' Reset because AreaOutput is ByRef and accumulates in the loop below.
        AreaOutput = 0

        'Integration
        For IG = 1 To M
            GP1 = GPoints(IG)
            Call Thiselement.ShapeFunctions(GP1, 0, 0, F, ET)
            Call Thiselement.ShapeFunctionDerivatives(GP1, 0, 0, D1, Nothing, Nothing, ET)

            dXdXi = 0
            dYdXi = 0
            dZdXi = 0
            For I1 = 1 To N
                dXdXi = dXdXi + nodeX(I1) * D1(I1)
                dYdXi = dYdXi + nodeY(I1) * D1(I1)
                dZdXi = dZdXi + nodeZ(I1) * D1(I1)
            Next I1
            ' DL is the weight times the length of dx/dxi. Example: a straight two-node edge of
            ' length 4 has a tangent length of 4, so DL = 2 at each point and the sum is the
            ' length, 4.
            DL = RR(IG) * Sqrt(dXdXi ^ 2 + dYdXi ^ 2 + dZdXi ^ 2)
            AreaOutput = AreaOutput + DL * Thickness
            For K1 = 1 To N
                ' With c1 = -1 and Thickness 1, the length-4 edge gives P3 = 2 at each end node,
                ' since each linear shape function integrates to half the length.
                P3(K1) = P3(K1) + DL * F(K1) * -c1 * Thickness
                For J1 = 1 To N
                    P2(K1, J1) = P2(K1, J1) + DL * F(K1) * F(J1) _
                                 * c0 * Thickness
                Next J1
            Next K1
        Next IG
        For I1 = 1 To N      'THERE ARE N FACE NODES...index them here
            ' P entries are assigned, not added, and only for face nodes; other entries of P keep
            ' whatever the caller left in them.
            P(kOut(I1)) = P3(I1)
        Next I1
        For K1 = 1 To N
            For J1 = 1 To N
                P4(kOut(K1), kOut(J1)) = P4(kOut(K1), kOut(J1)) + P2(K1, J1)
            Next J1
        Next K1
        ' Copies the EType by EType accumulation into an ElementMatrix built from the element's
        ' Dofs and Links.
        Dim retVal As New ElementMatrix(Thiselement.EType, Thiselement.Dofs, Thiselement.Links, False)
        For I1 = 1 To Thiselement.EType
            For J1 = 1 To Thiselement.EType
                retVal(I1, J1) = P4(I1, J1)
            Next
        Next
        Return retVal
    End Function

#End Region

#Region " Surface Load"
    ''' <summary>Integrates loads over a surface</summary>
    ''' <remarks>
    ''' With isPressure the load acts along the surface normal and fills three
    ''' entries per node; otherwise one entry per node and a stiffness term from c0.
    ''' </remarks>
    Public Shared Function SurfaceLoad(ByVal Thiselement As ElementWrapper, ByVal FaceID As Integer, ByRef P() As Double,
                        ByVal c0 As Double, ByVal c1 As Double, ByVal is2D As Boolean, ByRef AreaOutput As Double,
                        ByVal isPressure As Boolean,
                        Optional ByVal loadFunction As LoadAtPoint = Nothing, Optional ByVal deformedX() As Double = Nothing,
                        Optional ByVal deformedY() As Double = Nothing, Optional ByVal deformedZ() As Double = Nothing) As ElementMatrix
        ' Integrates over one face in reference coordinates (r, s) on [0,1]: area coordinates for
        ' triangles and the unit square for quads. With isPressure, P gets three entries per node
        ' along the unnormalized normal dr x ds. Without it, P gets one entry per node plus a c0
        ' stiffness term. A loadFunction replaces the constant -c1 with a value sampled at each
        ' point's physical position and switches to much denser quadrature.
        Dim Area As Double
        Dim ET As ShapeType
        'number of integration points
        Dim M As Integer
        Dim F(9) As Double
        Dim DF(9) As Double
        Dim DS(9) As Double
        ' Sized for the largest rule, 256 points, with index 0 unused.
        Dim RPoint(256) As Double
        Dim SPoint(256) As Double
        Dim Weight(256) As Double
        Dim P1(Thiselement.EType, Thiselement.EType) As Double
        Dim X(9) As Double
        Dim Y(9) As Double
        Dim Z(9) As Double
        Dim XX As Double
        Dim SXI3 As Double
        Dim SETI3 As Double
        Dim THETA1 As Double
        Dim DX As Double
        Dim RS As Double
        Dim SS As Double
        Dim SX2 As Double
        Dim SY2 As Double
        Dim SZ2 As Double
        Dim N As Integer
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim IP As Integer
        ' P is cleared first, unlike in EdgeLoad, so earlier contents are lost. When isPressure is
        ' set, its length must cover 3*EType+1 entries.
        Array.Clear(P, 0, P.Length)       ' Zero it.

        N = Thiselement.NumFaceNodes(FaceID)
        Dim nodes(N) As Integer
        'GET THE NODAL COORDINATES FOR THE NODES OF THE SURFACE
        For I = 1 To N
            nodes(I) = Thiselement.FaceAnyNode(I, FaceID)
            If deformedX Is Nothing Then
                'Original coordinates
                X(I) = Thiselement.GetX(nodes(I))
                Y(I) = Thiselement.GetY(nodes(I))
                If Not is2D Then
                    Z(I) = Thiselement.GetZ(nodes(I))
                Else
                    Z(I) = 0.0
                End If
            Else
                ' As in EdgeLoad, the deformed arrays are indexed by element node number and
                ' supply Z even when is2D is set.
                X(I) = deformedX(Thiselement.FaceAnyNode(I, FaceID))
                Y(I) = deformedY(Thiselement.FaceAnyNode(I, FaceID))
                Z(I) = deformedZ(Thiselement.FaceAnyNode(I, FaceID))
            End If
        Next I
        ' The face shape picks the shape-function family used at the integration points; the
        ' face's nodes are numbered 1 to N in that family.
        Select Case Thiselement.FaceShape(FaceID)
            Case FaceShapeType.Tri3
                ET = ShapeType.TRI3
            Case FaceShapeType.Tri6
                ET = ShapeType.TRI6
            Case FaceShapeType.Quad4
                ET = ShapeType.QUAD4
            Case FaceShapeType.Quad8
                ET = ShapeType.QUAD8
            Case FaceShapeType.Quad9
                ET = ShapeType.QUAD9
        End Select
        If loadFunction Is Nothing Then
            Select Case Thiselement.FaceShape(FaceID)
                Case FaceShapeType.Tri3, FaceShapeType.Tri6
                    '7 point triangle rule
                    M = 7
                    ' Seven-point triangle rule. Its weights total 0.5 (0.1125 + 3 * 0.0661970764
                    ' + 3 * 0.0629695903), the area of the reference triangle.
                    RPoint(1) = 1.0 / 3.0
                    RPoint(2) = 0.470142064
                    RPoint(3) = 0.059715872
                    RPoint(4) = 0.470142064
                    RPoint(5) = 0.101286507
                    RPoint(6) = 0.797426985
                    RPoint(7) = 0.101286507
                    SPoint(1) = 1.0 / 3.0
                    SPoint(2) = 0.470142064
                    SPoint(3) = 0.470142064
                    SPoint(4) = 0.059715872
                    SPoint(5) = 0.101286507
                    SPoint(6) = 0.101286507
                    SPoint(7) = 0.797426985
                    Weight(1) = 0.1125
                    Weight(2) = 0.0661970764
                    Weight(3) = 0.0661970764
                    Weight(4) = 0.0661970764
                    Weight(5) = 0.0629695903
                    Weight(6) = 0.0629695903
                    Weight(7) = 0.0629695903
                Case FaceShapeType.Quad4, FaceShapeType.Quad8, FaceShapeType.Quad9
                    '3 x 3 Gauss rule
                    M = 9
                    RPoint(1) = 0.1127016654
                    RPoint(2) = 0.5
                    RPoint(3) = 0.8872983346
                    RPoint(4) = 0.1127016654
                    RPoint(5) = 0.5
                    RPoint(6) = 0.8872983346
                    RPoint(7) = 0.1127016654
                    RPoint(8) = 0.5
                    RPoint(9) = 0.8872983346
                    SPoint(1) = 0.1127016654
                    SPoint(2) = 0.1127016654
                    SPoint(3) = 0.1127016654
                    SPoint(4) = 0.5
                    SPoint(5) = 0.5
                    SPoint(6) = 0.5
                    SPoint(7) = 0.8872983346
                    SPoint(8) = 0.8872983346
                    SPoint(9) = 0.8872983346
                    Weight(1) = 0.07716049382716049
                    Weight(2) = 0.12345679012345678
                    Weight(3) = 0.07716049382716049
                    Weight(4) = 0.12345679012345678
                    Weight(5) = 0.19753086419753085
                    Weight(6) = 0.12345679012345678
                    Weight(7) = 0.07716049382716049
                    Weight(8) = 0.12345679012345678
                    Weight(9) = 0.07716049382716049
            End Select
        Else
            Select Case Thiselement.FaceShape(FaceID)
                Case FaceShapeType.Tri3, FaceShapeType.Tri6
                    '88 point triangle rule for loads that vary over the face
                    M = 88
                    Dim AA(4) As Double
                    Dim DD(11) As Double
                    Dim EE(11) As Double
                    Dim AAW(4) As Double
                    Dim DEW(11) As Double
                    Dim Centroid As Double
                    Dim CentroidWeight As Double
                    Centroid = 0.3333333333333333
                    CentroidWeight = 0.012537607994496656
                    AA(0) = 0.21587430593299198
                    AAW(0) = 0.027471869876424214
                    AA(1) = 0.07537676652974727
                    AAW(1) = 0.009765272277051424
                    AA(2) = 0.010300828137221793
                    AAW(2) = 0.0013984195353918235
                    AA(3) = 0.4936022112987002
                    AAW(3) = 0.009292102625185183
                    AA(4) = 0.4615509381069253
                    AAW(4) = 0.016577876032366927
                    DD(0) = 0.328621406424237
                    DEW(0) = 0.02066776234866508
                    EE(0) = 0.4293405702582104
                    DD(1) = 0.26048036178656875
                    DEW(1) = 0.020822235521154506
                    EE(1) = 0.10157753428096944
                    DD(2) = 0.1370742358464553
                    DEW(2) = 0.009568638419849061
                    EE(2) = 0.7100659730011302
                    DD(3) = 0.14672694587229979
                    DEW(3) = 0.024452770968972463
                    EE(3) = 0.49854547767841484
                    DD(4) = 0.02699897774255329
                    DEW(4) = 0.003155730630630534
                    EE(4) = 0.049186722672582
                    DD(5) = 0.06187178593361703
                    DEW(5) = 0.012136796365321298
                    EE(5) = 0.7796601465405694
                    DD(6) = 0.047724367427622
                    DEW(6) = 0.014966480143886449
                    EE(6) = 0.37049153914954763
                    DD(7) = 0.12060051518636437
                    DEW(7) = 0.006327593321777739
                    EE(7) = 0.8633469487547526
                    DD(8) = 0.0026971477967097876
                    DEW(8) = 0.0013425603120636959
                    EE(8) = 0.0561949381877455
                    DD(9) = 0.0030156332779423625
                    DEW(9) = 0.002776076916347554
                    EE(9) = 0.20867500674842135
                    DD(10) = 0.02990537578845702
                    DEW(10) = 0.010739844474184941
                    EE(10) = 0.7211512409120341
                    DD(11) = 0.006756654222460989
                    DEW(11) = 0.005367805738187453
                    EE(11) = 0.6400554419405419
                    ' Index 1 holds the centroid, indices 2 to 16 the three-fold groups, and 17 to
                    ' 88 the six-fold groups.
                    RPoint(1) = Centroid
                    SPoint(1) = Centroid
                    Weight(1) = CentroidWeight / 2.0
                    Dim C As Integer
                    For C = 0 To 4
                        ' The points (a, 1-2a), (1-2a, a) and (a, a) in r and s are the three
                        ' placements of the barycentric triple (a, a, 1-2a).
                        RPoint(1 + C * 3 + 1) = AA(C)
                        SPoint(1 + C * 3 + 1) = 1.0 - 2.0 * AA(C)
                        Weight(1 + C * 3 + 1) = AAW(C) / 2.0
                        RPoint(1 + C * 3 + 2) = 1.0 - 2.0 * AA(C)
                        SPoint(1 + C * 3 + 2) = AA(C)
                        Weight(1 + C * 3 + 2) = AAW(C) / 2.0
                        RPoint(1 + C * 3 + 3) = AA(C)
                        SPoint(1 + C * 3 + 3) = AA(C)
                        Weight(1 + C * 3 + 3) = AAW(C) / 2.0
                    Next C
                    For C = 0 To 11
                        ' Six permutations of the barycentric triple (d, e, 1-d-e); C = 11 fills
                        ' indices up to 16 + 66 + 6 = 88.
                        RPoint(16 + C * 6 + 1) = EE(C)
                        SPoint(16 + C * 6 + 1) = 1.0 - DD(C) - EE(C)
                        Weight(16 + C * 6 + 1) = DEW(C) / 2.0
                        RPoint(16 + C * 6 + 2) = 1.0 - DD(C) - EE(C)
                        SPoint(16 + C * 6 + 2) = EE(C)
                        Weight(16 + C * 6 + 2) = DEW(C) / 2.0
                        RPoint(16 + C * 6 + 3) = DD(C)
                        SPoint(16 + C * 6 + 3) = 1.0 - DD(C) - EE(C)
                        Weight(16 + C * 6 + 3) = DEW(C) / 2.0
                        RPoint(16 + C * 6 + 4) = 1.0 - DD(C) - EE(C)
                        SPoint(16 + C * 6 + 4) = DD(C)
                        Weight(16 + C * 6 + 4) = DEW(C) / 2.0
                        RPoint(16 + C * 6 + 5) = DD(C)
                        SPoint(16 + C * 6 + 5) = EE(C)
                        Weight(16 + C * 6 + 5) = DEW(C) / 2.0
                        RPoint(16 + C * 6 + 6) = EE(C)
                        SPoint(16 + C * 6 + 6) = DD(C)
                        Weight(16 + C * 6 + 6) = DEW(C) / 2.0
                    Next C
                Case FaceShapeType.Quad4, FaceShapeType.Quad8, FaceShapeType.Quad9
                    '16 x 16 Gauss rule
                    M = 256
                    Dim YY(15) As Double
                    Dim YW(15) As Double
                    YY(0) = 0.09501250983763744
                    YW(0) = 0.1894506104550685
                    YY(1) = 0.2816035507792589
                    YW(1) = 0.18260341504492358
                    YY(2) = 0.45801677765722737
                    YW(2) = 0.16915651939500254
                    YY(3) = 0.6178762444026438
                    YW(3) = 0.14959598881657674
                    YY(4) = 0.755404408355003
                    YW(4) = 0.12462897125553388
                    YY(5) = 0.8656312023878318
                    YW(5) = 0.09515851168249279
                    YY(6) = 0.9445750230732326
                    YW(6) = 0.062253523938647894
                    YY(7) = 0.9894009349916499
                    YW(7) = 0.027152459411754096
                    YY(8) = -0.09501250983763744
                    YW(8) = 0.1894506104550685
                    YY(9) = -0.2816035507792589
                    YW(9) = 0.18260341504492358
                    YY(10) = -0.45801677765722737
                    YW(10) = 0.16915651939500254
                    YY(11) = -0.6178762444026438
                    YW(11) = 0.14959598881657674
                    YY(12) = -0.755404408355003
                    YW(12) = 0.12462897125553388
                    YY(13) = -0.8656312023878318
                    YW(13) = 0.09515851168249279
                    YY(14) = -0.9445750230732326
                    YW(14) = 0.062253523938647894
                    YY(15) = -0.9894009349916499
                    YW(15) = 0.027152459411754096
                    Dim AN As Integer
                    Dim AO As Integer
                    For AN = 0 To 15
                        For AO = 0 To 15
                            ' The 16 Gauss nodes on [-1,1] are mapped to [0,1] by y/2 + 0.5 with
                            ' each weight halved, so the product weights sum to 1 over the unit
                            ' square. AO varies fastest, so point AN*16+AO+1 takes r from YY(AO)
                            ' and s from YY(AN).
                            RPoint(AN * 16 + AO + 1) = YY(AO) / 2.0 + 0.5
                            SPoint(AN * 16 + AO + 1) = YY(AN) / 2.0 + 0.5
                            Weight(AN * 16 + AO + 1) = YW(AN) / 2.0 * YW(AO) / 2.0
                        Next AO
                    Next AN
            End Select
        End If

        'LOOP OVER ALL INTEGRATION POINTS
        Dim DT(2, 3) As Double
        ' M stays 0 if the face shape matches none of the cases, leaving P cleared and the matrix
        ' zero.
        For IP = 1 To M
            RS = RPoint(IP)
            SS = SPoint(IP)
            Thiselement.ShapeFunctions(RS, SS, 0, F, ET)
            Thiselement.ShapeFunctionDerivatives(RS, SS, 0, DF, DS, Nothing, ET)
            ' Row 1 of DT is d(x,y,z)/dr and row 2 is d(x,y,z)/ds; it is cleared at every point
            ' because it accumulates.
            Array.Clear(DT, 0, DT.Length)
            ' CALCULATE SURFACE DERIVATIVES
            For I = 1 To N
                DT(1, 1) = DT(1, 1) + X(I) * DF(I)
                DT(1, 2) = DT(1, 2) + Y(I) * DF(I)
                DT(1, 3) = DT(1, 3) + Z(I) * DF(I)
                DT(2, 1) = DT(2, 1) + X(I) * DS(I)
                DT(2, 2) = DT(2, 2) + Y(I) * DS(I)
                DT(2, 3) = DT(2, 3) + Z(I) * DS(I)
            Next I
            'Normal vector = dr x ds
            XX = DT(1, 2) * DT(2, 3) - DT(1, 3) * DT(2, 2)
            SXI3 = DT(1, 3) * DT(2, 1) - DT(1, 1) * DT(2, 3)
            SETI3 = DT(1, 1) * DT(2, 2) - DT(1, 2) * DT(2, 1)
            'Differential area times weight
            DX = Weight(IP) * Sqrt(XX ^ 2 + SXI3 ^ 2 + SETI3 ^ 2)
            Area += DX
            If Not loadFunction Is Nothing Then
                SX2 = 0.0
                SY2 = 0.0
                SZ2 = 0.0
                For I = 1 To N
                    ' The physical position of this integration point, interpolated from the face
                    ' node coordinates with the same shape functions.
                    SX2 += F(I) * X(I)
                    SY2 += F(I) * Y(I)
                    SZ2 += F(I) * Z(I)
                Next I
                THETA1 = loadFunction(SX2, SY2, SZ2)
            Else
                ' Without a load function the intensity is -c1, so callers pass c1 = -1 to
                ' integrate the bare shape functions.
                THETA1 = -c1
            End If

            For J = 1 To N
                If isPressure Then
                    ' The unnormalized normal already carries the area scale, so Weight times the
                    ' normal's length equals DX. The minus sign makes a positive THETA1 push
                    ' against dr x ds. Example: dr x ds = (0,0,1) and THETA1 = 2 add -2 * N_J *
                    ' Weight to the Z entries.
                    P(nodes(J) * 3 - 2) = P(nodes(J) * 3 - 2) + -XX * F(J) * Weight(IP) * THETA1
                    P(nodes(J) * 3 - 1) = P(nodes(J) * 3 - 1) + -SXI3 * F(J) * Weight(IP) * THETA1
                    P(nodes(J) * 3 - 0) = P(nodes(J) * 3 - 0) + -SETI3 * F(J) * Weight(IP) * THETA1
                Else
                    ' Scalar case: the forcing term goes on the node and c0 * N_J * N_K goes on
                    ' the matrix, both scaled by DX.
                    P(nodes(J)) = P(nodes(J)) + DX * F(J) * THETA1
                    For K = 1 To N
                        P1(nodes(J), nodes(K)) = P1(nodes(J), nodes(K)) + DX * F(J) * F(K) * c0
                    Next K
                End If
            Next J
        Next IP
        Dim retVal As New ElementMatrix(Thiselement.EType, Thiselement.Dofs, Thiselement.Links, False)
        For I = 1 To Thiselement.EType
            For J = 1 To Thiselement.EType
                retVal(I, J) = P1(I, J)
            Next
        Next
        ' AreaOutput is the sum of DX over all points, that is, the face area.
        AreaOutput = Area
        Return retVal
    End Function

#End Region
#End Region

    ''' <summary>
    ''' Turns distributed line loads given along the local U, V and W axes into equal end-node
    ''' forces in global components. The totals are load times Length3D. Multiplying by the
    ''' transpose of the Line2 transform, whose rows are the local axes, maps them to global. Half
    ''' goes to each node: node 1 at indices 1 to 3 and node 2 at indices 4 to 6.
    ''' </summary>
    Public Shared Function LoadVectorForcePerLengthLocal(ByVal model As ModelData, ByVal elemID As Integer,
                    ByVal linePressureU As Double, ByVal linePressureV As Double, ByVal linePressureW As Double) As Double()
        Dim TRANSF_L As LittleMatrix
        Dim pLineLocal(3) As Double
        Dim ptpLocal(6) As Double
        Dim thisElement As ElementWrapper = model.element(elemID)
        Dim LINE_LENGTH As Double = thisElement.Length3D
        pLineLocal(1) = linePressureU * LINE_LENGTH
        pLineLocal(2) = linePressureV * LINE_LENGTH
        pLineLocal(3) = linePressureW * LINE_LENGTH
        TRANSF_L = ElementMatrices.OrientationTransformMatrixLine2(thisElement, model.Is3D)
        For I As Integer = 1 To 3
            For J As Integer = 1 To 3
                ' The sum over J of TRANSF_L(J, I) * p(J) is the transpose product, local to
                ' global.
                ptpLocal(I) = ptpLocal(I) + TRANSF_L(J, I) * pLineLocal(J)
            Next J
        Next I
        ' Example: a 2D element along global X has the identity transform, so linePressureU = 5
        ' with length 4 totals 20 and gives 10 in X at each end.
        ptpLocal(1) = ptpLocal(1) / 2
        ptpLocal(2) = ptpLocal(2) / 2
        ptpLocal(3) = ptpLocal(3) / 2
        ptpLocal(4) = ptpLocal(1)
        ptpLocal(5) = ptpLocal(2)
        ptpLocal(6) = ptpLocal(3)
        Return ptpLocal
    End Function

    ''' <summary>
    ''' Converts nodal forces on a flat shell into nodal moments. Each node's lever arm is its unit
    ''' face normal scaled by ShellOffset plus a half-thickness chosen by faceId: 5 adds t/2, 6
    ''' subtracts it, and any other value adds nothing. The moment is arm x force. loadVector and
    ''' momentVector use three entries per node, starting at (i-1)*3+1.
    ''' </summary>
    Public Shared Sub MomentsFromShellForces( _
            ByVal thisElement As ElementWrapper, _
            ByVal loadVector() As Double, ByVal momentVector() As Double, _
            Optional ByVal faceId As Integer = 0)
        ' A non-flat element raises an exception before any moment is computed.
        If Not thisElement.IsFlat Then Throw New Exception("E189342")
        Dim deformedX, deformedY, deformedZ As Double()
        Dim thickness As Double
        If faceId = 5 Then
            thickness = thisElement.Material.CalcThickNess / 2
        ElseIf faceId = 6 Then
            thickness = -thisElement.Material.CalcThickNess / 2
        Else
            thickness = 0.0
        End If
        ' The normals are evaluated on the deformed coordinates returned by DeformedCoordiantes.
        thisElement.DeformedCoordiantes(Nothing, deformedX, deformedY, deformedZ)
        Dim nx, ny, nz As Double
        For i As Integer = 1 To thisElement.EType
            thisElement.FaceNormalAtNode(FaceShapeType.Quad4, i, nx, ny, nz, deformedX, deformedY, deformedZ)
            ' Example: normal (0,0,1), ShellOffset 0 and a thickness of 0.2 on faceId 5 give an
            ' arm of (0,0,0.1); a force of (10,0,0) then yields a moment of (0,1,0).
            nx *= thisElement.ShellOffset + thickness
            ny *= thisElement.ShellOffset + thickness
            nz *= thisElement.ShellOffset + thickness
            ' The moment entries go to CommonUtilities.CrossProduct as its last three arguments,
            ' the same pattern UVWfromUV uses for W.
            CommonUtilities.CrossProduct(nx, ny, nz, loadVector((i - 1) * 3 + 1), loadVector((i - 1) * 3 + 2),
                                         loadVector((i - 1) * 3 + 3), momentVector((i - 1) * 3 + 1),
                                         momentVector((i - 1) * 3 + 2), momentVector((i - 1) * 3 + 3))
        Next
    End Sub


    ''' <summary>
    ''' Load intensity at a physical point (x, y, z). Passing one to SurfaceLoad replaces the
    ''' constant -c1 and switches to the 88-point or 256-point rules.
    ''' </summary>
    Public Delegate Function LoadAtPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double


End Class
