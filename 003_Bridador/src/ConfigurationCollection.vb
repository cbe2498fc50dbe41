' Keeps a project's ordered configurations, tracks which one is active, and holds the flags that
' tell the main window when tabs, the manager or graphics need redrawing. RenderControls builds
' one tab per configuration and moves the shared split container into the active tab; entering a
' tab makes its configuration active. Copying follows the reset-then-copy protocol of the items:
' ResetDeepCopy resets the collection and every item, then DeepCopyOnce builds a full copy or, in
' solution mode, a single-item collection for the active configuration. The class also reads and
' writes configurations and solutions in the liml file, and passes result-generation requests to
' every solution model.
Option Explicit On

''' <summary>
''' At least one configuration is kept: Delete refuses to remove the last one, and ReadLimlFile ends
''' with at least one item before it makes Items(0) active.
''' </summary>
Friend Class ConfigurationCollection
    Implements IConfigurationCollection, IDisposable

    Private NewCopy As ConfigurationCollection
    Private NewCopyForSolution As ConfigurationCollectionSingle
    Private ConvertToSolution As Boolean
    ''_ActiveConfiguration points to a copy of an item in Items
    ''see the note in ProjectClass.DeepCopy
    Private _ActiveConfiguration As ConfigurationClass
    ''' <summary>
    ''' Order matters: tabs follow it, Delete falls back to Items(0), and reading a file makes the
    ''' first item active.
    ''' </summary>
    Private Items As New List(Of ConfigurationClass)
    Private ViewChanges As ViewInvalidation

    ''' <summary>
    ''' OnlyDefault compares against this name, so a project with one configuration still named this
    ''' writes no configuration elements.
    ''' </summary>
    Private Const DefaultName As String = "Configuration"
    ''' <summary>
    ''' Set during the tab rebuild so that Enter events raised by it do not change the active
    ''' configuration.
    ''' </summary>
    Private IsInitializing As Boolean
    ''' <summary>
    ''' Optional; when set, it is told to invalidate poses whenever the active configuration
    ''' changes.
    ''' </summary>
    Public ModelerDisplayInvalidator As IDisplayDataInvalidator

    ''This constructor is for the starting default when bridador is opened
    Public Sub New()
        ' The first configuration becomes active at once, so ActiveConfiguration is set from
        ' construction on.
        SetActiveConfiguration(Add(DefaultName))
    End Sub

    ''' <summary>
    ''' New configurations start with an empty solution and go to the end of the list; Rename may
    ''' alter the proposed name to keep names distinct.
    ''' </summary>
    Public Function Add(Optional proposedName As String = DefaultName) As ConfigurationClass
        Dim conf As New ConfigurationClass(True)
        Items.Add(conf)
        Rename(conf, proposedName)
        ViewChanges.Controls = True
        Return conf
    End Function

    Public Sub Rename(conf As ConfigurationClass, proposedName As String)
        ' Every name except conf's own is collected, so keeping its current name is not a clash;
        ' UniqueName is given a test that reports a name as taken when another item has it.
        Dim been As New List(Of String)
        For Each c As ConfigurationClass In Items
            If c IsNot conf Then
                been.Add(c.Name)
            End If
        Next
        Dim newName As String = CommonUtilities.UniqueName(proposedName, Function(testName As String) been.Contains(testName), False)
        conf.Name = newName
    End Sub

    ''' <summary>
    ''' Returns a new list, so callers can loop over it while items are added or removed.
    ''' </summary>
    Public Function Configurations() As List(Of ConfigurationClass)
        Return New List(Of ConfigurationClass)(Items)
    End Function

    Private Function IConfigurationCollection_Configurations() As List(Of IConfiguration) Implements IConfigurationCollection.Configurations
        Dim conf As New List(Of IConfiguration)
        ' Items are added one by one because a List(Of ConfigurationClass) cannot be returned as a
        ' List(Of IConfiguration).
        For Each c As IConfiguration In Items
            conf.Add(c)
        Next
        Return conf
    End Function

    ''' <summary>
    ''' Compares references, not names, so a copy of a configuration taken from another collection
    ''' is not contained.
    ''' </summary>
    Public Function Contains(conf As IConfiguration) As Boolean Implements IConfigurationCollection.Contains
        For Each c As ConfigurationClass In Items
            If c Is conf Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Each configuration keeps its name but gets an empty model; graphics are flagged because the
    ''' shown results are gone.
    ''' </summary>
    Public Sub RemoveSolutions()
        'loop items
        For Each conf As ConfigurationClass In Items
            conf.RemoveSolution()
        Next
        ViewChanges.LightGraphics = True
    End Sub

    ''' <summary>
    ''' The collection and every item get the same mode, so copies handed out through the collection
    ''' and through single configurations match.
    ''' </summary>
    Public Sub ResetDeepCopy(Optional convertToSolution As Boolean = False)
        NewCopy = Nothing
        NewCopyForSolution = Nothing
        Me.ConvertToSolution = convertToSolution
        For Each Configuration As ConfigurationClass In Items
            Configuration.ResetDeepCopy(convertToSolution)
        Next
    End Sub

    ''' <summary>
    ''' The new collection's constructor adds a default item, which is cleared before the copies go
    ''' in. Each item caches its copy, so the copied active configuration is the same object as its
    ''' entry in the new list.
    ''' </summary>
    Public Function DeepCopyOnce() As ConfigurationCollection
        If ConvertToSolution Then
            Throw New Exception("E149645")
        End If
        If NewCopy Is Nothing Then
            NewCopy = New ConfigurationCollection()
            NewCopy.Items.Clear()
            NewCopy._ActiveConfiguration = _ActiveConfiguration.DeepCopyOnce()
            For Each Configuration As ConfigurationClass In Items
                NewCopy.Items.Add(Configuration.DeepCopyOnce())
            Next
        End If
        Return NewCopy
    End Function

    Private Function IConfigurationCollection_DeepCopyOnce() As IConfigurationCollection Implements IConfigurationCollection.DeepCopyOnce
        If ConvertToSolution Then
            Return DeepCopyToSolution()
        Else
            Return DeepCopyOnce()
        End If
    End Function

    ''' <summary>
    ''' In solution mode only the active configuration is carried over, wrapped in a single-item
    ''' collection.
    ''' </summary>
    Private Function DeepCopyToSolution() As ConfigurationCollectionSingle
        If NewCopyForSolution Is Nothing Then
            NewCopyForSolution = New ConfigurationCollectionSingle(ActiveConfiguration.DeepCopyToSolution())
        End If
        Return NewCopyForSolution
    End Function

    ''' <summary>
    ''' Merges by name. A configuration with no match in the destination is copied in without its
    ''' solution, and a matching one is mapped onto the existing destination configuration. The
    ''' result ORs in Solution whenever a solution was left behind. Example: source A (solved) and
    ''' B, destination B; A is added without its solution, and the result is Solution.
    ''' </summary>
    Public Function MergeTo(destinationConfigurations As ConfigurationCollection,
                            project As ProjectClass) As ProjectClass.MergeExcluded
        Dim result As ProjectClass.MergeExcluded = ProjectClass.MergeExcluded.None
        ResetDeepCopy(False)
        ' Later DeepCopyOnce calls on this collection during the merge return the destination.
        NewCopy = destinationConfigurations
        For Each conf As ConfigurationClass In Items
            If destinationConfigurations.GetByName(conf.Name) Is Nothing Then
                Dim ns As ConfigurationClass = conf.DeepCopyOnce()
                If ns.SolutionModel.NumNodes > 0 Then
                    result = result Or ProjectClass.MergeExcluded.Solution
                End If
                ns.RemoveSolution()
                NewCopy.Items.Add(ns)
            Else
                Dim destination As ConfigurationClass = destinationConfigurations.GetByName(conf.Name)
                result = result Or conf.MergeTo(destination, project)
            End If
        Next
        ' Raises the destination's flags so its tabs, manager and graphics show the added
        ' configurations.
        destinationConfigurations.Invalidate()
        Return result
    End Function

    Private ReadOnly Property IConfiguration_ActiveConfiguration() As IConfiguration Implements IConfigurationCollection.ActiveConfiguration
        Get
            Return _ActiveConfiguration
        End Get
    End Property

    Public ReadOnly Property ActiveConfiguration() As ConfigurationClass
        Get
            Return _ActiveConfiguration
        End Get
    End Property

    ''' <summary>
    ''' Setting the same configuration again does nothing. Poses are invalidated on every change,
    ''' but the stored solver messages form is closed and view flags raised only when switching away
    ''' from an existing configuration, not on the first assignment during construction.
    ''' </summary>
    Public Sub SetActiveConfiguration(value As ConfigurationClass)
        If value IsNot _ActiveConfiguration Then
            If ModelerDisplayInvalidator IsNot Nothing Then
                ModelerDisplayInvalidator.InvalidatePoses()
            End If
            If _ActiveConfiguration IsNot Nothing Then
                frmMain?.StoredSolverMessagesForm?.Close()
                ViewChanges.Manager = True
                ViewChanges.LightGraphics = True
                ViewChanges.Controls = True
            End If
            _ActiveConfiguration = value
        End If
    End Sub

    ''' <summary>
    ''' True if any item's name changed or the collection itself was flagged.
    ''' </summary>
    Public Function DoesItNeedToRenderControls() As Boolean
        For Each Configuration As ConfigurationClass In Items
            If Configuration.DoesItNeedToRenderControls Then
                Return True
            End If
        Next
        Return ViewChanges.Controls
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean
        Return ViewChanges.LightGraphics
    End Function

    ''' <summary>
    ''' Rebuilds every tab from scratch. Enter handlers recorded in frmMain.TabEnterHandlers are
    ''' detached from the old pages first, and both IsInitializing flags are set, so Enter events
    ''' fired while pages are removed and added are ignored.
    ''' </summary>
    Public Sub RenderControls(tabStrip As TabControl)
        ViewChanges.Controls = False
        For Each Configuration As ConfigurationClass In Items
            Configuration.RenderControls()
        Next
        IsInitializing = True
        tabStrip.SuspendLayout()
        frmMain.IsInitializing = True
        For Each TabPage As TabPage In tabStrip.TabPages
            TabPage.Tag = Nothing
            For Each h As EventHandler In frmMain.TabEnterHandlers
                RemoveHandler TabPage.Enter, h
            Next
        Next
        frmMain.TabEnterHandlers.Clear()

        ' The focus leaves the pages first; a focused control removed with its page makes the
        ' tab strip take the focus part-way through the clear.
        tabStrip.Select()
        tabStrip.TabPages.Clear()
        frmMain.IsInitializing = False
        Dim active As TabPage
        For Each Configuration As ConfigurationClass In Items
            Dim newTabPage As New TabPage(Configuration.Name)
            ' Activate_Click reads the configuration back from the page's Tag.
            newTabPage.Tag = Configuration

            tabStrip.TabPages.Add(newTabPage)
            If ActiveConfiguration Is Configuration Then

                active = newTabPage
            End If
            AddHandler newTabPage.Enter, AddressOf Me.Activate_Click
            ' The handler is recorded so the next rebuild can detach it.
            frmMain.TabEnterHandlers.Add(AddressOf Me.Activate_Click)
        Next
        tabStrip.SelectTab(active)
        PutUIInContainer(active)
        tabStrip.BringToFront()

        tabStrip.ResumeLayout()
        IsInitializing = False
    End Sub

    ''' <summary>
    ''' Returning early when the container already sits in newParent avoids removing and re-adding
    ''' it, e.g. when re-entering the tab that holds it.
    ''' </summary>
    Private Sub PutUIInContainer(ByVal newParent As Control)
        ''Place the tab control and its contents in the SplitContainer1 in the
        ''main window.
        Dim tabControl As SplitContainer = frmMain.SplitContainer1
        If Not (tabControl.Parent Is Nothing) AndAlso tabControl.Parent Is newParent Then Return
        If tabControl.Parent IsNot Nothing Then
            tabControl.Parent.Controls.Remove(tabControl)
        End If
        newParent.Controls.Add(tabControl)
    End Sub

    Public Sub RenderGraphics()
        ViewChanges.LightGraphics = False
    End Sub

    Public Sub Manager()
        ViewChanges.Manager = False
    End Sub

    ''' <summary>
    ''' Ignored during a tab rebuild. Otherwise the entered tab's configuration becomes active,
    ''' cached textures and mesh geometry are invalidated, the container moves into this tab and all
    ''' views refresh. The controls flag is cleared because the tabs already match.
    ''' </summary>
    Private Sub Activate_Click(sender As Object, e As EventArgs)
        If IsInitializing Then
            Return
        End If
        Dim tabPage As TabPage = DirectCast(sender, TabPage)
        SetActiveConfiguration(DirectCast(tabPage.Tag, ConfigurationClass))
        SlimDXCommon.InvalidateContourPlotTextures()
        SlimDXCommon.InvalidateMeshGeometry()
        ViewChanges.Controls = False
        PutUIInContainer(tabPage)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when only one configuration is left. If the active one is
    ''' removed, the first remaining item becomes active. The removed configuration is not disposed
    ''' here.
    ''' </summary>
    Public Function Delete(conf As ConfigurationClass) As Boolean
        If Items.Count > 1 Then
            Items.Remove(conf)
            If _ActiveConfiguration Is conf Then
                SetActiveConfiguration(Items(0))
            End If
            Me.Invalidate()
            Return True
        End If
        Return False  'can't delete - there must be at least one
    End Function

    Public Sub Invalidate()
        ViewChanges.Controls = True
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' A project with only the default configuration writes no configuration element, so reading it
    ''' back takes the load-case branch of ReadLimlFile.
    ''' </summary>
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        If Not OnlyDefault() Then
            For Each Configuration As ConfigurationClass In Configurations()
                Configuration.WriteLimlFile(Writer)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes one solution element per configuration, tagged with its name unless only the default
    ''' exists; bgw, if given, advances one stage per configuration.
    ''' </summary>
    Public Sub WriteSolutionsLimlFile(ByVal Writer As System.Xml.XmlWriter,
                                      bgw As SlowThreadBgw)
        For Each Configuration As ConfigurationClass In Configurations()
            If bgw IsNot Nothing Then
                bgw.NextStage()
            End If
            Writer.WriteStartElement("solution")
            If Not OnlyDefault() Then
                Writer.WriteAttributeString("configuration", Configuration.Name)
            End If
            Configuration.SolutionModel.WriteLimlFile(Writer, bgw)
            Writer.WriteEndElement()
        Next
    End Sub

    ''' <summary>
    ''' Returns the first item with an equal name, or Nothing.
    ''' </summary>
    Public Function GetByName(name As String) As ConfigurationClass
        For Each Configuration As ConfigurationClass In Configurations()
            If Configuration.Name = name Then
                Return Configuration
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Configuration elements, if present, define the list. Otherwise configurations come from
    ''' loadcase elements at this level and inside the first solution element, with the default
    ''' added if there are none. Each solution element is then read into the configuration it names;
    ''' unknown names are reported and skipped.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator,
                            fileFormatVersion As Integer,
                            CreateFieldMacrosFromFieldVariables As DelegateFieldVariableTypes,
                            v33Strain As V33StrainConverter.Meaning)
        Dim explicitLoadCases As Boolean = False
        If xpiter.Current.MoveToChild("configuration", "") Then
            ''E.g. <configuration name="A" />
            Items.Clear()
            Do
                Add(xpiter.Current.GetAttribute("name", ""))
            Loop While xpiter.Current.MoveToNext("configuration", "")
            xpiter.Current.MoveToParent()
        Else
            Items.Clear()
            ' The result is ignored: only load cases inside the solution element mark the solution
            ' as holding several load cases.
            ReadLimlLoadCases(xpiter)
            If xpiter.Current.MoveToChild("solution", "") Then
                explicitLoadCases = ReadLimlLoadCases(xpiter)
                xpiter.Current.MoveToParent()
            End If
            If Items.Count = 0 Then
                Add(DefaultName)
            End If
        End If
        ' Set directly, not through SetActiveConfiguration, so no view flags are raised and no
        ' poses are invalidated.
        _ActiveConfiguration = Items(0)
        If xpiter.Current.MoveToChild("solution", "") Then
            Dim confName As String
            Do
                confName = xpiter.Current.GetAttribute("configuration", "")
                ' Example: with solution load cases "X" and "Y", the unnamed solution is read
                ' twice, once into each configuration, each passing its own name as
                ' solutionLoadCaseName.
                If String.IsNullOrEmpty(confName) Then
                    If explicitLoadCases Then
                        For Each conf As ConfigurationClass In Configurations()
                            ReadLimlSolution(xpiter, conf,
                                             fileFormatVersion,
                                             CreateFieldMacrosFromFieldVariables,
                                             v33Strain,
                                             conf.Name)
                        Next
                    Else
                        ReadLimlSolution(xpiter, Configurations()(0),
                                         fileFormatVersion,
                                         CreateFieldMacrosFromFieldVariables,
                                         v33Strain,
                                         Nothing)
                    End If
                    ' An unnamed solution ends reading, so any later solution elements are not
                    ' read.
                    Exit Do
                Else
                    Dim conf As ConfigurationClass = GetByName(confName)
                    If conf Is Nothing Then
                        CommonCode.FileReadError("Configuration """ & confName & """ is not defined. Its solution will be ignored.")
                    Else
                        ReadLimlSolution(xpiter, conf,
                                         fileFormatVersion,
                                         CreateFieldMacrosFromFieldVariables,
                                         v33Strain,
                                         Nothing)
                    End If
                End If
            Loop While xpiter.Current.MoveToNext("solution", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Without a results element the flag keeps its initial value. A missing precision attribute is
    ''' a read error from file format version 31 on, while older files take the same flag as
    ''' "double". A new model is assigned through the setter, which disposes the old one, before the
    ''' solution is read.
    ''' </summary>
    Private Sub ReadLimlSolution(xpiter As Xml.XPath.XPathNodeIterator,
                                 conf As ConfigurationClass,
                                 fileFormatVersion As Integer,
                                 CreateFieldMacrosFromFieldVariables As DelegateFieldVariableTypes,
                                 v33Strain As V33StrainConverter.Meaning,
                                 solutionLoadCaseName As String)
        Dim fieldVariablesAreSingle As Boolean = True
        If xpiter.Current.MoveToChild("results", "") Then
            ''results element with precision attribute
            Dim precisionString As String = xpiter.Current.GetAttribute("precision", "")
            Select Case precisionString
                Case "single"
                    fieldVariablesAreSingle = False
                Case "double"
                    fieldVariablesAreSingle = True
                Case ""
                    If fileFormatVersion >= 31 Then
                        CommonCode.FileReadError("No value for precision attribute of results element.")
                    Else
                        fieldVariablesAreSingle = True
                    End If
                Case Else
                    CommonCode.FileReadError("Invalid value for precision attribute of results element.")
            End Select
            xpiter.Current.MoveToParent()
        End If
        conf.SolutionModel = New ModelData(fieldVariablesAreSingle, False)
        conf.SolutionModel.ReadLimlFile(xpiter, fileFormatVersion,
                                        CreateFieldMacrosFromFieldVariables,
                                        v33Strain,
                                        solutionLoadCaseName)
    End Sub

    ''' <summary>
    ''' Adds one configuration per loadcase name not already present, so repeated names add nothing.
    ''' Returns True if any loadcase element exists, leaving the cursor back on the parent.
    ''' </summary>
    Private Function ReadLimlLoadCases(xpiter As System.Xml.XPath.XPathNodeIterator) As Boolean
        If xpiter.Current.MoveToChild("loadcase", "") Then
            ''E.g. <loadcase name="Y"/>
            Do
                Dim name As String = xpiter.Current.GetAttribute("name", "")
                If GetByName(name) Is Nothing Then
                    Add(name)
                End If
            Loop While xpiter.Current.MoveToNext("loadcase", "")
            xpiter.Current.MoveToParent()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only for exactly one configuration with the default name.
    ''' </summary>
    Public Function OnlyDefault() As Boolean
        Return Items.Count = 1 And Items(0).Name = DefaultName
    End Function

    ''' <summary>
    ''' Each configuration is processed on its own; an error in one is shown in a message box and
    ''' the loop moves on to the rest.
    ''' </summary>
    Public Sub GenerateFieldVariables(fieldMacro As ISolutionVariableMacro)
        For Each Configuration As ConfigurationClass In Items
            Try
                Configuration.SolutionModel.GenerateFieldVariables(fieldMacro)
                Configuration.SolutionModel.GenerateMaxAndMin()
            Catch ex As Exception
                CommonCode.ShowMsgBox("Error: " & ex.Message & vbCrLf & "Results may be incomplete.", vbExclamation, Nothing)
            End Try
        Next
    End Sub

    Public Sub GenerateSingleValue(solutionObject As SolutionSingleValueFunction)
        For Each Configuration As ConfigurationClass In Items
            Try
                Configuration.SolutionModel.FieldVariableGroup.GenerateSingleValue(Configuration.SolutionModel, solutionObject)
            Catch ex As Exception
                CommonCode.ShowMsgBox("Error: " & ex.Message & vbCrLf & "Results may be incomplete.", vbExclamation, Nothing)
            End Try
        Next
    End Sub

    Public Sub GenerateAllChangedFieldVariables(solutionObjects As SolutionObjectCollection)
        For Each Configuration As ConfigurationClass In Items
            Try
                Configuration.SolutionModel.GenerateAllFieldVariables(solutionObjects)
                Configuration.SolutionModel.GenerateMaxAndMin()
            Catch ex As Exception
                CommonCode.ShowMsgBox("Error: " & ex.Message & vbCrLf & "Results may be incomplete.", vbExclamation, Nothing)
            End Try
        Next
    End Sub

    ''ConfigurationCollection holds the only instance of ConfigurationClass,
    ''which is disposed as well.
    Private disposedValue As Boolean
    ''' <summary>
    ''' Disposes every configuration and, through it, its model; later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                For Each item As ConfigurationClass In Items
                    item.Dispose()
                Next
            End If
        End If
        disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

End Class
