''' <summary>
''' Keeps the model's named node, face and element selections in creation order, plus a scratch
''' current selection that unnamed edits fall back to. Changes to selection contents raise
''' ViewChanges.General, and changes to the list or to a name raise ViewChanges.Manager. Each new or
''' renamed selection goes through Rename, which passes the name and the current names to
''' UniqueName. ReadLimlFile and WriteLimlFile move selections to and from LIML XML.
''' NodesInSelection and ElementsInSelection turn a selection into id lists and can treat an empty
''' selection as the whole model.
''' </summary>
Friend Class NamedSelectionCollection
    Public Structure ViewNotificationType
        Public General As Boolean
        Public Manager As Boolean
    End Structure
#Region " Fields"
    ''' <summary>
    ''' Both flags start True so views refresh on first use.
    ''' </summary>
    Public ViewChanges As New ViewNotificationType With {.General = True, .Manager = True}

    Private Items As New List(Of INamedSelection)
    ''' <summary>
    ''' Scratch selection, starting as an empty node selection. AddFace and AddElement write here
    ''' when given Nothing, and CreateFromCurrent, AddCurrentToSelection and
    ''' RemoveCurrentFromSelection read it.
    ''' </summary>
    Private CurrentSelection As INamedSelection = New NodeSelection
    Public ManagerNodeExpanded As Boolean = True
#End Region

#Region " Edit"
    Public Function AddNodeSelection(ByVal newName As String) As INamedSelection
        ViewChanges.General = True
        ViewChanges.Manager = True
        Dim thing = New NodeSelection
        ' Renamed before it joins Items, so its name is compared only against the existing
        ' selections.
        Rename(thing, newName)
        Items.Add(thing)
        Return (thing)
    End Function
    Public Function AddFaceSelection(ByVal newName As String, Optional ByVal linkedSurfaceId As Integer = 0) As INamedSelection
        ViewChanges.General = True
        ViewChanges.Manager = True
        Dim thing = New FaceSelection
        thing.Name = newName
        Rename(thing, newName)
        thing.LinkedSurfaceId = linkedSurfaceId
        Items.Add(thing)
        Return (thing)
    End Function
    Public Function AddElementSelection(ByVal newName As String) As INamedSelection
        ViewChanges.General = True
        ViewChanges.Manager = True
        Dim thing = New ElementSelection
        Rename(thing, newName)
        Items.Add(thing)
        Return (thing)
    End Function
    Public Sub AddNode(ByVal namedSelection As INamedSelection, ByVal nodeId As Integer)
        ViewChanges.General = True

        ' Unlike AddFace and AddElement, there is no fallback to CurrentSelection here: a Nothing
        ' target throws.
        If namedSelection Is Nothing Then
            Throw New Exception("E123129")
        End If
        namedSelection(nodeId) = True

        Return


    End Sub
    Public Sub AddFace(ByVal namedSelection As INamedSelection, ByVal faceId As AFace)
        ViewChanges.General = True

        If namedSelection Is Nothing Then
            CurrentSelection.ContainsFace(faceId) = True
        Else
            namedSelection.ContainsFace(faceId) = True
        End If

    End Sub
    Public Sub AddElement(ByVal namedSelection As INamedSelection, ByVal elemId As Integer)
        ViewChanges.General = True


        If namedSelection Is Nothing Then
            CurrentSelection.ContainsElement(elemId) = True
        Else
            namedSelection.ContainsElement(elemId) = True
        End If

    End Sub
    Public Sub Rename(ByVal namedSelection As INamedSelection, ByVal newName As String)
        ViewChanges.Manager = True

        ' Names still contains this selection's own current name, so renaming a listed selection
        ' also compares against that name.
        namedSelection.Name = UniqueName(newName, Names)

        Return

    End Sub
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        For Each selection In Items
            selection.WriteLimlFile(Writer)
        Next
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        'Called after setting the XPathNavigator to the 
        '"analysis2d" or "analysis3d" element.

        Dim it As INamedSelection
        Dim name As String

        ' Reads node, then face, then element selections. For each kind it walks the sibling
        ' elements and creates a selection through the matching Add method, so names from the file
        ' pass through Rename. The selection then reads its own content. MoveToParent returns to
        ' the analysis element before the next kind is searched.
        If xpiter.Current.MoveToChild("nodeselection", "") Then
            Do
                name = xpiter.Current.GetAttribute("name", "")
                it = AddNodeSelection(name)
                it.ReadLimlFile(xpiter)
            Loop While xpiter.Current.MoveToNext("nodeselection", "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("faceselection", "") Then
            Do
                name = xpiter.Current.GetAttribute("name", "")
                it = AddFaceSelection(name)
                it.ReadLimlFile(xpiter)
            Loop While xpiter.Current.MoveToNext("faceselection", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("elementselection", "") Then
            Do
                name = xpiter.Current.GetAttribute("name", "")
                it = AddElementSelection(name)
                it.ReadLimlFile(xpiter)
            Loop While xpiter.Current.MoveToNext("elementselection", "")
            xpiter.Current.MoveToParent()
        End If

    End Sub
#End Region


    Public Function CreateFromCurrent(ByVal newName As String) As INamedSelection
        ViewChanges.General = True

        ViewChanges.Manager = True


        ' A deep copy, so later changes to the current selection do not reach the new one.
        Dim newKid = CurrentSelection.DeepCopy(0, 0)

        Rename(newKid, newName)

        newKid.IsDirect = False

        Items.Add(newKid)

        Return (newKid)
    End Function
    Public Sub SetDirect(ByVal loadName As String, ByVal namedSelection As INamedSelection)
        ' Names the selection after its load, for example loadName "Load1", then a space, then the
        ' selection's TypeWordPlural(0) word. It then marks the selection as direct.
        Rename(namedSelection, loadName + " " + namedSelection.TypeWordPlural(0))

        namedSelection.IsDirect = True

        Return
    End Sub
    Public Sub AddCurrentToSelection(ByVal namedSelection As INamedSelection)
        ' Only a selection of the same runtime type as the current one is changed. Otherwise the
        ' call returns without raising any flags.
        If CurrentSelection.GetType IsNot namedSelection.GetType Then Return
        ViewChanges.General = True
        ViewChanges.Manager = True
        Dim ee = CurrentSelection.GetEnumerator
        ee.Reset()
        Do While ee.MoveNext
            namedSelection.Add(ee.Current)
        Loop
        Return
    End Sub
    Public Sub RemoveCurrentFromSelection(ByVal namedSelection As INamedSelection)
        If CurrentSelection.GetType IsNot namedSelection.GetType Then Return
        ViewChanges.General = True
        ViewChanges.Manager = True
        Dim ee = CurrentSelection.GetEnumerator
        ee.Reset()
        Do While ee.MoveNext
            namedSelection.Remove(ee.Current)
        Loop

        Return
    End Sub
    Public Function GetByName(ByVal nsName As String) As INamedSelection
        Dim i As INamedSelection
        For Each i In Items
            ' The first match wins; the result is Nothing when no name matches.
            If i.Name = nsName Then
                Return (i)
            End If
        Next i
        Return (Nothing)
    End Function
    Public Sub Delete(ByVal namedSelection As INamedSelection)
        ViewChanges.General = True
        ViewChanges.Manager = True

        ' Has no effect if the selection is not in the list.
        Items.Remove(namedSelection)
        Return
    End Sub

    Public ReadOnly Property Names() As IEnumerable(Of String)
        Get
            ' Builds a new list on each read, giving a snapshot of the current names.
            Dim newThing As New List(Of String)
            For Each namedselection In Items
                newThing.Add(namedselection.Name)
            Next
            Return (newThing)
        End Get
    End Property
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' With emptySelectionIsFull, an empty selection is replaced by an empty NodeSelection inverted
    ''' against model. With convertToNodes the result goes through ToNodeSelection. Otherwise only a
    ''' NodeSelection is returned as it is, and other kinds give an empty list.
    ''' </summary>
    Public Function NodesInSelection(ByVal model As ModelData, ByVal emptySelectionIsFull As Boolean,
            ByVal convertToNodes As Boolean, ByVal namedSelection As INamedSelection) As IEnumerable(Of Integer)
        If namedSelection Is Nothing Then Return New List(Of Integer)
        Dim ee = namedSelection.GetEnumerator
        ee.Reset()
        Dim resultSelection = namedSelection
        ' And, not AndAlso, so MoveNext always runs; the enumerator is used only for this
        ' emptiness test.
        If emptySelectionIsFull And Not ee.MoveNext Then
            resultSelection = New NodeSelection
            resultSelection.Invert(model)
        End If
        If convertToNodes Then Return resultSelection.ToNodeSelection(model)
        If TypeOf (resultSelection) Is NodeSelection Then Return CType(resultSelection, NodeSelection)
        Return (New List(Of Integer))
    End Function

    Public Function FacesInSelection(ByVal namedSelection As INamedSelection) As IEnumerable(Of AFace)
        If namedSelection Is Nothing Then Return New List(Of AFace)
        Return namedSelection.Faces
    End Function


    ''' <summary>
    ''' Same steps as NodesInSelection, using ElementSelection and ToElementSelection. The
    ''' replacement for an empty selection is assigned to the parameter, so the caller's reference
    ''' is untouched.
    ''' </summary>
    Public Function ElementsInSelection(ByVal model As ModelData, ByVal emptySelectionIsFull As Boolean,
            ByVal convertToElements As Boolean, ByVal namedSelection As INamedSelection) As IEnumerable(Of Integer)
        If namedSelection IsNot Nothing Then
            Dim ee = namedSelection.GetEnumerator
            ee.Reset()

            If emptySelectionIsFull And Not ee.MoveNext Then
                namedSelection = New ElementSelection
                namedSelection.Invert(model)
            End If

            If convertToElements Then
                Return namedSelection.ToElementSelection(model)
            End If

            If TypeOf (namedSelection) Is ElementSelection Then
                Return CType(namedSelection, ElementSelection)
            Else
                Return (New List(Of Integer))
            End If

        Else
            Return (New List(Of Integer))
        End If

    End Function
End Class
