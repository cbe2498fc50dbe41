' Stores one number per node ID, kept in the user unit held by Unit, and offers reading and
' writing in that unit or converted to native. Values are loaded from child elements named
' NodeTagName and written back the same way, while node IDs can be duplicated, renamed, removed or
' shifted by an offset. Most mutators set ViewChanges.Manager to True. Only IDs from 1 to numNodes
' count as existing: Activate puts those into the current node selection and ErrorCheck flags any
' others. Unit changes either convert stored numbers or keep them as they are.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath
Friend MustInherit Class SelectionPropertyNodeValuesBase : Inherits SelectionPropertyBase0

    ''' <summary>
    ''' A missing key reads as 0 through UserValue and NativeValue.
    ''' </summary>
    Private ValuesByNode As New Dictionary(Of Integer, Double) 'Distributions per node
    ''' <summary>
    ''' Built during field initialisation, so Quantity is called before the subclass constructor
    ''' runs and must not depend on subclass state.
    ''' </summary>
    Protected Unit As New UnitClass(Quantity)

    Public Sub New(configurations As IConfigurationCollection)
        MyBase.new(configurations)
    End Sub

    Public Sub New(xpiter As XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection)
        Me.New(configurations)
        Dim v_naturalValue As New UnitClass(Quantity)
        ' Walks every sibling element named NodeTagName; with none, the map stays empty.
        ' MoveToParent at the end returns the navigator to the element it started on. A repeated
        ' nid overwrites the earlier value.
        If xpiter.Current.MoveToChild(NodeTagName, "") Then
            Dim nid = CommonUtilities.ValInt(xpiter.Current.GetAttribute("nid", ""))
            Me.UserValue(nid) = Unit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))

            Do While xpiter.Current.MoveToNext(NodeTagName, "")
                nid = CommonUtilities.ValInt(xpiter.Current.GetAttribute("nid", ""))

                ' Later entries are parsed with a separate UnitClass for the same quantity and
                ' converted into Unit before storing.
                Dim value As Double = v_naturalValue.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
                Me.UserValue(nid) = v_naturalValue.ConvertToOther(value, Unit)
            Loop
            xpiter.Current.MoveToParent()
        End If

    End Sub

    ''' <summary>
    ''' Adds this object's entries to the target's map, overwriting equal IDs, and gives it an
    ''' independent copy of Unit.
    ''' </summary>
    Protected Sub DeepCopyHelper(ByVal newObject As SelectionPropertyNodeValuesBase)
        For Each nid In ValuesByNode.Keys
            newObject.ValuesByNode(nid) = ValuesByNode(nid)
        Next
        newObject.Unit = Unit.DeepCopy()
    End Sub


    Public Sub Clear()
        ' Resets the unit to the default for Quantity as well as emptying the values.
        Unit = New UnitClass(Quantity)
        ValuesByNode.Clear()
        ViewChanges.Manager = True
    End Sub

    Public MustOverride ReadOnly Property Quantity() As QuantityType
    Public MustOverride ReadOnly Property NodeTagName() As String

    ''' <summary>
    ''' Default property, so obj(5) reads node 5; reading a missing node returns 0 without adding
    ''' it, while writing adds or overwrites.
    ''' </summary>
    Default Public Property UserValue(ByVal nodeID As Integer) As Double
        Get
            If ValuesByNode.ContainsKey(nodeID) Then Return ValuesByNode(nodeID)
            Return 0
        End Get
        Set(ByVal value As Double)
            ViewChanges.Manager = True
            ValuesByNode(nodeID) = value
        End Set
    End Property

    ''' <summary>
    ''' The stored number stays in the user unit; the getter converts it to native and the setter
    ''' converts native input back before storing.
    ''' </summary>
    Public Property NativeValue(ByVal nodeID As Integer) As Double
        Get
            If ValuesByNode.ContainsKey(nodeID) Then Return Unit.ConvertToNative(ValuesByNode(nodeID))
            Return 0
        End Get
        Set(ByVal value As Double)
            ViewChanges.Manager = True
            ValuesByNode(nodeID) = Unit.ConvertToUser(value)
        End Set
    End Property

    Public Function NodeListAll() As IEnumerable(Of Integer)
        Return ValuesByNode.Keys
    End Function

    ''' <summary>
    ''' Keeps only IDs in 1..numNodes; for keys {0, 3, 12} and numNodes 10 the result is {3}.
    ''' </summary>
    Public Function NodeListExisting(ByVal numNodes As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        For Each nid In ValuesByNode.Keys
            If nid <= numNodes AndAlso nid >= 1 Then result.Add(nid)
        Next
        Return result
    End Function

    Public Function NodesAndValuesNative() As Dictionary(Of Integer, Double) 'used by frmPrintPreviewNodal
        Dim result As New Dictionary(Of Integer, Double)
        For Each nid In ValuesByNode.Keys
            result(nid) = Unit.ConvertToNative(ValuesByNode(nid))
        Next
        Return result
    End Function

    Public Sub RemoveNode(ByVal nodeId As Integer)
        ValuesByNode.Remove(nodeId)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Any value already at NewNID is overwritten; when OrigNID has no value nothing changes.
    ''' </summary>
    Public Sub ChangeNodeId(ByVal OrigNID As Integer, ByVal NewNID As Integer)
        DuplicateNode(OrigNID, NewNID)
        ValuesByNode.Remove(OrigNID)
    End Sub

    Public Sub DuplicateNode(ByVal OrigNID As Integer, ByVal NewNID As Integer)
        If ValuesByNode.ContainsKey(OrigNID) Then ValuesByNode(NewNID) = ValuesByNode(OrigNID)
    End Sub

    Public Sub ShiftAllNodeIds(ByVal nodeOffset As Integer)
        'called from NodalLoadPropertyBase
        ViewChanges.Manager = True
        ' Keys are copied to a list first, and the shifted values are gathered in a new Dictionary
        ' so no value is overwritten before it is moved. For example, an offset of 100 moves node
        ' 5's value to node 105.
        Dim keysList As New List(Of Integer)

        For Each nodeNumber In ValuesByNode.Keys
            keysList.Add(nodeNumber)
        Next

        Dim shiftedValues As New Dictionary(Of Integer, Double)
        For Each nodeNumber In keysList
            shiftedValues(nodeNumber + nodeOffset) = ValuesByNode(nodeNumber)
        Next
        ValuesByNode = shiftedValues
    End Sub

    ''' <summary>
    ''' The form is given this object; the result only reports whether the dialog closed with OK.
    ''' </summary>
    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Dim frm As New frmNodeTemperatures
        frm.setup(Me)
        If UIState.ShowForm(frm, True, Nothing) = DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub WriteNodeValueList(ByVal writer As XmlWriter)
        For Each nid As Integer In ValuesByNode.Keys
            writer.WriteStartElement(NodeTagName)
            writer.WriteAttributeString("nid", "", nid.ToString)
            ' Written in the user unit, which the XPath constructor parses back.
            writer.WriteAttributeString("value", "", Unit.MakeString(Me.UserValue(nid), ""))
            writer.WriteEndElement()
        Next
    End Sub

    Public Function Count() As Integer
        Return ValuesByNode.Count
    End Function

    Protected Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal numNodes As Integer)
        ' NodeListExisting is a subset of the keys, so a smaller count means at least one ID lies
        ' outside 1..numNodes.
        If NodeListExisting(numNodes).Count <> Count() Then
            outlineNode.ReportError("Some node numbers are not present in the mesh.", ErrorSeverity.Fatal)
        End If
    End Sub

    Public Overrides Sub Activate(namedSelections As NamedSelectionCollection, numNodes As Integer)
        ' Replaces the current selection with a node selection of existing IDs only; out-of-range
        ' IDs are left out.
        namedSelections.CurrentType = SelectionType.Nodes
        namedSelections.Current.Clear()
        For Each nid In NodeListExisting(numNodes)
            namedSelections.Current(nid) = True
        Next
    End Sub

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' The old unit is copied before ChangeUnit so stored values can be converted from the old
        ' unit to the new one; when convertValues is False the numbers stay and are read in the
        ' new unit.
        Dim oldUnit As UnitClass = Unit.DeepCopy()
        Unit.ChangeUnit(newSystem)
        If convertValues Then
            Dim newValuesNative As New Dictionary(Of Integer, Double)
            For Each nid In ValuesByNode.Keys
                newValuesNative(nid) = oldUnit.ConvertToOther(ValuesByNode(nid), Unit)
            Next
            ValuesByNode = newValuesNative
        End If
    End Sub

    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        Unit.UpdateUnitSystem(system)
    End Sub

    Public Function UnitControl() As UnitChooserControl
        Return Unit.UIEditControl()
    End Function


    Public Overrides Function SelectionModifiable() As Boolean
        Return True  'Node numbers don't depend on anything else.
    End Function

    Public Overrides Function TypeWordPlural() As String
        ' Borrows the plural word from a fresh NodeSelection.
        Return New NodeSelection().TypeWordPlural
    End Function

    Public Overrides Sub AddCurrentToSelection(namedSelections As NamedSelectionCollection)
        ' Ignored unless the current selection holds nodes; newly added nodes get 0 and existing
        ' values are kept.
        If namedSelections.CurrentType <> SelectionType.Nodes Then Exit Sub
        For Each NID As Integer In namedSelections.Current
            If Not ValuesByNode.ContainsKey(NID) Then UserValue(NID) = 0
        Next
    End Sub

    Public Overrides Sub RemoveCurrentFromSelection(namedSelections As NamedSelectionCollection)
        If namedSelections.CurrentType <> SelectionType.Nodes Then Exit Sub
        ' Removing an ID that has no value is harmless.
        For Each NID As Integer In namedSelections.Current
            ValuesByNode.Remove(NID)
        Next
    End Sub

    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function

    Protected Overrides Sub InstantiateValues()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName
    End Function

End Class
