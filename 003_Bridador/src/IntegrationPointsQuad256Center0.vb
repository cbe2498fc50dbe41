Partial Friend Class IntegrationPointsQuad256Center0
    'Natural coordinates should be in the range -1..1
    'ie this is a center 0 reference element.

    'This only works for box/ brick elements, not any quad.
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    Shared Function GetInstance() As IIntegrationPoints
        ' Built on first call and shared afterwards.
        Instance = If(Instance, New IntegrationPointsQuad256Center0())

        Return Instance
    End Function

    ''' <summary>
    ''' NumPoints() runs here before the body of New, so it must stay a constant. Each array holds
    ''' 257 entries, with index 0 unused.
    ''' </summary>
    Private ReadOnly GPR(NumPoints()) As Double
    Private ReadOnly GPS(NumPoints()) As Double
    Private ReadOnly _Weight(NumPoints()) As Double

    Sub New()
        ' This is a 16-point Gauss rule on -1..1: eight positive abscissas and their mirrors, with
        ' equal weights summing to 2.
        Dim x(15) As Double
        Dim w(15) As Double
        x(0) = 0.09501250983763744
        w(0) = 0.1894506104550685
        x(1) = 0.2816035507792589
        w(1) = 0.18260341504492358
        x(2) = 0.45801677765722737
        w(2) = 0.16915651939500254
        x(3) = 0.6178762444026438
        w(3) = 0.14959598881657674
        x(4) = 0.755404408355003
        w(4) = 0.12462897125553388
        x(5) = 0.8656312023878318
        w(5) = 0.09515851168249279
        x(6) = 0.9445750230732326
        w(6) = 0.062253523938647894
        x(7) = 0.9894009349916499
        w(7) = 0.027152459411754096
        x(8) = -0.09501250983763744
        w(8) = 0.1894506104550685
        x(9) = -0.2816035507792589
        w(9) = 0.18260341504492358
        x(10) = -0.45801677765722737
        w(10) = 0.16915651939500254
        x(11) = -0.6178762444026438
        w(11) = 0.14959598881657674
        x(12) = -0.755404408355003
        w(12) = 0.12462897125553388
        x(13) = -0.8656312023878318
        w(13) = 0.09515851168249279
        x(14) = -0.9445750230732326
        w(14) = 0.062253523938647894
        x(15) = -0.9894009349916499
        w(15) = 0.027152459411754096

        ' Point index = ix·16 + iy + 1, with R varying fastest. Points are not sorted by position.
        ' Abscissas stay in -1..1 and weights are plain products, so the 256 weights sum to 4, the
        ' area of the -1..1 square.
        For ix = 0 To 15
            For iy = 0 To 15
                GPR(ix * 16 + iy + 1) = x(iy)
                GPS(ix * 16 + iy + 1) = x(ix)
                _Weight(ix * 16 + iy + 1) = w(ix) * w(iy)
            Next
        Next

    End Sub
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        'No of integration points of GP
        Return 256
    End Function


    'Returns the R-coordinate of Gauss point no
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' pointNo must be 1..256. Larger values raise IndexOutOfRangeException, and 0 returns the
        ' unused 0.0.
        Return GPR(pointNo)
    End Function

    'Returns the S-coordinate of Gauss point no
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return GPS(pointNo)
    End Function


    'Returns the T-coordinate of Gauss point no
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0.0
    End Function


    'Returns the weight for Gauss point no
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Return _Weight(pointNo)
    End Function

End Class
