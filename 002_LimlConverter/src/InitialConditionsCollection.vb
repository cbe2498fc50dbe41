' Holds a model's initial conditions as selection-based properties plus per-node temperatures, and
' reads and writes them in LIML. Reading first takes the initialconditions element. For format
' version 7 it then pulls the temperatures of time step 0 into the node temperatures. When
' temperatures are being converted, nodes that step left out are given a temperature through a new
' node selection. Writing always uses the version 8 layout, and unit changes go to both parts.
Imports System.Xml.XPath

Friend Class InitialConditionsCollection
    Public SelectionProperties As SelectionPropertyCollection
    Public NodeTemperatures As NodeTemperatureCollection
    Private ManagerNodeExpanded As Boolean = True
    Public Sub New()
        SelectionProperties = New SelectionPropertyCollection(True)
        NodeTemperatures = New NodeTemperatureCollection
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator, ByVal convertTemperatures As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal numberOfNodes As Integer, ByVal fileFormatVersion As Integer)
        ' Current moves into the child and back to its parent afterwards, so the caller's position
        ' is unchanged when this block ends.
        If xpiter.Current.MoveToChild("initialconditions", "") Then
            NodeTemperatures.ReadLimlFile(xpiter, False, False, fileFormatVersion, True)
            SelectionProperties.ReadLimlFile(xpiter, 0, namedSelections, New ModelData(False), False, fileFormatVersion, False)
            xpiter.Current.MoveToParent()
        End If
        If fileFormatVersion = 7 Then
            ' Indexes run from 0 to numberOfNodes, so every nid read below must lie in that range;
            ' entries left False mark nodes with no temperature in time step 0.
            Dim Node(numberOfNodes) As Boolean
            Dim NodeID, TimeStepID As Integer, Temp As Double
            If xpiter.Current.MoveToChild("timestep", "") Then
                Do
                    TimeStepID = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                    ' Only the time step with id 0 is read. Whether Exit Do stops the scan here or
                    ' the loop runs out, Current is on a timestep element, so the single
                    ' MoveToParent below restores the parent.
                    If TimeStepID = 0 Then
                        'this should now read in the time step
                        If xpiter.Current.MoveToChild("temperature", "") Then
                            Do
                                NodeID = CommonUtilities.ValInt(xpiter.Current.GetAttribute("nid", ""))
                                Temp = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("value", ""))
                                If convertTemperatures Then
                                    ' A stored 0 becomes CelsiusOffset itself after this shift.
                                    Temp = Temp + CelsiusOffset
                                End If
                                NodeTemperatures.NativeValue(NodeID) = Temp
                                'store that we've read in the node
                                Node(NodeID) = True
                            Loop While xpiter.Current.MoveToNext("temperature", "")
                            xpiter.Current.MoveToParent()
                        End If
                        Exit Do
                    End If
                Loop While xpiter.Current.MoveToNext("timestep", "")
                xpiter.Current.MoveToParent()
            End If
            Dim needsNewCondition As Boolean
            ' Node 0 is skipped. Nodes 1 to numberOfNodes that time step 0 did not cover all go
            ' into one unnamed selection with a temperature of CelsiusOffset, which is what a read
            ' value of 0 would become.
            If convertTemperatures Then
                For LC As Integer = 1 To numberOfNodes
                    If Node(LC) = False Then
                        needsNewCondition = True
                    End If
                Next
                If needsNewCondition Then
                    Dim newSelection As INamedSelection
                    newSelection = namedSelections.AddNodeSelection("")
                    For IDX As Integer = 1 To numberOfNodes
                        If Node(IDX) = False Then
                            newSelection(IDX) = True
                        End If
                    Next
                    SelectionProperties.Add(New spTemperature(CelsiusOffset, newSelection))
                End If
            End If
        End If
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        ' Neither part holding data means no element at all is written, not even an empty one.
        If (Not SelectionProperties.IsEmpty) Or (NodeTemperatures.Count > 0) Then
            Writer.WriteStartElement("initialconditions")
            SelectionProperties.WriteLimlFile(Writer, Nothing, LimlFormatVersion.v8, False, False)
            NodeTemperatures.WriteLimlFile(Writer, LimlFormatVersion.v8, False, False)
            Writer.WriteEndElement()
        End If
    End Sub

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        SelectionProperties.ChangeUnits(newSystem, convertValues)
        NodeTemperatures.ChangeUnits(newSystem, convertValues)
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        SelectionProperties.UpdateUnitSystem(system)
        NodeTemperatures.UpdateUnitSystem(system)
    End Sub
End Class
