''' <summary>
''' Holds one geometry entry of a LIML file. The public constructor reads the file name from the
''' current node, resolving it to an absolute path against a reference directory, and then reads the
''' mesher parameters from the same node. WriteLimlFile writes them back as a "geometry" element,
''' using the id passed by the caller and not the stored GeometryId. ChangeUnits forwards to the
''' parameters.
''' </summary>
Friend Class CadGeometryClass
    Private ViewChanges As ViewNotificationType
    Private AbsolutePathFileName As String
    Private Parameters As New MesherParameters
    Private GeometryId As Integer
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal geomId As Integer, ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal referencePath As String)
        ' Runs the private constructor first, so GeometryId is set before the XML is read.
        Me.New(geomId)
        AbsolutePathFileName = System.IO.Path.Combine(referencePath, xpiter.Current.GetAttribute("filename", ""))
        Parameters.ReadLimlFile(xpiter)
        ManagerNodeExpanded = True
    End Sub

    Private Sub New(ByVal geomId As Integer)
        GeometryId = geomId
        ManagerNodeExpanded = True
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal geomId As Integer, ByVal referenceDirectory As String)
        Writer.WriteStartElement("geometry")
        Writer.WriteAttributeString("id", "", CStr(geomId))
        ' The path is made relative to the directory passed to this call, which may differ from
        ' the one used when reading.
        Writer.WriteAttributeString("filename", "", CommonUtilities.RelativizePath(AbsolutePathFileName, referenceDirectory))
        Parameters.WriteLimlFile(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Parameters.ChangeUnits(newSystem, convertValues)
    End Sub

    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure
End Class
