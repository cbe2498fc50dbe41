' Describes one node of an assembly tree, a part or a sub-assembly, taken either from a Renvonix
' source or from a Step file, together with its placement transform and its cached inverse. The
' public Renvonix constructor and the two Step constructors build nodes in memory; the XPath
' constructor reads a node back from a liml file, and WriteLimlFile writes the same elements the
' reader expects. A node counts as an assembly exactly when SubOccurrences is not Nothing, and
' DeepCopy walks that list recursively. Transform and InverseTransform are set together in every
' constructor.
Imports System.Xml

Friend Class GeometryOccurrenceInfo
    Public Source As GeometryAssemblySource

    ''' <summary>
    ''' Nothing for Step-built nodes; a Renvonix node read from a liml file with no key gets an
    ''' empty array instead.
    ''' </summary>
    Public PersistentKey() As Byte ' Used to uniquely identify this object.
    Public OccurrenceName As String
    Public Transform As LittleMatrix ' 4x4 matrix.
    Public InverseTransform As LittleMatrix ' 4x4 matrix.
    ''' <summary>
    ''' Stays Nothing unless a configuration is given. WriteLimlFile writes the element only when a
    ''' value is present.
    ''' </summary>
    Public RenvonixConfigurationId? As Integer
    Public FileName As String
    Public SubOccurrences As List(Of GeometryOccurrenceInfo)
    Public StepSignals As StepMatchSignals

    ''' <summary>
    ''' If this is an occurence rather than an assembly, StepBodyData describes the Step file
    ''' associated with the part.
    ''' </summary>
    ''' <remarks></remarks>
    Public StepBodyData As StepFile

    ' Constructor used internally only, to deep copy
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Transform must hold 16 values in Renvonix row-major order.
    ''' </summary>
    Public Sub New(persistentKey() As Byte, occurrenceName As String, transform() As Double, configurationId As Integer, fileName As String, subOccurrences As List(Of GeometryOccurrenceInfo))
        Source = GeometryAssemblySource.Renvonix
        Me.PersistentKey = persistentKey
        Me.OccurrenceName = occurrenceName
        Me.Transform = New LittleMatrix(4, transform).Transpose  ' the LittleMatrix constructor assumes that we're passing by columns, but Renvonix uses row-major, so we need to transpose it.
        ' The inverse is computed once, here. Code that later assigns Transform must also assign
        ' InverseTransform, or the two will no longer match.
        InverseTransform = Me.Transform.Inverse(False, True)
        Me.RenvonixConfigurationId = configurationId
        Me.FileName = fileName
        Me.SubOccurrences = subOccurrences
    End Sub
    Public Sub New(occurrenceName As String, stepSignals As StepMatchSignals, stepBodyData As StepFile)
        ' The shared Step constructor leaves SubOccurrences as Nothing, so a node built with body
        ' data is never an assembly.
        Me.New(occurrenceName, stepSignals)
        Me.StepBodyData = stepBodyData
    End Sub
    Public Sub New(occurrenceName As String, stepSignals As StepMatchSignals, subOccurrences As List(Of GeometryOccurrenceInfo))
        Me.New(occurrenceName, stepSignals)
        Me.SubOccurrences = subOccurrences
    End Sub
    Private Sub New(occurrenceName As String, stepSignals As StepMatchSignals)
        Me.Source = GeometryAssemblySource.Step
        Me.OccurrenceName = occurrenceName
        Me.StepSignals = stepSignals
        Me.Transform = LittleMatrix.Identity(4)
        Me.InverseTransform = LittleMatrix.Identity(4)
        Me.PersistentKey = Nothing
        Me.RenvonixConfigurationId = Nothing
        Me.FileName = Nothing
    End Sub
    '' This function is used to read the liml file
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, source As GeometryAssemblySource)
        Me.Source = source
        ' Each successful MoveToChild moves the shared navigator down and must be paired with
        ' MoveToParent, so the next lookup starts again from the occurrence element. A failed move
        ' leaves the navigator where it was.
        If xpiter.Current.MoveToChild("name", "") Then
            OccurrenceName = xpiter.Current.Value
            xpiter.Current.MoveToParent()
        End If
        If source = GeometryAssemblySource.Renvonix Then
            If xpiter.Current.MoveToChild("key", "") Then
                PersistentKey = FromHexString(xpiter.Current.Value)
                xpiter.Current.MoveToParent()
            End If
            ' A missing key becomes an empty array, so the field is never Nothing for Renvonix
            ' sources after reading.
            If PersistentKey Is Nothing Then PersistentKey = {}
        Else
            StepSignals = StepMatchSignals.ReadLimlFile(xpiter)
        End If
        If xpiter.Current.MoveToChild("transform", "") Then
            ' Rows "x", "y", "z" and "t" fill columns 1 to 3 of rows 1 to 4, and only (4,4) is
            ' preset to 1. For example, <t x="10" y="0" z="0"/> gives row 4 = (10, 0, 0, 1). A
            ' missing row element leaves that row at its initial values.
            Transform = New LittleMatrix(4, 4)
            Transform(4, 4) = 1.0
            For row = 1 To 4
                Dim name As String
                Select Case row
                    Case 1
                        name = "x"
                    Case 2
                        name = "y"
                    Case 3
                        name = "z"
                    Case 4
                        name = "t"
                End Select
                If xpiter.Current.MoveToChild(name, "") Then
                    Transform(row, 1) = ValDbl(xpiter.Current.GetAttribute("x", ""))
                    Transform(row, 2) = ValDbl(xpiter.Current.GetAttribute("y", ""))
                    Transform(row, 3) = ValDbl(xpiter.Current.GetAttribute("z", ""))
                    xpiter.Current.MoveToParent()
                End If
            Next
            xpiter.Current.MoveToParent()
        Else
            Transform = LittleMatrix.Identity(4)
        End If
        ' Computed after either branch, so a node without a transform element gets the identity
        ' matrix for both fields.
        InverseTransform = Transform.Inverse(False, True)
        If xpiter.Current.MoveToChild("configuration", "") Then
            ' The configuration element is read whatever the source, not only for Renvonix nodes.
            RenvonixConfigurationId = ValInt(xpiter.Current.Value)
            xpiter.Current.MoveToParent()
        Else
            RenvonixConfigurationId = Nothing
        End If
    End Sub
    Public Function IsAssembly() As Boolean
        Return SubOccurrences IsNot Nothing
    End Function
    Public Function DeepCopy() As GeometryOccurrenceInfo
        Dim result As New GeometryOccurrenceInfo
        result.Source = Source
        ' The null-conditional call keeps a Nothing key as Nothing. Otherwise the byte array is
        ' cloned, so the copy does not share its key array with the original.
        result.PersistentKey = CType(PersistentKey?.Clone(), Byte())
        result.OccurrenceName = OccurrenceName
        result.Transform = Transform.Clone
        result.InverseTransform = InverseTransform.Clone
        result.RenvonixConfigurationId = RenvonixConfigurationId
        result.FileName = FileName
        result.StepSignals = StepSignals?.DeepCopy
        ' The Step body data is shared by reference, not copied.
        result.StepBodyData = StepBodyData

        ' Sub-occurrences are copied recursively. A Nothing list stays Nothing, so IsAssembly
        ' gives the same answer for the copy.
        If SubOccurrences IsNot Nothing Then
            result.SubOccurrences = New List(Of GeometryOccurrenceInfo)
            For Each field In SubOccurrences
                result.SubOccurrences.Add(field.DeepCopy)
            Next
        End If

        Return result
    End Function
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, referenceDirectory As String)
        Writer.WriteElementString("name", "", OccurrenceName)
        If Source = GeometryAssemblySource.Renvonix Then
            Writer.WriteElementString("key", "", ToHexString(PersistentKey))
        End If
        ' An identity transform is left out; on reading, a missing transform element becomes the
        ' identity again, so nothing is lost.
        If Not Transform.IsIdentity() Then
            Writer.WriteStartElement("transform")
            For i As Integer = 1 To 4
                Dim name As String
                Select Case i
                    Case 1
                        name = "x"
                    Case 2
                        name = "y"
                    Case 3
                        name = "z"
                    Case 4
                        name = "t"
                End Select
                Writer.WriteStartElement(name)
                ' Only columns 1 to 3 of each row are written. The reader sets (4,4) back to 1
                ' when it reads the transform again.
                Writer.WriteAttributeString("x", Transform(i, 1))
                Writer.WriteAttributeString("y", Transform(i, 2))
                Writer.WriteAttributeString("z", Transform(i, 3))
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
        End If
        If RenvonixConfigurationId IsNot Nothing Then
            Writer.WriteElementString("configuration", "", RenvonixConfigurationId)
        End If
        ' The Step match signals come last and write nothing when StepSignals is Nothing, as it is
        ' for nodes built by the Renvonix constructor.
        StepSignals?.WriteLimlFile(Writer)
    End Sub
End Class
