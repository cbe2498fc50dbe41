''' <summary>
''' The "script" command-line mode of Sub Main: Bridador.exe runs as its own process, opens the
''' model, runs the Python script through the program's API and exits.
''' </summary>
<Collection("Program")>
Public Class ScriptTests

    ''' <summary>
    ''' A script that moves node 7 of a one-hex8 cube and saves: the file on disk holds the moved
    ''' node and the rest unchanged.
    ''' </summary>
    <Fact>
    Public Sub ScriptMovesANodeAndSaves()
        Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
        Dim directory As String = Path.Combine(Path.GetTempPath(), "bridador_script_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(directory)
        Dim model As String = Path.Combine(directory, "cube.liml")
        File.Copy(Path.Combine(baseDirectory, "data", "script_cube.liml"), model)
        File.WriteAllText(Path.Combine(directory, "move.py"),
                          "p = mw.node(7)" & vbLf &
                          "mw.set_node_x(7, p.x + 1.5)" & vbLf &
                          "mw.set_node_z(7, 4.0)" & vbLf &
                          "mw.save()" & vbLf)

        Using program As New Diagnostics.Process
            program.StartInfo.FileName = Path.GetFullPath(Path.Combine(baseDirectory, "../../../../src/bin/Debug/net48/Bridador.exe"))
            program.StartInfo.Arguments = "cube.liml script move.py"
            program.StartInfo.WorkingDirectory = directory
            program.StartInfo.UseShellExecute = False
            program.StartInfo.RedirectStandardOutput = True
            program.Start()
            Dim output = program.StandardOutput.ReadToEndAsync()
            ' A script error stops at a message box: the program never ends by itself then.
            If Not program.WaitForExit(120000) Then
                program.Kill()
                Assert.True(False, "Bridador did not finish")
            End If
            Assert.Contains("cube.liml ... done", output.Result)
        End Using

        Dim nodes = System.Xml.Linq.XDocument.Load(model).Root.Elements("node").ToDictionary(Function(n) CInt(n.Attribute("nid")))
        Assert.Equal(8, nodes.Count)
        Assert.Equal(2.5, CDbl(nodes(7).Attribute("x")))
        Assert.Equal(1.0, CDbl(nodes(7).Attribute("y")))
        Assert.Equal(4.0, CDbl(nodes(7).Attribute("z")))
        Assert.Equal(1.0, CDbl(nodes(6).Attribute("x")))
        IO.Directory.Delete(directory, True)
    End Sub

    ''' <summary>
    ''' Help → API reference: every result name it gives as an example is one that
    ''' solution.node_value and element_value accept.
    ''' </summary>
    <Fact>
    Public Sub ApiReferenceExamplesNameResultsThatExist()
        Dim reference As String = DocGenerator.Generate(True)
        Dim examples = Text.RegularExpressions.Regex.Matches(reference, "Short name of the result[^\\]*?for example ([\w.]+?)(?: or ([\w.]+?))?\.(?!\w)")
        Assert.NotEmpty(examples)
        For Each example As Text.RegularExpressions.Match In examples
            For Each name In {example.Groups(1).Value, example.Groups(2).Value}.Where(Function(n) n <> "")
                Assert.NotEqual(FieldVariableType.None, FieldVariableNames.GetInstance.FieldVariableFromShortName(name))
            Next
        Next
    End Sub

End Class
