' Splits a STEP assembly into one STEP file per body. The constructor parses the input with
' StepAssemblySplitter, then makes occurrence and body names unique among siblings, then turns
' each body's position in the tree into an output path beside the input file. SplitFileNames reads
' those paths back in tree order, and GenerateAllBodyFiles writes the files, asking at most once
' whether existing files may be overwritten. Both calls depend on the constructor having completed
' without an error.
Imports System.IO

Friend Class StepAssemblySplitExporter

    Private InputFileName As String

    ''' <summary>
    ''' Filled during construction; when non-empty, SplitFileNames returns an empty list and
    ''' GenerateAllBodyFiles throws with this text.
    ''' </summary>
    Public ErrorMessage As String = Nothing
    Private FileTree As StepAssemblySplitter.AssemblyNode
    Private OccurrenceUniqueNames As New Dictionary(Of StepAssemblySplitter.AssemblyNode, String)
    Private BodyUniqueNames As New Dictionary(Of StepAssemblySplitter.AssemblyNode.BodyNode, String)
    Private BodyFileNames As New Dictionary(Of StepAssemblySplitter.AssemblyNode.BodyNode, String)
    ''' <summary>
    ''' Set by WriteBodyFiles when the user cancels, checked after each child to unwind the
    ''' recursion, and reset at the start of every export.
    ''' </summary>
    Private ExportCancelled As Boolean = False

    Public Sub New(ByVal fileName As String)
        InputFileName = fileName
        FileTree = StepAssemblySplitter.Split(fileName, False, ErrorMessage)
        If FileTree Is Nothing OrElse Not String.IsNullOrEmpty(ErrorMessage) Then Exit Sub
        UniquifyNames(FileTree)
        Dim fileLocation As String = Path.GetDirectoryName(fileName)
        ' The path list starts with the root itself, so path(0) is always the root and a node at
        ' depth d has a path of d+1 entries.
        GenerateBodyFileNames(FileTree, New StepAssemblySplitter.AssemblyNode() {FileTree}, fileLocation)
    End Sub

    Public Function SplitFileNames() As List(Of String)
        If Not String.IsNullOrEmpty(ErrorMessage) Then Return New List(Of String)
        Return GetFileNames(FileTree)
    End Function

    ''' <summary>
    ''' Pre-order walk: a node's own body files come before those of its descendants.
    ''' </summary>
    Private Function GetFileNames(ByVal node As StepAssemblySplitter.AssemblyNode) As List(Of String)
        Dim Result As New List(Of String)
        'Deal with body files
        For Each BodyNode In node.BodyFiles
            Result.Add(BodyFileNames(BodyNode))
        Next
        For Each ChildNode In node.Children
            'Deal with occurrences
            Result.AddRange(GetFileNames(ChildNode))
        Next
        Return Result
    End Function

    Public Sub GenerateAllBodyFiles(ByVal promptOverwrite As Boolean)
        If Not String.IsNullOrEmpty(ErrorMessage) Then Throw New Exception(ErrorMessage)
        Dim alreadyPrompted As Boolean = False
        ' When prompting is wanted, writing starts without overwrite so that the first refused
        ' Write triggers the question.
        Dim overWrite As Boolean = Not promptOverwrite
        ExportCancelled = False
        WriteBodyFiles(FileTree, alreadyPrompted, overWrite)
    End Sub

    Private Sub GenerateBodyFileNames(ByVal node As StepAssemblySplitter.AssemblyNode,
                                      ByVal path As IList(Of StepAssemblySplitter.AssemblyNode),
                                      ByVal fileLocation As String)
        'Get the path + filename for this node
        Dim BasePath As String = ""
        Dim Index As Integer = 0
        For Each Node_i In path
            ' And binds tighter than Or here. The root never contributes a name, and a top-level
            ' occurrence contributes only when the root has several children. Example: root → A →
            ' B gives "B" if A is the root's only child, but "A.B" if the root also has a child C.
            If Index >= 2 Or Index = 1 And path(0).Children.Count > 1 Then
                If Not String.IsNullOrEmpty(BasePath) Then BasePath &= "."
                BasePath &= OccurrenceUniqueNames(Node_i)
            End If
            Index += 1
        Next
        Dim Unique As New Dictionary(Of String, Integer)
        'Add the filenames of the foreign bodies
        For Each BodyNode In node.BodyFiles
            Dim BodyPath As String = BasePath
            ' The body's own name is appended only when the node holds several bodies or is a
            ' direct child of the root; a lone body deeper down is named by its occurrence path
            ' alone.
            If node.BodyFiles.Count > 1 Or path.Count = 2 Then
                'If the name of the directory has to be changed, rename the file
                Dim BodyFileName As String = BodyUniqueNames(BodyNode)
                If Not String.IsNullOrEmpty(BodyPath) Then BodyPath &= "."
                BodyPath &= BodyFileName
            End If
            BodyPath = CommonUtilities.FileNameify(BodyPath)
            ' Unique is local to this call, so it only separates bodies of the same node.
            BodyPath = CommonUtilities.UniqueName(BodyPath, Function(name) Unique.ContainsKey(name), False)
            Unique(BodyPath) = 0
            BodyFileNames(BodyNode) = IO.Path.Combine(fileLocation, BodyPath & ".step")
        Next
        For Each ChildNode In node.Children
            'Add the path of this occurrence
            Dim ChildPath As New List(Of StepAssemblySplitter.AssemblyNode)(path)
            ChildPath.Add(ChildNode)
            GenerateBodyFileNames(ChildNode, ChildPath, fileLocation)
        Next
    End Sub

    Private Sub WriteBodyFiles(ByVal node As StepAssemblySplitter.AssemblyNode, ByRef alreadyPrompted As Boolean, ByRef overWriteFiles As Boolean)
        For Each BodyNode In node.BodyFiles
            Dim BodyFileName As String = BodyFileNames(BodyNode)
            ' A False result from Write leads to the overwrite question. Only the first such
            ' failure asks. After No, later failures are skipped silently; after Yes,
            ' overWriteFiles stays True for the rest of the walk through the ByRef arguments.
            If Not StepWriter.Write(BodyFileName, BodyNode.Data, overWriteFiles) Then
                If Not alreadyPrompted Then
                    Dim PromptResult As MsgBoxResult = CommonCode.ShowMsgBox("Overwrite existing files beginning with " & BodyFileName & "?", MsgBoxStyle.YesNoCancel, Nothing)
                    Select Case PromptResult
                        Case MsgBoxResult.Cancel
                            ' Cancel stops the whole tree walk; no further files are written.
                            ExportCancelled = True
                            Exit Sub
                        Case MsgBoxResult.Yes
                            overWriteFiles = True
                            alreadyPrompted = True
                            ' Retries this same body now that overwriting is allowed.
                            StepWriter.Write(BodyFileName, BodyNode.Data, overWriteFiles)
                        Case MsgBoxResult.No
                            alreadyPrompted = True
                    End Select
                End If
            End If
        Next
        For Each ChildNode In node.Children
            WriteBodyFiles(ChildNode, alreadyPrompted, overWriteFiles)
            ' Stops visiting the remaining siblings as soon as a deeper call has been cancelled.
            If ExportCancelled Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Names are seeded with the originals and then adjusted in order, so each child is checked
    ''' against the current names of the other children and all bodies. Example: with two children
    ''' named "Bolt", the first is checked against the second's unchanged "Bolt", while the second
    ''' is checked against the first's adjusted name.
    ''' </summary>
    Private Sub UniquifyNames(ByVal node As StepAssemblySplitter.AssemblyNode)
        'Start with occurrence names
        For Each Child In node.Children
            OccurrenceUniqueNames(Child) = Child.OriginalName
        Next
        For Each BodyNode In node.BodyFiles
            BodyUniqueNames(BodyNode) = BodyNode.OriginalName
        Next
        'Now make sure all names are unique among each others
        For Each Child In node.Children
            Dim siblingNames As New Dictionary(Of String, Integer)
            For Each Sibling In node.Children
                If Child Is Sibling Then Continue For
                'Check only names of all its _siblings_
                siblingNames(OccurrenceUniqueNames(Sibling)) = 0
            Next
            For Each BodyFile In node.BodyFiles
                siblingNames(BodyUniqueNames(BodyFile)) = 0
            Next
            ' The candidate is always the child's original name; its own current entry is excluded
            ' from siblingNames.
            OccurrenceUniqueNames(Child) = CommonUtilities.UniqueName(Child.OriginalName, Function(name) siblingNames.ContainsKey(name), False)
        Next
        'Similarly for body files
        For Each BodyNode In node.BodyFiles
            Dim siblingNames As New Dictionary(Of String, Integer)
            'Check only names of all its _siblings_
            For Each Sibling In node.Children
                siblingNames(OccurrenceUniqueNames(Sibling)) = 0
            Next
            For Each BodyFile In node.BodyFiles
                If BodyFile Is BodyNode Then Continue For
                siblingNames(BodyUniqueNames(BodyFile)) = 0
            Next
            ' Bodies are checked against the occurrence names as already finalised above.
            BodyUniqueNames(BodyNode) = CommonUtilities.UniqueName(BodyNode.OriginalName, Function(name) siblingNames.ContainsKey(name), False)
        Next

        'Finally recurse through all children
        For Each ChildNode In node.Children
            UniquifyNames(ChildNode)
        Next
    End Sub

End Class
