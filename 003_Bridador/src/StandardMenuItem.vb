''' <summary>
''' A fixed set of shared context-menu entries, each holding display text, a sort index, an optional
''' icon and whether the action is undoable. Every constructed item registers itself in a shared
''' dictionary keyed by its text, which lets a string be narrowed back to the same object. Equality
''' between items compares references, so two items are equal only if they are the same instance.
''' </summary>
Friend NotInheritable Class StandardMenuItem
    Public ReadOnly Text As String
    Public ReadOnly Icon As System.Drawing.Image
    Public ReadOnly Undoable As Boolean
    Public ReadOnly SortIndex As Integer
    ''' <summary>
    ''' Must stay declared above the shared items: shared fields initialise in source order, and
    ''' each constructor writes into this dictionary, so moving it below them would make the first
    ''' constructor fail on a Nothing dictionary.
    ''' </summary>
    Private Shared ReadOnly Instance As New Dictionary(Of String, StandardMenuItem)

    Public Shared ReadOnly Show As New StandardMenuItem("Show", 1, Nothing, False)
    Public Shared ReadOnly Hide As New StandardMenuItem("Hide", 2, Nothing, False)
    Public Shared ReadOnly SetToGeometrySurfaces As New StandardMenuItem("Set to selected geometry surfaces", 9, Nothing, True)
    Public Shared ReadOnly AddNodes As New StandardMenuItem("Add nodes", 10, Nothing, True)
    Public Shared ReadOnly AddFaces As New StandardMenuItem("Add faces", 11, Nothing, True)
    Public Shared ReadOnly AddElements As New StandardMenuItem("Add elements", 12, Nothing, True)
    Public Shared ReadOnly RemoveNodes As New StandardMenuItem("Remove nodes", 13, Nothing, True)
    Public Shared ReadOnly RemoveFaces As New StandardMenuItem("Remove faces", 14, Nothing, True)
    Public Shared ReadOnly RemoveElements As New StandardMenuItem("Remove elements", 15, Nothing, True)
    Public Shared ReadOnly IntersectionWithCurrent As New StandardMenuItem("Intersection with current selection", 16, Nothing, True)
    Public Shared ReadOnly Suppress As New StandardMenuItem("Suppress", 20, Nothing, True)
    Public Shared ReadOnly Unsuppress As New StandardMenuItem("Unsuppress", 21, Nothing, True)
    Public Shared ReadOnly SuppressInAllConfigurations As New StandardMenuItem("Suppress in all configurations", 22, Nothing, True)
    Public Shared ReadOnly UnsuppressInAllConfigurations As New StandardMenuItem("Unsuppress in all configurations", 23, Nothing, True)
    Public Shared ReadOnly Color As New StandardMenuItem("Color", 30, Nothing, True)
    Public Shared ReadOnly Reload As New StandardMenuItem("Reload", 40, Nothing, True)
    Public Shared ReadOnly AssignMaterial As New StandardMenuItem("Assign material", 50, Nothing, True)
    Public Shared ReadOnly AssignMaterialFromLibrary As New StandardMenuItem("Assign material from library", 51, Nothing, True)
    Public Shared ReadOnly MoveToGroup As New StandardMenuItem("Move to group", 60, Nothing, True)
    Public Shared ReadOnly Remove As New StandardMenuItem("Remove", 100, My.Resources.DeleteIcon, True)
    Public Shared ReadOnly Delete As New StandardMenuItem("Delete", 101, My.Resources.DeleteIcon, True)

    ''' <summary>
    ''' The constructor is public, so any item built elsewhere also joins the lookup.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal sortIndex As Integer, ByVal icon As System.Drawing.Image, ByVal undoable As Boolean)
        Me.Text = text
        Me.SortIndex = sortIndex
        Me.Icon = icon
        Me.Undoable = undoable
        ' Indexer assignment rather than Add, so an item whose text repeats an earlier one
        ' replaces it in the lookup instead of throwing.
        Instance(text) = Me
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function

    ''' <summary>
    ''' Lookup uses the dictionary's default string comparer, so it is case-sensitive; text that no
    ''' item registered throws InvalidCastException instead of returning Nothing.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal str As String) As StandardMenuItem
        Dim Item As StandardMenuItem = Nothing
        If Instance.TryGetValue(str, Item) Then
            Return Item
        Else
            Throw New InvalidCastException()
        End If
    End Operator

    ''' <summary>
    ''' Reference comparison; two Nothing operands compare equal, and Nothing against an item does
    ''' not.
    ''' </summary>
    Public Shared Operator =(ByVal oneOfThem As StandardMenuItem, ByVal otherOne As StandardMenuItem) As Boolean
        Return oneOfThem Is otherOne
    End Operator

    Public Shared Operator <>(ByVal oneOfThem As StandardMenuItem, ByVal otherOne As StandardMenuItem) As Boolean
        Return Not (oneOfThem Is otherOne)
    End Operator
End Class
