''' <summary>
''' Parses a STEP file and renders its first data section as an indented tree of entity instances.
''' ReferenceTree picks as roots the instances that no other instance references, then passes them
''' to ReferencesRecursive. That method prints each instance with one tab per depth level and
''' descends into the instances it references. Instances made up only of listed context, approval
''' and assignment records are not printed in the tree; they are collected in SkippedInstanceNames
''' and listed once in a closing section. SkippedInstanceNames is filled only by ReferenceTree.
''' </summary>
Class StepUser

    ''' <summary>
    ''' Only the first data section of the parsed file is kept; any later sections are ignored.
    ''' </summary>
    Dim DataSection As StepFile.DataSection

    ' collects the names of entity instances which have been excluded
    Dim SkippedInstanceNames As Dictionary(Of String, Integer)

    Sub New(fileName As String)
        Dim sp = New StepParser(fileName)
        DataSection = sp.Output.DataSections(0)
    End Sub

    Public Function ReferenceTree() As String

        ' Collect all instances explicitly referred to by other instances.
        Dim isReferenced As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
        ' The dictionary works as a set, so a name referenced by several instances is stored once.
        For Each foundName In DataSection.EntityInstances.Values.SelectMany(Function(entity) entity.ChildInstanceReferences())
            isReferenced(foundName) = 0
        Next
        ' find all the instances waiting to be included
        Dim queue As List(Of String) = New List(Of String)
        ' Roots are the instances no one refers to. For example, if #1 references #2 and #2
        ' references #3, only #1 is queued.
        For Each key In DataSection.EntityInstances.Keys
            If Not isReferenced.ContainsKey(key) Then
                queue.Add(key)
            End If
        Next

        ' Recreated on every call so that excluded names from an earlier run do not carry over.
        SkippedInstanceNames = New Dictionary(Of String, Integer)

        Dim result As New Text.StringBuilder()
        ReferencesRecursive(queue, result, 0)

        result.Append("========= Excluded entity instances =========" + vbCrLf)
        ' Dictionary keys are unique, so each excluded instance is listed once, however many paths
        ' reached it.
        For Each instanceName In SkippedInstanceNames.Keys
            result.Append(DataSection.ToP21StringOneInstance(instanceName))
        Next

        Return result.ToString
    End Function

    Private Sub ReferencesRecursive(instanceNumbers As IEnumerable(Of String), ByRef result As Text.StringBuilder, depth As Integer)
        For Each instance In instanceNumbers
            ' If only boilerplate records, consider the instance to be uninteresting.
            Dim uninteresting As Boolean = True
            For Each currentRecord In DataSection.EntityInstances(instance).Records
                ' An instance stays uninteresting only if every one of its records has a listed
                ' keyword, so an instance with no records also counts as uninteresting.
                If currentRecord.Keyword <> "APPLICATION_PROTOCOL_DEFINITION" And
                   currentRecord.Keyword <> "MECHANICAL_CONTEXT" And
                   currentRecord.Keyword <> "DESIGN_CONTEXT" And
                   currentRecord.Keyword <> "APPLICATION_CONTEXT" And
                   currentRecord.Keyword <> "GEOMETRIC_REPRESENTATION_CONTEXT" And
                   currentRecord.Keyword <> "GLOBAL_UNCERTAINTY_ASSIGNED_CONTEXT" And
                   currentRecord.Keyword <> "GLOBAL_UNIT_ASSIGNED_CONTEXT" And
                   currentRecord.Keyword <> "REPRESENTATION_CONTEXT" And
                   currentRecord.Keyword <> "APPROVAL_DATE_TIME" And
                   currentRecord.Keyword <> "APPROVAL_PERSON_ORGANIZATION" And
                   currentRecord.Keyword <> "CC_DESIGN_APPROVAL" And
                   currentRecord.Keyword <> "CC_DESIGN_DATE_AND_TIME_ASSIGNMENT" And
                   currentRecord.Keyword <> "CC_DESIGN_PERSON_AND_ORGANIZATION_ASSIGNMENT" And
                   currentRecord.Keyword <> "CC_DESIGN_SECURITY_CLASSIFICATION" Then

                    uninteresting = False

                End If
            Next

            If uninteresting Then
                ' Skipped instances are not descended into, so their children appear only if they
                ' are reached through another path.
                SkippedInstanceNames(instance) = 0
            End If


            If Not uninteresting Then
                ' The indent is one tab per level; for example, depth 2 gives two tabs before the
                ' instance text.
                Dim tabs As String = String.Join("", Linq.Enumerable.Repeat(vbTab, depth))
                result.Append(tabs + DataSection.ToP21StringOneInstance(instance))
                ' Nothing records which instances were already printed, so an instance reached
                ' from two parents is printed under each one.
                ReferencesRecursive(DataSection.EntityInstances(instance).ChildInstanceReferences(), result, depth + 1)
            End If
        Next
    End Sub

End Class
