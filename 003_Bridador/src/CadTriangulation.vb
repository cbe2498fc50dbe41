' Holds an optional triangulated preview of a CAD file, built through the Netgen-based meshing
' call in Make or read from a LIML "preview" XML element. A Nothing field means there is no
' preview. Exists, WriteLimlFile and DeepCopy test for that case, and Clear returns the object to
' it.
Imports System.Xml.XPath

Friend Class CadTriangulation

  Public Function DeepCopy() As CadTriangulation
    Dim copy As New CadTriangulation
    If _Triangulation IsNot Nothing Then
      copy._Triangulation = New GeometryTriangulation(_Triangulation)
    End If
    Return copy
  End Function

  Private _Triangulation As GeometryTriangulation
  Public ReadOnly Property Triangulation As GeometryTriangulation
    Get
      Return _Triangulation
    End Get
  End Property

  ReadOnly Property Exists() As Boolean
    Get
      Return _Triangulation IsNot Nothing
    End Get
  End Property

  Public Sub Make(fileName As String, deflection As Double, transform As LittleMatrix, inverseTransform As LittleMatrix)
    _Triangulation = GeometryTriangulation.MakeTriangulationWithNetgen(fileName, GeometryTriangulation.ExtendedTimeOut, deflection, transform, inverseTransform)
  End Sub

  Public Sub Clear()
    _Triangulation = Nothing
  End Sub

  Public Sub ReadLimlFile(xpiter As XPathNodeIterator)
    If xpiter.Current.MoveToChild("preview", "") Then
      _Triangulation = New GeometryTriangulation(xpiter)
      ' Moving back to the parent leaves the iterator where the caller's reading of sibling
      ' elements expects it.
      xpiter.Current.MoveToParent()
    End If

  End Sub

  Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, hash As FileHash)
    If Exists Then
      Writer.WriteStartElement("preview")
      ' With no hash, the element holds only the triangulation.
      hash?.WriteLimlFilev24(Writer)
      _Triangulation.WriteLimlFile(Writer)
      Writer.WriteEndElement()
    End If
  End Sub

End Class
