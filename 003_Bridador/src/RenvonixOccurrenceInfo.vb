''' <summary>
''' Holds one occurrence in a tree: its name, byte key, 4×4 transform with a cached inverse,
''' configuration id, file name and child occurrences. One constructor takes values directly and
''' transposes the given transform. The other reads the name, key, transform rows and configuration
''' from an XPath position. WriteLimlFile writes those same four items back in the layout the XPath
''' constructor reads. DeepCopy clones the whole subtree.
''' </summary>
Class RenvonixOccurrenceInfo
    Public PersistentKey() As Byte
    Public OccurrenceName As String
    Public Transform As LittleMatrix
    Public InverseTransform As LittleMatrix
    Public ConfigurationId As Integer
    Public FileName As String
    Public SubOccurrences As List(Of RenvonixOccurrenceInfo)

    ''' <summary>
    ''' Parameterless construction is kept private, and only DeepCopy uses it to fill a blank
    ''' instance.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(ByVal persistentKey() As Byte, ByVal occurrenceName As String, ByVal transform() As Double, ByVal configurationId As Integer, ByVal fileName As String, ByVal subOccurrences As List(Of RenvonixOccurrenceInfo))
        Me.PersistentKey = persistentKey
        Me.OccurrenceName = occurrenceName
        'need to transpose the matrix first
        Me.Transform = (New LittleMatrix(4, transform)).Transpose
        ' The inverse is computed from the stored, already transposed matrix, so Transform and
        ' InverseTransform stay consistent.
        Me.InverseTransform = Me.Transform.Inverse(False, True)
        Me.ConfigurationId = configurationId
        Me.FileName = fileName
        Me.SubOccurrences = subOccurrences
    End Sub

    Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        ' Each MoveToChild that succeeds is followed by MoveToParent, which returns the navigator
        ' to the occurrence element. Without this, the next child lookup would search inside the
        ' previous child.
        If xpiter.Current.MoveToChild("name", "") Then
            OccurrenceName = xpiter.Current.Value
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("key", "") Then
            PersistentKey = FromHexString(xpiter.Current.Value)
            xpiter.Current.MoveToParent()
        End If
        ' A missing key element leaves an empty array rather than Nothing, so later cloning and
        ' hex writing get an array.
        If PersistentKey Is Nothing Then
            PersistentKey = New Byte() {}
        End If

        ' Only (4,4) starts as 1. A row element that is absent leaves its row all zero, and column
        ' 4 of rows 1 to 3 always stays 0.
        Transform = New LittleMatrix(4, 4)
        Transform(4, 4) = 1
        Dim s As String
        If xpiter.Current.MoveToChild("transform", "") Then
            For i = 1 To 4
                Select Case i
                    Case 1
                        s = "x"
                    Case 2
                        s = "y"
                    Case 3
                        s = "z"
                    Case 4
                        s = "t"
                End Select
                ' Row i takes the x, y and z attributes of element x, y, z or t into columns 1 to
                ' 3. The writer below emits the same row-to-element mapping.
                If xpiter.Current.MoveToChild(s, "") Then
                    Transform(i, 1) = ValDbl(xpiter.Current.GetAttribute("x", ""))
                    Transform(i, 2) = ValDbl(xpiter.Current.GetAttribute("y", ""))
                    Transform(i, 3) = ValDbl(xpiter.Current.GetAttribute("z", ""))
                    xpiter.Current.MoveToParent()
                End If
            Next
            xpiter.Current.MoveToParent()
        End If
        InverseTransform = Transform.Inverse(False, True)

        ' FileName and SubOccurrences are not read here, so an occurrence built from XML reports
        ' IsAssembly as False.
        If xpiter.Current.MoveToChild("configuration", "") Then
            ConfigurationId = ValInt(xpiter.Current.Value)
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Function IsAssembly()
        ' An assembly is detected only by whether a child list exists. An empty list still counts
        ' as an assembly.
        Return SubOccurrences IsNot Nothing
    End Function

    ''' <summary>
    ''' Each child is copied through its own DeepCopy, which copies the whole subtree. The key array
    ''' and both matrices are cloned instead of shared.
    ''' </summary>
    Function DeepCopy() As RenvonixOccurrenceInfo
        Dim tmp As New RenvonixOccurrenceInfo
        tmp.PersistentKey = CType(PersistentKey.Clone, Byte())
        tmp.OccurrenceName = OccurrenceName
        tmp.Transform = Transform.Clone
        tmp.InverseTransform = InverseTransform.Clone
        tmp.ConfigurationId = ConfigurationId
        tmp.FileName = FileName
        If Not SubOccurrences Is Nothing Then
            tmp.SubOccurrences = New List(Of RenvonixOccurrenceInfo)
            For Each item In SubOccurrences
                tmp.SubOccurrences.Add(item.DeepCopy)
            Next
        End If
        Return tmp
    End Function

    ''' <summary>
    ''' Only the name, key, transform rows and configuration are written. FileName and
    ''' SubOccurrences are not written, which matches what the XPath constructor reads back.
    ''' </summary>
    Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, referenceDirectory As String)
        Writer.WriteElementString("name", "", OccurrenceName)
        Writer.WriteElementString("key", "", ToHexString(PersistentKey))
        Writer.WriteStartElement("transform")
        For i = 1 To 4
            Dim s As String = Nothing
            Select Case i
                Case 1
                    s = "x"
                Case 2
                    s = "y"
                Case 3
                    s = "z"
                Case 4
                    s = "t"
            End Select
            Writer.WriteStartElement(s)
            Writer.WriteAttributeString("x", Transform(i, 1))
            Writer.WriteAttributeString("y", Transform(i, 2))
            Writer.WriteAttributeString("z", Transform(i, 3))
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
        Writer.WriteElementString("configuration", "", ConfigurationId)
    End Sub
End Class
