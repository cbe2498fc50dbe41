' Holds lookup data for one model: a damping value, an extra-element count, composite shell and
' ply lookups, element types, and per-shell angles. Angles can be stored only when the object was
' built non-empty. TransformShellVector6ToMaterial uses the stored angles to rotate six-component
' shell vectors.
Imports System.Xml.XPath
Imports System.Math
Friend Class RadiossReinterpretations
    Public MaxDampBeta As Double = 0.0
    Public NumExtraElements As Integer = 0

    Public ReadOnly IsEmpty As Boolean
    Private ShellElementFromMaterialAngles As New Dictionary(Of Integer, Double)
    Public ReadOnly CompositeShells As New HashSet(Of Integer)
    Public ReadOnly PlyIdToElemIds As New Dictionary(Of Integer, HashSet(Of Integer))
    Public ReadOnly PlyIdToMidIntPoint As New Dictionary(Of Integer, Integer)
    Public ReadOnly PlyIdToPlyNum As New Dictionary(Of Integer, Integer)
    Public ReadOnly ElementTypes As New ArrayDictionary(Of ElementType)(0)

    Public Sub New(ByVal isEmpty As Boolean)
        Me.IsEmpty = isEmpty
    End Sub

    Public Sub SetShellMaterialFromElementAngles(elemId As Integer, angle As Double)
        If IsEmpty Then Throw New Exception("E962625")
        ShellElementFromMaterialAngles(elemId) = angle
    End Sub
    ''' <summary>
    ''' Rotates about the local Z axis by minus the stored angle, and shear2 passes 2 instead of 1
    ''' to Vector6.Transform. A shell with no stored angle gets the fixed vector below, with the
    ''' same value in all six components, instead of a rotated one.
    ''' </summary>
    Public Function TransformShellVector6ToMaterial(elemId As Integer, vector As Vector6, Optional shear2 As Boolean = False) As Vector6
        Dim answer As Vector6
        Dim angle As Double
        If ShellElementFromMaterialAngles.TryGetValue(elemId, angle) Then
            Dim angMat = LittleMatrix.RotationMatrixAxisAngle(VectorDouble.UnitAxis(AxisType.Z), -angle)
            answer = vector.Transform(angMat, If(shear2, 2, 1), False)
        Else
            answer = Vector6.From1BasedArray({0, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37})
        End If
        Return answer
    End Function
End Class
