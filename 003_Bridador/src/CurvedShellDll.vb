' Wraps a native shell-element object from the native library so that managed code can call its
' geometry and strain routines. The constructor splits node coordinates and directors into
' per-axis arrays and creates the native object, keeping its handle. Each instance method passes
' that handle with natural coordinates into a managed buffer, then wraps the buffer as a
' VectorDouble or LittleMatrix. Two shared helpers do in-place matrix arithmetic without the
' handle. The handle must be used only between construction and Dispose, which deletes the native
' object.
Imports System.Runtime.InteropServices

Friend Class CurvedShellDll
    Implements IDisposable
    ''' <summary>
    ''' Handle returned by Shell_Create; it is the first argument of every per-element native call
    ''' and is released by Shell_Delete.
    ''' </summary>
    Private NativeObject As IntPtr
    ''' <summary>
    ''' Set once Shell_Delete has run, so repeated Dispose calls free the native object at most
    ''' once.
    ''' </summary>
    Private disposedValue As Boolean
    ''' <summary>
    ''' Receives the node count and six per-axis arrays, which the constructor builds 1-based with
    ''' slot 0 unused.
    ''' </summary>
    Private Declare Function Shell_Create Lib "mecwayh.dll" (
            numNodes As Integer,
            x() As Double, y() As Double, z() As Double,
            director_x() As Double, director_y() As Double, director_z() As Double) _
        As IntPtr
    Private Declare Sub Shell_Delete Lib "mecwayh.dll" (value As IntPtr)
    ''' <summary>
    ''' The native routine writes the normal's components into vx, vy and vz for the point (r, s).
    ''' </summary>
    Private Declare Sub MidsurfaceNormal Lib "mecwayh.dll" (
            value As IntPtr,
            r As Double, s As Double,
            <Out> ByRef vx As Double, <Out> ByRef vy As Double, <Out> ByRef vz As Double)
    ''' <summary>
    ''' The native routine writes nine values into basis; the wrapper allocates ten slots and reads
    ''' slots 1 to 9.
    ''' </summary>
    Private Declare Sub CovariantBasis Lib "mecwayh.dll" (
            value As IntPtr,
            r As Double, s As Double, t As Double, uniformEffectiveThickness As Double,
            <Out> basis() As Double)
    Private Declare Sub CovariantStrainDirectInterpolation Lib "mecwayh.dll" (
            value As IntPtr,
            r As Double, s As Double, t As Double, uniformEffectiveThickness As Double,
            rowFrom As Integer, rowTo As Integer,
            B() As Double)
    Private Declare Sub TransformStrainDisplacementAndDoubleShear Lib "mecwayh.dll" (
            value As IntPtr,
            B() As Double, transform() As Double, <Out> result() As Double)
    Private Declare Sub Mitc8Points1to4 Lib "mecwayh.dll" (
            value As IntPtr,
            r As Double, s As Double, t As Double,
            uniformEffectiveThickness As Double, <Out> result() As Double)
    Private Declare Sub Mitc8Points5to8 Lib "mecwayh.dll" (
            value As IntPtr,
            samplingPoint As Integer, eGlobal1() As Double, eGlobal2() As Double, eGlobal3() As Double, eGlobal4() As Double,
            r As Double, s As Double, t As Double,
            uniformEffectiveThickness As Double, <Out> result() As Double)
    Private Declare Sub Mitc8ShearPoints Lib "mecwayh.dll" (
            value As IntPtr,
            samplingPoint As Integer, pointR() As Double, pointS() As Double, strainComponent As Integer, index As Integer,
            uniformEffectiveThickness As Double, <Out> result() As Double)
    Private Declare Sub Mitc8StrainDisplacementShear Lib "mecwayh.dll" (
            value As IntPtr,
            pointR() As Double, pointS() As Double, strainComponent As Integer, index As Integer,
            uniformEffectiveThickness As Double,
            hRT() As Double, <Out> result() As Double)
    Private Declare Sub StrainDisplacementShearMitc6a Lib "mecwayh.dll" (
            value As IntPtr,
            r As Double, s As Double,
            uniformEffectiveThickness As Double, <Out> result() As Double)
    ''' <summary>
    ''' The shared helpers take no handle; arrays marked In, Out have the native changes copied back
    ''' into the caller's array.
    ''' </summary>
    Private Declare Sub AddMatrixTimesScalar Lib "mecwayh.dll" (
            <[In], Out> matrix() As Double, otherMatrix() As Double,
            scalar As Double, [size] As Integer)
    Private Declare Sub BTDB6 Lib "mecwayh.dll" (<[In], Out> K() As Double,
                B() As Double, D() As Double, scalar As Double, m As Integer)
    ''' <summary>
    ''' Sizes every result buffer at 36 doubles per node.
    ''' </summary>
    Private NodeCount As Integer
    Public Sub New(numNodes As Integer, nodeCoordinates() As VectorDouble, nodeDirectors() As VectorDouble)
        Me.NodeCount = numNodes
        ' Dim x(numNodes) gives numNodes + 1 slots, so slot 0 stays zero and node i lands at index
        ' i; both input arrays must be indexable from 1 to numNodes.
        Dim nodeX(numNodes), nodeY(numNodes), nodeZ(numNodes) As Double
        Dim directorX(numNodes), directorY(numNodes), directorZ(numNodes) As Double
        For i = 1 To numNodes
            nodeX(i) = nodeCoordinates(i).X
            nodeY(i) = nodeCoordinates(i).Y
            nodeZ(i) = nodeCoordinates(i).Z
            directorX(i) = nodeDirectors(i).X
            directorY(i) = nodeDirectors(i).Y
            directorZ(i) = nodeDirectors(i).Z
        Next
        NativeObject = Shell_Create(numNodes, nodeX, nodeY, nodeZ, directorX, directorY, directorZ)
    End Sub
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            ' Runs whether or not disposing is true, because the native object is the only
            ' resource held.
            Shell_Delete(NativeObject)
            disposedValue = True
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
        Dispose(disposing:=True)
        ' Dispose has already released the native object, so any finalization is skipped.
        System.GC.SuppressFinalize(Me)
    End Sub
    Public Function MidsurfaceNormal(r As Double, s As Double) As VectorDouble
        Dim x, y, z As Double
        ' Calls the Declare overload, which is chosen by its leading IntPtr argument, not this
        ' wrapper.
        MidsurfaceNormal(NativeObject, r, s, x, y, z)
        Return New VectorDouble(x, y, z)
    End Function
    Public Function CovariantBasis(
            r As Double, s As Double, t As Double, uniformEffectiveThickness As Double) _
            As VectorDouble()
        Dim basisArray(9) As Double
        CovariantBasis(NativeObject, r, s, t, uniformEffectiveThickness, basisArray)
        Dim basis As New List(Of VectorDouble)
        ' Slot 0 holds Nothing so the vectors are 1-based: basis(1) comes from basisArray(1..3),
        ' basis(2) from 4..6 and basis(3) from 7..9.
        basis.Add(Nothing)
        basis.Add(New VectorDouble(basisArray(1), basisArray(2), basisArray(3)))
        basis.Add(New VectorDouble(basisArray(4), basisArray(5), basisArray(6)))
        basis.Add(New VectorDouble(basisArray(7), basisArray(8), basisArray(9)))
        Return basis.ToArray
    End Function
    Public Function CovariantStrainDirectInterpolation(
            r As Double, s As Double, t As Double, uniformEffectiveThickness As Double,
            rowFrom As Integer, rowTo As Integer) As LittleMatrix
        ' For 8 nodes this gives 36 * 8 = 288 doubles, indexes 0 to 287, wrapped with 6 as the
        ' LittleMatrix's first argument.
        Dim resultArray(36 * NodeCount - 1) As Double
        ' rowFrom and rowTo are passed through unchanged; the native routine decides which rows to
        ' fill.
        CovariantStrainDirectInterpolation(NativeObject, r, s, t, uniformEffectiveThickness, rowFrom, rowTo, resultArray)
        Return New LittleMatrix(6, resultArray)
    End Function
    Public Function TransformStrainDisplacementAndDoubleShear(B As LittleMatrix, transform As LittleMatrix) As LittleMatrix
        Dim resultArray(36 * NodeCount - 1) As Double
        ' B and transform go in as their flat Matrix1D arrays; the result is written to a new
        ' buffer, not back into B.
        TransformStrainDisplacementAndDoubleShear(NativeObject, B.Matrix1D, transform.Matrix1D, resultArray)
        Return New LittleMatrix(6, resultArray)
    End Function
    Public Function Mitc8Points1to4(r As Double, s As Double, t As Double, uniformEffectiveThickness As Double) As LittleMatrix
        Dim resultArray(36 * NodeCount - 1) As Double
        Mitc8Points1to4(NativeObject, r, s, t, uniformEffectiveThickness, resultArray)
        Return New LittleMatrix(6, resultArray)
    End Function
    Public Function Mitc8Points5to8(samplingPoint As Integer, eGlobal() As LittleMatrix,
            r As Double, s As Double, t As Double, uniformEffectiveThickness As Double) As LittleMatrix
        Dim resultArray(36 * NodeCount - 1) As Double
        ' Only eGlobal(1) to eGlobal(4) are read, so the array needs an upper bound of at least 4;
        ' slot 0 is ignored.
        Mitc8Points5to8(NativeObject, samplingPoint,
            eGlobal(1).Matrix1D, eGlobal(2).Matrix1D, eGlobal(3).Matrix1D, eGlobal(4).Matrix1D,
            r, s, t, uniformEffectiveThickness, resultArray)
        Return New LittleMatrix(6, resultArray)
    End Function
    Public Function Mitc8ShearPoints(samplingPoint As Integer, pointR() As Double, pointS() As Double,
    strainComponent As Integer, index As Integer, uniformEffectiveThickness As Double) As LittleMatrix
        Dim resultArray(36 * NodeCount - 1) As Double
        Mitc8ShearPoints(NativeObject, samplingPoint, pointR, pointS, strainComponent, index, uniformEffectiveThickness, resultArray)
        Return New LittleMatrix(6, resultArray)
    End Function
    Public Function Mitc8StrainDisplacementShear(pointR() As Double, pointS() As Double,
    strainComponent As Integer, index As Integer, uniformEffectiveThickness As Double,
    hRT() As Double) As LittleMatrix
        Dim resultArray(36 * NodeCount - 1) As Double
        Mitc8StrainDisplacementShear(NativeObject, pointR, pointS, strainComponent, index, uniformEffectiveThickness, hRT, resultArray)
        Return New LittleMatrix(6, resultArray)
    End Function
    Public Function StrainDisplacementShearMitc6a(r As Double, s As Double, uniformEffectiveThickness As Double) As LittleMatrix
        Dim resultArray(36 * NodeCount - 1) As Double
        StrainDisplacementShearMitc6a(NativeObject, r, s, uniformEffectiveThickness, resultArray)
        Return New LittleMatrix(6, resultArray)
    End Function
    Public Shared Sub AddMatrixTimesScalar(
            matrix As LittleMatrix, otherMatrix As LittleMatrix, scalar As Double)
        ' The element count comes from matrix alone, for example 6 rows by 48 columns gives 288,
        ' and otherMatrix is read for that same count.
        AddMatrixTimesScalar(matrix.Matrix1D, otherMatrix.Matrix1D, scalar, matrix.NumRows * matrix.NumColumns)
    End Sub
    Public Shared Sub BTDB6(
           K As LittleMatrix,
           B As LittleMatrix, D As LittleMatrix, scalar As Double)
        ' Rejects a D without 6 rows before the native call can touch K.
        If D.NumRows <> 6 Then
            Throw New System.Exception("E213432")
        End If
        ' K is accumulated in place through its Matrix1D array, with K.NumRows passed as m.
        BTDB6(K.Matrix1D, B.Matrix1D, D.Matrix1D, scalar, K.NumRows)
    End Sub
End Class
