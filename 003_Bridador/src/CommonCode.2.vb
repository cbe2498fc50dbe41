''' <summary>
''' Starts the application, shuts it down, and holds the state and helpers the rest of the program
''' shares. Main calls Init first, which loads the settings, switches the thread to the invariant
''' culture, creates a per-process temp folder and sets up the default units, an empty project, the
''' view and the UI state. Main then either runs a console command over the files named by its first
''' argument or starts the GUI, after removing stale temp folders and offering any leftover
''' autosaves. Each temp folder name holds a random number and the process id, so a later run can
''' tell whether the folder's owner is still alive. Module-level state is shared by the helpers
''' below: the current Project (its setter disposes the previous one), MainWindow, the device, the
''' graphics size and the file-read error list. Init must run before anything that uses TempFolder,
''' Randomizer, DefaultUnitSystem or Project.
''' </summary>
Module CommonCode
    Public Const NoValue As Single = 1.063382386E+37
    Public Const SupportEmail As String = "support@fea-vendor.example"
    ''' <summary>
    ''' Evaluated once, when the module is first used: 6 * 30 = 180 days after the date that
    ''' BuildDate derives from the assembly version.
    ''' </summary>
    Public ReadOnly BetaExpiryDate As Date = BuildDate.AddDays(6 * 30)
    Private _Project As ProjectClass
    Private DefaultUnits As UnitSystem
    Public WindowView As ViewPort
    Public UIState As UIStateClass
    ''' <summary>
    ''' Fixed X, Y, Z order for loops that run over every axis; AxisName maps each of these values
    ''' to its letter.
    ''' </summary>
    Public ReadOnly AllAxes() As AxisType = New AxisType() {AxisType.X, AxisType.Y, AxisType.Z}
    Public TimeProfilingEnabled As Boolean = False
    Public HasAcousticDisplacement As Boolean = False
    Public HasRBE3SurfaceRotDofs As Boolean = False
    Public ExtraPlateMeshes As Boolean = False
    Public Galnelin As Boolean = False
    Public LabsEnabled As Boolean
    ''' <summary>
    ''' Init writes this into the settings on every start, and the debug log header records it
    ''' together with Beta.
    ''' </summary>
    Public Const Version_Major As Integer = 37
    Public Const Beta As Integer = 0
    ''' <summary>
    ''' Custom pattern; ".FF" writes up to two digits of fractional seconds and drops trailing
    ''' zeros.
    ''' </summary>
    Public Const TIMEFORMAT As String = "yyyy-MM-ddTHH:mm:ss.FF"

    Public SlimDXDevice As SlimDX.Direct3D9.Device
    Public GraphicsWindow As IntPtr
    ' The default instance frmMain is one per thread; other threads reach the running main window
    ' through this, set where Sub Main makes it.
    Public MainWindow As frmMain
    ''' <summary>
    ''' Backing fields for GraphicsWidth and GraphicsHeight; only SetGraphicsSize changes them.
    ''' </summary>
    Private _GraphicsWidth, _GraphicsHeight As Integer

    ''' <summary>
    ''' FileReadError shows message boxes while the error list holds at most this many entries, so
    ''' up to six distinct messages are shown before the suppression notice.
    ''' </summary>
    Const MaxFileReadErrors As Integer = 5
    Public Const SuppressedLiml As String = "suppressed"
    ''' <summary>
    ''' Stefan–Boltzmann constant in W/(m²·K⁴), written as 5.670373 × 10⁻⁸.
    ''' </summary>
    Public Const StefanBoltzmannSI As Double = 5.670373 * 0.00000001
    ''' <summary>
    ''' Vacuum permittivity in F/m.
    ''' </summary>
    Public Const PermittivityOfFreeSpaceSI As Double = 0.000000000008854187817620389
    Public Const FixedEdgeDetectionAngle As Double = 20.0
    Public Const InvisibleModelEdgeThickness As Double = 0.5
    ''' <summary>
    ''' The culture the thread had before Init switched it to the invariant culture, kept so code
    ''' can still reach the user's own formats.
    ''' </summary>
    Public UserCulture As System.Globalization.CultureInfo
    Public Const NetGenPath As String = "\ngmesh\ngmesh.exe"
    Public Const NetGen6Path As String = "\ngmesh6\ngmesh.exe"
    Public Const Electrostatic2DRemovedMessage As String = "Electrostatics are no longer available with Static 2D. Please change the analysis type to Static 3D, convert the 2D elements to solids using Mesh tools -> Extrude and re-apply boundary conditions."
    Public GraphicsTimer As TimeProfiler
    Public EventTimer As TimeProfiler
    ''' <summary>
    ''' Win32 call. Main passes -1, which attaches to the console of the parent process, so
    ''' console-mode output reaches the shell that started the program.
    ''' </summary>
    Private Declare Function AttachConsole Lib "kernel32.dll" (ByVal dwProcessId As Int32) As Boolean
    ''' <summary>
    ''' Folder that holds every run's temp folder. It is the TemporaryFolder setting when that is
    ''' set, otherwise the TEMP environment variable. Init fills it in, and the cleanup and autosave
    ''' scans also look here.
    ''' </summary>
    Dim TempFolderParent As String
    ''' <summary>
    ''' Prefix shared by BuildTemporaryPath and ProcessIdFromTempDirectory. DeleteTemporaryDirectory
    ''' tests for the same text as a literal, so changing only this value would make deletions of
    ''' new folders throw.
    ''' </summary>
    Dim TempFolderBaseName As String = "Bridador"
    Public TempFolder As String
    ''' <summary>
    ''' Compared case-insensitively against file names in the temp folders. Cleanup keeps any folder
    ''' that holds such a file, and CheckForAutosaves offers the file for recovery.
    ''' </summary>
    Public AutoSaveExtension As String = ".autosave.liml"
    ''' <summary>
    ''' General formats with at most 4 and 7 significant digits; for example 3.14159265 prints as
    ''' 3.142 and as 3.141593.
    ''' </summary>
    Public CompactNumberFormat As String = "G4"
    Public MediumNumberFormat As String = "G7"

    ''' <summary>
    ''' Returns True only when the slow thread was still busy after a 1 ms check; in that case the
    ''' message is shown once before the blocking wait. Either way it returns only once
    ''' SlowThreadFinished is signalled. The event starts signalled, so when nothing is running it
    ''' returns False at once.
    ''' </summary>
    Public Function WaitForSlowThread(ByVal ShowMessage As DelegateStringSub) As Boolean
        Dim returnvalue As Boolean = False
        If Not SlowThreadFinished.WaitOne(1) Then
            ShowMessage("Waiting for another operation to complete")
            returnvalue = True
        End If
        SlowThreadFinished.WaitOne()
        Return returnvalue
    End Function

    ''' <summary>
    ''' Runs in one of two modes. With two or more arguments it runs a console command (solve,
    ''' clearsolutions, testcases or script) over the files named by the first argument and never
    ''' shows the main form. With zero or one argument it starts the GUI. Both paths end in the same
    ''' shutdown: debug log, D3D objects, the interface singleton, the project, then the temp
    ''' folder. The custom handler shows any exception that reaches the outer Try. If Init returns
    ''' False, the run ends before any of this.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        Dim ce As New CustomExceptionHandler
        Try
            If Not Init() Then Return
            ' Arguments after the program name: args(0) is a file spec, args(1) a command and
            ' args(2) a script name for the script command.
            Dim args As New List(Of String)(My.Application.CommandLineArgs)
            Dim fileNameList As New List(Of String)

            'Have to support star rather than just existing in order to catch the case where a star is in the passed in filename
            If args.Count >= 1 Then
                ' Wildcards are matched only in the top level of the current directory. A spec
                ' with no matches leaves the list empty, so the console commands then process no
                ' files.
                Dim fileSpec As String = Trim(args(0))
                If fileSpec.Contains("*") Or fileSpec.Contains("?") Then
                    Dim di As New System.IO.DirectoryInfo(".")
                    Dim fis() As System.IO.FileInfo = di.GetFiles(fileSpec)
                    For Each fi As System.IO.FileInfo In fis
                        fileNameList.Add(fi.FullName)
                    Next
                Else
                    ' A path without wildcards is made absolute without checking that the file
                    ' exists; a missing file fails later, in OpenAFile.
                    fileNameList.Add(System.IO.Path.GetFullPath(fileSpec))
                End If
            End If

            If args.Count >= 2 Then
                'Reattach console for display
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then AttachConsole(-1)
                Console.Out.WriteLine("")
                ' The main window stays hidden, but UIState.ShowForm runs the solver window on its
                ' thread through its handle, so the handle is made here.
                Dim mainWindowHandle As IntPtr = frmMain.Handle
                MainWindow = frmMain
                Dim command As String = Trim(args(1)).ToLower
                ' The command was lower-cased, so "Solve" and "SOLVE" both work. An unknown
                ' command does nothing and only "Finished" is printed.
                If command = "solve" Then 'Opens models and solves them
                    For Each fileName As String In fileNameList
                        ' Keeps FileReadError from showing message boxes during the batch run;
                        ' errors are still recorded.
                        AutoCloseSolver = True
                        Console.Out.Write(System.IO.Path.GetFileName(fileName) & " ...")
                        ' OpenAFile in test mode returns Nothing on failure and shows no dialog.
                        ' The If then substitutes an empty project, so the solve still runs and "
                        ' done" is printed. Files are read in SI units, and the Project setter
                        ' disposes the previous file's project.
                        Project = If(OpenAFile(fileName, False, True, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), True, True), New ProjectClass)
                        frmMain.SolveAllConfigurations(True)
                        Console.Out.WriteLine(" done")
                    Next
                ElseIf command = "clearsolutions" Then
                    For Each fileName As String In fileNameList
                        Console.Out.Write("Clearing solutions")
                        Console.Out.Write(System.IO.Path.GetFileName(fileName) & " ...")
                        Try
                            ' Errors are caught per file, so one unreadable file does not stop the
                            ' rest of the list.
                            ProjectClass.ClearSolutions(fileName)
                            Console.Out.WriteLine(" done")
                        Catch ex As Exception
                            Console.Out.WriteLine(" ERROR: " & ex.Message)
                        End Try
                    Next
                ElseIf command = "testcases" Then
                    Dim tests As New Tests
                    ' Results go to A1Comparisons.txt in the current directory. The run's debug
                    ' log is copied next to it, overwriting any earlier copy, because the temp
                    ' folder is deleted at exit.
                    System.IO.File.WriteAllText("A1Comparisons.txt", tests.Run(My.Computer.FileSystem.CurrentDirectory))
                    My.Computer.FileSystem.CopyFile(TempFolder & "debuglog.txt", "debuglog.txt", True)
                ElseIf command = "script" Then
                    If args.Count >= 3 Then
                        Dim script As String = Trim(args(2))
                        For Each fileName As String In fileNameList
                            Console.Out.Write(System.IO.Path.GetFileName(fileName) & " ...")
                            Project = If(OpenAFile(fileName, False, True, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True), True, True), New ProjectClass)
                            ' The same script runs on each opened file in turn.
                            frmMain.RunScript(script, Nothing)
                            Console.Out.WriteLine(" done")
                        Next
                    Else
                        Console.Out.WriteLine("No script file name specified.")
                    End If
                End If
                Console.Out.WriteLine("Finished")
            Else
                ' Only the GUI path installs the UI-thread exception handler; console mode relies
                ' on the outer Catch.
                AddHandler Application.ThreadException, AddressOf ce.ExceptionHandler
                ' Cleanup runs first and keeps any folder that holds an autosave, so the check
                ' that follows still finds every orphaned autosave. Here each folder of a dead
                ' process that holds no autosave is removed.
                CleanUpOldTempFolders()
                CheckForAutosaves()
                Dim ProjectInfo As ProjectClass = Nothing
                ' In GUI mode only the first file of a wildcard match is opened. A wildcard that
                ' matches no file starts with the default model, as a failed open does.
                If args.Count = 1 AndAlso fileNameList.Count > 0 Then
                    ' The dialogs of the file's opening run on the main window's thread through its
                    ' handle, so the handle is made here.
                    Dim mainWindowHandle As IntPtr = frmMain.Handle
                    ' Opened with updateRecentFiles True and silent False. A failure shows an
                    ' error dialog and returns Nothing, which falls through to the default model
                    ' below.
                    ProjectInfo = OpenAFile(fileNameList(0), True, False)
                End If
                If ProjectInfo IsNot Nothing Then
                    Project = ProjectInfo
                Else
                    ' Loads the default startup model if one is set. If that fails, the empty
                    ' project made by Init stays.
                    ResetProjectToDefault()
                End If
                MainWindow = frmMain
                frmMain.NewProject()
                ' Blocks until the main form closes; execution then continues to the shutdown
                ' steps below.
                Application.Run(frmMain)
            End If

            DebugLog.GetInstance.AppendLine("Application exit", DebugLog.LogLevel.Info)
            ' Must come before Project.Dispose, because DisposeD3DObjects walks the project's
            ' models and configurations.
            DisposeD3DObjects()
            RenvonixInterface.GetInstance().Dispose()
            Project.Dispose()
            'Delete temp files
            Try
                ' DeleteTemporaryDirectory throws only for paths that lack "Bridador" or "_". That
                ' error, and any other, is ignored here so that exit continues.
                DeleteTemporaryDirectory(TempFolder)
            Catch ex As Exception
                'DoNothing
            End Try

        Catch ex As Exception
            ce.ShowErrorDialog(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the folder name does not start with the base name or the path has no
    ''' underscore; callers read that as "not a temp folder of this program". The trailing separator
    ''' is trimmed first so that GetFileName returns the folder name instead of an empty string.
    ''' </summary>
    Private Function ProcessIdFromTempDirectory(ByVal TempDirectoryName As String) As Integer?
        TempDirectoryName = TempDirectoryName.TrimEnd("\"c, "/"c)
        If Not System.IO.Path.GetFileName(TempDirectoryName).StartsWith(TempFolderBaseName) Then Return Nothing
        Try
            ' For "...\Bridador123456789_4242" this yields 4242. Text that doesn't parse to a
            ' positive number gives 0, not Nothing, so the folder is still checked.
            Dim IdStart As Integer = TempDirectoryName.LastIndexOf("_")
            If IdStart >= 0 Then
                Dim ProcessId As Integer = CommonUtilities.ValInt(TempDirectoryName.Substring(IdStart + 1))
                Return If(ProcessId > 0, ProcessId, 0)
            End If
        Catch ex As Exception
            'Ignore
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes temp folders left by runs whose process no longer exists, but keeps any that hold an
    ''' autosave so CheckForAutosaves can offer it. A parent folder that cannot be read is treated
    ''' as empty. The current run's own folder survives because its pid is running.
    ''' </summary>
    Private Sub CleanUpOldTempFolders()
        Dim TempSubfolders() As String
        Try
            TempSubfolders = System.IO.Directory.GetDirectories(TempFolderParent)
        Catch ex As Exception
            TempSubfolders = {}
        End Try
        For Each Dir As String In TempSubfolders
            Dim pid As Integer? = ProcessIdFromTempDirectory(Dir)
            If pid IsNot Nothing Then
                Dim running As Boolean = False
                Try
                    ' Only an ArgumentException counts as "not running". Any other error leaves
                    ' running True, so the folder is kept. A pid reused by some other program also
                    ' keeps the folder.
                    Process.GetProcessById(pid.Value)
                    running = True
                Catch pex As ArgumentException
                    'Occurs if no process with the id is running
                Catch ex As Exception
                    'Ignore all other errors
                    running = True
                End Try
                If Not running Then
                    Dim containsAutosave As Boolean = False
                    ' GetFiles lists only the folder's top level, so an autosave inside a
                    ' subfolder does not protect the folder.
                    For Each File As String In System.IO.Directory.GetFiles(Dir)
                        If File.ToUpper.EndsWith(AutoSaveExtension.ToUpper) Then containsAutosave = True
                    Next
                    If Not containsAutosave Then
                        DeleteTemporaryDirectory(Dir)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes the whole tree. The path test acts as a guard: a path that lacks "Bridador" or "_"
    ''' throws the coded exception instead of being deleted. Failures of the delete itself, such as
    ''' files still in use, are swallowed.
    ''' </summary>
    Private Sub DeleteTemporaryDirectory(ByVal fullDirectoryName As String)
        If fullDirectoryName.Contains("Bridador") And fullDirectoryName.Contains("_") Then
            Try
                My.Computer.FileSystem.DeleteDirectory(fullDirectoryName, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch
                'Ignore exception and go on
            End Try
        Else
            Throw New Exception("E268962")
        End If
    End Sub

    ''' <summary>
    ''' Collects autosave files from temp folders whose process is not a running instance, then asks
    ''' through frmAutoSaveRecovery what to do with them. Each file's last-write time is kept in the
    ''' parallel AutosaveDate list at the same index, as sortable "yyyy-MM-ddTHH:mm:ss" text.
    ''' </summary>
    Private Sub CheckForAutosaves()
        Dim TempSubfolders() As String
        Try
            TempSubfolders = System.IO.Directory.GetDirectories(TempFolderParent)
        Catch ex As Exception
            TempSubfolders = {}
        End Try
        Dim AutosaveFiles As New List(Of String)
        Dim AutosaveDate As New List(Of String)
        For Each Dir As String In TempSubfolders
            Dim pid As Integer? = ProcessIdFromTempDirectory(Dir)
            If pid IsNot Nothing Then
                Dim RunningBridador As Boolean = False
                Try
                    ' Unlike CleanUpOldTempFolders, a pid reused by some other program does not
                    ' count as running here, so its autosaves are still offered. Under Mono another
                    ' session's process bears the runtime's name, so there those names count too.
                    Dim ProcessName As String = Process.GetProcessById(pid.Value).ProcessName.ToLower
                    If ProcessName = "bridador" OrElse (Type.GetType("Mono.Runtime") IsNot Nothing AndAlso {"mono", "mono-sgen"}.Contains(ProcessName)) Then
                        RunningBridador = True
                    End If
                Catch pex As ArgumentException
                    'Occurs if no process with the id is running
                Catch iex As InvalidOperationException
                    'Occurs if the process has exited by the time its name is read
                End Try
                If Not RunningBridador Then
                    For Each File As String In System.IO.Directory.GetFiles(Dir)
                        If File.ToUpper.EndsWith(AutoSaveExtension.ToUpper) Then
                            AutosaveFiles.Add(File)
                            AutosaveDate.Add(System.IO.File.GetLastWriteTime(File).ToString("s"))
                        End If
                    Next
                End If
            End If
        Next
        If AutosaveFiles.Count > 0 Then
            ' The count picks between the singular and the plural phrase passed to NThings.
            frmAutoSaveRecovery.LblExplanation.Text = CommonUtilities.NThings(AutosaveFiles.Count, "autosaved file remains", "autosaved files remain") & " from improper shutdown of Bridador:"
            For i As Integer = 0 To AutosaveFiles.Count - 1
                Dim ASDate As String = AutosaveDate(i)
                Dim ASFname As String = System.IO.Path.GetFileName(AutosaveFiles(i))
                Dim ASDir As String = System.IO.Path.GetDirectoryName(AutosaveFiles(i))
                ' Lines are appended to whatever the form's text box already holds: one
                ' tab-separated line of date, name and folder per file.
                frmAutoSaveRecovery.TxtFileList.Text += ASDate & vbTab & ASFname & vbTab & ASDir & vbCrLf
            Next
            Dim result As DialogResult = frmAutoSaveRecovery.ShowDialog()
            ' Cancel leaves the files for the next start. Yes opens one Explorer window per file
            ' (two autosaves in one folder open it twice) and keeps the files. No deletes the
            ' files but not their folders; the next start's cleanup removes those folders, since
            ' they no longer hold autosaves. Any other result does nothing.
            Select Case result
                Case DialogResult.Cancel
                    Return
                Case DialogResult.Yes
                    For Each AS_FileName As String In AutosaveFiles
                        Process.Start("explorer.exe", System.IO.Path.GetDirectoryName(AS_FileName))
                    Next
                    Return
                Case DialogResult.No
                    For Each AS_FileName As String In AutosaveFiles
                        My.Computer.FileSystem.DeleteFile(AS_FileName)
                    Next
                    Return
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Write-only. The caches are invalidated when geometry mode is active or when the
    ''' post-processing flag actually changes, so setting the same value outside geometry mode
    ''' invalidates nothing. Requires _Project to be set, which Init does.
    ''' </summary>
    Public WriteOnly Property PostProActive() As Boolean
        Set(ActiveVal As Boolean)
            If _Project.GeometryActive Or _Project.PostProActive <> ActiveVal Then
                frmMain.RemoveTextBoxOverlay()
                SlimDXCommon.InvalidateContourPlotTextures()
                SlimDXCommon.InvalidateMeshGeometry()
            End If
            _Project.PostProActive = ActiveVal
        End Set
    End Property

    ''' <summary>
    ''' Assigning disposes the project held before and invalidates the contour-texture and
    ''' mesh-geometry caches, so the old project must not be used afterwards. The first assignment,
    ''' in Init, finds Nothing and disposes nothing.
    ''' </summary>
    Public Property Project As ProjectClass
        Get
            Return _Project
        End Get
        Set(value As ProjectClass)
            If _Project IsNot Nothing Then
                _Project.Dispose()
                SlimDXCommon.InvalidateContourPlotTextures()
                SlimDXCommon.InvalidateMeshGeometry()
            End If
            _Project = value
        End Set
    End Property

    ''' <summary>
    ''' Created and loaded from the settings in Init; Nothing until Init has run.
    ''' </summary>
    Public ReadOnly Property DefaultUnitSystem As UnitSystem
        Get
            Return DefaultUnits
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when the settings file cannot be read, and Main then ends at once; any
    ''' other failure propagates to Main's handler. The order of steps matters: Randomizer is seeded
    ''' before BuildTemporaryPath uses it, TempFolder exists before the debug log file is placed
    ''' inside it, and DefaultUnits is created before the first ProjectClass.
    ''' </summary>
    Public Function Init() As Boolean
        Application.EnableVisualStyles()
        UserCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' From here on, number and date formatting and parsing on this thread use the invariant
        ' culture, whatever the user's regional settings.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Dim seedBytes(4) As Byte
        ' Cryptographic bytes seed Randomizer, replacing the instance made by the field
        ' initializer. BitConverter reads the first four bytes as the seed.
        Security.Cryptography.RandomNumberGenerator.Create().GetBytes(seedBytes)
        Dim seed As Integer = BitConverter.ToInt32(seedBytes, 0)
        Randomizer = New Random(seed)
        Try
            ' Reading any setting forces the user settings file to load. A corrupt file therefore
            ' shows up here as a ConfigurationException whose inner exception names the file.
            Dim windowSize = My.Settings.WindowSize
        Catch ex As System.Configuration.ConfigurationException
            Dim settingsFile As String = DirectCast(ex.InnerException, System.Configuration.ConfigurationException).Filename
            ' The file is deleted only on Yes and only if its path contains "Bridador".
            If MsgBox("Error reading settings file " & settingsFile & vbCrLf & "Reset to defaults? This will clear all options such as color preferences and the product key if it's activated. Restart Bridador afterwards.", MsgBoxStyle.YesNoCancel, "Bridador") = MsgBoxResult.Yes AndAlso settingsFile.Contains("Bridador") Then
                My.Computer.FileSystem.DeleteFile(settingsFile)
            End If
            Return False
        End Try
        ' Upgrade copies values from the previous version's settings; clearing CallUpgrade
        ' afterwards stops it from running again. If the solver path is empty after the upgrade,
        ' it is put back to its declared default.
        If My.Settings.CallUpgrade Then
            My.Settings.VersionMajor = 0
            My.Settings.Upgrade()
            If String.IsNullOrEmpty(My.Settings.NastranSolverPath) Then
                My.Settings.NastranSolverPath = CStr(My.Settings.Properties("NastranSolverPath").DefaultValue)
            End If
            My.Settings.CallUpgrade = False
        End If
        My.Settings.VersionMajor = Version_Major
        ' A custom folder from the settings takes precedence; otherwise the TEMP environment
        ' variable is used.
        If Not String.IsNullOrEmpty(My.Settings.TemporaryFolder) Then
            TempFolderParent = My.Settings.TemporaryFolder
        Else
            TempFolderParent = Environment.GetEnvironmentVariable("TEMP")
        End If
        TempFolder = BuildTemporaryPath(TempFolderParent)
        Try
            My.Computer.FileSystem.CreateDirectory(TempFolder)
        Catch ex As Exception
            ' If the fallback folder cannot be created either, the exception leaves Init and
            ' Main's handler reports it. TempFolderParent is switched too, so the cleanup and
            ' autosave scans look in the fallback parent.
            MsgBox("Cannot create temporary files in " & TempFolder & ". The default temporary folder will be used instead.")
            TempFolderParent = Environment.GetEnvironmentVariable("TEMP")
            TempFolder = BuildTemporaryPath(TempFolderParent)
            My.Computer.FileSystem.CreateDirectory(TempFolder)
        End Try
        LabsEnabled = My.Settings.Labs
        ' The log lives in the run's own temp folder, so it is deleted with that folder at a
        ' normal exit; the testcases command copies it out first.
        DebugLog.GetInstance.SetFilename(TempFolder & "debuglog.txt")
        DebugLog.GetInstance.AppendLine("Application start", DebugLog.LogLevel.Info)
        DebugLog.GetInstance.AppendLine("Bridador v" & Version_Major & " β" & Beta, DebugLog.LogLevel.Info)
        DebugLog.GetInstance.AppendLine("Temporary directory " & TempFolder, DebugLog.LogLevel.Info)
        DefaultUnits = New UnitSystem
        DefaultUnits.LoadFromSettings()
        ' This is the first assignment, so the setter finds no previous project to dispose.
        Project = New ProjectClass
        WindowView = New ViewPort
        UIState = New UIStateClass
        Return True
    End Function

    Private Function BuildTemporaryPath(parentFolder As String) As String
        ' Appends the host's separator if it is missing; for example "C:\Temp" becomes "C:\Temp\".
        If Not parentFolder.EndsWith(System.IO.Path.DirectorySeparatorChar) Then parentFolder &= System.IO.Path.DirectorySeparatorChar
        Dim processId As Integer = Process.GetCurrentProcess().Id
        ' Gives "<parent>\Bridador<0..999999999>_<pid>\", for example
        ' "C:\Temp\Bridador123456789_4242\". ProcessIdFromTempDirectory reads the pid back from
        ' the text after the last underscore. The trailing separator (the host's) lets callers
        ' append file names directly.
        Return parentFolder & TempFolderBaseName & Randomizer.Next(1000000000) & "_" & processId & System.IO.Path.DirectorySeparatorChar
    End Function

    Public Const ManagerCommentStart As String = "<"
    Public Const ManagerCommentEnd As String = ">"
    Public Const CurrentSelectionColor As Integer = &HFF0000FF
    Public Const BackOfCurrentSelectionColor As Integer = &HFF333366
    Public Const GeometryLineColor As Integer = &HFFFF5588
    Public Const HighlightColor As Integer = &HFFFFAA00
    Public PointPickRadius As Single = 13.0F
    ''' <summary>
    ''' Init replaces this with a cryptographically seeded instance; BuildTemporaryPath draws the
    ''' folder number from it.
    ''' </summary>
    Public Randomizer As Random = New Random
    Public SolverRunningColor As System.Drawing.Color = System.Drawing.Color.Cyan
    Public SolverFailColor As System.Drawing.Color = System.Drawing.Color.Red
    Public SolverSucceedColor As System.Drawing.Color = System.Drawing.Color.Lime
    ''' <summary>
    ''' True during console solve runs. FileReadError then records errors without showing any
    ''' message box.
    ''' </summary>
    Public AutoCloseSolver As Boolean

    ''' <summary>
    ''' Starts signalled, meaning no slow operation is running; WaitForSlowThread blocks for as long
    ''' as the event is reset.
    ''' </summary>
    Public SlowThreadFinished As New Threading.ManualResetEvent(True)
    Public NastranOptions As New NastranWriter.ExportOptions
    Public StepOneItemPerPart As Boolean = True
    Public Allow2DBeamAndTruss As Boolean = True
    ''' <summary>
    ''' Distinct messages from the current file read. FileReadError fills the list and
    ''' FileReadErrorReset empties it.
    ''' </summary>
    Public FileReadErrors As New List(Of String)

    ''' <summary>
    ''' Throws the coded exception for any value other than X, Y and Z.
    ''' </summary>
    Public Function AxisName(axisId As AxisType) As String
        Select Case axisId
            Case AxisType.X : Return "X"
            Case AxisType.Y : Return "Y"
            Case AxisType.Z : Return "Z"
            Case Else : Throw New Exception("E114343")
        End Select
    End Function

    ''' <summary>
    ''' Maps each point-load degree of freedom to the field variable with the same meaning; any
    ''' other load type throws the coded exception.
    ''' </summary>
    Public Function FieldVariableFromDof(dof As PointLoad.PointLoadType) As FieldVariableType
        Select Case dof
            Case PointLoad.PointLoadType.DisplX : Return FieldVariableType.DisplacementX
            Case PointLoad.PointLoadType.DisplY : Return FieldVariableType.DisplacementY
            Case PointLoad.PointLoadType.DisplZ : Return FieldVariableType.DisplacementZ
            Case PointLoad.PointLoadType.RotX : Return FieldVariableType.RotationX
            Case PointLoad.PointLoadType.RotY : Return FieldVariableType.RotationY
            Case PointLoad.PointLoadType.RotZ : Return FieldVariableType.RotationZ
            Case PointLoad.PointLoadType.VelX : Return FieldVariableType.VelocityX
            Case PointLoad.PointLoadType.VelY : Return FieldVariableType.VelocityY
            Case PointLoad.PointLoadType.VelZ : Return FieldVariableType.VelocityZ
            Case PointLoad.PointLoadType.AngularVelX : Return FieldVariableType.AngularVelocityX
            Case PointLoad.PointLoadType.AngularVelY : Return FieldVariableType.AngularVelocityY
            Case PointLoad.PointLoadType.AngularVelZ : Return FieldVariableType.AngularVelocityZ
            Case PointLoad.PointLoadType.AccX : Return FieldVariableType.AccelerationX
            Case PointLoad.PointLoadType.AccY : Return FieldVariableType.AccelerationY
            Case PointLoad.PointLoadType.AccZ : Return FieldVariableType.AccelerationZ
            Case PointLoad.PointLoadType.Pressure : Return FieldVariableType.Pressure
            Case PointLoad.PointLoadType.ElectricPotential : Return FieldVariableType.ElectricPotential
            Case PointLoad.PointLoadType.Temperature : Return FieldVariableType.Temperature
            Case Else : Throw New Exception("E121328")
        End Select
    End Function

    ''' <summary>
    ''' Intersects a ray with a triangle without a separate plane test. u and v are the barycentric
    ''' weights of vertex1 and vertex2; a hit needs both non-negative with a sum of at most 1.
    ''' distance is measured along the ray in multiples of rayDirection's length. Both sides of the
    ''' triangle count as hits, and a hit behind the origin gives a negative distance. Example:
    ''' triangle (0,0,0),(1,0,0),(0,1,0), origin (0.25,0.25,1), direction (0,0,-1) gives det 1, u
    ''' 0.25, v 0.25 and distance 1. The ByRef outputs may be partly written when False is returned.
    ''' </summary>
    Public Function RayTriangleIntersect(ByVal rayOrigin As SlimDX.Vector3, ByVal rayDirection As SlimDX.Vector3, ByVal vertex0 As SlimDX.Vector3, ByVal vertex1 As SlimDX.Vector3, ByVal vertex2 As SlimDX.Vector3, ByRef u As Single, ByRef v As Single, ByRef distance As Single) As Boolean
        Dim edge1 As SlimDX.Vector3 = vertex1 - vertex0
        Dim edge2 As SlimDX.Vector3 = vertex2 - vertex0
        Dim pvec As SlimDX.Vector3 = SlimDX.Vector3.Cross(rayDirection, edge2)
        Dim det As Single = SlimDX.Vector3.Dot(edge1, pvec)
        'Ignore triangles which are almost edge on.
        If Math.Abs(det) < (edge1.LengthSquared / 10000.0F) Then Return False 'Prevent divide by zero.
        Dim invDet As Single = 1.0F / det
        Dim tvec As SlimDX.Vector3 = rayOrigin - vertex0
        u = invDet * SlimDX.Vector3.Dot(tvec, pvec)
        ' u and v are each checked as soon as they are known, so a miss exits before the remaining
        ' cross and dot products.
        If u < 0.0F Then Return False
        Dim qvec As SlimDX.Vector3 = SlimDX.Vector3.Cross(tvec, edge1)
        v = invDet * SlimDX.Vector3.Dot(rayDirection, qvec)
        If v < 0.0F Then Return False Else If u + v > 1.0F Then Return False
        distance = invDet * SlimDX.Vector3.Dot(edge2, qvec)
        Return True
    End Function

    'Returns true if rayDir points along the normal.
    Public Function FrontFacingTriangle(point1 As SlimDX.Vector3, point2 As SlimDX.Vector3, point3 As SlimDX.Vector3, ByVal rayDirection As SlimDX.Vector3) As Boolean
        Dim Edge1, Edge2, Normal As SlimDX.Vector3
        Edge1 = SlimDX.Vector3.Subtract(point2, point1)
        Edge2 = SlimDX.Vector3.Subtract(point3, point1)
        Normal = SlimDX.Vector3.Cross(Edge1, Edge2)
        Return SlimDX.Vector3.Dot(Normal, rayDirection) > 0.0F
    End Function

    'Fields form is name, value, unit quantity. If the value is a LoadComponentEditorSimple, then it is reused.
    Public Function CustomInputBox(title As String, newPicture As System.Drawing.Image, ParamArray Fields() As Object) As Double()
        Dim frm As New frmCustomInputBox
        frm.Text = title
        ' Integer division drops trailing items that do not make a full triple. With no fields
        ' this is 0, and the arrays below are declared with upper bound -1, which makes them
        ' empty.
        Dim fieldCount As Integer = Fields.Length \ 3
        Dim returnValues(fieldCount - 1) As Double
        Dim fieldTexts(fieldCount - 1) As String
        Dim fieldDisplay(fieldCount - 1) As LoadComponentEditorSimple

        For i As Integer = 0 To fieldCount - 1
            fieldTexts(i) = CStr(Fields(i * 3 + 0))
            Dim FieldInit As Object = Fields(i * 3 + 1)
            If TypeOf FieldInit Is LoadComponentEditorSimple Then
                'Reusing a LoadComponentEditor preserves things like the left-right layout
                fieldDisplay(i) = CType(FieldInit, LoadComponentEditorSimple)
            ElseIf FieldInit Is Nothing Then
                fieldDisplay(i) = Nothing
            Else
                ' CDbl accepts numbers and numeric text. The editor's text is then written with
                ' the thread's culture, which is invariant after Init.
                Dim Value As Double = CDbl(FieldInit)
                Dim QuantityId As QuantityType = CType(Fields(i * 3 + 2), QuantityType)
                fieldDisplay(i) = New LoadComponentEditorSimple(DefaultUnitSystem(QuantityId), Value.ToString, "", False)
                fieldDisplay(i).DisplayStyle = LoadComponentEditorSimple.StyleType.ValueEditor
            End If
        Next
        frm.SetFieldNames(fieldTexts)
        frm.SetFields(newPicture, fieldDisplay)
        Select Case UIState.ShowForm(frm, True, Nothing)
            Case DialogResult.OK
                ' Each editor's NativeValueConstant goes to the result slot with the same index as
                ' its triple.
                For i As Integer = 0 To fieldCount - 1
                    returnValues(i) = fieldDisplay(i).NativeValueConstant
                Next
            Case DialogResult.Cancel
                returnValues = Nothing
        End Select
        Return returnValues
    End Function

    Public Sub FileReadErrorReset()
        'Empty the file read error list
        FileReadErrors.Clear()
    End Sub
    ''' <summary>
    ''' Each distinct message is recorded once; repeats are dropped silently. The count is read
    ''' before adding, so with MaxFileReadErrors at 5 the first six distinct messages are shown. The
    ''' seventh brings the "suppressed" notice in its place, and later ones are only recorded. With
    ''' AutoCloseSolver set, nothing is shown but recording continues.
    ''' </summary>
    Public Sub FileReadError(ByVal ErrorMessage As String)
        'If error hasn't occurred before....
        If Not FileReadErrors.Contains(ErrorMessage) Then
            'Let the user know...
            If Not AutoCloseSolver Then
                If FileReadErrors.Count <= MaxFileReadErrors Then
                    MsgBox(ErrorMessage, MsgBoxStyle.Exclamation)
                ElseIf FileReadErrors.Count = MaxFileReadErrors + 1 Then
                    MsgBox("Further errors/warnings suppressed", MsgBoxStyle.Information)
                End If
            End If
            'Keep a record in the list
            FileReadErrors.Add(ErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' The result is never assigned on failure, so the function returns Nothing after any
    ''' exception; in testMode the error dialog is skipped as well. The linking dialog appears only
    ''' when not silent, the name ends with one of the three extensions (in any case) and the
    ''' directory setting is empty. Opening continues whatever that dialog returns. The recent-files
    ''' list changes only after a successful open.
    ''' </summary>
    Public Function OpenAFile(fileName As String, updateRecentFiles As Boolean, silent As Boolean, Optional fileUnitSystem As UnitSystem = Nothing, Optional testMode As Boolean = False, Optional correctCollapsed As Boolean = True) As ProjectClass
        Try
            If Not silent AndAlso ((fileName.ToUpper.EndsWith(".AD_PRT") Or
                                   fileName.ToUpper.EndsWith(".AD_SMP") Or
                                   fileName.ToUpper.EndsWith(".AD_ASM")) And
                        String.IsNullOrEmpty(My.Settings.RenvonixDirectory)) Then
                Dim FrmRenvonix As New FrmLinkRenvonix
                FrmRenvonix.ShowDialog()
            End If
            OpenAFile = New ProjectClass(fileName, silent, fileUnitSystem, correctCollapsed)
            If updateRecentFiles Then UpdateFileMenu(fileName)
        Catch ex As Exception
            If Not testMode Then
                Dim Dialog As New FrmError
                Dialog.TxtMessage.Text = "Error opening file " & fileName & vbCrLf & vbCrLf & ex.Message
                ' The stack trace is added only for null-reference errors.
                If TypeOf ex Is NullReferenceException Then Dialog.TxtMessage.Text += vbCrLf & CommonUtilities.CleanStackTrace(ex.StackTrace)
                UIState.ShowForm(Dialog, True, Nothing)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Moves the name to the front of the recent-file list, first removing an exact earlier match
    ''' so the name appears only once. When the list grows past ten, the last entry is dropped. The
    ''' edits are made on the collection the settings property returns; nothing here assigns it back
    ''' or saves the settings.
    ''' </summary>
    Public Sub UpdateFileMenu(fileName As String)
        Dim Files As System.Collections.Specialized.StringCollection
        Files = My.Settings.RecentFiles
        Files.Remove(fileName) 'Make sure there are no duplicates
        Files.Insert(0, fileName)
        If Files.Count > 10 Then Files.RemoveAt(Files.Count - 1)
    End Sub

    ''' <summary>
    ''' Builds one triangle list of marker spheres, one for each visible node, face and element in
    ''' the selection, or returns Nothing when there is no selection. A first pass counts the
    ''' visible items so the vertex array has exactly the right size, and a second pass fills it.
    ''' Both passes must apply the same visibility tests, or the fill no longer matches the array's
    ''' size.
    ''' </summary>
    Public Function VertexBufferSpheres(ByRef Display As ViewSettings, ByRef Model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, namedSelection As INamedSelection) As VertexBufferWrapper
        If namedSelection Is Nothing Then
            Return Nothing
        Else
            'Initialize sphere
            Dim VectorCount As Integer
            Dim vector, vectorEnd As Integer
            ' Template array of 101 vertices. MakeSphere returns how many it filled, and only
            ' those are copied.
            Dim sphere(100) As SlimDXCommon.VertexPositionNormalColor2
            VectorCount = SlimDXCommon.MakeSphere(sphere, 0)
            vectorEnd = VectorCount - 1
            For vector = 0 To vectorEnd
                ' Each template vertex is scaled once here. Every copy below only adds an offset,
                ' so all markers share this size.
                Display.ScaleSymbolToScreen(sphere(vector).position, 8.0F)
                sphere(vector).color = &HFF00FF00
            Next

            'Count selected items
            Dim itemCount As Integer
            For Each selectedNode As Integer In Model.NamedSelections.NodesInSelection(Model, False, namedSelection)
                If Model.NodeVisible(selectedNode) Then itemCount += 1
            Next
            For Each selectedFace In namedSelection.FacesOrdered()
                If Model.Element(selectedFace.ElemID).Visible Then itemCount += 1
            Next
            For Each selectedElem As Integer In Model.NamedSelections.ElementsInSelection(Model, False, namedSelection)
                If Model.Element(selectedElem).Visible Then itemCount += 1
            Next

            'initialize
            Dim vertexCount As Integer = 0
            ' With no visible items, this declares an array with upper bound -1, which gives an
            ' empty buffer. Example: 3 visible nodes and a 60-vertex template give 180 vertices,
            ' indices 0 to 179.
            Dim DrawSphere(itemCount * VectorCount - 1) As SlimDXCommon.VertexPositionNormalColor2
            'nodes and elements in selection
            Dim posVector As SlimDX.Vector3
            'add nodes
            For Each selectedNode As Integer In Model.NamedSelections.NodesInSelection(Model, False, namedSelection)
                If Model.NodeVisible(selectedNode) Then
                    For vector = 0 To vectorEnd
                        DrawSphere(vertexCount) = sphere(vector)
                        DrawSphere(vertexCount).position += Model.NodeCoordinatesDisplay(selectedNode).ToVector3
                        vertexCount += 1
                    Next
                End If
            Next
            'add faces
            For Each selectedFace In namedSelection.FacesOrdered
                If Model.Element(selectedFace.ElemID).Visible Then
                    Dim Pose As ElementPose = Model.DisplayCache.Pose(selectedFace.ElemID)
                    ' Faces are marked at an approximate face centre and elements at an
                    ' approximate element centre, both using the element's display pose.
                    posVector = Model.Element(selectedFace.ElemID).FaceCenterApproxForDisplay(selectedFace.FaceID, Pose).ToVector3
                    For vector = 0 To vectorEnd
                        DrawSphere(vertexCount) = sphere(vector)
                        DrawSphere(vertexCount).position = SlimDX.Vector3.Add(DrawSphere(vertexCount).position, posVector)
                        vertexCount += 1
                    Next
                End If
            Next
            'add elements
            For Each selectedElem As Integer In Model.NamedSelections.ElementsInSelection(Model, False, namedSelection)
                If Model.Element(selectedElem).Visible Then
                    Dim Pose As ElementPose = Model.DisplayCache.Pose(selectedElem)
                    posVector = Model.Element(selectedElem).ElementCenterApproxForDisplay(Pose).ToVector3
                    For vector = 0 To vectorEnd
                        DrawSphere(vertexCount) = sphere(vector)
                        DrawSphere(vertexCount).position = SlimDX.Vector3.Add(DrawSphere(vertexCount).position, posVector)
                        vertexCount += 1
                    Next
                End If
            Next
            Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, DrawSphere, False)
        End If
    End Function

    ''' <summary>
    ''' Makes a circle outline in screen space around the projected world origin, with radius × the
    ''' view's common scale × the symbol size factor, then unprojects each vertex back to world
    ''' space. Copies of that outline are moved to each visible node, face and element of the
    ''' selection and to each extra point, and together they form a line list. Both sources are
    ''' optional; with neither, the buffer is empty.
    ''' </summary>
    Public Function VertexBufferCircles(ByRef displayInfo As ViewSettings, ByRef Model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, namedSelection As INamedSelection, Optional points As IList(Of SlimDX.Vector3) = Nothing, Optional radius As Double = 6, Optional circleColor As Integer = 0) As VertexBufferWrapper
        Dim PosVector As SlimDX.Vector3 = Nothing
        PosVector = displayInfo.ProjectPoint(PosVector)
        Dim pickRad As Double = radius
        Dim Circle = New List(Of SlimDXCommon.VertexPositionColor2)
        ' Zero means no colour was given and becomes opaque black, so a caller cannot ask for the
        ' ARGB value 0 itself.
        If circleColor = 0 Then circleColor = System.Drawing.Color.Black.ToArgb
        SlimDXCommon.MakeCircle(Circle, PosVector, CSng(pickRad * displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor), circleColor)
        'unscale circle
        Dim CircleUnscaled = New List(Of SlimDXCommon.VertexPositionColor2)
        For Each dataPoint As SlimDXCommon.VertexPositionColor2 In Circle
            dataPoint.Position = displayInfo.UnProjectPoint(dataPoint.Position)
            CircleUnscaled.Add(dataPoint)
        Next

        ' Unlike VertexBufferSpheres, this uses a growing list, so no counting pass is needed and
        ' a Nothing selection only skips this part.
        Dim listFinal = New List(Of SlimDXCommon.VertexPositionColor2)
        If namedSelection IsNot Nothing Then
            'add nodes
            For Each selectedNode As Integer In Model.NamedSelections.NodesInSelection(Model, False, namedSelection)
                If Model.NodeVisible(selectedNode) Then
                    For Each dataPoint As SlimDXCommon.VertexPositionColor2 In CircleUnscaled
                        dataPoint.Position += Model.NodeCoordinatesDisplay(selectedNode).ToVector3
                        listFinal.Add(dataPoint)
                    Next
                End If
            Next
            'add faces
            For Each selectedFace In namedSelection.FacesOrdered
                If Model.Element(selectedFace.ElemID).Visible Then
                    Dim Pose As ElementPose = Model.DisplayCache.Pose(selectedFace.ElemID)
                    Dim offsetVector = Model.Element(selectedFace.ElemID).FaceCenterApproxForDisplay(selectedFace.FaceID, Pose).ToVector3
                    For Each dataPoint As SlimDXCommon.VertexPositionColor2 In CircleUnscaled
                        dataPoint.Position += offsetVector
                        listFinal.Add(dataPoint)
                    Next
                End If
            Next
            'add elements
            For Each selectedElem As Integer In Model.NamedSelections.ElementsInSelection(Model, False, namedSelection)
                If Model.Element(selectedElem).Visible Then
                    Dim Pose As ElementPose = Model.DisplayCache.Pose(selectedElem)
                    Dim offsetVector = Model.Element(selectedElem).ElementCenterApproxForDisplay(Pose).ToVector3
                    For Each dataPoint As SlimDXCommon.VertexPositionColor2 In CircleUnscaled
                        dataPoint.Position += offsetVector
                        listFinal.Add(dataPoint)
                    Next
                End If
            Next
        End If

        If points IsNot Nothing Then
            For Each pntPosn As SlimDX.Vector3 In points
                For Each dataPoint As SlimDXCommon.VertexPositionColor2 In CircleUnscaled
                    ' Extra points are world-space offsets, added to the outline in the same way
                    ' as node positions.
                    dataPoint.Position += pntPosn
                    listFinal.Add(dataPoint)
                Next
            Next
        End If
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, listFinal.ToArray, False)
    End Function

    ''' <summary>
    ''' Copies an XML file node by node to another file, leaving out every "results" element
    ''' together with its contents. The Using blocks close both reader and writer, even when copying
    ''' fails.
    ''' </summary>
    Public Sub RemoveSolution(inputFileName As String, outputFileName As String)
        Using reader As Xml.XmlReader = Xml.XmlReader.Create(inputFileName)
            Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(outputFileName)
                While reader.Read()
                    ' The name is compared with the qualified name, so "results" elements are
                    ' dropped at any depth. Skip moves past the whole subtree onto the next node,
                    ' which is then handled here too rather than passed over by Read.
                    While reader.NodeType = Xml.XmlNodeType.Element And reader.Name = "results"
                        reader.Skip()
                    End While
                    CommonCode.WriteShallowNode(reader, writer)
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Writes only the reader's current node: an element's start tag and attributes, text,
    ''' whitespace, CDATA, entity references, the declaration and processing instructions, the
    ''' doctype and comments. Element contents are not copied here; they arrive as later nodes from
    ''' the caller's loop. Node types outside this list are dropped.
    ''' </summary>
    Private Sub WriteShallowNode(reader As Xml.XmlReader, writer As Xml.XmlWriter)
        If (reader Is Nothing) Or (writer Is Nothing) Then
            Throw New ArgumentNullException()
        End If

        Select Case reader.NodeType
            Case Xml.XmlNodeType.Element
                writer.WriteStartElement(reader.Prefix, reader.LocalName, reader.NamespaceURI)
                writer.WriteAttributes(reader, True)
                ' An empty element such as <a/> has no EndElement node after it, so it is closed
                ' here. A non-empty element is closed when its EndElement node arrives.
                If reader.IsEmptyElement Then
                    writer.WriteEndElement()
                End If
                Exit Select

            Case Xml.XmlNodeType.Text
                writer.WriteString(reader.Value)
                Exit Select

            Case Xml.XmlNodeType.Whitespace, Xml.XmlNodeType.SignificantWhitespace
                writer.WriteWhitespace(reader.Value)
                Exit Select
            Case Xml.XmlNodeType.CDATA
                writer.WriteCData(reader.Value)
                Exit Select
            Case Xml.XmlNodeType.EntityReference
                writer.WriteEntityRef(reader.Name)
                Exit Select
            ' The XML declaration is written through WriteProcessingInstruction under the name
            ' "xml", with its text as the value.
            Case Xml.XmlNodeType.XmlDeclaration,
                Xml.XmlNodeType.ProcessingInstruction
                writer.WriteProcessingInstruction(reader.Name, reader.Value)
                Exit Select

            Case Xml.XmlNodeType.DocumentType
                ' The PUBLIC and SYSTEM attributes hold the public and system identifiers, and
                ' Value holds the internal subset.
                writer.WriteDocType(reader.Name, reader.GetAttribute("PUBLIC"), reader.GetAttribute("SYSTEM"), reader.Value)
                Exit Select
            Case Xml.XmlNodeType.Comment
                writer.WriteComment(reader.Value)
                Exit Select

            Case Xml.XmlNodeType.EndElement
                ' WriteFullEndElement always writes a separate closing tag, so an element read as
                ' <a></a> is not collapsed to <a/>.
                writer.WriteFullEndElement()
                Exit Select
        End Select

    End Sub

    Public ReadOnly Property GraphicsWidth As Integer
        Get
            Return _GraphicsWidth
        End Get
    End Property

    Public ReadOnly Property GraphicsHeight As Integer
        Get
            Return _GraphicsHeight
        End Get
    End Property

    ''' <summary>
    ''' Stores the size, then rebuilds the display matrices of the passed project only.
    ''' </summary>
    Public Sub SetGraphicsSize(width As Integer, height As Integer, project As ProjectClass)
        _GraphicsWidth = width
        _GraphicsHeight = height
        project.DisplayInfo.BuildMatrices()
    End Sub

    ''' <summary>
    ''' For each selected face, turns the traction delegate into a nodal load vector over the face
    ''' as it stands under the given displacements, then hands it to applyLoad through
    ''' ApplyLoadVector6Dof. The load therefore follows the deformed geometry. poses is indexed by
    ''' element id. With shellsOnly set, faces of non-shell elements are skipped.
    ''' </summary>
    Public Sub ApplyTractionToFaces(model As ModelData, applyLoad As DelegateApplyLoad, traction As DelegateVectorToVector, namedSelection As INamedSelection, displacements As IGlobalVector, forCcx As Boolean, poses As List(Of ElementPose), Optional shellsOnly As Boolean = False)
        For Each face In namedSelection.FacesOrdered
            Dim e As ElementWrapper = model.Element(face.ElemID)
            If Not shellsOnly OrElse e.IsShell Then
                Dim pose As ElementPose = poses(face.ElemID)
                Dim allNodeCoordinates As VectorDouble() = e.DeformedCoordinates(displacements)
                ' The pose's offset is applied to the deformed node coordinates before the face
                ' load is integrated.
                e.AddOffset(allNodeCoordinates, pose)
                Dim Load As Double() = ElementMatrices.LoadVectorForcePerArea(model, e, face.FaceID, allNodeCoordinates, traction, forCcx, pose)
                ElementMatrices.ApplyLoadVector6Dof(e, applyLoad, Load)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only beam elements get the correction. It is computed on non-deformed coordinates with each
    ''' element's pose, and elementLoads is passed through to receive it.
    ''' </summary>
    Public Sub BeamLoadCorrectionTractionOnFaces(model As ModelData, traction As DelegateVectorToVector, namedSelection As INamedSelection, poses As List(Of ElementPose), elementLoads As Dictionary(Of Integer, Double()))
        For Each face In namedSelection.FacesOrdered
            Dim e As ElementWrapper = model.Element(face.ElemID)
            If e.IsBeam Then
                Dim pose As ElementPose = poses(face.ElemID)
                ElementMatrices.AddBeamLoadCorrectionForcePerArea(model, e, face.FaceID, e.GetAllCoordinatesNonDeformed(pose), traction, pose, elementLoads)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a load component from the child named tagName of the navigator's current node: a child
    ''' with a non-empty time attribute gives a time list, any other child a formula. The navigator
    ''' moves back to the parent afterwards, so repeated calls on the same node start from the same
    ''' place. With no such child it returns Nothing, and a failed MoveToChild leaves the position
    ''' unchanged.
    ''' </summary>
    Public Function ReadLoadComponent(quantity As QuantityType, xpiter As Xml.XPath.XPathNodeIterator, Optional tagName As String = "value") As ILoadComponent
        'DO NOT CALL .CurrentPosition from this function; the function may be called multiple times from within the same node. CurrentPosition keeps increasing over the full length.
        If xpiter.Current.MoveToChild(tagName, "") Then
            ' GetAttribute returns an empty string when the attribute is missing, so a missing
            ' time attribute and an empty one are treated alike.
            If xpiter.Current.GetAttribute("time", "") <> "" Then
                ReadLoadComponent = New LoadComponentTimeList(quantity, xpiter, tagName)
            Else
                ReadLoadComponent = New LoadComponentFormula(quantity, xpiter)
            End If
            xpiter.Current.MoveToParent()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the first item, or Nothing when the sequence is empty. For value types that is the
    ''' default value, so GetFirst on an empty List(Of Integer) returns 0, which looks the same as a
    ''' real leading 0. Only the first item is enumerated.
    ''' </summary>
    Public Function GetFirst(Of T)(ByVal things As IEnumerable(Of T)) As T
        For Each thing In things
            Return thing
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Fortran writes double-precision exponents with D; for example "1.5D+03" becomes "1.5E+03"
    ''' before going to ValDbl. Every D or d in the text is replaced, not only the exponent marker.
    ''' </summary>
    Public Function ParseFortranDouble(ByVal value As String) As Double
        value = value.Replace("D"c, "E"c)
        value = value.Replace("d"c, "E"c) 'convert lower case
        Return CommonUtilities.ValDbl(value)
    End Function

    ''' <summary>
    ''' Runs MsgBox on the main window's thread through Invoke, which waits for it to return, so
    ''' worker threads can call this and get back the button pressed. MainWindow is used when it is
    ''' set; otherwise the calling thread's frmMain default instance is used. An unspecified buttons
    ''' value is 0, the OK-only style.
    ''' </summary>
    Public Function ShowMsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = Nothing, Optional ByVal title As String = Nothing) As MsgBoxResult
        Dim workaroundResult As MsgBoxResult
        Call If(MainWindow, frmMain).Invoke(Sub()
                           workaroundResult = MsgBox(prompt, buttons, title)
                       End Sub)
        Return workaroundResult
    End Function

    ''' <summary>
    ''' Stored in the DefaultFile setting; an empty value means a reset starts from a new empty
    ''' project.
    ''' </summary>
    Public Property DefaultStartupFileName() As String
        Get
            Return My.Settings.DefaultFile
        End Get
        Set(File As String)
            My.Settings.DefaultFile = File
        End Set
    End Property

    ''' <summary>
    ''' Clears the field variable names, then loads the default model silently. On success the model
    ''' becomes Project with no save name, so it is not tied to the default file as its save target.
    ''' On failure a message points to the option and Project is left as it was, which at startup is
    ''' the empty project from Init.
    ''' </summary>
    Public Sub ResetProjectToDefault()
        Dim strDefaultFile As String
        FieldVariableNames.GetInstance.Clear()
        If Not String.IsNullOrEmpty(DefaultStartupFileName) Then
            Try
                strDefaultFile = DefaultStartupFileName
                Dim newProject As New ProjectClass(strDefaultFile, True, Nothing, True)
                DefaultStartupFileName = strDefaultFile
                Project = newProject
                Project.FileNameForSaving = Nothing
            Catch ex As Exception
                MsgBox("Error opening default model " & DefaultStartupFileName & vbCrLf & vbCrLf & "Use Tools -> Options -> Default model to change it.")
            End Try
        Else
            Project = New ProjectClass
        End If
    End Sub


    ''' <summary>
    ''' Creates the editor only when none exists, but marks it read-only either way; an existing
    ''' editor keeps its value.
    ''' </summary>
    Public Sub AddValueEditorControlReadOnly(container As System.Windows.Forms.Control.ControlCollection, ByRef control As ValueEditor, locator As Windows.Forms.Control, quantityId As QuantityType, Optional initialNativeValue As Double = 0.0, Optional doublePrecision As Boolean = True)
        If control Is Nothing Then
            AddValueEditorControl(container, control, locator, DefaultUnitSystem(quantityId), initialNativeValue, doublePrecision)
        End If
        control.ReadOnly = True
    End Sub

    ''' <summary>
    ''' The editor starts in the default unit of the quantity.
    ''' </summary>
    Public Sub AddValueEditorControl(container As System.Windows.Forms.Control.ControlCollection, ByRef control As ValueEditor, locator As Windows.Forms.Control, quantityId As QuantityType, Optional initialNativeValue As Double = 0.0, Optional doublePrecision As Boolean = True)
        AddValueEditorControl(container, control, locator, DefaultUnitSystem(quantityId), initialNativeValue, doublePrecision)
    End Sub

    ''' <summary>
    ''' Any existing editor is removed from the container first, and the new one takes the locator's
    ''' position and tab index; the locator itself is neither removed nor hidden. The value is held
    ''' in native units and shown in the given unit.
    ''' </summary>
    Public Sub AddValueEditorControl(container As System.Windows.Forms.Control.ControlCollection, ByRef control As ValueEditor, locator As Windows.Forms.Control, unit As UnitClass, Optional initialNativeValue As Double = 0.0, Optional doublePrecision As Boolean = True)
        If control IsNot Nothing Then container.Remove(control)
        Dim Input As New ValueWithUnit(unit) : Input.NativeValue = initialNativeValue
        control = Input.GetEditControl(doublePrecision)
        container.Add(control)
        control.Location = locator.Location
        control.TabIndex = locator.TabIndex
    End Sub

    ''' <summary>
    ''' Unlike AddValueEditorControl, this does nothing when the control already exists, so an
    ''' existing editor keeps its text and style.
    ''' </summary>
    Public Sub AddFormulaEditorControl(container As System.Windows.Forms.Control.ControlCollection, ByRef control As LoadComponentEditorSimple, locator As Windows.Forms.Control, quantityId As QuantityType, Optional initialNativeValue As Double = 0.0, Optional displayStyle As LoadComponentEditorSimple.StyleType = LoadComponentEditorSimple.StyleType.ValueEditor)
        If control Is Nothing Then
            AddFormulaEditorControl(container, control, locator, DefaultUnitSystem(quantityId), initialNativeValue, displayStyle)
        End If
    End Sub

    Private Sub AddFormulaEditorControl(container As System.Windows.Forms.Control.ControlCollection, ByRef control As LoadComponentEditorSimple, locator As Windows.Forms.Control, unit As UnitClass, initialNativeValue As Double, displayStyle As LoadComponentEditorSimple.StyleType)
        If control IsNot Nothing Then container.Remove(control)
        Dim Input As New ValueWithUnit(unit) : Input.NativeValue = initialNativeValue
        ' The text is the value converted to the given unit (UserValue), not the native value.
        control = New LoadComponentEditorSimple(unit, Input.UserValue.ToString, "", False)
        control.DisplayStyle = displayStyle
        container.Add(control)
        control.Location = locator.Location
        control.TabIndex = locator.TabIndex
    End Sub

    Public Function BuildDate() As Date
        Dim myself As System.Reflection.Assembly = GetType(CommonCode).Assembly
        Dim v As Version = myself.GetName().Version
        Dim days As Integer = v.Build
        Dim ref As New Date(2000, 1, 1)
        Return ref.AddDays(days)
    End Function

    ''' <summary>
    ''' Frees the shared graphics resources, the rotatable-load caches of the modeler model and of
    ''' every configuration's solution model, and then the device. Project must still be set when
    ''' this runs, so it comes before the project is disposed. Clearing SlimDXDevice makes a second
    ''' call skip the device.
    ''' </summary>
    Public Sub DisposeD3DObjects()
        'To be called, among other things, before the D3D device is disposed
        SlimDXResources.GetInstance().Dispose()
        Project.ModelerModel.DisplayCache.DisposeRotatableLoads()
        For Each Config As ConfigurationClass In Project.Configurations.Configurations
            Config.SolutionModel.DisplayCache.DisposeRotatableLoads()
        Next
        If SlimDXDevice IsNot Nothing Then CType(SlimDXDevice, SlimDX.ComObject).Dispose()
        SlimDXDevice = Nothing
    End Sub


    ''' <summary>
    ''' Double precision uses the plain "G" format with its default precision; single precision is
    ''' limited to 7 significant digits.
    ''' </summary>
    Public Function SolutionNumberFormat(doublePrecision As Boolean) As String
        If doublePrecision Then
            Return "G" 'Default
        Else
            Return "G7" 'single precision
        End If
    End Function
End Module
