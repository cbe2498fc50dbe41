''' <summary>
''' The main window's menus reach their commands, user settings persist, and the options dialog
''' writes what it shows. Run under Xvfb: the forms are real WinForms windows.
''' </summary>
<Collection("Program")>
Public Class MainWindowTests

    ''' <summary>
    ''' Closes every form but keep once the modal loop of a dialog is running, so a command that
    ''' asks for a file returns as if the user cancelled.
    ''' </summary>
    Private Shared Function CancelDialogs(keep As Form) As Timer
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each openForm In Application.OpenForms.Cast(Of Form)().ToList()
                                        If openForm IsNot keep Then openForm.Close()
                                    Next
                                End Sub
        closer.Start()
        Return closer
    End Function

    <Fact>
    Public Sub GuiStartReachesTheMainWindowLoad()
        ' As Sub Main starts the GUI after Init: the default model, NewProject, then the main
        ' window (its default instance) shown, with errors of the message loop recorded.
        Dim errors As New List(Of Exception)
        Dim recordError As Threading.ThreadExceptionEventHandler = Sub(sender, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, recordError
        Try
            Global.Bridador.CommonCode.ResetProjectToDefault()
            Dim main = Global.Bridador.My.MyProject.Forms.frmMain
            Dim loaded = False
            AddHandler main.Load, Sub() loaded = True
            main.NewProject()
            main.Show()
            Application.DoEvents()
            main.Hide()

            Assert.Empty(errors)
            Assert.True(loaded)
            ' The outline tree shows the default model.
            Assert.NotEmpty(main.tvManager.Nodes)
        Finally
            RemoveHandler Application.ThreadException, recordError
        End Try
    End Sub

    <Fact>
    Public Sub FileOpenAsksForAFileOfTheSupportedTypes()
        Using main As New frmMain
            Assert.Contains(CType(main.mnuOpen, ToolStripItem), main.mnuFile.DropDownItems.Cast(Of ToolStripItem)())
            main.OpenDialog.Filter = "None|*.none"
            main.OpenDialog.Multiselect = True

            Dim closer = CancelDialogs(main)
            main.mnuOpen.PerformClick()
            closer.Stop()

            Assert.StartsWith("All Supported Files|", main.OpenDialog.Filter)
            Assert.Contains("*.liml", main.OpenDialog.Filter)
            ' Only Import opens several files at once.
            Assert.False(main.OpenDialog.Multiselect)
        End Using
    End Sub

    <Fact>
    Public Sub RecentFileSurvivesSaveAndReload()
        Dim settings = Global.Bridador.My.Settings
        Dim fileName = "recent-" & Guid.NewGuid().ToString() & ".liml"
        Dim solverPath = "ccx-" & Guid.NewGuid().ToString()
        settings.CCXSolverPath = solverPath
        Global.Bridador.CommonCode.UpdateFileMenu(fileName)
        settings.Save()

        ' A new settings object reads what was saved.
        Dim reloaded As New Global.Bridador.My.MySettings
        Assert.Equal(solverPath, reloaded.CCXSolverPath)
        Assert.Equal(fileName, reloaded.RecentFiles(0))
        ' A setting never assigned keeps its default through the save.
        Assert.Equal(CInt(reloaded.Properties("OutineTreeSize").DefaultValue), reloaded.OutineTreeSize)
    End Sub

    <Fact>
    Public Sub OptionsOkWritesTheValuesItShows()
        If Global.Bridador.CommonCode.UIState Is Nothing Then Global.Bridador.CommonCode.UIState = New UIStateClass
        Dim display As New ViewSettings
        Dim gmshShown As String
        Using options As New frmOptions
            options.LoadSettings(display, True, False)
            Assert.Equal(CStr(display.NumberOfColors), options.lblNumColors.Text)

            options.txtCcxSolverPath.Text = "ccx-from-options"
            options.TrackBar1.Value = 7
            options.optSmooth.Checked = True
            options.CmdMeshColor.BackColor = Color.Red
            options.OptMiddleRotate.Checked = True
            gmshShown = options.txtGmshPath.Text

            options.Show()
            options.cmdOK.PerformClick()

            Assert.Equal(DialogResult.OK, options.DialogResult)
        End Using
        Dim settings = Global.Bridador.My.Settings
        Assert.Equal("ccx-from-options", settings.CCXSolverPath)
        Assert.Equal(Color.Red.ToArgb(), settings.MeshColor.ToArgb())
        Assert.Equal("rotate", settings.MouseMiddle)
        Assert.Equal(gmshShown, settings.GmshPath)
        Assert.Equal(7, display.NumberOfColors)
        Assert.True(display.SmoothContours)
        Assert.True(settings.SmoothContours)
    End Sub

    <Fact>
    Public Sub FileNewWithTheFocusInTheOutlineTree()
        ' The outline tree sits in the configuration tab page that New rebuilds.
        Global.Bridador.CommonCode.ResetProjectToDefault()
        Dim main = Global.Bridador.My.MyProject.Forms.frmMain
        main.NewProject()
        main.Show()
        main.tvManager.Focus()
        Application.DoEvents()
        Global.Bridador.CommonCode.Project.SaveChanges = False

        main.mnuNew.PerformClick()
        Application.DoEvents()
        main.Hide()

        Assert.Equal(1, main.tabConfigurations.TabPages.Count)
        Assert.True(main.tabConfigurations.TabPages(0).Contains(main.tvManager))
    End Sub

    <Fact>
    Public Sub HelpManualsGoToTheDesktopOpener()
        ' A stand-in opener first on the PATH writes down each file or address it is handed.
        Dim folder = Path.Combine(Path.GetTempPath(), "opener-" & Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        Dim handed = Path.Combine(folder, "handed.txt")
        File.WriteAllText(Path.Combine(folder, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & handed & """" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & Path.Combine(folder, "xdg-open")).WaitForExit()
        Dim searchPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", folder & ":" & searchPath)
        Try
            Using main As New frmMain
                main.mnuManual.PerformClick()
                main.MnuManualSpanish.PerformClick()
                main.mnuHomepage.PerformClick()
            End Using
            Dim deadline = Date.Now.AddSeconds(10)
            While (Not File.Exists(handed) OrElse File.ReadAllLines(handed).Length < 3) AndAlso Date.Now < deadline
                Threading.Thread.Sleep(100)
            End While
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try

        Dim files = File.ReadAllLines(handed).ToList()
        Assert.Contains("http://homepage.example", files)
        files.Remove("http://homepage.example")
        Assert.Equal({"manual.pdf", "manual_spanish.pdf"}, files.Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.All(files, Sub(f) Assert.StartsWith("%PDF", File.ReadAllText(f)))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub LicenceWindowShowsTheMathsLibrariesNotices()
        Using licence As New FrmLicenseText
            licence.Show()
            Assert.Contains("UMFPACK", licence.TxtLicense.Text)
            Assert.Contains("BSD 3-clause", licence.TxtLicense.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheYearOfTheBuild()
        Dim built = File.GetLastWriteTime(GetType(frmAbout).Assembly.Location)
        Using about As New frmAbout
            about.Show()
            Assert.Contains(" " & built.Year & " ", about.Label1.Text)
        End Using
    End Sub

    ''' <summary>The main window shown with the default model, as the GUI start leaves it.</summary>
    Private Shared Function ShownMainWindow() As frmMain
        Global.Bridador.CommonCode.ResetProjectToDefault()
        Dim main = Global.Bridador.My.MyProject.Forms.frmMain
        Global.Bridador.CommonCode.MainWindow = main
        main.NewProject()
        main.Show()
        Application.DoEvents()
        Return main
    End Function

    Private Shared Function Walk(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Walk(c)))
    End Function

    ''' <summary>Edit → Copy image renders the view into the temp folder and copies it as an image.</summary>
    <Fact>
    Public Sub CopyImagePutsTheViewOnTheClipboard()
        Dim main = ShownMainWindow()
        Clipboard.Clear()
        main.mnuCopy.PerformClick()
        main.Hide()
        Assert.True(Clipboard.ContainsImage())
    End Sub

    ''' <summary>
    ''' File → Save as with the "ANSYS command file" entry writes the model's nodes and elements as
    ''' commands; the file dialog is filled and the unit message box answered by a timer.
    ''' </summary>
    <Fact>
    Public Sub SaveAsAnsysCommandFileWritesTheMesh()
        Dim main = ShownMainWindow()
        Global.Bridador.CommonCode.Project = New ProjectClass(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "cantilever.liml"), True, Nothing)
        Dim fileName = Path.Combine(Path.GetTempPath(), "ansys-" & Guid.NewGuid().ToString("N") & ".txt")
        Dim fill As New Timer With {.Interval = 200}
        AddHandler fill.Tick, Sub()
                                  For Each openForm In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot main).ToList()
                                      Dim combos = Walk(openForm).OfType(Of ComboBox)().ToList()
                                      If combos.Count < 2 Then
                                          openForm.Close()
                                      Else
                                          combos.First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDownList).SelectedIndex = 8
                                          combos.First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                          Walk(openForm).OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                                      End If
                                  Next
                              End Sub
        fill.Start()
        main.mnuSaveAs.PerformClick()
        Dim waited = Stopwatch.StartNew()
        While Not Global.Bridador.CommonCode.SlowThreadFinished.WaitOne(0) AndAlso waited.ElapsedMilliseconds < 30000
            Application.DoEvents()
        End While
        fill.Stop()
        main.Hide()

        Dim lines = File.ReadAllLines(fileName)
        Assert.Equal(20, lines.Count(Function(l) l.StartsWith("N,")))
        Assert.Equal(4, lines.Count(Function(l) l.StartsWith("EN,")))
    End Sub

    ''' <summary>
    ''' At the start, the autosave in the temp folder of a session that is still running (a second
    ''' Bridador.exe, which Mono names after the runtime) is not offered for recovery.
    ''' </summary>
    <Fact>
    Public Sub AutosaveOfARunningSessionIsNotOffered()
        Dim parent = Path.Combine(Path.GetTempPath(), "BridadorTemp" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(parent)
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Bridador.exe") & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("TEMP") = parent
        Dim commonCode = GetType(ProjectClass).Assembly.GetType("Bridador.CommonCode")
        Dim parentField = commonCode.GetField("TempFolderParent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim ownParent = parentField.GetValue(Nothing)
        Dim offered As New List(Of String)
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each recovery In Application.OpenForms.OfType(Of frmAutoSaveRecovery)().Where(Function(f) f.Visible).ToList()
                                        offered.Add(recovery.TxtFileList.Text)
                                        recovery.Close()
                                    Next
                                End Sub
        Using other = Process.Start(start)
            Try
                Dim waited = Stopwatch.StartNew()
                While Directory.GetDirectories(parent).Length = 0 AndAlso waited.ElapsedMilliseconds < 30000
                    Threading.Thread.Sleep(100)
                End While
                File.WriteAllText(Path.Combine(Directory.GetDirectories(parent)(0), "model" & Global.Bridador.CommonCode.AutoSaveExtension), "<liml version=""37"" />")
                parentField.SetValue(Nothing, parent)
                closer.Start()
                commonCode.GetMethod("CheckForAutosaves", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
            Finally
                closer.Stop()
                parentField.SetValue(Nothing, ownParent)
                other.Kill()
            End Try
        End Using
        Directory.Delete(parent, True)
        Assert.Empty(offered)
    End Sub

    ''' <summary>
    ''' The main window's start, then Create → Curve generator: the dialog opens without an error
    ''' and Apply makes four line elements along x = p, y = 2p.
    ''' </summary>
    <Fact>
    Public Sub CurveGeneratorMakesACurveFromAnEquation()
        Dim errors As New List(Of Exception)
        Dim recordError As Threading.ThreadExceptionEventHandler = Sub(sender, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, recordError
        Try
            Dim main = ShownMainWindow()
            Dim model = Global.Bridador.CommonCode.Project.ModelerModel
            Dim before = model.AllRealElementIds.Count
            main.mnuCurveGenerator.PerformClick()
            Application.DoEvents()
            Dim curve = Global.Bridador.My.MyProject.Forms.frmEquationCurve
            curve.txtXeqn.Text = "p"
            curve.txtYeqn.Text = "2*p"
            curve.txtZeqn.Text = "0"
            curve.txtPmin.Text = "0"
            curve.txtPmax.Text = "1"
            curve.txtNumElem.Text = "4"
            curve.cmdApply.PerformClick()
            curve.Close()
            main.Hide()

            Assert.Empty(errors)
            Assert.Equal(before + 4, model.AllRealElementIds.Count)
            ' Later tests start from a main window that has not been loaded yet.
            Global.Bridador.My.MyProject.Forms.frmMain = Nothing
        Finally
            RemoveHandler Application.ThreadException, recordError
        End Try
    End Sub

    ''' <summary>
    ''' A node's values against time, as the solution view adds them, are drawn as one curve.
    ''' </summary>
    <Fact>
    Public Sub TimeGraphDrawsANodeCurve()
        Dim main = ShownMainWindow()
        main.Hide()
        Dim points As New ZedGraph.PointPairList From {{0, 0}, {0.001, -0.2}, {0.002, -0.5}}
        Global.Bridador.CommonCode.WindowView.AddTimeGraphCurve(Me, Nothing, New UnitClass(QuantityType.First), "displacement Z node 5", points)

        Assert.Equal(1, main.graphTime.GraphPane.CurveList.Count)
        Assert.Equal(3, main.graphTime.GraphPane.CurveList(0).Points.Count)
        ' Later tests start from a main window that has not been loaded yet.
        Global.Bridador.My.MyProject.Forms.frmMain = Nothing
    End Sub

    ''' <summary>
    ''' File → Open of a Python script asks to run it, and Yes runs it: the script writes the
    ''' model's node count.
    ''' </summary>
    <Fact>
    Public Sub FileOpenOfAScriptRunsIt()
        Global.Bridador.CommonCode.ResetProjectToDefault()
        Global.Bridador.CommonCode.Project.ModelerModel.AddNode(0, 0, 0)
        Dim directory As String = Path.Combine(Path.GetTempPath(), "bridador_open_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(directory)
        Dim script As String = Path.Combine(directory, "count.py")
        Dim output As String = Path.Combine(directory, "count.txt")
        File.WriteAllText(script, "f = open(r'" & output & "', 'w')" & vbLf & "f.write(str(len(mw.all_nodes())))" & vbLf & "f.close()" & vbLf)
        Dim asked As New List(Of String)
        Using main As New frmMain
            ' Types the script's name into the Open dialog, answers Yes to the question and closes
            ' any other message.
            Dim answer As New Timer With {.Interval = 200}
            AddHandler answer.Tick, Sub()
                                        For Each openForm In Application.OpenForms.Cast(Of Form)().ToList()
                                            If openForm Is main Then Continue For
                                            Dim controls = Walk(openForm).ToList()
                                            Dim yes = controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                                            If yes IsNot Nothing Then
                                                asked.Add(openForm.Text)
                                                yes.PerformClick()
                                            ElseIf openForm.Text = "Open" Then
                                                controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = script
                                                controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                                            ElseIf openForm.Modal Then
                                                openForm.Close()
                                            End If
                                        Next
                                    End Sub
            answer.Start()
            main.mnuOpen.PerformClick()
            answer.Stop()
        End Using

        Assert.Equal(1, asked.Count)
        Assert.Equal(CStr(Global.Bridador.CommonCode.Project.ModelerModel.NumNodes), File.ReadAllText(output))
        IO.Directory.Delete(directory, True)
    End Sub

    <Fact>
    Public Sub SolvedFileOpensWithItsSolutionBranch()
        ' As File > Open does: the project is read, then the main window rebuilds its outline tree.
        Dim main = Global.Bridador.My.MyProject.Forms.frmMain
        Global.Bridador.CommonCode.Project.OpenProjectFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "cantilever_solved.liml"), True)
        Global.Bridador.CommonCode.Project.SaveChanges = False

        Dim solution = main.tvManager.Nodes.Cast(Of TreeNode)().Last()
        Assert.Equal("Solution", solution.Text)
        Assert.Contains("displacement", solution.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
    End Sub
End Class
