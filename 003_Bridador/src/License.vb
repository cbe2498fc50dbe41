''' <summary>
''' Reads the stored license through ALicense, maps its features number to an edition, and from that
''' edition derives whether the product is activated, when a temporary license ends, and whether a
''' model of a given size may be saved. Edition is the base that the other functions build on, and
''' Expired and Activated chain through it. Each function loads the license again itself, so no call
''' order is required and no state is kept between calls.
''' </summary>
Friend Class License

    ''' <summary>
    ''' Node count above which a non-activated edition may not save. It is used by SaveAllowed and
    ''' in the Free text.
    ''' </summary>
    Public Const FreeNodeLimit As Integer = 1000

    Public Shared Function UnlockedFeaturesDescription() As String
        Dim limitDescription As String = "Cannot solve, save or run scripts on models" & _
                                         " with more than " & FreeNodeLimit & " nodes."
        Select Case Edition()
            Case EditionValue.Free
                Return "Free edition: " & limitDescription
            Case EditionValue.NonCommercial
                Return "Non-commercial use only: All functionality is available."
            Case EditionValue.Full
                Return "Full edition: All functionality is available."
            Case EditionValue.Temporary
                ' An expired temporary license falls back to the same node limit as the Free
                ' edition, so its text reuses limitDescription.
                If Expired() Then
                    Return "Time limited full edition expired on " & ExpiryDate.ToString("yyyy-MM-dd") & ": " & limitDescription
                Else
                    Return "Time limited full edition: Valid until " & ExpiryDate.ToString("yyyy-MM-dd") & "."
                End If
            Case Else
                Throw New Exception("E612313")
        End Select
    End Function

    Public Shared Function ExpiryDate() As DateTime
        Dim statid As Integer
        ' Every other edition gets a far-future date, so date comparisons never see it as expired.
        If Edition(statid) <> EditionValue.Temporary Then Return New DateTime(3000, 1, 1) 'Date Never Expires
        ' Edition only returns Temporary for ids above 20, so this check guards the month
        ' arithmetic below against a negative offset.
        If statid <= 20 Then Throw New Exception("E972334")
        Dim temp As New ALicense("")
        temp.Load()
        ' The features id counts months from a base year. For example, statid 35 with
        ' VersionNumber 16 gives 2022 + 14 \ 12 = 2023 and month (14 Mod 12) + 1 = 3, which is 1
        ' March 2023. Versions 8 to 15 keep year 2000.
        Dim year As Integer = 2000
        If temp.VersionNumber <= 7 Then
            year = 2016 + (statid - 21) \ 12
        ElseIf temp.VersionNumber >= 16 Then
            year = 2022 + (statid - 21) \ 12
        End If
        Dim month As Integer = ((statid - 21) Mod 12) + 1
        Return New DateTime(year, month, 1)
    End Function

    Public Shared Function CustomerName() As String
        Dim lic As New ALicense("")
        lic.Load()
        ' VB's And and Or do not short-circuit, so Edition() reloads the license even when
        ' VersionOk is False. The code is returned for non-commercial licenses or for license
        ' versions 5 and above.
        If lic.VersionOk And (Edition() = EditionValue.NonCommercial Or lic.VersionNumber >= 5) Then Return lic.UniqueCode
        Return ""
    End Function

    ''' <summary>
    ''' featuresId returns the raw features number to callers that want it. Ids not listed below,
    ''' such as 1 to 14 or 16 to 19, leave the edition as Free, as does a license that fails
    ''' VersionOk.
    ''' </summary>
    Public Shared Function Edition(Optional ByRef featuresId As Integer = Nothing) As EditionValue
        Edition = EditionValue.Free
        featuresId = 0
        Dim lic As New ALicense("")
        lic.Load()
        If lic.VersionOk Then
            featuresId = lic.Features
            Select Case featuresId
                Case 0
                    Edition = EditionValue.Free
                Case 15
                    Edition = EditionValue.NonCommercial
                Case 20
                    Edition = EditionValue.Full
                Case Is > 20
                    Edition = EditionValue.Temporary
            End Select
        End If
    End Function

    Public Shared Function Expired() As Boolean
        If Edition() = EditionValue.Temporary Then
            ' The cutoff is 2000-01-01 plus the larger of 6000 and the assembly build number, in
            ' days. A license whose expiry plus two days falls before that cutoff counts as
            ' expired whatever the system clock says.
            Dim MaxCompleteDays As Integer = Math.Max(6000, GetType(License).Assembly.GetName.Version.Build)
            Dim timeInstantiated As New Date(2000, 1, 1)
            Dim timeWhenTimeBombTicksOut As Date = timeInstantiated.AddDays(MaxCompleteDays)
            If ExpiryDate.AddDays(2).CompareTo(timeWhenTimeBombTicksOut) < 0 Then
                Return True
            End If
            ' Otherwise the license expires two days after ExpiryDate, measured against the local
            ' clock.
            Return ExpiryDate.AddDays(2).CompareTo(Date.Now) < 0
        End If
        Return False
    End Function

    Public Shared Function Activated() As Boolean
        Select Case Edition()
            Case EditionValue.Free
                Return False
            Case EditionValue.NonCommercial
                Return True
            Case EditionValue.Full
                Return True
            Case EditionValue.Temporary
                Return Not Expired()
            Case Else
                Throw New Exception("E118933")
        End Select
    End Function

    ''' <summary>
    ''' An activated edition may save any size. Otherwise the limit is inclusive, so 1000 nodes is
    ''' allowed and 1001 is not.
    ''' </summary>
    Public Shared Function SaveAllowed(ByVal numberOfNodes As Integer) As Boolean
        If Activated() Then
            Return True
        Else
            Return numberOfNodes <= FreeNodeLimit
        End If
    End Function

    ''' <summary>
    ''' The values equal the license features ids. Temporary is the lowest temporary id, and Edition
    ''' maps every id above 20 to it.
    ''' </summary>
    Public Enum EditionValue
        Free = 0
        NonCommercial = 15
        Full = 20
        Temporary = 21
    End Enum

End Class
