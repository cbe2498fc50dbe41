Friend Class SetCollection(Of T As {ThingSet, New})
    Private Sets As New Dictionary(Of String, T)

    'The name of the set must be a case-insensitive and must not conform to an integer format.  See SetsButton_Click.
    Sub Add(ByVal name As String, ByVal newSet As T)
        ' Keys are upper-cased; an existing set with the same name is replaced without error.
        Me.Sets.Item(name.ToUpper) = newSet
    End Sub
    'The name of the set must be a case-insensitive and must not conform to an integer format.  See SetsButton_Click.
    Function GetSet(ByVal name As String) As T
        Dim found As T = Nothing
        If Me.Sets.TryGetValue(name.ToUpper, found) Then
            Return found
        End If
        ' A missing name gives Nothing rather than throwing.
        Return Nothing
    End Function
    Function Names() As IEnumerable(Of String)
        ' Names are the stored upper-case keys; adding a set while enumerating them throws.
        Return Me.Sets.Keys
    End Function
    Function Contains(ByVal name As String) As Boolean
        Return Me.Sets.ContainsKey(name.ToUpper)
    End Function
    ''' <summary>
    ''' Name the set "name".  If the name needs to be preturbed to make it unique, it is.  Work out
    ''' what the name was actually changed to and return it.
    ''' </summary>
    ''' <param name="requestedName"></param>
    ''' <returns></returns>
    Function CreateEmptySet(ByVal requestedName As String) As String
        ' Upper-cased before the uniqueness test, so "set1" and "SET1" count as the same name.
        requestedName = CommonUtilities.UniqueName(requestedName.ToUpper, AddressOf Me.Contains, False)
        Me.Add(requestedName, New T)
        Return requestedName
    End Function
    ''' <summary>
    ''' Name the set "name".  If the name needs to be preturbed to make it unique, it is.  Work out
    ''' what the name was actually changed to and return it.
    ''' </summary>
    ''' <param name="contents">The members of the set</param>
    ''' <param name="preferredName">May be modified to be unique.</param>
    ''' <returns></returns>
    Function Create(ByVal contents As IEnumerable(Of Integer), ByVal preferredName As String) As String
        Dim name As String

        ' The stored name may differ from preferredName, so the returned name is the one used for
        ' lookup.
        name = Me.CreateEmptySet(preferredName)
        With Me.GetSet(name)
            For Each content In contents
                .Add(content)
            Next
        End With
        Return name
    End Function
    Private Function FindExisting(ByVal contents As IEnumerable(Of Integer)) As String
        'Does not work if one set contains repeated items.
        Dim sortedContents As New List(Of Integer)

        sortedContents.AddRange(contents)
        ' Sorted copy so the caller's sequence is left unchanged.
        sortedContents.Sort()

        For Each name In Me.Names
            If Me.GetSet(name).MatchesSorted(sortedContents) Then
                Return name
            End If
        Next

        ' An empty string means no match; FindOrCreate depends on this.
        Return ""
    End Function
    ''' <summary>
    ''' Name the set "name".  If the name needs to be preturbed to make it unique, it is.  Work out
    ''' what the name was actually changed to and return it.
    ''' </summary>
    ''' <param name="contents">The members of the set</param>
    ''' <param name="preferredName">May be modified to be unique.</param>
    ''' <returns></returns>
    Function FindOrCreate(ByVal contents As IEnumerable(Of Integer), ByVal preferredName As String) As String
        Dim foundName As String

        ' A set with the same members is reused under its own name and preferredName is ignored.
        foundName = Me.FindExisting(contents)
        If String.IsNullOrEmpty(foundName) Then
            foundName = Me.Create(contents, preferredName)
        End If

        Return foundName
    End Function

    Sub AddToSet(ByVal name As String, ByVal value As Integer)
        Dim set0 As T

        ' A Nothing or empty name adds nothing.
        If Not String.IsNullOrEmpty(name) Then
            set0 = Me.GetSet(name)
            If set0 Is Nothing Then
                set0 = New T
                ' Created under the given name with no uniqueness adjustment.
                Me.Add(name, set0)
            End If
            set0.Add(value)
        End If
    End Sub
End Class
