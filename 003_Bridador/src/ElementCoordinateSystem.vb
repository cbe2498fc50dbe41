''' <summary>
''' Builds a 3×3 matrix of local axis directions for one 3D element from its node positions, then
''' uses it to turn Vector6 tensors into global components. The constructor computes the matrix
''' once, and each TensorToGlobal call applies it through Vector6.Transform.
''' </summary>
Friend Class ElementCoordinateSystem
    Private Transform As LittleMatrix
    ''' <summary>
    ''' Builds element-based transform for 3D elements.
    ''' </summary>
    ''' <param name="shape">One of 3D shape.</param>
    Public Sub New(shape As ShapeType, nodePositions() As VectorDouble)

        ' Node positions are read from index 1 upward, so HEX8 needs an array reaching index 8.
        Select Case shape
            Case ShapeType.HEX8, ShapeType.PYR5, ShapeType.WEDGE6


                Dim edgeDirection1, edgeDirection2, edgeDirection3, edgeDirection4 As VectorDouble
                ' Each edgeDirection is the sum of a base node and its paired node: the top node
                ' for HEX8 and WEDGE6, or apex node 5 for PYR5. This sum is twice the edge
                ' midpoint, and since WEDGE6 has only three pairs its fourth value repeats the
                ' first.
                Select Case shape
                    Case ShapeType.PYR5
                        edgeDirection1 = nodePositions(1).Plus(nodePositions(5))
                        edgeDirection2 = nodePositions(2).Plus(nodePositions(5))
                        edgeDirection3 = nodePositions(3).Plus(nodePositions(5))
                        edgeDirection4 = nodePositions(4).Plus(nodePositions(5))
                    Case ShapeType.WEDGE6
                        edgeDirection1 = nodePositions(1).Plus(nodePositions(4))
                        edgeDirection2 = nodePositions(2).Plus(nodePositions(5))
                        edgeDirection3 = nodePositions(3).Plus(nodePositions(6))
                        edgeDirection4 = edgeDirection1
                    Case ShapeType.HEX8
                        edgeDirection1 = nodePositions(1).Plus(nodePositions(5))
                        edgeDirection2 = nodePositions(2).Plus(nodePositions(6))
                        edgeDirection3 = nodePositions(3).Plus(nodePositions(7))
                        edgeDirection4 = nodePositions(4).Plus(nodePositions(8))
                End Select

                ' x1 points from the side holding pairs 1 and 2 toward the side holding pairs 3
                ' and 4, and x0 points from pairs 1 and 4 toward pairs 2 and 3; the factor of two
                ' cancels when normalizing.
                Dim d1 As VectorDouble = edgeDirection3.Plus(edgeDirection4)
                d1 = d1.Minus(edgeDirection1.Plus(edgeDirection2))
                Dim x1 As VectorDouble = d1.Normalized()

                d1 = edgeDirection2.Plus(edgeDirection3)
                d1 = d1.Minus(edgeDirection1.Plus(edgeDirection4))
                Dim x0 As VectorDouble = d1.Normalized()

                ' z is normal to the plane spanned by the two in-plane directions x0 and x1.
                Dim z As VectorDouble = x0.Cross(x1).Normalized()

                ' x bisects x0 and x1. x×z is perpendicular to x with the same unit length, so
                ' adding it to x turns y 45 degrees away from x within that plane.
                d1 = x1.Plus(x0)
                Dim x As VectorDouble = d1.Normalized()
                d1 = x.Cross(z)
                d1 = d1.Plus(x)
                Dim y As VectorDouble = d1.Normalized()

                ' y1 completes a right-handed set with z and y.
                Dim y1 As VectorDouble = z.Cross(y)

                ' The columns hold the local axes in global components, in the order y1, z, y.
                Transform = New LittleMatrix(3, 3)
                Transform.ColumnVector(1) = y1
                Transform.ColumnVector(2) = z
                Transform.ColumnVector(3) = y
            ' Tetrahedra and MaxShape keep the global axes, and any other shape throws.
            Case ShapeType.MaxShape, ShapeType.TET10, ShapeType.TET4
                Transform = LittleMatrix.Identity(3)
            Case Else
                Throw New Exception("E548724")
        End Select
    End Sub
    ''' <summary>
    ''' Finds global components of input tensor for given element shape
    ''' </summary>
    ''' <param name="tensor">Input tensor in local system.</param>
    ''' <param name="shearFactor">Shear factor if based on engineering shear</param>
    '''<value>Output Tensor in Global Coordinate System</value>
    '''<remarks>Transform is matrix of column vector representing direction of local axes using global coordinate system.</remarks>
    Default Public Overloads ReadOnly Property TensorToGlobal(tensor As Vector6, shearFactor As Double) As Vector6
        Get
            ' Passes False as the third argument of Vector6.Transform.
            Return tensor.Transform(Transform, shearFactor, False)
        End Get

    End Property

End Class
