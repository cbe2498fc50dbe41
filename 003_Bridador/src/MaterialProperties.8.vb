' Builds membrane stiffness and 6x6 compliance matrices for the partial MaterialProperties class
' from its stored property values, and declares small helper types used elsewhere in the class.
' ElasticityMatrixMembrane reads Young's modulus through CalcProp and the other constants through
' Prop, picks a 4x4 or 3x3 size from the axisymmetric and plane-strain flags, then fills isotropic
' or orthotropic terms. ComplianceMatrix fills only the upper triangle of its matrix from the S
' entries before symmetry is enforced. The structures hold a shape/truss/ply key with value
' equality, view notification flags, and per-ply user overrides indexed by LayerPropertyId.
Option Explicit On

Imports Basic.XmlExtensions

Partial Friend Class MaterialProperties

#Region "Private Declarations"

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Values start at 1, so a default (zero) CategoryType matches no member.
    ''' </summary>
    Private Enum CategoryType
        geometric = 1
        mechanical = 2
        thermal = 3
        fluid = 4
        EM = 5
        FailureCriteria = 6
        Piezoelectric = 7
        Plastic = 8
        Density = 9
        Ccx = 10
        Radioss = 11
    End Enum

#End Region

#Region "Properties"
#Region "Get Material Matricies"

    ''' <summary>
    ''' Uses 1-based LittleMatrix indices; entries not assigned in the chosen branch keep the
    ''' matrix's initial values. Example, E=200 and nu=0.3 in plane stress: D11=D22=219.78,
    ''' D12=65.93, D33=76.92.
    ''' </summary>
    Public Function ElasticityMatrixMembrane(ByVal isAxi As Boolean) As LittleMatrix
        Dim LocalMatrixSize As Integer
        Dim dofMatrix As LittleMatrix
        Dim LocalYoungsModulus As Double
        Dim LocalPoissonRatio As Double
        Dim IsPlaneStrain As Boolean

        LocalYoungsModulus = CalcProp(MaterialProp.YoungsModulus, False)

        LocalPoissonRatio = Prop(MaterialProp.PoissonRatio)

        ' Any nonzero stored PlaneStrain value counts as true.
        IsPlaneStrain = Prop(MaterialProp.PlaneStrain) <> 0
        ' Axisymmetric and plane-strain cases add a fourth, out-of-plane component, so they need a
        ' 4x4 matrix.
        If isAxi = True Or IsPlaneStrain = True Then
            LocalMatrixSize = 4
        Else
            LocalMatrixSize = 3
        End If

        dofMatrix = New LittleMatrix(LocalMatrixSize, LocalMatrixSize)

        If isAxi = True Or IsPlaneStrain = True Then
            ' Example, E=200 and nu=0.3: D11=140/0.52=269.23, D12=60/0.52=115.38. At nu=0.5 the
            ' (1-2*nu) denominator becomes zero.
            dofMatrix(1, 1) = LocalYoungsModulus * (1 - LocalPoissonRatio) / ((1 + LocalPoissonRatio) * (1 - 2 * LocalPoissonRatio))
            dofMatrix(1, 2) = LocalYoungsModulus * LocalPoissonRatio / ((1 + LocalPoissonRatio) * (1 - 2 * LocalPoissonRatio))
            dofMatrix(2, 1) = dofMatrix(1, 2)
            dofMatrix(2, 2) = dofMatrix(1, 1)
            dofMatrix(3, 3) = LocalYoungsModulus / (2 * (1 + LocalPoissonRatio))
            ' The fourth component couples to components 1 and 2 through D12, and D44 equals D11.
            dofMatrix(1, 4) = dofMatrix(1, 2)
            dofMatrix(2, 4) = dofMatrix(1, 2)
            dofMatrix(4, 1) = dofMatrix(1, 2)
            dofMatrix(4, 2) = dofMatrix(1, 2)
            dofMatrix(4, 4) = dofMatrix(1, 1)
        ElseIf MechanicalType = MaterialTypeType.Orthotropic And Not IsPlaneStrain Then
            Dim nuBar As Double

            Dim YoungsModulusV As Double
            Dim YoungsModulusU As Double
            Dim PoissonRatioUV As Double

            YoungsModulusU = Prop(MaterialProp.YoungsModulusU)

            YoungsModulusV = Prop(MaterialProp.YoungsModulusV)

            PoissonRatioUV = Prop(MaterialProp.PoissonRatioUV)

            ' nuBar is the reciprocal Poisson ratio. Example, EU=100, EV=50, nuUV=0.3: nuBar=0.15,
            ' denominator 0.955, D11=104.71, D12=15.71, D22=52.36.
            nuBar = PoissonRatioUV * YoungsModulusV / YoungsModulusU

            dofMatrix(1, 1) = YoungsModulusU / (1 - PoissonRatioUV * nuBar)
            dofMatrix(1, 2) = nuBar * YoungsModulusU / (1 - PoissonRatioUV * nuBar)
            dofMatrix(2, 1) = nuBar * YoungsModulusU / (1 - PoissonRatioUV * nuBar)
            dofMatrix(2, 2) = YoungsModulusV / (1 - PoissonRatioUV * nuBar)
            dofMatrix(3, 3) = Prop(MaterialProp.ShearModulusUV)
        ElseIf Not IsPlaneStrain Then
            dofMatrix(1, 1) = LocalYoungsModulus / (1 - LocalPoissonRatio ^ 2)
            dofMatrix(1, 2) = LocalPoissonRatio * LocalYoungsModulus / (1 - LocalPoissonRatio ^ 2)
            dofMatrix(2, 1) = LocalPoissonRatio * LocalYoungsModulus / (1 - LocalPoissonRatio ^ 2)
            dofMatrix(2, 2) = LocalYoungsModulus / (1 - LocalPoissonRatio ^ 2)
            dofMatrix(3, 3) = LocalYoungsModulus / (2 * (1 + LocalPoissonRatio))
        End If

        Return dofMatrix

    End Function

    ''' <summary>
    ''' Throws E103453 unless the mechanical type is ComplianceMatrix.
    ''' </summary>
    Private Function ComplianceMatrix() As LittleMatrix
        If MechanicalType = MaterialTypeType.ComplianceMatrix Then
            Dim localMatrix As LittleMatrix
            localMatrix = New LittleMatrix(6, 6)
            ' Row and column 4 hold the 6 component, 5 holds the 4 and 6 holds the 5; for example
            ' (4,4)=S66 and (1,4)=S16. Only entries with row <= column are set.
            localMatrix(1, 1) = Prop(MaterialProp.S11)
            localMatrix(1, 2) = Prop(MaterialProp.S12)
            localMatrix(1, 3) = Prop(MaterialProp.S13)
            localMatrix(1, 4) = Prop(MaterialProp.S16)
            localMatrix(1, 5) = Prop(MaterialProp.S14)
            localMatrix(1, 6) = Prop(MaterialProp.S15)
            localMatrix(2, 2) = Prop(MaterialProp.S22)
            localMatrix(2, 3) = Prop(MaterialProp.S23)
            localMatrix(2, 4) = Prop(MaterialProp.S26)
            localMatrix(2, 5) = Prop(MaterialProp.S24)
            localMatrix(2, 6) = Prop(MaterialProp.S25)
            localMatrix(3, 3) = Prop(MaterialProp.S33)
            localMatrix(3, 4) = Prop(MaterialProp.S36)
            localMatrix(3, 5) = Prop(MaterialProp.S34)
            localMatrix(3, 6) = Prop(MaterialProp.S35)
            localMatrix(4, 4) = Prop(MaterialProp.S66)
            localMatrix(4, 5) = Prop(MaterialProp.S46)
            localMatrix(4, 6) = Prop(MaterialProp.S56)
            localMatrix(5, 5) = Prop(MaterialProp.S44)
            localMatrix(5, 6) = Prop(MaterialProp.S45)
            localMatrix(6, 6) = Prop(MaterialProp.S55)
            localMatrix.EnforceSymmetryFromUpperTriangle()
            Return localMatrix
        Else
            Throw New Exception("E103453")
        End If
    End Function

#End Region
#Region "Misc Properties"
    ''' <summary>
    ''' True for exactly the Spring, Damper, Gap and SixDofSpring mechanical types.
    ''' </summary>
    Public ReadOnly Property IsSpring6DofSpringDamperGap() As Boolean
        Get
            Return MechanicalType = MaterialTypeType.Spring Or MechanicalType = MaterialTypeType.Damper Or MechanicalType = MaterialTypeType.Gap Or MechanicalType = MaterialTypeType.SixDofSpring
        End Get
    End Property
