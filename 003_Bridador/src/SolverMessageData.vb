''' <summary>
''' Holds solver output text and saves it as a savedmonitor element with an optional output child,
''' written only when the text is non-empty. ReadLimlFile returns Nothing when savedmonitor is
''' absent and leaves Messages null when output is absent. It moves the navigator back to where it
''' started.
''' </summary>
Public Class SolverMessageData
    Public Messages As String

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement("savedmonitor")
        If Not String.IsNullOrEmpty(Messages) Then
            Writer.WriteStartElement("output")
            Writer.WriteString(Messages)
            Writer.WriteEndElement()
        End If
        Writer.WriteEndElement()
    End Sub

    Public Shared Function ReadLimlFile(xpiter As System.Xml.XPath.XPathNodeIterator) As SolverMessageData
        If xpiter.Current.MoveToChild("savedmonitor", "") Then
            Dim data As New SolverMessageData()
            If xpiter.Current.MoveToChild("output", "") Then
                data.Messages = xpiter.Current.ToString()
                xpiter.Current.MoveToParent()
            End If
            xpiter.Current.MoveToParent()
            Return data
        Else
            Return Nothing
        End If
    End Function

End Class
