''' <summary>
''' Holds the settings of one results table and turns them into row sets and XML. Modes, component
''' names, named-selection names and the node sets are dictionaries or sorted lists used as sets,
''' with every value 0 and only the keys used. InitializeNodesElements must run against a model
''' before GetNodes, GetElementNodes or NumberOfAnyNodes return anything, since it fills
''' ElementNodes from the chosen components and named selections and then derives Nodes from that.
''' WriteLimlFile and ReadLimlFile map the settings to child elements and back, and DeepCopy builds
''' a separate instance with its own collections.
''' </summary>
Friend Class TableOptions
    Public DomainType As VariableDomainType = VariableDomainType.Node
    Public ShowMaterials As Boolean
    Public ShowNodeCoordinates As Boolean
    Public NodeCoordinatesUnit As New UnitClass(QuantityType.First)
    Private Modes As New Dictionary(Of Integer, Integer)
    Public StartTime As Double
    Public EndTime As Double
    Private ComponentNames As New Dictionary(Of String, Integer)
    Private NamedSelectionNames As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Maps each chosen field variable to the unit it is shown in; a later AddFieldVariable for the
    ''' same id replaces the unit.
    ''' </summary>
    Private FieldVariables As New Dictionary(Of FieldVariableType, UnitClass)
    Public SaveOnSolveFileName As String
    Public UseUserLocaleforCsv As Boolean = False

    'Generated
    Private ElementNodes As New Dictionary(Of Integer, SortedList(Of Integer, Integer))
    ''' <summary>
    ''' Global node numbers derived from ElementNodes; being a SortedList, GetNodes yields them in
    ''' ascending order.
    ''' </summary>
    Private Nodes As New SortedList(Of Integer, Integer)

    ''' <summary>
    ''' Rebuilds every collection in a new instance rather than sharing them, so adding modes, names
    ''' or nodes to the copy leaves this object unchanged; units are copied through their own
    ''' DeepCopy.
    ''' </summary>
    Public Function DeepCopy() As TableOptions
        Dim result As New TableOptions()

        result.DomainType = DomainType
        result.ShowMaterials = ShowMaterials
        result.ShowNodeCoordinates = ShowNodeCoordinates
        result.NodeCoordinatesUnit = NodeCoordinatesUnit.DeepCopy()

        ' Only keys are carried over because the values in these set-like collections are always
        ' 0.
        For Each modeno In Modes.Keys
            result.Modes(modeno) = 0
        Next
        result.StartTime = StartTime
        result.EndTime = EndTime

        For Each Name In ComponentNames.Keys
            result.ComponentNames(Name) = 0
        Next
        For Each Name In NamedSelectionNames.Keys
            result.NamedSelectionNames(Name) = 0
        Next
        ' A new inner SortedList per element, so the copy never shares an element's local-node set
        ' with the original.
        For Each elemNo In ElementNodes.Keys
            result.ElementNodes(elemNo) = New SortedList(Of Integer, Integer)
            For Each localNode In ElementNodes(elemNo).Keys
                result.ElementNodes(elemNo).Add(localNode, 0)
            Next
        Next

        For Each fVar In FieldVariables.Keys
            result.FieldVariables(fVar) = FieldVariables(fVar).DeepCopy()
        Next

        For Each nodeNo In Nodes.Keys
            result.Nodes(nodeNo) = 0
        Next
        result.SaveOnSolveFileName = SaveOnSolveFileName
        result.UseUserLocaleforCsv = UseUserLocaleforCsv
        Return result
    End Function

    ''' <summary>
    ''' True exactly when WriteLimlFile would write no child element: each test matches one of its
    ''' conditions, and UseUserLocaleforCsv is checked too, although it is written only inside
    ''' saveonsolve.
    ''' </summary>
    Public Function IsDefault() As Boolean
        If DomainType <> VariableDomainType.Node Then Return False
        If ShowMaterials Then Return False
        If ShowNodeCoordinates Then Return False
        If Modes.Count > 0 Then Return False
        If StartTime <> 0 Then Return False
        If EndTime <> 0 Then Return False
        If ComponentNames.Count <> 0 Then Return False
        If NamedSelectionNames.Count <> 0 Then Return False
        If FieldVariables.Count <> 0 Then Return False
        If Not String.IsNullOrEmpty(SaveOnSolveFileName) Then Return False
        If UseUserLocaleforCsv Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Assigning through the indexer makes a repeated mode number a no-op instead of an error.
    ''' </summary>
    Public Sub AddMode(modeNo As Integer)
        Modes(modeNo) = 0
    End Sub

    Public Sub AddComponent(name As String)
        ComponentNames(name) = 0
    End Sub

    Public Sub AddNamedSelection(name As String)
        NamedSelectionNames(name) = 0
    End Sub

    Public Sub AddFieldVariable(fieldVariableId As FieldVariableType, unit As UnitClass)
        FieldVariables(fieldVariableId) = unit.DeepCopy()
    End Sub

    ''' <summary>
    ''' Creates the element's inner list on first use; a repeated element/local-node pair collapses
    ''' to one entry, which matters because named selections often reach the same pair more than
    ''' once.
    ''' </summary>
    Private Sub AddElementNode(elemId As Integer, localNode As Integer)
        If Not ElementNodes.ContainsKey(elemId) Then
            ElementNodes(elemId) = New SortedList(Of Integer, Integer)
        End If
        ElementNodes(elemId)(localNode) = 0
    End Sub

    Public Enum VariableDomainType
        'Note values here are used in localizer file,
        'be careful making changes to them.
        Node = 0
        ElementNode = 1
        GlobalVar = 2
    End Enum

    ''' <summary>
    ''' Counts the rows the table will have: for ElementNode each element/local-node pair, for Node
    ''' each distinct global node, for GlobalVar a single row. E.g. two elements sharing global node
    ''' 17, each with local nodes 1..4 selected, give 8 in ElementNode mode but 7 in Node mode.
    ''' </summary>
    Public Function NumberOfAnyNodes() As Integer
        Dim result = 0
        Select Case DomainType
            Case VariableDomainType.ElementNode
                For Each item As ElementNode In GetElementNodes()
                    result += 1
                Next
            Case VariableDomainType.Node
                For Each item In GetNodes()
                    result += 1
                Next
            Case VariableDomainType.GlobalVar
                result = 1
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Only ElementNodes is cleared, so components and named selections add to one set; element and
    ''' local node numbers run from 1, with Etype used as the element's node count.
    ''' </summary>
    Public Sub InitializeNodesElements(model As ModelData)
        ElementNodes.Clear()
        ' Every local node of each element whose component name was chosen is included.
        For iElem = 1 To model.NumElements
            If ComponentNames.ContainsKey(model.Components.Name(model.Element(iElem).ComponentId)) Then
                For iLocalNode = 1 To model.Element(iElem).Etype
                    AddElementNode(iElem, iLocalNode)
                Next
            End If
        Next
        For Each Nm In NamedSelectionNames.Keys
            Dim NS As INamedSelection = model.NamedSelections.GetByName(Nm)
            ' For each node in the selection, finds every element using it and the local index at
            ' which that element stores this global node.
            For Each item In model.NamedSelections.NodesInSelection(model, False, NS)
                Dim nodeNo = CInt(item)
                For Each ElemID In model.ElementsConnectedToNode(nodeNo)
                    For iNodeNo = 1 To model.Element(ElemID).Etype
                        If model.Element(ElemID)(iNodeNo) = nodeNo Then
                            AddElementNode(ElemID, iNodeNo)
                        End If
                    Next
                Next
            Next
            ' FaceAnyNode turns a face-local position into the element-local node index that
            ' AddElementNode expects.
            For Each item In model.NamedSelections.FacesInSelection(NS)
                For In_elem_FaceNodes = 1 To model.Element(item.ElemID).NumFaceNodes(item.FaceID)
                    AddElementNode(item.ElemID, model.Element(item.ElemID).FaceAnyNode(In_elem_FaceNodes, item.FaceID))
                Next
            Next
            ' A selected element contributes all of its local nodes.
            For Each elemNo In model.NamedSelections.ElementsInSelection(model, False, NS)
                For iNode = 1 To model.Element(elemNo).Etype
                    AddElementNode(elemNo, iNode)
                Next
            Next
        Next

        'After, because may be duplicates in previous
        Nodes.Clear()
        ' Built only once ElementNodes is final, so a global node reached from several elements,
        ' such as element 5 local 2 and element 6 local 1 both being node 17, gives one entry 17.
        For Each elemNo In Me.ElementNodes.Keys
            For Each In_elem_node In Me.ElementNodes(elemNo).Keys
                Nodes(model.Element(elemNo)(In_elem_node)) = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds a fresh list on every call and sorts it with the default ordering of ElementNode, so
    ''' callers may modify the result freely.
    ''' </summary>
    Public Function GetElementNodes() As IEnumerable(Of ElementNode)
        Dim result As New List(Of ElementNode)
        For Each elemNo In ElementNodes.Keys
            For Each In_elem_nodeNo In ElementNodes(elemNo).Keys
                result.Add(New ElementNode(elemNo, In_elem_nodeNo))
            Next
        Next
        result.Sort()
        Return result
    End Function

    ''' <summary>
    ''' Returns the live Keys view of the SortedList, which changes when InitializeNodesElements
    ''' runs again.
    ''' </summary>
    Public Function GetNodes() As IEnumerable(Of Integer)
        Return Nodes.Keys
    End Function

    Public Function GetComponentNames() As IEnumerable(Of String)
        Return ComponentNames.Keys
    End Function

    Public Function GetNamedSelectionNames() As IEnumerable(Of String)
        Return NamedSelectionNames.Keys
    End Function

    Public Function GetModes() As IEnumerable(Of Integer)
        Return Modes.Keys
    End Function
    Public Function GetFieldVariables() As IEnumerable(Of FieldVariableType)
        Return FieldVariables.Keys
    End Function

    ''' <summary>
    ''' Throws for a field variable that was never added; callers should take ids from
    ''' GetFieldVariables.
    ''' </summary>
    Public Function FieldVariableUnit(fieldVariableId As FieldVariableType) As UnitClass
        If FieldVariables.ContainsKey(fieldVariableId) Then
            Return FieldVariables(fieldVariableId).DeepCopy()
        Else
            Throw New Exception("E236343")
        End If
    End Function

    ''' <summary>
    ''' A StartTime or EndTime of 0 is simply omitted, which ReadLimlFile reads back as the initial
    ''' 0.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        For Each item In Modes.Keys
            Writer.WriteElementString("mode", item)
        Next
        If StartTime <> 0 Then
            Writer.WriteElementString("timefrom", StartTime)
        End If
        If EndTime <> 0 Then
            ' NoValue is written as an empty timeto element and ReadLimlFile turns an empty value
            ' back into NoValue, so an open end time survives the round trip.
            If EndTime = NoValue Then
                Writer.WriteElementString("timeto", "")
            Else
                Writer.WriteElementString("timeto", EndTime)
            End If
        End If
        For Each item In ComponentNames.Keys
            Writer.WriteElementString("component", item)
        Next
        For Each item In NamedSelectionNames.Keys
            Writer.WriteElementString("namedselection", item)
        Next
        For Each fVarId In FieldVariables.Keys
            Writer.WriteStartElement("fieldvalue")
            Writer.WriteAttributeString("unit", "", FieldVariableUnit(fVarId).ToString())
            Writer.WriteString(FieldVariableNames.GetInstance().FieldVariableShortName(fVarId))
            Writer.WriteEndElement()
        Next
        ' Node, the initial domain, writes nothing; the reader sets the domain only when it meets
        ' elementvalues or globalvalues.
        Select Case DomainType
            Case VariableDomainType.ElementNode
                Writer.WriteElementString("elementvalues", "")
            Case VariableDomainType.GlobalVar
                Writer.WriteElementString("globalvalues", "")
            Case VariableDomainType.Node
                'Default
        End Select
        If ShowMaterials Then
            Writer.WriteElementString("materials", "")
        End If
        If ShowNodeCoordinates Then
            Writer.WriteStartElement("coordinates", "")
            Writer.WriteAttributeString("unit", "", NodeCoordinatesUnit.ToString)
            Writer.WriteEndElement()
        End If
        ' The localize flag is written only as an attribute of saveonsolve, so with no file name
        ' it is not written.
        If SaveOnSolveFileName <> "" Then
            Writer.WriteStartElement("saveonsolve", "")
            Writer.WriteAttributeString("filename", "", SaveOnSolveFileName)
            If UseUserLocaleforCsv Then
                Writer.WriteAttributeString("localize", BoolToWord(True))
            End If
            Writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Walks the children of the iterator's current node and adds to the existing collections
    ''' without clearing them, so it should be used on a fresh instance. Unknown element names are
    ''' ignored; any loadcase element is skipped but produces one warning after the loop.
    ''' </summary>
    Public Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), v33Strain As V33StrainConverter.Meaning)
        Dim loadcaseWarning = False
        If xpiter.Current.MoveToFirstChild Then
            Do
                Select Case xpiter.Current.Name
                    Case "mode"
                        AddMode(ValInt(xpiter.Current.Value))
                    Case "loadcase"
                        loadcaseWarning = True
                    Case "timefrom"
                        StartTime = ValDbl(xpiter.Current.Value)
                    Case "timeto"
                        If xpiter.Current.Value = "" Then
                            EndTime = NoValue
                        Else
                            EndTime = ValDbl(xpiter.Current.Value)
                        End If
                    Case "component"
                        AddComponent(xpiter.Current.Value)
                    Case "namedselection"
                        AddNamedSelection(xpiter.Current.Value)
                    Case "fieldvalue"
                        ' The quantity for the unit comes from fieldVarInfo when the id is there,
                        ' otherwise from the built-in table for non-user-defined ids, otherwise
                        ' Multiple; a non-empty unit attribute then sets the unit itself.
                        Dim fVarId As FieldVariableType = FieldVariableNames.GetInstance().FieldVariableFromShortNameGenerate(xpiter.Current.Value, v33Strain)
                        Dim quantity As QuantityType
                        If fieldVarInfo.ContainsKey(fVarId) Then
                            quantity = fieldVarInfo(fVarId).Unit.Quantity
                        ElseIf Not (FieldVariableNames.IsUserDefined(fVarId)) Then
                            quantity = FieldMacroBase.BuiltInFieldVariableQuantity(fVarId)
                        Else
                            quantity = QuantityType.Multiple
                        End If
                        Dim unit As New UnitClass(quantity)
                        If xpiter.Current.GetAttribute("unit", "") <> "" Then
                            unit.SetFromFileString(xpiter.Current.GetAttribute("unit", ""))
                        End If
                        AddFieldVariable(fVarId, unit)
                    Case "elementvalues"
                        DomainType = VariableDomainType.ElementNode
                    Case "globalvalues"
                        DomainType = VariableDomainType.GlobalVar
                    Case "materials"
                        ShowMaterials = True
                    Case "coordinates"
                        ShowNodeCoordinates = True
                        If xpiter.Current.GetAttribute("unit", "") <> "" Then
                            NodeCoordinatesUnit.SetFromFileString(xpiter.Current.GetAttribute("unit", ""))
                        End If
                    Case "saveonsolve"
                        SaveOnSolveFileName = xpiter.Current.GetAttribute("filename", "")
                        UseUserLocaleforCsv = WordToBool(xpiter.Current.GetAttribute("localize", ""))
                End Select
            Loop While xpiter.Current.MoveToNext
            ' Returns the navigator to the parent so the caller's iterator stays where it was
            ' before the call.
            xpiter.Current.MoveToParent()
        End If
        If loadcaseWarning Then
            FileReadError("A table refers to a load case. The table will use data from the active configuration instead.")
        End If
    End Sub

    ''' <summary>
    ''' Update information held to new unit system.
    ''' </summary>
    Public Sub UpdateUnitSystem(system As UnitSystem)
        ' Changes the stored units in place, both the coordinates unit and every field variable
        ' unit.
        NodeCoordinatesUnit.UpdateUnitSystem(system)
        For Each item In FieldVariables.Keys
            FieldVariables(item).UpdateUnitSystem(system)
        Next
    End Sub

End Class
