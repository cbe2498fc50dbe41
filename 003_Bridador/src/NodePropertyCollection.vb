''' <summary>
''' Holds (node, dof type, value) entries in a growable array, with at most one entry per node and
''' type, and writes them as XML elements. Lookups scan the array linearly and report through the
''' FoundIndex field. Iteration uses a single cursor field through GetFirst and GetNext and ends
''' with an entry whose Type is Invalid. Because the cursor lives on the instance, two iterations
''' over the same collection cannot run at once.
''' </summary>
Friend Class NodePropertyCollection
    Public Structure APointLoad
        Public Node As Integer
        Public Type As PointLoad.PointLoadType
        Public Value As Double

        Public Function TypeName() As String
            Return PointLoad.TypeToTypeName(Me.Type)
        End Function
    End Structure
    ''' <summary>
    ''' Entries occupy indices 1 to NumberOfLoads, and index 0 is never used.
    ''' </summary>
    Private AllLoads() As APointLoad, NumberOfLoads As Integer = 0, FoundIndex As Integer


    Public Sub New()
        ' This creates indices 0 to 10, which leaves room for ten entries before the first growth.
        ReDim AllLoads(10)
    End Sub

    ''' <summary>
    ''' FoundIndex stays -1 when nothing matches. The first match wins, and the setter keeps each
    ''' pair unique.
    ''' </summary>
    Private Sub FindIndex(ByVal NID As Integer, ByVal Type As PointLoad.PointLoadType)
        FoundIndex = -1
        Dim i As Integer
        For i = 1 To NumberOfLoads
            If AllLoads(i).Node = NID And AllLoads(i).Type = Type Then
                FoundIndex = i
                Exit For
            End If
        Next
    End Sub

    Private IteratorCount1 As Integer
    Public Function GetFirst() As APointLoad
        IteratorCount1 = 0
        Return GetNext()
    End Function

    Public Function GetNext() As APointLoad
        IteratorCount1 += 1
        If IteratorCount1 <= NumberOfLoads Then Return AllLoads(IteratorCount1)

        ' This sentinel ends iteration, and its Node and Value are the default 0.
        Dim dummy As APointLoad
        dummy.Type = PointLoad.PointLoadType.Invalid
        Return dummy
    End Function

    Default Public Property Value(ByVal nodeID As Integer, ByVal type As PointLoad.PointLoadType) As Double
        Get
            FindIndex(nodeID, type)
            If FoundIndex >= 0 Then
                Return AllLoads(FoundIndex).Value
            Else
                ' Missing entries read as 0, so += on a new pair starts from zero.
                Return 0
            End If
        End Get

        Set(ByVal value As Double)
            FindIndex(nodeID, type)

            If FoundIndex < 0 Then
                'Add this load
                NumberOfLoads += 1
                ' The array grows by doubling; adding the 11th entry resizes it to indices 0 to
                ' 22.
                If NumberOfLoads > UBound(AllLoads) Then ReDim Preserve AllLoads(NumberOfLoads * 2)
                FoundIndex = NumberOfLoads
                AllLoads(FoundIndex).Node = nodeID
                AllLoads(FoundIndex).Type = type
            End If

            AllLoads(FoundIndex).Value = value
        End Set
    End Property

    Public Function Exists(ByVal NID As Integer, ByVal Type As PointLoad.PointLoadType) As Boolean
        FindIndex(NID, Type)
        If FoundIndex >= 0 Then Return True
        Return False
    End Function

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal allowForReactions As Boolean, ByVal fileFormatVersion As LimlFormatVersion, ByVal mightHaveThermalStrain As Boolean, _
                             ByVal convertTemperatures As Boolean, ByVal swapVelXY As Boolean)
        Dim thisLoad As APointLoad = GetFirst()

        While thisLoad.Type <> PointLoad.PointLoadType.Invalid
            Dim type As String = thisLoad.TypeName()
            Dim value As Double = thisLoad.Value

            ' Renaming and temperature conversion apply only to the LisaV7 format. Other versions
            ' write the type name unchanged.
            If fileFormatVersion = LimlFormatVersion.LisaV7 Then
                If thisLoad.Type = PointLoad.PointLoadType.Temperature Then
                    If mightHaveThermalStrain Then
                        type = "temperaturets"
                    Else
                        type = "temperature"

                        ' Only plain temperatures are converted; for example, 300 is written as
                        ' 26.85. Thermal-strain temperatures keep their value.
                        If convertTemperatures Then value = thisLoad.Value - 273.15
                    End If
                End If

                If thisLoad.Type = PointLoad.PointLoadType.Pressure Then type = "pressure"

                ' This swaps the X and Y velocity element names, and each value stays with its
                ' node.
                If swapVelXY Then
                    If thisLoad.Type = PointLoad.PointLoadType.VelX Then
                        type = PointLoad.TypeToTypeName(PointLoad.PointLoadType.VelY)
                    ElseIf thisLoad.Type = PointLoad.PointLoadType.VelY Then
                        type = PointLoad.TypeToTypeName(PointLoad.PointLoadType.VelX)
                    End If
                End If
            End If

            Writer.WriteStartElement(type)
            Writer.WriteAttributeString("nid", "", thisLoad.Node)
            ' The invariant culture keeps the decimal point independent of the user's locale.
            Writer.WriteAttributeString("value", "", value.ToString(Globalization.CultureInfo.InvariantCulture))
            Writer.WriteEndElement()

            thisLoad = GetNext()
        End While
    End Sub
End Class
