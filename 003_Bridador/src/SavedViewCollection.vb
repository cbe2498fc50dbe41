''' <summary>
''' Keeps saved views in insertion order and gives each a name distinct from the others. Every
''' addition, whether captured, merged or read from XML, goes through Add, which appends the view
''' and then renames it via CommonUtilities.UniqueName. Adding, deleting, renaming and merging set
''' the Manager flag, and ManagerTreeNodes clears it after building tree nodes sorted by name.
''' </summary>
Class SavedViewCollection
    Private ReadOnly Items As New List(Of SavedView)
    Private ViewChanges As ViewInvalidation

    Public Function AddFromCurrent(ByVal project As ProjectClass) As SavedView
        Dim s As New SavedView(project)
        Add(s, "View")
        Me.ViewChanges.Manager = True
        Return s
    End Function

    ''' <summary>
    ''' Adds deep copies, so the two collections share no view, and an incoming name that clashes
    ''' gets a unique variant.
    ''' </summary>
    Public Sub MergeFrom(incomingSavedViews As SavedViewCollection)
        For Each od As SavedView In incomingSavedViews.Items
            Add(od.DeepCopy, od.Name)
        Next od
        Me.ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' The view is already in Items when Rename collects existing names; Rename leaves its own
    ''' current name out of them.
    ''' </summary>
    Private Sub Add(ByVal view As SavedView, ByVal proposedName As String)
        Items.Add(view)
        Rename(view, proposedName)
    End Sub

    ''' <summary>
    ''' The copies bypass Add, so names are kept unchanged.
    ''' </summary>
    Public Function DeepCopy() As SavedViewCollection
        Dim result As New SavedViewCollection()
        For Each si As SavedView In Items
            result.Items.Add(si.DeepCopy)
        Next
        Return result
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean
        For Each iitem As SavedView In Items
            If iitem.DoesItNeedToRefreshManager() Then Return True
        Next
        Return Me.ViewChanges.Manager
    End Function
    ''' <summary>
    ''' SortedList.Add throws on a duplicate key, so this depends on Rename keeping names distinct;
    ''' the nodes come out ordered by name.
    ''' </summary>
    Public Function ManagerTreeNodes() As List(Of TreeNode)
        Dim sl As New SortedList(Of String, TreeNode)
        For Each si As SavedView In Items
            Dim node As TreeNode = si.ManagerTreeNode(Me)
            si.LastTreeNode = node
            sl.Add(si.Name, node)
        Next
        Dim result As New List(Of TreeNode)(sl.Values)
        ViewChanges.Manager = False
        Return result
    End Function

    Public Sub Delete(ByVal view As SavedView)
        Items.Remove(view)
        Me.ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' The view itself is left out of the existing names, so renaming a view to its current name
    ''' keeps that name.
    ''' </summary>
    Public Sub Rename(ByVal view As SavedView, ByVal candidateName As String)
        Dim existingNames As New List(Of String)
        For Each loadCase As SavedView In Me.Items
            If loadCase IsNot view Then existingNames.Add(loadCase.Name)
        Next
        view.Name = CommonUtilities.UniqueName(candidateName, AddressOf existingNames.Contains, False)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Expects the navigator on the parent of the view elements. Each SavedView constructor leaves
    ''' it back on its own view element, so the name attribute and MoveToNext apply to that element.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("view", "") Then
            Do
                Dim loadCase As New SavedView(xpiter)
                Dim cname As String = xpiter.Current.GetAttribute("name", "")
                Add(loadCase, cname)
            Loop While xpiter.Current.MoveToNext("view", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        For Each loadCase As SavedView In Items
            loadCase.WriteLimlFile(Writer)
        Next
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        For Each loadCase As SavedView In Items
            loadCase.UpdateUnitSystem(system)
        Next
    End Sub

    Public Function GetByName(ByVal name As String) As SavedView
        For Each view As SavedView In Items
            If view.Name = name Then Return view
        Next
        Return Nothing
    End Function
End Class
