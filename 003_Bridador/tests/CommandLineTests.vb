''' <summary>
''' The command-line modes of Sub Main, run as a user runs them: Bridador.exe as a child process
''' (under the same Mono and display as the tests) in a folder of its own, on the small cantilever
''' of data/ (4 hex8 elements, a fixed face, a tip force and a "save after solve" item).
''' cantilever_solved.liml is what "solve" wrote for cantilever.liml.
''' </summary>
<Collection("Program")>
Public Class CommandLineTests

    ''' <summary>Runs Bridador.exe with the arguments in the folder and returns what it printed.</summary>
    Private Shared Function RunBridador(folder As String, ParamArray args As String()) As String
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Bridador.exe")
        Dim quoted As String = String.Join(" ", args.Select(Function(a) """" & a & """"))
        Dim start As New System.Diagnostics.ProcessStartInfo("mono", "--debug """ & exe & """ " & quoted) With {
            .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using child As System.Diagnostics.Process = System.Diagnostics.Process.Start(start)
            Dim errors = child.StandardError.ReadToEndAsync()
            Dim output = child.StandardOutput.ReadToEndAsync()
            If Not child.WaitForExit(120000) Then
                child.Kill()
                Throw New TimeoutException("Bridador " & quoted & " did not end: " & output.Result)
            End If
            Assert.True(child.ExitCode = 0, "exit code " & child.ExitCode & vbLf & output.Result & vbLf & errors.Result)
            Return output.Result
        End Using
    End Function

    Private Declare Function XOpenDisplay Lib "libX11" (name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11" (display As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11" (display As IntPtr, window As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    Private Declare Function XFetchName Lib "libX11" (display As IntPtr, window As IntPtr, ByRef name As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11" (display As IntPtr) As Integer

    ''' <summary>The titles of the top-level windows on the display, of every program.</summary>
    Private Shared Function WindowTitles() As List(Of String)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim root, parent, children As IntPtr
        Dim count As Integer
        XQueryTree(display, XDefaultRootWindow(display), root, parent, children, count)
        Dim titles As New List(Of String)
        For i = 0 To count - 1
            Dim name As IntPtr
            If XFetchName(display, Runtime.InteropServices.Marshal.ReadIntPtr(children, i * IntPtr.Size), name) <> 0 Then titles.Add(Runtime.InteropServices.Marshal.PtrToStringAnsi(name))
        Next
        XCloseDisplay(display)
        Return titles
    End Function

    ''' <summary>A new empty folder holding copies of the named files of data/.</summary>
    Private Shared Function FolderWith(ParamArray dataFiles As String()) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "BridadorCli" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each name In dataFiles
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), Path.Combine(folder, name))
        Next
        Return folder
    End Function

    Private Shared Function HasSolution(fileName As String) As Boolean
        Return System.Xml.Linq.XDocument.Load(fileName).Root.Elements("solution").Any(Function(s) s.Element("results") IsNot Nothing)
    End Function

    ''' <summary>
    ''' "solve" solves with the internal solver; the model's "save after solve" item
    ''' ("&lt;f&gt; solution.liml") writes the solved file beside it, with a solution whose tip
    ''' deflection is that of the model's own solver.
    ''' </summary>
    <Fact>
    Public Sub SolveWritesTheSolvedFile()
        Dim folder = FolderWith("cantilever.liml")

        Dim output = RunBridador(folder, "cantilever.liml", "solve")

        Assert.Contains("cantilever.liml ... done", output)
        Assert.EndsWith("Finished", output.TrimEnd())
        Dim solved As String = Path.Combine(folder, "cantilever solution.liml")
        Assert.True(File.Exists(solved), output)
        Assert.True(HasSolution(solved))
        Assert.False(HasSolution(Path.Combine(folder, "cantilever.liml")))
        ' The file reads back with its results: node 5 is at the loaded tip.
        Dim project = CommonCode.OpenAFile(solved, False, True, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), True)
        Dim tip As Double = project.Configurations.Configurations(0).SolutionModel.FieldVariables.NodeValue(FieldVariableType.DisplacementZ, 5)
        Assert.InRange(tip, -0.00025, -0.00015)
        project.Dispose()

        ' A file that fails to open shows no error window, so the unattended run goes on to its end.
        File.WriteAllText(Path.Combine(folder, "broken.liml"), "<liml8>")
        Assert.EndsWith("Finished", RunBridador(folder, "broken.liml", "solve").TrimEnd())
    End Sub

    ''' <summary>"clearsolutions" removes the stored solution and keeps the model.</summary>
    <Fact>
    Public Sub ClearSolutionsRemovesTheSolution()
        Dim folder = FolderWith("cantilever_solved.liml")
        Dim fileName As String = Path.Combine(folder, "cantilever_solved.liml")
        Assert.True(HasSolution(fileName))

        Dim output = RunBridador(folder, "cantilever_solved.liml", "clearsolutions")

        Assert.Contains("cantilever_solved.liml ... done", output)
        Dim doc = System.Xml.Linq.XDocument.Load(fileName)
        Assert.Empty(doc.Root.Elements("solution"))
        Assert.Equal(20, doc.Root.Elements("node").Count())
    End Sub

    ''' <summary>
    ''' "testcases" solves every model of the current folder again and compares it with the
    ''' solution stored in it, in A1Comparisons.txt: the unchanged model agrees; one whose tip
    ''' force was doubled after solving is reported with its differences.
    ''' </summary>
    <Fact>
    Public Sub TestcasesWritesTheComparisons()
        Dim folder = FolderWith("cantilever_solved.liml")
        Dim changed As String = File.ReadAllText(Path.Combine(folder, "cantilever_solved.liml"))
        Dim forceAt As Integer = changed.IndexOf("<z>-1000 N</z>")
        File.WriteAllText(Path.Combine(folder, "doubled.liml"), changed.Substring(0, forceAt) & "<z>-2000 N</z>" & changed.Substring(forceAt + "<z>-1000 N</z>".Length))

        Dim output = RunBridador(folder, ".", "testcases")

        Assert.Contains("cantilever_solved.liml ... done", output)
        Dim comparisons As String = Path.Combine(folder, "A1Comparisons.txt")
        Assert.True(File.Exists(comparisons), output)
        Dim report As String = File.ReadAllText(comparisons)
        Assert.Contains("cantilever_solved.liml Configuration" & vbTab & "OK", report)
        Assert.Contains("doubled.liml Configuration" & vbTab & "displz", report)
        Assert.DoesNotContain("doubled.liml Configuration" & vbTab & "OK", report)
    End Sub

    ''' <summary>
    ''' The GUI start with a file, as a file manager's "Open with" runs it: an STL file's opening
    ''' asks for its length unit (the window titled "Length Unit" opens on the display).
    ''' </summary>
    <Fact>
    Public Sub GuiStartWithAnStlAsksForItsUnit()
        Dim folder = FolderWith("tetra.stl")
        Dim start As New System.Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Bridador.exe") & """ tetra.stl") With {
            .WorkingDirectory = folder, .UseShellExecute = False}
        ' A temp folder of its own, so no autosave of another session is offered first.
        start.EnvironmentVariables("TEMP") = folder
        Dim asked As Boolean = False
        Using child As System.Diagnostics.Process = System.Diagnostics.Process.Start(start)
            Try
                Dim waited = System.Diagnostics.Stopwatch.StartNew()
                While Not asked AndAlso waited.ElapsedMilliseconds < 60000
                    Threading.Thread.Sleep(200)
                    asked = WindowTitles().Contains("Length Unit")
                End While
            Finally
                child.Kill()
            End Try
        End Using
        Assert.True(asked)
    End Sub

    ''' <summary>
    ''' The GUI start with a wildcard that matches no file opens the main window on the default
    ''' model (titled with the version) and shows no error dialog.
    ''' </summary>
    <Fact>
    Public Sub GuiStartWithUnmatchedWildcardOpensTheMainWindow()
        Dim folder = FolderWith()
        Dim start As New System.Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Bridador.exe") & """ *.liml") With {
            .WorkingDirectory = folder, .UseShellExecute = False}
        start.EnvironmentVariables("TEMP") = folder
        Dim titles As New List(Of String)
        Using child As System.Diagnostics.Process = System.Diagnostics.Process.Start(start)
            Try
                Dim waited = System.Diagnostics.Stopwatch.StartNew()
                While Not titles.Any(Function(t) t = "Error" OrElse t.StartsWith("Bridador ")) AndAlso waited.ElapsedMilliseconds < 60000
                    Threading.Thread.Sleep(200)
                    titles = WindowTitles()
                End While
            Finally
                child.Kill()
            End Try
        End Using
        Assert.DoesNotContain("Error", titles)
        Assert.Contains(titles, Function(t) t.StartsWith("Bridador "))
    End Sub
End Class
