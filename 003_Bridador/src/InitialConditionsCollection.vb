''' <summary>
''' Holds the initial conditions as a SelectionPropertyCollection and passes copy, merge, clear,
''' file reading and writing, named-selection deletion, rendering and unit changes on to it. The
''' only state kept alongside the collection is whether the manager tree node is expanded:
''' StoreExpandedState writes it, ManagerTreeNodes reads it, and DeepCopy carries it over.
''' ManagerTreeNodes builds one root node whose children come from the collection. It returns an
''' empty list when there are no children and the model's ValidityInitialConditions flag is false.
''' ReadLimlFile steps into an "initialconditions" child and back out. WriteLimlFile emits that
''' element only when the collection is not empty.
''' </summary>
Friend Class InitialConditionsCollection

    Public SelectionProperties As SelectionPropertyCollection
    Private ManagerNodeExpanded As Boolean = True

    Sub New()

        SelectionProperties = New SelectionPropertyCollection(True)
    End Sub

    Public Function DeepCopy() As InitialConditionsCollection
        Dim copy As New InitialConditionsCollection
        ' The copy gets the result of the collection's own DeepCopy rather than a shared reference
        ' to this instance's collection, so edits to the copy's collection go to a different
        ' object.
        copy.SelectionProperties = Me.SelectionProperties.DeepCopy
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        Return copy
    End Function

    Public Sub MergeFrom(ByVal incomingConstraints As InitialConditionsCollection, ByVal nodeOffset As Integer)

        ' Only the selection properties are merged, with nodeOffset passed straight through; this
        ' instance's expanded flag is left as it was.
        Me.SelectionProperties.MergeFrom(incomingConstraints.SelectionProperties, nodeOffset)
    End Sub

    Public Sub Clear()
        Me.SelectionProperties.Clear()
    End Sub

    Public Function ManagerTreeNodes(ByVal model As ModelData) As List(Of System.Windows.Forms.TreeNode)
        Dim nodes As New List(Of System.Windows.Forms.TreeNode)
        ' The root node's operations object receives this instance, so actions taken from the tree
        ' act on this collection.
        nodes.Add(New ManagerCustomTreeNode("Initial Conditions", New InitialConditionsOperations(CommonCode.Project, model, Me), 20, ""))
        nodes(0).Nodes.AddRange(SelectionProperties.ManagerTreeNodes(model, False, model.NamedSelections, SelectionPropertyCollection.SelectionPropertyTreeLocation.LoadsAndConstraints).ToArray)
        If ManagerNodeExpanded Then
            nodes(0).Expand()
        End If
        ' The Or does not short-circuit, so both sides are always evaluated. The root is kept if
        ' it has children, or if the model reports ValidityInitialConditions even with no
        ' children.
        If nodes(0).Nodes.Count > 0 Or model.ValidityInitialConditions Then
            Return nodes
        Else
            Return New List(Of System.Windows.Forms.TreeNode)
        End If
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean
        Return SelectionProperties.DoesItNeedToRefreshManager
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal numberOfNodes As Integer, ByVal configurations As IConfigurationCollection, ByVal model As ModelData, ByVal fileFormatVersion As Integer)
        ' MoveToChild moves the shared Current navigator, and MoveToParent below returns it, so
        ' the caller's later reads start from the same node. If the child is missing, nothing is
        ' read and the collection keeps its current contents.
        If xpiter.Current.MoveToChild("initialconditions", "") Then

            SelectionProperties.ReadLimlFile(xpiter, namedSelections, model, configurations, fileFormatVersion)

            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        ' An empty collection writes no element at all, and ReadLimlFile handles the missing
        ' element by skipping it.
        If Not SelectionProperties.IsEmpty Then
            Writer.WriteStartElement("initialconditions")

            SelectionProperties.WriteLimlFile(Writer)

            Writer.WriteEndElement()
        End If
    End Sub

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        SelectionProperties.NamedSelectionWasDeleted(deletedNamedSelection)
    End Sub

    Public Sub RenderGraphics(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device)
        SelectionProperties.Render(displayInfo, model, slimDXDevice, True, 1.0633823966279327E+37)
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        SelectionProperties.UpdateUnitSystem(system)
    End Sub
End Class
