''' <summary>
''' Holds a list of Table objects, and Add appends a new one and raises the Manager flag on
''' ViewChanges. Writing emits each table in list order, while reading loads the first &lt;table&gt;
''' child into the table at index 0, which must already exist.
''' </summary>
Friend Class TableCollection
    Private Items As New List(Of Table)()
    Private ViewChanges As ViewInvalidation

    Public Sub Add()
        Me.Items.Add(New Table())
        Me.ViewChanges.Manager = True
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        For Each tab As Table In Me.Items
            tab.WriteLimlFile(Writer)
        Next
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("table", "") Then
            Me.Items(0).ReadLimlFile(xpiter)
            xpiter.Current.MoveToParent()
        End If
    End Sub
End Class
