''' <summary>
''' Lists a model's elements filtered by element type, but only when the model's dimensionality (2D,
''' 3D or axisymmetric) is among the requested dimension flags. The constructor settles that
''' dimension check once, and each enumeration either hands the model and type flags to
''' FilteredElementsEnumerator or yields nothing.
''' </summary>
Friend Class FilteredElements
    Implements IEnumerable(Of ElementWrapper)

    Private Model As ModelData
    Private ElementTypes As ElementType
    Private DimensionsOK As Boolean

    Public Sub New(ByVal model As ModelData, ByVal dimensions As Dimension, ByVal elementTypes As ElementType)
        Me.Model = model
        Me.ElementTypes = elementTypes
        DimensionsOK = False
        ' The checks form an ElseIf chain, so the first true of Is2D, Is3D and IsAxisymmetric
        ' decides; a model matching none leaves DimensionsOK False.
        If model.Is2D Then
            If (dimensions And Dimension._2D) > 0 Then
                DimensionsOK = True
            End If
        ElseIf model.Is3D Then
            If (dimensions And Dimension._3D) > 0 Then
                DimensionsOK = True
            End If
        ElseIf model.IsAxisymmetric Then
            If (dimensions And Dimension.Axi) > 0 Then
                DimensionsOK = True
            End If
        End If
    End Sub


#Region "IEnumerable stuff"
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ElementWrapper) Implements System.Collections.Generic.IEnumerable(Of ElementWrapper).GetEnumerator
        If DimensionsOK Then Return New FilteredElementsEnumerator(Me.Model, Me.ElementTypes)
        ' An empty enumerator lets callers loop with For Each without testing the dimensions
        ' themselves.
        Return New List(Of ElementWrapper)().GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

#End Region

End Class
