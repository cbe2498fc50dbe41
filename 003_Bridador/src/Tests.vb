''' <summary>
''' Regression run of the "testcases" command. Every model file in a folder is opened with the
''' solution saved in it as the reference, solved again with the internal solver, and the new
''' solution of each configuration is compared against the reference. The report names each
''' file and configuration, followed by the differences CompareSolution finds, or OK.
''' </summary>
Friend Class Tests

    Public Function Run(ByVal folder As String) As String
        Dim report As New System.Text.StringBuilder
        ' As for the "solve" command: errors are recorded without message boxes, and the solver
        ' window closes itself after each run.
        CommonCode.AutoCloseSolver = True
        Dim fileNames As New List(Of String)(System.IO.Directory.GetFiles(folder, "*.liml"))
        fileNames.Sort(StringComparer.OrdinalIgnoreCase)
        For Each fileName As String In fileNames
            Dim shortName As String = System.IO.Path.GetFileName(fileName)
            Console.Out.Write(shortName & " ...")
            Try
                CommonCode.Project = CommonCode.OpenAFile(fileName, False, True, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), True)
                If CommonCode.Project Is Nothing Then
                    report.AppendLine(shortName & vbTab & "Cannot open")
                    CommonCode.Project = New ProjectClass
                    Console.Out.WriteLine(" cannot open")
                    Continue For
                End If

                ' The saved solutions come from a second reading of the file: the solver clears the
                ' solution model of the configuration it solves before it puts the new one there.
                Dim referenceProject As ProjectClass = CommonCode.OpenAFile(fileName, False, True, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), True)
                Dim references As New List(Of ModelData)
                Dim configurationNames As New List(Of String)
                For Each configuration As ConfigurationClass In referenceProject.Configurations.Configurations
                    configurationNames.Add(configuration.Name)
                    references.Add(configuration.SolutionModel)
                Next

                frmMain.SolveAllConfigurations(True)

                For i As Integer = 0 To configurationNames.Count - 1
                    Dim leadingText As String = shortName & " " & configurationNames(i) & vbTab
                    Dim trial As ModelData = Nothing
                    For Each configuration As ConfigurationClass In CommonCode.Project.Configurations.Configurations
                        If configuration.Name = configurationNames(i) Then trial = configuration.SolutionModel
                    Next
                    Dim differences As String = Nothing
                    If trial Is Nothing OrElse trial Is references(i) Then
                        differences = leadingText & "No solution"
                    Else
                        differences &= references(i).FieldVariables.CompareSolution(trial.FieldVariables, leadingText, False)
                        differences &= references(i).Modes.CompareSolution(trial.Modes, leadingText, trial.HasCyclicSymmetry)
                    End If
                    If String.IsNullOrEmpty(differences) Then
                        report.AppendLine(leadingText & "OK")
                    Else
                        report.AppendLine(differences)
                    End If
                Next
                referenceProject.Dispose()
                Console.Out.WriteLine(" done")
            Catch ex As Exception
                report.AppendLine(shortName & vbTab & "ERROR: " & ex.Message)
                Console.Out.WriteLine(" ERROR: " & ex.Message)
            End Try
        Next
        Return report.ToString
    End Function
End Class
