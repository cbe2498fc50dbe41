''' <summary>
''' Holds mesh result values grouped by quantity type, one FieldValueClass per quantity, each
''' keeping per-node values and per-element local-node values. Reads of a quantity that was never
''' set return the NoValue sentinel, while writes create its store on demand and raise a
''' view-refresh flag. WriteLimlFile and ReadLimlFile move the data to and from LIML XML as
''' displayunits, node and elem/localnode elements, and reading also takes reaction and display-unit
''' sections. While parsing, FieldValuesOneElement gathers one element's local-node values, and
''' SetOneElement then merges them in. The active quantity is picked lazily on first request.
''' </summary>
Friend Class FieldValueCollection
    Implements IFieldValueGroup
    Public Const COLORKEYLEFT As Short = 50
    Public Const COLORKEYWIDTH As Short = 30
    Public Const COLORKEYTOP As Short = 50
    Public Const COLORKEYHEIGHT As Short = 20
    Public Const COLORKEYBOXHEIGHT As Short = 19
    ''' <summary>
    ''' A key exists only once some value of that quantity has been set, so ContainsKey also means
    ''' the quantity has data.
    ''' </summary>
    Private Items As New Dictionary(Of FieldValueType, FieldValueClass)
    ''' <summary>
    ''' None means no quantity has been picked yet; ActiveFieldValue fills it in on first read.
    ''' </summary>
    Private _ActiveFieldValue As FieldValueType = FieldValueType.None
    ''' <summary>
    ''' Flags for the parts of the view that need refreshing; they are raised when quantities are
    ''' added, units change or the active quantity is picked.
    ''' </summary>
    Private ViewChanges As ViewInvalidation

    ''' <summary>
    ''' A new collection starts with both refresh flags raised.
    ''' </summary>
    Public Sub New()
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Each per-quantity store is copied through its own DeepCopy rather than shared, and the view
    ''' flags are then assigned over the ones the constructor raised.
    ''' </summary>
    Public Function DeepCopy() As FieldValueCollection
        Dim NewCopy As New FieldValueCollection
        NewCopy._ActiveFieldValue = _ActiveFieldValue
        For Each Item As FieldValueType In Items.Keys
            NewCopy.Items.Add(Item, Items(Item).DeepCopy)
        Next
        NewCopy.ViewChanges = ViewChanges
        Return NewCopy
    End Function

    ''' <summary>
    ''' Reading a missing quantity returns NoValue without creating a store; writing one creates it
    ''' and raises the Manager flag because the set of quantities has changed.
    ''' </summary>
    Default Public Overloads Property NodeValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            If Items.ContainsKey(fieldValue) Then
                Return Items(fieldValue)(NodeID)
            Else
                Return NoValue
            End If
        End Get
        Set(ByVal Value As Double)
            If Not Items.ContainsKey(fieldValue) Then
                ViewChanges.Manager = True
                Items.Add(fieldValue, New FieldValueClass(fieldValue))
            End If
            Items(fieldValue)(NodeID) = Value
        End Set
    End Property
    Public Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double Implements IFieldValueGroup.ActiveNodeValue
        Return Me.NodeValue(fieldValue, nodeId)
    End Function
    Public Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double Implements IFieldValueGroup.ActiveElementValue
        Return ElementValue(fieldValue, elemId, localNode)
    End Function
    ''' <summary>
    ''' Same create-on-write pattern as NodeValue, addressed by element id and local node number
    ''' instead of node id.
    ''' </summary>
    Public Property ElementValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            If Items.ContainsKey(fieldValue) Then
                Return Items(fieldValue).ElementValue(elemID, localNode)
            Else
                Return NoValue
            End If
        End Get
        Set(ByVal Value As Double)
            If Not Items.ContainsKey(fieldValue) Then
                ViewChanges.Manager = True
                Items.Add(fieldValue, New FieldValueClass(fieldValue))
            End If
            Items(fieldValue).ElementValue(elemID, localNode) = Value
        End Set
    End Property
    ''' <summary>
    ''' Only local nodes 1 to NumberOfLocalNodes are copied, and slots still holding NoValue are
    ''' skipped, so gaps never overwrite stored values: if the collector set Temperature on local
    ''' nodes 1 and 3, local node 2 keeps its old value. The store is created even when every slot
    ''' is empty.
    ''' </summary>
    Public Overloads Sub SetOneElement(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal thisElementValues As FieldValuesOneElement)
        If Not Items.ContainsKey(fieldValue) Then
            ViewChanges.Manager = True
            Items.Add(fieldValue, New FieldValueClass(fieldValue))
        End If
        For n As Integer = 1 To thisElementValues.NumberOfLocalNodes
            If thisElementValues(fieldValue, n) <> NoValue Then
                ElementValue(fieldValue, elemId, n) = thisElementValues(fieldValue, n)
            End If
        Next
    End Sub

    Public Function FieldValueTypes() As System.Collections.Generic.IEnumerable(Of FieldValueType) Implements IFieldValueGroup.FieldValueTypes
        Return Items.Keys
    End Function
    ''' <summary>
    ''' Largest node count over all quantities, so the writer covers every node that any quantity
    ''' reaches; 0 when the collection is empty.
    ''' </summary>
    Private Function NumberOfNodes() As Integer
        Dim acc As Integer = 0
        For Each item As FieldValueClass In Items.Values
            acc = Math.Max(item.NumberOfNodes, acc)
        Next
        Return acc
    End Function
    Private Function NumberOfElements() As Integer
        Dim acc As Integer = 0
        For Each item As FieldValueClass In Items.Values
            acc = Math.Max(item.NumberOfElements, acc)
        Next
        Return acc
    End Function

    ''' <summary>
    ''' Writes nothing when there are no quantities; otherwise it writes the display units, then
    ''' nodes, then elements, with one attribute per quantity named by its short name.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal model As ModelData, ByVal convertTemperatures As Boolean)
        If Items.Count > 0 Then
            Writer.WriteStartElement("displayunits")
            For Each ftype As FieldValueType In Items.Keys
                Writer.WriteAttributeString(FieldValueShortName(ftype), Items(ftype).CopyOfDisplayUnit.ToString)
            Next
            Writer.WriteEndElement()
            ' Every id from 1 to the largest count gets a node element; where no quantity has a
            ' value it carries only nid.
            For nodeId As Integer = 1 To Me.NumberOfNodes
                Writer.WriteStartElement("node")
                Writer.WriteAttributeString("nid", nodeId)
                For Each itemtype As FieldValueType In Me.Items.Keys
                    If Items(itemtype)(nodeId) <> NoValue Then
                        ' Temperature has CelsiusOffset subtracted on the way out, and
                        ' ReadLimlFile adds it back, so the two calls round-trip when both get the
                        ' same flag.
                        If convertTemperatures And itemtype = FieldValueType.Temperature Then
                            Writer.WriteAttributeString(FieldValueShortName(itemtype), Items(itemtype)(nodeId) - CelsiusOffset)
                        Else
                            Writer.WriteAttributeString(FieldValueShortName(itemtype), Items(itemtype)(nodeId))
                        End If
                    End If
                Next
                Writer.WriteEndElement()
            Next
            For elemId As Integer = 1 To Me.NumberOfElements
                Writer.WriteStartElement("elem")
                Writer.WriteAttributeString("eid", elemId)
                ' The loop bound is the element's EType, so that value is used as the element's
                ' local node count.
                For localNodeId As Integer = 1 To model.element(elemId).EType
                    Writer.WriteStartElement("localnode")
                    Writer.WriteAttributeString("id", localNodeId)
                    For Each itemtype As FieldValueType In Me.Items.Keys
                        If Items(itemtype).ElementValue(elemId, localNodeId) <> NoValue Then
                            Writer.WriteAttributeString(FieldValueShortName(itemtype), Items(itemtype).ElementValue(elemId, localNodeId))
                        End If
                    Next
                    Writer.WriteEndElement()
                Next
                Writer.WriteEndElement()
            Next
        End If
    End Sub

    ''' <summary>
    ''' The iterator must be on the parent element. Each section is entered with MoveToChild and
    ''' left with MoveToParent, so the next section is looked up from the same parent. Display units
    ''' come last because they are applied only to quantities already loaded.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal convertTemperatures As Boolean, ByVal swapVelXY As Boolean)
        Dim eid As Integer
        Dim localNode As Integer
        Dim nid As Integer
        If xpiter.Current.MoveToChild("node", "") Then
            Do
                nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                ' Every attribute, nid included, goes through the short-name lookup; only results
                ' above zero are stored.
                If xpiter.Current.MoveToFirstAttribute Then
                    Do
                        Dim ftype As FieldValueType = FieldValueFromShortName(xpiter.Current.Name)
                        ' Exchanging the x and y axes swaps the two velocity components and
                        ' reverses the sign of the z vorticity, since vz = dVy/dx - dVx/dy changes
                        ' sign when x and y trade places.
                        If swapVelXY Then
                            If ftype = FieldValueType.VelocityX Then
                                ftype = FieldValueType.VelocityY
                            ElseIf ftype = FieldValueType.VelocityY Then
                                ftype = FieldValueType.VelocityX
                            End If
                        End If
                        If ftype > 0 Then
                            Dim value As Double = ValDbl(xpiter.Current.Value)
                            If convertTemperatures And ftype = FieldValueType.Temperature Then
                                value += CelsiusOffset
                            End If
                            If swapVelXY And ftype = FieldValueType.VorticityZ Then
                                value = -value
                            End If
                            NodeValue(ftype, nid) = value
                        End If
                    Loop While xpiter.Current.MoveToNextAttribute
                    ' Returns from the attribute axis to the node element so that MoveToNext can
                    ' find its sibling.
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("node", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("elem", "") Then
            Do
                eid = ValInt(xpiter.Current.GetAttribute("eid", ""))
                ' A fresh collector for each elem keeps one element's local-node values from
                ' leaking into the next.
                Dim thisElementValues As New FieldValuesOneElement
                If xpiter.Current.MoveToChild("localnode", "") Then
                    Do
                        localNode = ValInt(xpiter.Current.GetAttribute("id", ""))
                        If xpiter.Current.MoveToFirstAttribute Then
                            Do
                                Dim ftype As FieldValueType = FieldValueFromShortName(xpiter.Current.Name)
                                If ftype > 0 Then
                                    Dim Value As Double = ValDbl(xpiter.Current.Value)
                                    ' Unlike node values, element values get no velocity swap or
                                    ' temperature conversion.
                                    thisElementValues(ftype, localNode) = Value
                                End If
                            Loop While xpiter.Current.MoveToNextAttribute
                            xpiter.Current.MoveToParent()
                        End If
                    Loop While xpiter.Current.MoveToNext("localnode", "")
                    xpiter.Current.MoveToParent()
                End If
                ' One merge per quantity found in this element.
                For Each itemtype As FieldValueType In thisElementValues.Types
                    SetOneElement(itemtype, eid, thisElementValues)
                Next
            Loop While xpiter.Current.MoveToNext("elem", "")
            xpiter.Current.MoveToParent()
        End If
        ' Each child named by PointLoad.TypeToTypeName(i) holds nid and value attributes for one
        ' reaction component; for example i = 2 stores into ReactionForceY at that node.
        If xpiter.Current.MoveToChild("reactions", "") Then
            Dim ftype As FieldValueType
            For i As Integer = 1 To PointLoad.PointLoadType.MaxTypes
                ' Only types 1 to 6 have a matching reaction quantity, so navigation is attempted
                ' only for those.
                If (i = 1 Or i = 2 Or i = 3 Or i = 4 Or i = 5 Or i = 6) AndAlso xpiter.Current.MoveToChild(PointLoad.TypeToTypeName(i), "") Then
                    Select Case i
                        Case 1
                            ftype = FieldValueType.ReactionForceX
                        Case 2
                            ftype = FieldValueType.ReactionForceY
                        Case 3
                            ftype = FieldValueType.ReactionForceZ
                        Case 4
                            ftype = FieldValueType.ReactionMomentX
                        Case 5
                            ftype = FieldValueType.ReactionMomentY
                        Case 6
                            ftype = FieldValueType.ReactionMomentZ
                    End Select
                    Do
                        nid = ValInt(xpiter.Current.GetAttribute("nid", ""))
                        Dim value As Double = ValDbl(xpiter.Current.GetAttribute("value", ""))
                        NodeValue(ftype, nid) = value
                    Loop While xpiter.Current.MoveToNext(PointLoad.TypeToTypeName(i), "")
                    ' Steps back from the last reaction entry to the reactions element so the next
                    ' type's lookup starts there.
                    xpiter.Current.MoveToParent()
                End If
            Next
            xpiter.Current.MoveToParent()
        End If
        ' Each attribute value gets "1 " in front so the unit parser sees a quantity of one in
        ' that unit, e.g. "mm" becomes "1 mm".
        If xpiter.Current.MoveToChild("displayunits", "") Then
            If xpiter.Current.MoveToFirstAttribute Then
                Do
                    Dim ftype As FieldValueType = FieldValueFromShortName(xpiter.Current.Name)
                    If ftype > 0 AndAlso Items.ContainsKey(ftype) Then
                        Dim displayUnit As New UnitClass(FieldValueQuantity(ftype))
                        displayUnit.ParseStringFromLimlFile("1 " & xpiter.Current.Value, False)
                        Dim newSystem As New UnitSystem
                        newSystem(FieldValueQuantity(ftype)) = displayUnit
                        ' The unit system holds only this quantity's unit, and passing True asks
                        ' for the stored values to be converted as well.
                        Items(ftype).ChangeUnits(newSystem, True)
                    End If
                Loop While xpiter.Current.MoveToNextAttribute
                xpiter.Current.MoveToParent()
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Preference order is DisplacementMag, then Temperature, then the first key in dictionary
    ''' order. When the collection is empty the value stays None (with LightGraphics still raised),
    ''' so later reads try again. Once a quantity is picked, this property never changes it.
    ''' </summary>
    Public ReadOnly Property ActiveFieldValue() As FieldValueType
        Get
            If _ActiveFieldValue = FieldValueType.None Then
                If Items.ContainsKey(FieldValueType.DisplacementMag) Then
                    ViewChanges.LightGraphics = True
                    _ActiveFieldValue = FieldValueType.DisplacementMag
                ElseIf Items.ContainsKey(FieldValueType.Temperature) Then
                    ViewChanges.LightGraphics = True
                    _ActiveFieldValue = FieldValueType.Temperature
                Else
                    ViewChanges.LightGraphics = True
                    For Each fVal As FieldValueType In Items.Keys
                        _ActiveFieldValue = fVal
                        Exit For
                    Next
                End If
            End If
            Return _ActiveFieldValue
        End Get
    End Property

    ''' <summary>
    ''' Each stored quantity folds its own values into the given summary collection.
    ''' </summary>
    Public Sub UpdateSummary(ByVal fieldValuesSummary As FieldValueCollection)
        Dim ftype As FieldValueType
        For Each ftype In FieldValueTypes()
            Items(ftype).UpdateSummary(fieldValuesSummary)
        Next
    End Sub

    ''' <summary>
    ''' Only quantities present in both collections are touched; each gets a one-entry unit system
    ''' holding this collection's display unit, and the destination's values are converted to it.
    ''' </summary>
    Public Sub CopyUnits(ByVal destinationFieldValues As FieldValueCollection)
        Dim newsys As UnitSystem
        Dim ftype As FieldValueType
        For Each ftype In FieldValueTypes()
            If destinationFieldValues.Items.ContainsKey(ftype) Then
                newsys = New UnitSystem
                newsys(FieldValueQuantity(ftype)) = Items(ftype).CopyOfDisplayUnit
                destinationFieldValues.Items(ftype).ChangeUnits(newsys, True)
            End If
        Next
    End Sub

    Public Function IsEmpty() As Boolean
        Return Items.Count = 0
    End Function

    ''' <summary>
    ''' This collection never asks for a mesh rebuild, so RebuiltMesh has nothing to reset.
    ''' </summary>
    Public Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean Implements IFieldValueGroup.DoesItNeedToRebuildMesh
        Return False
    End Function

    Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh
    End Sub

    ''' <summary>
    ''' Takes the largest of the component maxima, not a vector length: X max 3 and Y max 4 give 4,
    ''' not 5. Components that are absent are skipped, and the result is 0 when none exist.
    ''' </summary>
    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement
        Dim acc As Double
        If Items.ContainsKey(XFieldValue) Then
            acc = Math.Max(Items(XFieldValue).MaxAbsoluteValue, acc)
        End If
        If Items.ContainsKey(YFieldValue) Then
            acc = Math.Max(Items(YFieldValue).MaxAbsoluteValue, acc)
        End If
        If Items.ContainsKey(ZFieldValue) Then
            acc = Math.Max(Items(ZFieldValue).MaxAbsoluteValue, acc)
        End If
        Return acc
    End Function

    Public Function ActiveFieldValueType() As FieldValueType Implements IFieldValueGroup.ActiveFieldValueType
        Return Me.ActiveFieldValue
    End Function

    ''' <summary>
    ''' A quantity with no data gets a new default unit for its physical quantity instead of
    ''' failing.
    ''' </summary>
    Public Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass Implements IFieldValueGroup.DisplayUnit
        If Items.ContainsKey(fieldValueId) Then
            Return Items(fieldValueId).CopyOfDisplayUnit
        End If
        Return New UnitClass(FieldValueQuantity(fieldValueId))
    End Function

    ''' <summary>
    ''' Raises both refresh flags before converting every stored quantity to the new system.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
        For Each val As FieldValueClass In Me.Items.Values
            val.ChangeUnits(newSystem, convertValues)
        Next
    End Sub
    ''' <summary>
    ''' Passes the system to each quantity without raising any view flag.
    ''' </summary>
    Public Sub UpdateUnitSystem(system As UnitSystem)
        For Each val As FieldValueClass In Me.Items.Values
            val.UpdateUnitSystem(system)
        Next
    End Sub

End Class

''' <summary>
''' Scratch holder for one element's values while parsing, indexed by quantity and local node
''' number.
''' </summary>
Friend Class FieldValuesOneElement
    ''' <summary>
    ''' Arrays hold indices 0 to 27, that is 28 slots.
    ''' </summary>
    Private Const MaxLocalNode As Integer = 27
    Private values As New Dictionary(Of FieldValueType, Double())
    ''' <summary>
    ''' Highest local node index written so far, 0 if nothing has been written; SetOneElement uses
    ''' it as its loop bound.
    ''' </summary>
    Private NumLocalNodes As Integer
    Default Public Property Value(ByVal fieldVal As FieldValueType, ByVal localNodeOrPoint As Integer) As Double
        Get
            Dim acc As Double() = Nothing
            ' An index outside 0 to 27, or an unset quantity, reads as the sentinel. Slots of a
            ' known quantity that were never written also read as the sentinel.
            If localNodeOrPoint >= 0 AndAlso localNodeOrPoint <= MaxLocalNode AndAlso values.TryGetValue(fieldVal, acc) Then
                Return acc(localNodeOrPoint)
            Else
                Return NoValue
            End If
        End Get
        Set(ByVal Value As Double)
            ' Writes outside 0 to 27 are ignored silently and do not change NumLocalNodes.
            If localNodeOrPoint < 0 OrElse localNodeOrPoint > MaxLocalNode Then
                Exit Property
            End If
            If Not values.ContainsKey(fieldVal) Then
                ' Filling the new array with NoValue is what lets SetOneElement tell unwritten
                ' slots from real zeros.
                Dim acc As Double() = New Double(MaxLocalNode) {}
                For i As Integer = 0 To MaxLocalNode
                    acc(i) = NoValue
                Next
                values(fieldVal) = acc
            End If
            values(fieldVal)(localNodeOrPoint) = Value
            ' Writing local nodes 1, 2 and 8 leaves this at 8, so the merge scans 1 to 8 and skips
            ' 3 to 7.
            NumLocalNodes = Math.Max(NumLocalNodes, localNodeOrPoint)
        End Set
    End Property
    Public Function Types() As IEnumerable(Of FieldValueType)
        Return values.Keys
    End Function
    Public Function NumberOfLocalNodes() As Integer
        Return NumLocalNodes
    End Function
End Class
