''' <summary>
''' Describes where a load's selection comes from, using one of four sources picked by the
''' constructor: the whole model, an existing named selection, the current selection of a
''' collection, or a list of geometry surfaces. GetIt turns the source into an INamedSelection and
''' registers any newly made selection in the collection under LoadName. Equals and ToString compare
''' and label providers by the same cases.
''' </summary>
Friend Class NamedSelectionProvider
    Private NamedSelections As NamedSelectionCollection
    Private NamedSelection As INamedSelection
    Private LoadName As String
    Private WholeModel As Boolean
    Private GeomSurfaceIds As IList(Of GeometrySurfaceId)

    Public Sub New(wholeModel As Boolean)
        Me.WholeModel = wholeModel
    End Sub

    Public Sub New(namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(namedSelections As NamedSelectionCollection, loadName As String)
        Me.NamedSelections = namedSelections
        Me.LoadName = loadName
    End Sub

    Public Sub New(namedSelections As NamedSelectionCollection, loadName As String, geomSurfaceIds As IList(Of GeometrySurfaceId))
        Me.NamedSelections = namedSelections
        Me.LoadName = loadName
        Me.GeomSurfaceIds = geomSurfaceIds
    End Sub

    ''' <summary>
    ''' Checks run in this order: surface ids, then the named selection, then the collection. Each
    ''' call with surface ids or with a bare collection creates and registers a new selection under
    ''' LoadName. Whole-model and empty providers return Nothing.
    ''' </summary>
    Public Function GetIt() As INamedSelection
        If GeomSurfaceIds IsNot Nothing Then
            Dim ns = NamedSelections.AddLinkedFaceSelection(Me.GeomSurfaceIds, False)
            NamedSelections.SetDirect(Me.LoadName, ns)
            Return ns
        ElseIf Me.NamedSelection IsNot Nothing Then
            Return Me.NamedSelection
        ElseIf NamedSelections IsNot Nothing Then
            Dim ns = NamedSelections.CreateFromCurrent("")
            NamedSelections.SetDirect(Me.LoadName, ns)
            Return ns
        Else
            Return Nothing
        End If
    End Function

    Public ReadOnly Property IsNone As Boolean
        Get
            ' True only when no source is set at all, for example after New(False).
            Return Not WholeModel And GeomSurfaceIds Is Nothing And NamedSelection Is Nothing And NamedSelections Is Nothing
        End Get
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If Not (TypeOf obj Is NamedSelectionProvider) Then Return False
        Dim other As NamedSelectionProvider = obj
        ' Providers built from surface ids match on LoadName alone, not on the ids. Named
        ' selections match by reference, and collection providers match on LoadName without
        ' comparing the collections.
        If other.GeomSurfaceIds IsNot Nothing And Me.GeomSurfaceIds IsNot Nothing And other.LoadName = Me.LoadName Then Return True
        If other.NamedSelection IsNot Nothing And Me.NamedSelection IsNot Nothing And other.NamedSelection Is Me.NamedSelection Then Return True
        If other.NamedSelections IsNot Nothing And Me.NamedSelections IsNot Nothing And other.GeomSurfaceIds Is Nothing And Me.GeomSurfaceIds Is Nothing And other.LoadName = Me.LoadName Then Return True
        If other.WholeModel And Me.WholeModel Then Return True
        If other.IsNone And Me.IsNone Then Return True
        Return False
    End Function

    Public Overrides Function ToString() As String
        If GeomSurfaceIds IsNot Nothing Then
            ' One surface gives "<1 selected geometry surface>", and three give "<3 selected
            ' geometry surfaces>".
            If GeomSurfaceIds.Count = 1 Then
                Return "<" & Me.GeomSurfaceIds.Count & " selected geometry surface>"
            Else
                Return "<" & Me.GeomSurfaceIds.Count & " selected geometry surfaces>"
            End If
        ElseIf NamedSelection IsNot Nothing Then
            If NamedSelection.Hidden Then
                Return "<" & NamedSelection.AnonymousName & ">"
            Else
                Return NamedSelection.Name
            End If
        ElseIf NamedSelections IsNot Nothing Then
            Return "<" & NThings(NamedSelections.Current.Count(), " selected " & NamedSelections.CurrentTypeWord) & ">"
        ElseIf WholeModel Then
            Return "<Whole model>"
        Else
            Return "<None>"
        End If
    End Function
End Class