#End Region
#End Region

#Region "subs"

    ''' <summary>
    ''' Only stores the flag; no view is notified here.
    ''' </summary>
    Private Sub SetManagerNodeExpanded(ByVal isExpanded As Boolean)
        _ManagerNodeExpanded = isExpanded
    End Sub

#End Region

#Region "Structures"

    ''' <summary>
    ''' Value key whose equality and hash both use all three fields. The ply constructor fixes Shape
    ''' to None and Truss to False, so New(False) equals New(ShapeType.None, False).
    ''' </summary>
    Public Structure ShapeAndTrussOrPly
        Implements IEquatable(Of ShapeAndTrussOrPly)

        Public ReadOnly Shape As ShapeType
        Public ReadOnly Truss As Boolean
        Public ReadOnly Ply As Boolean

        Public Sub New(ByVal shape As ShapeType, ByVal truss As Boolean)
            Me.Shape = shape
            Me.Truss = truss
            Ply = False
        End Sub


        Public Sub New(ByVal ply As Boolean)
            Shape = ShapeType.None
            Truss = False
            Me.Ply = ply
        End Sub

        Public Overrides Function GetHashCode() As Integer
            Return (Shape, Truss, Ply).GetHashCode()
        End Function

        Public Overloads Function Equals(ByVal other As ShapeAndTrussOrPly) As Boolean _
            Implements IEquatable(Of ShapeAndTrussOrPly).Equals
            Return Shape = other.Shape AndAlso Truss = other.Truss AndAlso Ply = other.Ply
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is ShapeAndTrussOrPly Then
                ' A boxed value is unboxed and compared field by field; Nothing or any other type
                ' gives False.
                Return Equals(CType(obj, ShapeAndTrussOrPly))
            Else
                Return False
            End If
        End Function
    End Structure

    Public Structure ViewNotificationType
        Dim Manager As Boolean
        Dim Graphics As Boolean
    End Structure
#End Region

#Region "Plies"

    ''' <summary>
    ''' Max aliases the last member for range checks and loops, so it must be updated when a member
    ''' is added.
    ''' </summary>
    Public Enum LayerPropertyId As Integer
        Thickness = 1
        Angle = 2
        E1 = 3
        E2 = 4
        Nu12 = 5
        G12 = 6
        G23 = 7
        G31 = 8
        E3 = 9
        Max = E3 'Highest number in enum.
    End Enum

    ''' <summary>
    ''' Pairs a ply's material with user values for each LayerPropertyId, in the same order as that
    ''' enum.
    ''' </summary>
    Private Structure PlyDefinition
        Dim Material As MaterialProperties
        Dim UserThickness As Double
        Dim UserAngle As Double
        Dim UserE1 As Double
        Dim UserE2 As Double
        Dim UserNu12 As Double
        Dim UserG12 As Double
        Dim UserG23 As Double
        Dim UserG31 As Double
        Dim UserE3 As Double
    End Structure

#End Region

End Class
