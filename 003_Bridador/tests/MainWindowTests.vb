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
