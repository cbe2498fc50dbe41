Friend Class SurfaceCollection
    Private Sets As New Dictionary(Of String, InpBlockSurface)

    Function GetSet(ByVal name As String) As InpBlockSurface
        ' Throws for an unknown name, unlike SetCollection.GetSet, which returns Nothing.
        GetSet = Me.Sets.Item(name.ToUpper)
    End Function
    Function Names() As IEnumerable(Of String)
        Return Me.Sets.Keys
    End Function
    Function Contains(ByVal name As String) As Boolean
        Return Me.Sets.ContainsKey(name.ToUpper)
    End Function
    ''' <summary>
    ''' Name the set "name".  If the name needs to be preturbed to make it unique, it is.  Work out
    ''' what the name was actually changed to and return it.
    ''' </summary>
    ''' <param name="preferredName">May be modified to be unique.</param>
    ''' <returns></returns>
    Function Add(ByVal preferredName As String, ByVal surfaceFactory As DelegateStringToInpBlockSurface) As String

        Dim uniqueName As String
        Dim uniquenessName As String
        Dim tempName As String

        tempName = preferredName
        ' E.g. "12" becomes "12_" so it cannot be read as a member number.
        If Integer.TryParse(tempName, 0) Then
            'Don't want sets to be named conventional integers.  This is because the user always means the member number
            'when referring to just an integer.  Call it something like S1 or Set1.
            preferredName = preferredName & "_"
        End If

        uniqueName = CommonUtilities.UniqueName(preferredName.ToUpper, AddressOf Me.Contains, False)
        ' Upper-cased again so the dictionary key and the name given to the factory match exactly.
        uniquenessName = uniqueName.ToUpper
        ' The factory receives the final name, so the surface carries the same name it is stored
        ' under.
        Me.Sets.Item(uniquenessName) = surfaceFactory(uniquenessName)
        Return uniquenessName
    End Function
End Class
