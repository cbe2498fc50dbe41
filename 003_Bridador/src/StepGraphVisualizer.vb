''' <summary>
''' Parses a STEP file, writes the entity-reference graph of its first data section as a Graphviz
''' dot file next to it, runs the dot program to render that file as SVG, and opens the result.
''' MakeDotFile writes the graph header and starts a depth-first walk at the section's root
''' instances, so RootInstanceNames must already be filled, as FindBackLinks does.
''' MakeDotFileRecursive shares one dictionary of finished names across the whole walk. Each
''' instance is therefore declared and expanded once, while an edge is written every time the
''' instance is reached from a parent.
''' </summary>
Friend Class StepGraphVisualizer
    '<anchor id='ca7c5d6f2a8423f195afdd005b08c8c6'/>
    Public Shared Sub GraphIt(fileName As String)
        ' Only DataSections.Item(0) is graphed, so a parse with no data section throws here.
        Dim doc As New StepParser(fileName)
        ' The extension is swapped, so "part.stp" gives "part.dot" here and "part.svg" below, both
        ' in the input's folder.
        Dim dotOutputFileName = IO.Path.ChangeExtension(fileName, "dot")
        MakeDotFile(dotOutputFileName, doc.Output.DataSections.Item(0))
        Dim graphvizPath = "C:\users\devuser\documents\apps\graphviz\bin\dot.exe"
        Dim outFile = IO.Path.ChangeExtension(dotOutputFileName, "svg")
        Using dotProcess = New Process()
            ' Each path is wrapped in quotes so paths with spaces stay single arguments; -Tsvg
            ' selects SVG output and -o names the output file.
            dotProcess.StartInfo = New ProcessStartInfo(graphvizPath, """" & dotOutputFileName & """ -Tsvg -o """ & outFile & """")
            '<anchor id='430365e4486777d208ee373f6fb7ac80'/>
            dotProcess.Start()
            ' Waiting for dot to exit ensures the SVG is complete before the exit code is checked
            ' and the file is opened.
            dotProcess.WaitForExit()
            If dotProcess.ExitCode <> 0 Then Throw New InvalidOperationException("Graphviz exited with code " & dotProcess.ExitCode & ".")
        End Using
        ' Hands the SVG path to Process.Start so the system opens it for viewing.
        Process.Start(outFile)
    End Sub

    ''' <summary>
    ''' rankdir = LR lays the graph out left to right, splines = ortho draws right-angled edges, and
    ''' every node is a box.
    ''' </summary>
    Private Shared Sub MakeDotFile(outputfilename As String, dataSection As StepFile.DataSection)
        Dim result As New System.Text.StringBuilder
        result.AppendLine("digraph {")
        result.AppendLine("    rankdir = LR")
        result.AppendLine("    splines = ortho")
        result.AppendLine("    node [ shape = box ]")
        ' The parent name is Nothing, so no incoming edge is written for a root, and the walk
        ' starts with an empty finished set.
        MakeDotFileRecursive(dataSection.RootInstanceNames.Keys, Nothing, result, dataSection, New Dictionary(Of String, Integer))
        result.AppendLine("}")
        IO.File.WriteAllText(outputfilename, result.ToString())
    End Sub

    ''' <summary>
    ''' For each name, this writes an edge from the parent when the filter allows it, then declares
    ''' the node and recurses into its children on the first visit only. A child shared by two
    ''' parents therefore gets two edges but one declaration and one subtree.
    ''' </summary>
    Private Shared Sub MakeDotFileRecursive(instanceNames As IEnumerable(Of String), parentInstanceName As String, result As Text.StringBuilder, dataSection As StepFile.DataSection, doneInstanceNames As Dictionary(Of String, Integer))
        ' The flag is fixed at True, so the Else branch below never runs and the node line further
        ' down is always written.
        Dim useDescriptiveNames = True
        ' An instance counts as descriptive only when every record keyword appears in this list.
        ' An instance with no records also counts as descriptive.
        Dim descriptiveNames = {"CC_DESIGN_DATE_AND_TIME_ASSIGNMENT",
                                      "CC_DESIGN_PERSON_AND_ORGANIZATION_ASSIGNMENT",
                                      "CC_DESIGN_SECURITY_CLASSIFICATION",
                                      "CC_DESIGN_APPROVAL",
                                      "APPROVAL_DATE_TIME",
                                      "APPROVAL_PERSON_ORGANIZATION",
                                      "DATE_TIME_ROLE",
                                      "PERSON_AND_ORGANIZATION_ROLE",
                                      "SECURITY_CLASSIFICATION",
                                      "APPROVAL",
                                      "DATE_AND_TIME",
                                      "APPROVAL_ROLE",
                                      "PERSON_AND_ORGANIZATION",
                                      "SECURITY_CLASSIFICATION_LEVEL",
                                      "APPROVAL_STATUS",
                                      "CALENDAR_DATE",
                                      "LOCAL_TIME",
                                      "PERSON",
                                      "ORGANIZATION",
                                      "COORDINATED_UNIVERSAL_TIME_OFFSET",
                                      "STYLED_ITEM",
                                      "PRESENTATION_STYLE_ASSIGNMENT",
                                      "SURFACE_STYLE_USAGE",
                                      "SURFACE_SIDE_STYLE",
                                      "SURFACE_STYLE_FILL_AREA",
                                      "FILL_AREA_STYLE",
                                      "FILL_AREA_STYLE_COLOUR",
                                      "COLOUR_RGB",
                                      "UNCERTAINTY_MEASURE_WITH_UNIT",
                                      "MEASURE_REPRESENTATION_ITEM",
                                      "DERIVED_UNIT",
                                      "DERIVED_UNIT_ELEMENT",
                                      "GEOMETRIC_REPRESENTATION_CONTEXT",
                                      "GLOBAL_UNCERTAINTY_ASSIGNED_CONTEXT",
                                      "GLOBAL_UNIT_ASSIGNED_CONTEXT",
                                      "REPRESENTATION_CONTEXT",
                                      "NAMED_UNIT",
                                      "SI_UNIT",
                                      "SOLID_ANGLE_UNIT",
                                      "PLANE_ANGLE_UNIT",
                                      "LENGTH_UNIT",
                                      "MASS_UNIT",
                                      "MECHANICAL_DESIGN_GEOMETRIC_PRESENTATION_REPRESENTATION",
                                      "PROPERTY_DEFINITION_REPRESENTATION",
                                      "PROPERTY_DEFINITION",
                                      "REPRESENTATION",
                                      "DESCRIPTIVE_REPRESENTATION_ITEM",
                                      "ITEM_DEFINED_TRANSFORMATION",
                                      "DIRECTION",
                                      "AXIS2_PLACEMENT_3D",
                                      "CARTESIAN_POINT"}
        '<anchor id='9d13d4ca5294e2c076dd03a2aeed7d52'/>
        For Each instanceName In instanceNames
            ' Every referenced name must exist in EntityInstances, or Item throws
            ' KeyNotFoundException.
            Dim entityInstance = dataSection.EntityInstances.Item(instanceName)
            Dim onlyHasDescriptiveNameRecords = True
            For Each record In entityInstance.Records
                If Not descriptiveNames.Contains(record.Keyword) Then onlyHasDescriptiveNameRecords = False
            Next
            If Not String.IsNullOrEmpty(parentInstanceName) Then
                Dim parentInstance = dataSection.EntityInstances(parentInstanceName)
                Dim parentOnlyHasDescriptiveNameRecords = True
                For Each record In parentInstance.Records
                    If Not descriptiveNames.Contains(record.Keyword) Then parentOnlyHasDescriptiveNameRecords = False
                Next
                If useDescriptiveNames Then
                    ' An edge is drawn only when both ends fall on the same side of the test. For
                    ' example, an AXIS2_PLACEMENT_3D parent pointing to a CARTESIAN_POINT gets an
                    ' edge, because both are descriptive. A PRODUCT parent pointing to a
                    ' CARTESIAN_POINT gets none.
                    If onlyHasDescriptiveNameRecords = parentOnlyHasDescriptiveNameRecords Then
                        result.AppendLine("    """ & parentInstanceName & """ -> """ & instanceName & """")
                    End If
                Else
                    ' In this mode, any edge touching a descriptive instance is dropped.
                    If Not (onlyHasDescriptiveNameRecords Or parentOnlyHasDescriptiveNameRecords) Then
                        result.AppendLine("    """ & parentInstanceName & """ -> """ & instanceName & """")
                    End If
                End If
            End If

            If Not doneInstanceNames.ContainsKey(instanceName) Then
                doneInstanceNames.Item(instanceName) = Nothing
                Dim startedCluster As String
                'There are lots of subtasks within Bridador that require converting this file. I want to put (and I think this
                'pretty file will help)
                '<anchor id='dcca3fb776b8b506cd9eb43e9c2a8f38'/>
                startedCluster = Nothing
                ' The first record's keyword picks the cluster, so an instance with no records
                ' throws here. The subgraph name must start with "cluster" for dot to draw it as a
                ' group. The group holds this node and every node first declared during the
                ' recursion below, because its closing brace is written only after that recursion.
                Select Case entityInstance.Records(0).Keyword
                    Case "ADVANCED_BREP_SHAPE_REPRESENTATION"
                        startedCluster = instanceName
                        result.AppendLine("subgraph ""cluster_" & startedCluster & """{")
                        result.AppendLine("  style = invis")
                    Case "MANIFOLD_SOLID_BREP"
                        startedCluster = instanceName
                        result.AppendLine("subgraph ""cluster_" & startedCluster & """{")
                        result.AppendLine("  style = invis")
                        result.AppendLine("  style=filled")
                        result.AppendLine("  color=lightgrey")
                    Case "SHELL_BASED_SURFACE_MODEL"
                        startedCluster = instanceName
                        result.AppendLine("subgraph ""cluster_" & startedCluster & """{")
                        result.AppendLine("  style = invis")
                        result.AppendLine("  style=filled")
                        result.AppendLine("  color=lightgrey")
                    Case "AXIS2_PLACEMENT_3D"
                        startedCluster = instanceName
                        result.AppendLine("subgraph ""cluster_" & startedCluster & """{")
                        result.AppendLine("  style=filled")
                        result.AppendLine("  color=lightyellow")
                    Case "PRODUCT_DEFINITION_SHAPE"
                        startedCluster = instanceName
                        result.AppendLine("subgraph ""cluster_" & startedCluster & """{")
                        result.AppendLine("  style = invis")
                    Case "APPLICATION_CONTEXT"
                        startedCluster = instanceName
                        result.AppendLine("subgraph ""cluster_" & startedCluster & """{")
                        result.AppendLine("  style = invis")
                        result.AppendLine("  rank = sink")
                End Select

                ' Record keywords are joined with a literal \n, which dot reads as a line break
                ' inside a label. For example, records "A" and "B" give "A\nB".
                Dim label = ""
                For Each record In entityInstance.Records
                    If Not String.IsNullOrEmpty(label) Then label &= "\n"
                    label &= record.Keyword
                Next
                '<anchor id='a9f18a4b9797c714e3da381fa68b0b6d'/>
                Select Case entityInstance.Records.Item(0).Keyword
                    ' Some keywords get one parameter's P21 text as an extra label line. Indexes 0
                    ' and 1 pick the first and second parameter, and the record must have that
                    ' many parameters or the lookup throws.
                    Case "PRODUCT_DEFINITION"
                        label &= "\n" & entityInstance.Records(0).Parameters.Parameters(0).ToP21String()
                    Case "PRODUCT"
                        label &= "\n" & entityInstance.Records(0).Parameters.Parameters(1).ToP21String()
                    Case "SHAPE_REPRESENTATION"
                        label &= "\n" & entityInstance.Records(0).Parameters.Parameters(0).ToP21String()
                    Case "ADVANCED_BREP_SHAPE_REPRESENTATION"
                        label &= "\n" & entityInstance.Records(0).Parameters.Parameters(0).ToP21String()
                    Case "DIRECTION"
                        label &= "\n" & entityInstance.Records(0).Parameters.Parameters(1).ToP21String()
                    Case "CARTESIAN_POINT"
                        label &= "\n" & entityInstance.Records(0).Parameters.Parameters(1).ToP21String()
                    Case "MANIFOLD_SOLID_BREP"
                        label &= "\n" & entityInstance.Records(0).Parameters.Parameters(0).ToP21String()
                End Select
                ' Declaring the node with its label once, on the first visit, keeps repeated edges
                ' from redeclaring it.
                If useDescriptiveNames Or (Not onlyHasDescriptiveNameRecords) Then result.AppendLine("    """ & instanceName & """[label=""" & label & """]")
                ' APPLICATION_CONTEXT nodes also carry rank=sink, matching the cluster opened for
                ' them above.
                If entityInstance.Records(0).Keyword = "APPLICATION_CONTEXT" Then result.AppendLine("    """ & instanceName & """[rank=sink]")

                ' Children are taken from every record of this instance, so a child referenced
                ' twice gets two edges from this node.
                MakeDotFileRecursive(entityInstance.ChildInstanceReferences, instanceName, result, dataSection, doneInstanceNames)
                ' Closing the cluster after the recursion places the whole newly walked subtree
                ' inside it.
                If Not String.IsNullOrEmpty(startedCluster) Then result.AppendLine("}")
            End If
        Next

    End Sub

End Class
