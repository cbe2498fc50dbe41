' Builds a line model from an SVG file by walking the direct children of the root svg element and
' turning each polygon into a closed loop of nodes joined by LINE2 elements. Point coordinates
' become nodes with z = 0. Other element types are skipped. The model is returned even when the
' root is missing, after a message box reports the problem.
Imports System.IO
Imports System.Xml.XPath

Friend Class SvgReader
    Const SvgNamespace As String = "http://www.w3.org/2000/svg"

    Public Function ReadToModel(ByVal fileName As String, ByVal configurations As ConfigurationCollection) As ModelData
        Dim xpDoc As New XPathDocument(fileName)
        Dim iterator As XPathNodeIterator = xpDoc.CreateNavigator().Select("/")

        iterator.Current.MoveToRoot()           'go to the document root

        Dim model As New ModelData(configurations)

        ' The root must be in the SVG namespace. An svg element without it is treated as missing,
        ' and the model comes back empty.
        If iterator.Current.MoveToChild("svg", SvgNamespace) Then       'use the svg's namespace
            If iterator.Current.MoveToFirstChild Then
                Do
                    Select Case iterator.Current.Name

                        Case "polygon"
                            ' Separators that follow each other, such as ", ", leave empty
                            ' entries, which are skipped below.
                            Dim pointsStr() As String = iterator.Current.GetAttribute("points", "").Split(",", " ", vbTab, vbCr)
                            Dim pointsDbl As New List(Of Double)
                            For Each pt As String In pointsStr
                                If pt <> "" Then pointsDbl.Add(ValDbl(pt))
                            Next

                            'create a polyline
                            Dim pointVecs As New List(Of VectorDouble)
                            ' Numbers are paired as x,y. For "0,0 10,0 10,5" the six values give
                            ' three points. With an odd count, the last value is dropped.
                            For i As Integer = 1 To pointsDbl.Count \ 2
                                pointVecs.Add(New VectorDouble(pointsDbl(i * 2 - 2), pointsDbl(i * 2 - 1), 0))
                            Next
                            'write to the model
                            Dim lastNodeId As Integer, firstNodeId As Integer = 0, thisNodeId As Integer
                            For Each pt As VectorDouble In pointVecs
                                thisNodeId = model.AddNode(pt)
                                ' A first node id of 0 means no node has been added yet for this
                                ' polygon. Later nodes are linked to the one before them.
                                If firstNodeId = 0 Then
                                    firstNodeId = thisNodeId
                                Else
                                    model.AddElement(ShapeType.LINE2, lastNodeId, thisNodeId)
                                End If
                                lastNodeId = thisNodeId
                            Next
                            'close polygon
                            If pointVecs.Count >= 2 Then
                                model.AddElement(ShapeType.LINE2, lastNodeId, firstNodeId)
                            End If
                    End Select

                Loop While iterator.Current.MoveToNext(XPathNodeType.Element)

                iterator.Current.MoveToParent()     'move iterator back to parent node
            End If

        Else
            MsgBox("SVG file does not have an <svg> root element with the namespace ""http://www.w3.org/2000/svg""", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Error")
        End If

        Return model

    End Function

End Class
