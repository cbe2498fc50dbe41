''' <summary>
''' Reads and writes the "image" elements of a LIML file. The collection visits each image child of
''' the current node and builds one picture per element, and it writes them back in the same list
''' order. Each picture keeps its file name as an absolute path. On read the path is combined with a
''' reference directory, and on write it is made relative to the directory given to that call.
''' Missing plane, size dimension and size attributes fall back to defaults.
''' </summary>
Friend Class BackgroundPicture
    Private AbsolutePathFileName As String
    Private PlaneNormal As Axis
    Private ScaleReference As SizeRefType
    Private ScaleLength As New ValueWithUnit(QuantityType.First)
    Private OffsetHorizontal As New ValueWithUnit(QuantityType.First)
    Private OffsetVertical As New ValueWithUnit(QuantityType.First)

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal referencePath As String)
        AbsolutePathFileName = System.IO.Path.Combine(referencePath, xpiter.Current.GetAttribute("filename", ""))
        If xpiter.Current.GetAttribute("plane", "") <> "" Then
            PlaneNormal = CType(CommonUtilities.ValInt(xpiter.Current.GetAttribute("plane", "")), Axis)
        Else
            PlaneNormal = Axis.Z
        End If
        If xpiter.Current.GetAttribute("sizedimension", "") <> "" Then
            ScaleReference = CType(CommonUtilities.ValInt(xpiter.Current.GetAttribute("sizedimension", "")), SizeRefType)
        Else
            ScaleReference = SizeRefType.Pixel
        End If
        ' Without a size attribute the scale length defaults to 1.0 in native units.
        If xpiter.Current.GetAttribute("size", "") <> "" Then
            ScaleLength.FromLimlFileString(xpiter.Current.GetAttribute("size", ""), False)
        Else
            ScaleLength.NativeValue = 1.0
        End If
        ' The offsets have no default branch and are always read, even when the attribute is
        ' absent.
        OffsetHorizontal.FromLimlFileString(xpiter.Current.GetAttribute("offseth", ""), False)
        OffsetVertical.FromLimlFileString(xpiter.Current.GetAttribute("offsetv", ""), False)
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal referencePath As String)
        Writer.WriteStartElement("image")
        Writer.WriteAttributeString("filename", CommonUtilities.RelativizePath(AbsolutePathFileName, referencePath))
        Writer.WriteAttributeString("plane", CStr(PlaneNormal))
        ' For example, Pixel is written as "3", which ValInt parses back on the next read.
        Writer.WriteAttributeString("sizedimension", CStr(ScaleReference))
        Writer.WriteAttributeString("size", ScaleLength.ToString)
        Writer.WriteAttributeString("offseth", OffsetHorizontal.ToString)
        Writer.WriteAttributeString("offsetv", OffsetVertical.ToString)
        Writer.WriteEndElement()
    End Sub

    Private Enum SizeRefType
        Width = 1
        Height = 2
        Pixel = 3
    End Enum
End Class

Friend Class BackgroundPictureCollection
    Private Items As System.Collections.Generic.List(Of BackgroundPicture)

    Private ViewChanges As ViewNotificationType
    Public Sub New()
        Items = New System.Collections.Generic.List(Of BackgroundPicture)()
    End Sub
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal referencePath As String)
        Dim PicObj As BackgroundPicture
        For Each PicObj In Items
            PicObj.WriteLimlFile(Writer, referencePath)
        Next
    End Sub
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal referencePath As String)
        If xpiter.Current.MoveToChild("image", "") Then
            Do
                ' Each picture reads its attributes from the image node the navigator is on at
                ' that moment.
                Items.Add(New BackgroundPicture(xpiter, referencePath))
            Loop While xpiter.Current.MoveToNext("image", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub
    Private Structure ViewNotificationType
        Public Manager As Boolean
        Public Graphics As Boolean
    End Structure
End Class
