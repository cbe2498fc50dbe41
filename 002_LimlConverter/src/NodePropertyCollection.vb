' Keeps point loads as node, type and value records in a 1-based array that doubles when full, and
' writes them out as LIML elements. Records are found by a linear search on node and type. The
' Imports lets PointLoadType and TypeToTypeName be used unqualified. Iteration uses one cursor
' field shared by GetFirst and GetNext and ends at a record whose type is Invalid.
Imports LimlConverter.PointLoad

Friend Class NodePropertyCollection
    Public Structure APointLoad
        Dim Node As Integer
        Dim Type As PointLoad.PointLoadType
        Dim Value As Double
        Public Function TypeName() As String
            Return TypeToTypeName(Type)
        End Function
    End Structure
    Private AllLoads() As APointLoad
    Private NumberOfLoads As Integer = 0
    Private FoundIndex As Integer
    Private IteratorCount1 As Integer
    Public Sub New()
        ReDim AllLoads(10)
    End Sub
    ''' <summary>
    ''' The result goes to FoundIndex, which is -1 when no record has both this node and this type;
    ''' index 0 is never used.
    ''' </summary>
    Private Sub FindIndex(ByVal NID As Integer, ByVal Type As PointLoad.PointLoadType)
        Dim loopIndex As Integer

        FoundIndex = -1
        For loopIndex = 1 To NumberOfLoads
            If AllLoads(loopIndex).Node = NID And AllLoads(loopIndex).Type = Type Then
                FoundIndex = loopIndex
                Exit For
            End If
        Next
        Return
    End Sub
    Public Function GetFirst() As APointLoad
        IteratorCount1 = 0

        Return GetNext()
    End Function
    ''' <summary>
    ''' The cursor is a single field, so calling GetFirst restarts any iteration already in
    ''' progress.
    ''' </summary>
    Public Function GetNext() As APointLoad
        IteratorCount1 = IteratorCount1 + 1
        If IteratorCount1 <= NumberOfLoads Then
            Return AllLoads(IteratorCount1)
        Else
            Dim ret2 As APointLoad
            ret2.Type = PointLoadType.Invalid
            Return (ret2)
        End If
    End Function
    Default Public Property Value(ByVal nodeID As Integer, ByVal type As PointLoad.PointLoadType) As Double
        Get
            FindIndex(nodeID, type)
            ' A missing node and type pair reads as 0.
            If FoundIndex >= 0 Then Return AllLoads(FoundIndex).Value

            Return 0
        End Get
        Set(ByVal Value As Double)
            FindIndex(nodeID, type)
            If FoundIndex < 0 Then
                'add item
                NumberOfLoads += 1
                ' Growth example: the eleventh load exceeds bound 10, and the array is resized to
                ' bound 22.
                If NumberOfLoads > UBound(AllLoads) Then
                    ReDim Preserve AllLoads(NumberOfLoads * 2)
                End If
                FoundIndex = NumberOfLoads

                AllLoads(FoundIndex).Node = nodeID
                AllLoads(FoundIndex).Type = type

            End If
            ' An existing node and type pair is overwritten rather than duplicated.
            AllLoads(FoundIndex).Value = Value
            Return
        End Set
    End Property
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal allowForReactions As Boolean, ByVal fileFormatVersion As LimlFormatVersion,
                             ByVal mightHaveThermalStrain As Boolean, ByVal convertTemperatures As Boolean, ByVal swapVelXY As Boolean)
        Dim L As APointLoad = GetFirst()
        Do While L.Type <> PointLoadType.Invalid
            'POINT LOADS
            Dim plTypeName As String = L.TypeName
            Dim v As Double = L.Value
            ' Tag renaming applies only for v7. Temperature becomes temperaturets when thermal
            ' strain may apply. Otherwise it becomes temperature, with CelsiusOffset subtracted
            ' when convertTemperatures is set. Pressure gets its own tag name, and with swapVelXY
            ' the VelX and VelY tags trade names. Both swap tests look at L.Type, so a swapped
            ' name is not swapped back.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                If L.Type = PointLoadType.Temperature Then
                    If mightHaveThermalStrain Then
                        plTypeName = "temperaturets"
                    Else
                        plTypeName = "temperature"
                        If convertTemperatures Then v = L.Value - CelsiusOffset
                    End If
                End If
                If L.Type = PointLoadType.Pressure Then plTypeName = "pressure"
                If swapVelXY Then
                    If L.Type = PointLoadType.VelX Then plTypeName = TypeToTypeName(PointLoadType.VelY)
                    If L.Type = PointLoadType.VelY Then plTypeName = TypeToTypeName(PointLoadType.VelX)
                End If
            End If
            Writer.WriteStartElement(plTypeName)
            Writer.WriteAttributeString("nid", "", L.Node)
            Writer.WriteAttributeString("value", "", v)
            Writer.WriteEndElement()
            L = GetNext()
        Loop

    End Sub
End Class
