''' <summary>
''' Wraps one TableOptions object in a &lt;table&gt; element when writing, and passes the reader's
''' iterator straight to it when reading.
''' </summary>
Friend Class Table
    Private Options As New TableOptions()

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        Writer.WriteStartElement("table")
        Options.WriteLimlFile(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        Me.Options.ReadLimlFile(xpiter)
    End Sub
End Class
