Partial Friend Class ModelToInpConverter

    ''' <summary>
    ''' Local axes of a node: A is the local x direction and B the local y direction, both unit
    ''' vectors. A and B are fields, so callers can round their components in place. Two transforms
    ''' with the same axes are equal, so they can share one *TRANSFORM block as a dictionary key.
    ''' </summary>
    Public Structure TransformAxes
        Public A As VectorDouble
        Public B As VectorDouble

        Public Sub New(xVector As VectorDouble, yVector As VectorDouble)
            A = xVector
            B = yVector
        End Sub

        ''' <summary>
        ''' Columns are the local x, y and z axes in global coordinates, so the matrix takes a
        ''' vector from these axes to global ones and its transpose takes it back.
        ''' </summary>
        Public Function TransformMatrix() As LittleMatrix
            Dim c As VectorDouble = A.Cross(B)
            Dim m As New LittleMatrix(3, 3)
            m(1, 1) = A.X : m(2, 1) = A.Y : m(3, 1) = A.Z
            m(1, 2) = B.X : m(2, 2) = B.Y : m(3, 2) = B.Z
            m(1, 3) = c.X : m(2, 3) = c.Y : m(3, 3) = c.Z
            Return m
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is TransformAxes Then Return False
            Dim other = DirectCast(obj, TransformAxes)
            Return A.X = other.A.X AndAlso A.Y = other.A.Y AndAlso A.Z = other.A.Z AndAlso
                B.X = other.B.X AndAlso B.Y = other.B.Y AndAlso B.Z = other.B.Z
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return A.X.GetHashCode() Xor (A.Y.GetHashCode() << 3) Xor (A.Z.GetHashCode() << 7) Xor
                (B.X.GetHashCode() << 11) Xor (B.Y.GetHashCode() << 17) Xor (B.Z.GetHashCode() << 23)
        End Function
    End Structure

    ''' <summary>
    ''' One constrained DOF of one node, in the node's transformed axes. TimeTableIndex points into
    ''' the time tables made alongside the constraints.
    ''' </summary>
    Public Class ConstraintForExternalSolver
        Public NodeId As Integer
        Public Dof As PointLoad.PointLoadType
        Public Value As Double
        Public TimeTableIndex As Integer
    End Class

    ''' <summary>
    ''' Whether a face load is written with or without an amplitude. A face cannot take both.
    ''' </summary>
    Public Enum AmplitudeType
        NoAmplitude
        TimeDependent
    End Enum

    ''' <summary>
    ''' A face of an element as the solver numbers it, used as a key.
    ''' </summary>
    Public Structure InpAFace
        Public ReadOnly ElementId As Integer
        Public ReadOnly FaceNo As Integer
        Public Sub New(elementId As Integer, faceNo As Integer)
            Me.ElementId = elementId
            Me.FaceNo = faceNo
        End Sub
    End Structure

    ''' <summary>
    ''' Key for grouping a component's elements. Each distinct key gets its own element set and
    ''' section, so elements with different orientations or offsets get different sections.
    ''' </summary>
    Public Structure ElementCategory
        Public Enum TypeGroupType
            Solid
            Flat
            Beam
            Truss
            Spring
            SixDofSpring
            Damper
            Gap
            Network
        End Enum
        Public ReadOnly TypeGroup As TypeGroupType
        Public ReadOnly Direction1 As VectorDouble
        Public ReadOnly Direction2 As VectorDouble
        Public ReadOnly Thickness As Double

        ''' <summary>
        ''' Thickness is the shell's offset from the pose, which the shell section writes as its
        ''' OFFSET.
        ''' </summary>
        Public Sub New(typeGroup As TypeGroupType, direction1 As VectorDouble, direction2 As VectorDouble, thickness As Double)
            Me.TypeGroup = typeGroup
            Me.Direction1 = direction1
            Me.Direction2 = direction2
            Me.Thickness = thickness
        End Sub

        Public Overrides Function GetHashCode() As Integer
            Return TypeGroup.GetHashCode() Xor Direction1.X.GetHashCode() Xor (Direction1.Y.GetHashCode() << 5) Xor
                (Direction1.Z.GetHashCode() << 9) Xor (Direction2.X.GetHashCode() << 13) Xor
                (Direction2.Y.GetHashCode() << 17) Xor (Direction2.Z.GetHashCode() << 21) Xor Thickness.GetHashCode()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is ElementCategory Then Return False
            Dim o = CType(obj, ElementCategory)
            Return o.TypeGroup = TypeGroup AndAlso o.Direction1.Equals(Direction1) AndAlso o.Direction2.Equals(Direction2) AndAlso o.Thickness = Thickness
        End Function

        ''' <summary>
        ''' Writes the section (and orientation, where the category has directions) that gives the
        ''' elements of setName their material. Six-DOF springs are written elsewhere, element by
        ''' element.
        ''' </summary>
        Public Sub ToInpModel(material As MaterialProperties, is3D As Boolean, isAxi As Boolean, inpModel As InpModel, setName As String, isMechanical As Boolean, converter As ModelToInpConverter)
            Dim materialName As String = Nothing
            converter.MaterialNames.TryGetValue(material.Name, materialName)
            Select Case TypeGroup
                Case TypeGroupType.Solid
                    inpModel.AddSection(New InpBlockSolidSection(setName, materialName, OrientationFor(inpModel), 0.0))
                Case TypeGroupType.Flat
                    If Not is3D Then
                        ' Plane and axisymmetric elements are solids in the deck. Plane ones carry
                        ' the thickness; axisymmetric ones take none.
                        Dim planeThickness As Double = If(isAxi, 0.0, material.Prop(MaterialProp.Thickness))
                        inpModel.AddSection(New InpBlockSolidSection(setName, materialName, OrientationFor(inpModel), planeThickness))
                    ElseIf material.GeometricType = MaterialTypeType.Composite Then
                        inpModel.AddFatalMessage("Composite material """ & material.Name & """ cannot be converted.")
                    Else
                        inpModel.AddSection(New InpBlockShellSection(setName, materialName, OrientationFor(inpModel), material.Prop(MaterialProp.Thickness), Thickness))
                    End If
                Case TypeGroupType.Beam
                    If is3D Then
                        inpModel.AddSection(New InpBlockBeamSection(setName, materialName, material, Direction1))
                    End If
                Case TypeGroupType.Truss
                    ' A truss section is a solid section whose only data value is the area.
                    inpModel.AddSection(New InpBlockSolidSection(setName, materialName, "", material.Prop(MaterialProp.Area)))
                Case TypeGroupType.Spring
                    inpModel.ModelBlocks.Add(New InpBlockSpring(setName, material.Prop(MaterialProp.SpringConstant), 0, 0, ""))
                Case TypeGroupType.Damper
                    inpModel.ModelBlocks.Add(New InpBlockDashpot(setName, material.Prop(MaterialProp.DampingCoefficient)))
                Case TypeGroupType.Gap
                    inpModel.AddSection(New InpBlockGap(setName, material.Prop(MaterialProp.InitialClearance), Direction1, material.Prop(MaterialProp.GapStiffness), material.Prop(MaterialProp.GapForce)))
                Case TypeGroupType.Network
                    inpModel.AddSection(New InpBlockFluidSection(setName, materialName))
                Case TypeGroupType.SixDofSpring
            End Select
        End Sub

        ''' <summary>
        ''' Adds an *ORIENTATION for the category's directions and returns its name, or "" when the
        ''' category has none.
        ''' </summary>
        Private Function OrientationFor(inpModel As InpModel) As String
            If Direction1.IsZero Then Return ""
            Dim name As String = "OR" & inpModel.UniqueCode()
            Dim second As VectorDouble = Direction2
            If second.IsZero Then second = CommonUtilities.ArbitraryOrthogonalVector(Direction1)
            inpModel.AddOrientation(name, New InpBlockOrientation(name, Direction1, second, 0))
            Return name
        End Function
    End Structure

End Class
