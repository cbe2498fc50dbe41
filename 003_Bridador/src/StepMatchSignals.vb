''' <summary>
''' Identifying information about a STEP entity, that can be used to compare those
''' entities in the original model with the split parts of the model.  The identifying
''' information is unstable, so the best matches are determined by minimizing a cost
''' function defined by these signals.
''' </summary>
Friend Class StepMatchSignals
    ''' <summary>
    ''' Name of the part or body
    ''' </summary>
    Public Name As String

    ''' <summary>
    ''' Name of the body that contains the part (only for parts)
    ''' </summary>
    Public BodyName As String

    ''' <summary>
    ''' Identifier of the occurrence (only for parts)
    ''' </summary>
    Public OccurrenceId As String

    ''' <summary>
    ''' Position and orientation of the part
    ''' </summary>
    Public Placement As Double()

    ''' <summary>
    ''' Index of this item in a list of peer parts or bodies
    ''' </summary>
    Public SiblingIndex As Integer

    ''' <summary>
    ''' Nothing when no body was added; set as a group by AddBody.
    ''' </summary>
    Public FaceCount As Integer?
    Public EdgeCount As Integer?
    Public VertexCount As Integer?
    Public BoundsMin As Double()
    Public BoundsMax As Double()

    ''' <summary>
    ''' Used by MatchUnchanged as an exact identity; duplicates are ignored there.
    ''' </summary>
    Public Key As String

    ''' <summary>
    ''' Threshold that distinguishes "probably the same" from "probably different"
    ''' </summary>
    Public Shared ReadOnly MatchThreshold As Double = 1 / 2

    ''' <summary>
    ''' Lower threshold, matching known to have moved
    ''' </summary>
    Public Shared ReadOnly MovedMatchThreshold As Double = 1 / 4

    ''' <summary>
    ''' Carries no body signals. AddBody can add them afterwards.
    ''' </summary>
    Public Shared Function ForOccurrence(node As StepAssemblySplitter.AssemblyNode, siblingIndex As Integer) As StepMatchSignals
        Return New StepMatchSignals With {
            .Name = node.OriginalName,
            .OccurrenceId = node.OccurrenceId,
            .Placement = node.Placement,
            .SiblingIndex = siblingIndex,
            .Key = node.Key
            }
    End Function

    Public Shared Function ForBody(body As StepAssemblySplitter.AssemblyNode.BodyNode, siblingIndex As Integer) As StepMatchSignals
        Dim m As New StepMatchSignals With {
            .SiblingIndex = siblingIndex
        }
        ' Body-only signals have no name, occurrence or placement, so only body signals and
        ' sibling index contribute to cost.
        m.AddBody(body)
        Return m
    End Function

    Public Sub AddBody(body As StepAssemblySplitter.AssemblyNode.BodyNode)
        BodyName = body.OriginalName
        FaceCount = body.FaceCount
        EdgeCount = body.EdgeCount
        VertexCount = body.VertexCount
        BoundsMin = body.BoundsMin
        BoundsMax = body.BoundsMax
        ' Replaces any occurrence key from ForOccurrence with the body's key.
        Key = body.Key
    End Sub

    Public Function DeepCopy() As StepMatchSignals
        Dim d As StepMatchSignals = MemberwiseClone()
        ' MemberwiseClone shares array references, so the arrays are cloned to keep edits on the
        ' copy from reaching the original.
        d.Placement = Placement?.Clone()
        d.BoundsMin = BoundsMin?.Clone()
        d.BoundsMax = BoundsMax?.Clone()
        Return d
    End Function

    ''' <summary>
    ''' Find the dissimilarity between two signals, from 0 (alike) to 1 (different).
    ''' The result is a weighted average over the signals that both items have.
    ''' Returns 1 if either item is missing or nothing can be compared.
    ''' </summary>
    Public Shared Function Cost(a As StepMatchSignals, b As StepMatchSignals, includeContext As Boolean) As Double
        If a Is Nothing Or b Is Nothing Then
            Return 1
        End If

        Dim score = 0.0
        Dim weightSum = 0.0

        '
        ' Name of the body or part.  Considered very important, but many parts don't have
        ' meaningful names in the original CAD file.  In this case, use other matching criteria.
        '
        If a.Name IsNot Nothing And b.Name IsNot Nothing Then
            Const weightName As Double = 3
            score += weightName * If(a.Name = b.Name, 0, 1)
            weightSum += weightName
        End If

        '
        ' Body name that contains this part.
        '
        If a.BodyName IsNot Nothing And b.BodyName IsNot Nothing Then
            Const weightBodyName As Double = 2
            score += weightBodyName * If(a.BodyName = b.BodyName, 0, 1)
            weightSum += weightBodyName
        End If

        If includeContext Then
            '
            ' Occurrence identifier.  A potentially strong signal of a matched part,
            ' but these are often opaque numbers rather than meaningful strings.
            '
            If a.OccurrenceId IsNot Nothing And b.OccurrenceId IsNot Nothing Then
                Const weightOccurrenceId As Double = 2
                score += weightOccurrenceId * If(a.OccurrenceId = b.OccurrenceId, 0, 1)
                weightSum += weightOccurrenceId
            End If

            '
            ' Placement (position and orientation) for the part.
            '
            If a.Placement IsNot Nothing And b.Placement IsNot Nothing Then
                Const weightPlacement As Double = 2
                score += weightPlacement * PlacementDissimilarity(a.Placement, b.Placement)
                weightSum += weightPlacement
            End If

            '
            ' Index in a list of sibling parts or bodies.
            '
            ' Use a low weight for sibling index, since the order of siblings is not reliable.
            '
            Const weightSiblingIndex As Double = 1 / 2
            ' An index difference of 10 or more saturates at 1. Example: a difference of 3 gives
            ' 0.3.
            score += weightSiblingIndex * Math.Min(1, Math.Abs(a.SiblingIndex - b.SiblingIndex) / 10)
            weightSum += weightSiblingIndex
        End If

        '
        ' Face, edge, and vertex counts of the body.
        '
        Const weightFaceCounts As Double = 2
        If a.FaceCount.HasValue And b.FaceCount.HasValue Then
            ' EdgeCount and VertexCount must have values whenever FaceCount does, or .Value
            ' throws. AddBody and ReadLimlFile always set all three together. Example: 10 vs 8
            ' faces, equal edges and vertices gives (0.2 + 0 + 0) / 3.
            score += weightFaceCounts * (CountDissimilarity(a.FaceCount.Value, b.FaceCount.Value) + CountDissimilarity(a.EdgeCount.Value, b.EdgeCount.Value) + CountDissimilarity(a.VertexCount.Value, b.VertexCount.Value)) / 3
            weightSum += weightFaceCounts
        End If

        '
        ' Bounding box of the body.
        '
        If a.BoundsMin IsNot Nothing And b.BoundsMin IsNot Nothing Then
            Const weightBounds As Double = 2
            score += weightBounds * BoundsDissimilarity(a, b)
            weightSum += weightBounds
        End If

        ' With includeContext the sibling index always adds weight, so this only happens without
        ' context and with no shared signals.
        If weightSum = 0 Then
            Return 1
        End If
        ' Weighted mean over the signals present. Example: equal names (3 × 0) and face-count
        ' dissimilarity 0.2 (2 × 0.2) gives 0.4 / 5 = 0.08.
        Return score / weightSum

    End Function

    ''' <summary>
    ''' Find the dissimilarity between two placements (position and orientation),
    ''' from 0 (alike) to 1 (different).
    ''' </summary>
    Private Shared Function PlacementDissimilarity(a As Double(), b As Double()) As Double
        If a.Length <> b.Length Then
            Return 1
        End If

        Dim dissimilarity As Double = 0
        For i = 0 To a.Length - 1
            ' Tolerance is 0.1% of the larger magnitude, with an absolute 0.001 below magnitude 1.
            ' Example: 100 vs 100.05 gives 0.05 / 0.1 = 0.5. The worst component decides the
            ' result.
            Dim scale As Double = 0.001 * Math.Max(1, Math.Max(Math.Abs(a(i)), Math.Abs(b(i))))
            dissimilarity = Math.Max(dissimilarity, Math.Abs(a(i) - b(i)) / scale)
        Next
        Return Math.Min(1, dissimilarity)
    End Function

    ''' <summary>
    ''' Find the relative difference between two counts.
    ''' </summary>
    Private Shared Function CountDissimilarity(a As Integer, b As Integer) As Double
        ' Relative difference in 0 to 1. The Max with 1 keeps 0 vs 0 from dividing by zero.
        Return Math.Abs(a - b) / Math.Max(1, Math.Max(a, b))
    End Function

    ''' <summary>
    ''' Find the dissimilarity between the bounding boxes of two bodies,
    ''' from 0 (alike) to 1 (different).
    ''' </summary>
    Private Shared Function BoundsDissimilarity(a As StepMatchSignals, b As StepMatchSignals) As Double
        ' Only BoundsMin lengths are compared. BoundsMax is assumed to match BoundsMin's length,
        ' which ReadLimlFile enforces by dropping unequal pairs.
        If a.BoundsMin.Length <> b.BoundsMin.Length Then
            Return 1
        End If

        Dim scale As Double = 0
        Dim dissimilarity As Double = 0
        For i = 0 To a.BoundsMin.Length - 1
            ' Scale is the largest extent of either box along any axis. A corner shift of 10% of
            ' that extent already gives 1. Example: extent 50 and shift 2 gives 2 / 5 = 0.4.
            scale = Math.Max(scale, Math.Max(a.BoundsMax(i) - a.BoundsMin(i), b.BoundsMax(i) - b.BoundsMin(i)))
            dissimilarity = Math.Max(dissimilarity, Math.Max(Math.Abs(a.BoundsMin(i) - b.BoundsMin(i)), Math.Abs(a.BoundsMax(i) - b.BoundsMax(i))))
        Next
        ' Point-like or empty boxes have no extent to scale by, so they count as alike only if
        ' identical.
        If scale = 0 Then
            Return If(dissimilarity <> 0, 1, 0)
        End If
        Return Math.Min(1, dissimilarity / (0.1 * scale))
    End Function

    ''' <summary>
    ''' Greedy matching algorithm.
    ''' Returns a list of integers containing one element for each value in the newSignals array,
    ''' containing the index of the matching oldSignals element or -1 if no matching
    ''' oldSignals element was found.
    ''' </summary>
    Public Shared Function Match(oldSignals As IList(Of StepMatchSignals), newSignals As IList(Of StepMatchSignals), includeContext As Boolean, threshold As Double) As Integer()

        ' Find all matches below the threshold
        Dim matchList As New List(Of Tuple(Of Double, Integer, Integer))
        For i = 0 To newSignals.Count - 1
            For j = 0 To oldSignals.Count - 1
                Dim pairCost As Double = Cost(oldSignals(j), newSignals(i), includeContext)
                ' The threshold is inclusive, so a cost equal to it is still a candidate.
                If pairCost <= threshold Then
                    matchList.Add(Tuple.Create(pairCost, i, j))
                End If
            Next
        Next

        ' Default to -1, meaning no match found
        Dim matchIndex(0 To newSignals.Count - 1) As Integer
        For i = 0 To newSignals.Count - 1
            matchIndex(i) = -1
        Next

        ' Keep track of which items have already been matched
        Dim haveMatched(0 To oldSignals.Count - 1) As Boolean

        ' Iterate from best match to worst
        For Each m In matchList.OrderBy(Function(p) p.Item1).ThenBy(Function(p) p.Item2).ThenBy(Function(p) p.Item3)

            ' We might have already assigned a better match in an earlier pass
            If matchIndex(m.Item2) = -1 And Not haveMatched(m.Item3) Then

                ' It remains better than any other match.  Use it.
                matchIndex(m.Item2) = m.Item3
                haveMatched(m.Item3) = True
            End If
        Next

        Return matchIndex

    End Function

    ''' <summary>
    ''' Specialized matching algorithm that matches only unchanged items
    ''' Returns a list of integers containing one element for each value in the newSignals array,
    ''' containing the index of the matching oldSignals element or -1 if no matching
    ''' oldSignals element was found.
    ''' </summary>
    Public Shared Function MatchUnchanged(oldSignals As IList(Of StepMatchSignals), newSignals As IList(Of StepMatchSignals)) As Integer()

        '
        ' If any of the oldSignals lack keys, then fall back to the main matching algorithm.
        '
        If oldSignals.Any(Function(signals) signals?.Key Is Nothing) Then
            Return Match(oldSignals, newSignals, True, MatchThreshold)
        End If

        ' Build a map of the old signals
        Dim keyToOldIndex As New Dictionary(Of String, Integer)
        Dim keysSeenMultipleTimes As New HashSet(Of String)
        For i = 0 To oldSignals.Count - 1
            Dim key As String = oldSignals(i).Key

            ' Keys that appear more than once in the original model are not used for matching.
            If keyToOldIndex.ContainsKey(key) Then
                ' The first index stays in the map, but the key is excluded from matching anyway.
                keysSeenMultipleTimes.Add(key)
            Else
                keyToOldIndex(key) = i
            End If
        Next

        ' Check which new keys are unique
        Dim newKeyCounts As New Dictionary(Of String, Integer)
        For Each signals In newSignals
            If signals?.Key IsNot Nothing Then
                Dim count As Integer = 0
                newKeyCounts.TryGetValue(signals.Key, count)
                newKeyCounts(signals.Key) = count + 1
            End If
        Next

        ' Match items with unique keys
        Dim matchIndex(0 To newSignals.Count - 1) As Integer
        For i = 0 To newSignals.Count - 1
            matchIndex(i) = -1
            Dim key As String = newSignals(i)?.Key
            Dim oldIdx As Integer

            ' A key is used only if it occurs exactly once in each list. Duplicated keys stay
            ' unmatched (-1) here rather than falling back to cost-based matching.
            If key IsNot Nothing AndAlso newKeyCounts(key) = 1 AndAlso Not keysSeenMultipleTimes.Contains(key) AndAlso keyToOldIndex.TryGetValue(key, oldIdx) Then
                matchIndex(i) = oldIdx
            End If
        Next

        Return matchIndex

    End Function

    Public Sub WriteLimlFile(ByRef writer As Xml.XmlWriter)
        writer.WriteStartElement("stepmatch")
        If Name IsNot Nothing Then writer.WriteAttributeString("name", Name)
        If BodyName IsNot Nothing Then writer.WriteAttributeString("body", BodyName)
        If OccurrenceId IsNot Nothing Then writer.WriteAttributeString("occurrence", OccurrenceId)
        If Key IsNot Nothing Then writer.WriteAttributeString("key", Key)
        ' The index is always written because SiblingIndex is not nullable.
        writer.WriteAttributeString("index", SiblingIndex)
        ' Written only as a group, matching how ReadLimlFile restores them.
        If FaceCount.HasValue Then
            writer.WriteAttributeString("faces", FaceCount.Value)
            writer.WriteAttributeString("edges", EdgeCount.Value)
            writer.WriteAttributeString("vertices", VertexCount.Value)
        End If
        If Placement IsNot Nothing Then writer.WriteElementString("placement", "", NumbersToString(Placement))
        If BoundsMin IsNot Nothing Then
            writer.WriteElementString("boundsmin", "", NumbersToString(BoundsMin))
            writer.WriteElementString("boundsmax", "", NumbersToString(BoundsMax))
        End If

        writer.WriteEndElement()
    End Sub

    Public Shared Function ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator) As StepMatchSignals
        ' Moves the navigator at xpiter.Current into the stepmatch element. It stays unmoved when
        ' Nothing is returned.
        If Not xpiter.Current.MoveToChild("stepmatch", "") Then
            Return Nothing
        End If
        Dim signals As New StepMatchSignals
        signals.Name = OptionalAttribute(xpiter, "name")
        signals.BodyName = OptionalAttribute(xpiter, "body")
        signals.OccurrenceId = OptionalAttribute(xpiter, "occurrence")
        signals.Key = OptionalAttribute(xpiter, "key")
        signals.SiblingIndex = CommonUtilities.ValInt(xpiter.Current.GetAttribute("index", ""))
        ' Counts are read only as a group, mirroring WriteLimlFile, so FaceCount never has a value
        ' without the other two.
        If OptionalAttribute(xpiter, "faces") IsNot Nothing Then
            signals.FaceCount = CommonUtilities.ValInt(xpiter.Current.GetAttribute("faces", ""))
            signals.EdgeCount = CommonUtilities.ValInt(xpiter.Current.GetAttribute("edges", ""))
            signals.VertexCount = CommonUtilities.ValInt(xpiter.Current.GetAttribute("vertices", ""))
        End If
        If xpiter.Current.MoveToChild("placement", "") Then
            signals.Placement = StringToNumbers(xpiter.Current.Value)
            ' Each child visit returns to the stepmatch element so the next MoveToChild searches
            ' from there.
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("boundsmin", "") Then
            signals.BoundsMin = StringToNumbers(xpiter.Current.Value)
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("boundsmax", "") Then
            signals.BoundsMax = StringToNumbers(xpiter.Current.Value)
            xpiter.Current.MoveToParent()
        End If
        ' Bounds are kept only as a pair of equal length, which BoundsDissimilarity relies on.
        If signals.BoundsMin Is Nothing Or signals.BoundsMax Is Nothing OrElse signals.BoundsMin.Length <> signals.BoundsMax.Length Then signals.BoundsMin = Nothing : signals.BoundsMax = Nothing
        ' Restores the navigator to the caller's element.
        xpiter.Current.MoveToParent()

        Return signals
    End Function

    Private Shared Function OptionalAttribute(xpiter As Xml.XPath.XPathNodeIterator, attributeName As String) As String
        ' Returns Nothing when the attribute is absent, so absent and empty values stay distinct.
        If xpiter.Current.MoveToAttribute(attributeName, "") Then
            Dim s As String = xpiter.Current.Value
            ' From an attribute, MoveToParent returns to the owning element.
            xpiter.Current.MoveToParent()
            Return s
        End If
        Return Nothing
    End Function

    Private Shared Function NumbersToString(numbers As Double()) As String
        Return String.Join(" ", numbers.Select(Function(number) CStr(number)))
    End Function

    Private Shared Function StringToNumbers(text As String) As Double()
        ' Repeated spaces are skipped, so an empty string yields an empty array rather than
        ' Nothing.
        Return text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(number) ValDbl(number)).ToArray()
    End Function

End Class

''' <summary>
''' Represents an integer which appears to be an instance name.
''' </summary>
''' <remarks>
''' This type is not well-defined.  Operators are only added when
''' needed.
''' </remarks>
Public Structure StepInstanceName
    Private ReadOnly _value As Integer

    Public Sub New(value As String)
        _value = ValInt(value)
    End Sub

    Public Function ToInteger() As Integer
        Return _value
    End Function
    Public Overrides Function ToString() As String
        Return _value.ToString()
    End Function

    ''' <summary>
    ''' Goes through the string constructor so both constructions parse identically.
    ''' </summary>
    Public Shared Narrowing Operator CType(value As Integer) As StepInstanceName
        Return New StepInstanceName(CStr(value))
    End Operator

    Public Shared Narrowing Operator CType(value As StepInstanceName) As Integer
        Return value._value
    End Operator

End Structure
