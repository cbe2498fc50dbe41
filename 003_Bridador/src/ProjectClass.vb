' Holds one open project (the modeler mesh, one solution model per configuration, CAD geometries,
' background pictures, saved views and solution objects) and runs loading, saving, undo,
' manager-tree building, control updates and rendering through it. Loading picks a reader by file
' extension, asks for length units when none are given, and converts meshes to SI length; saving
' either writes the project XML itself or hands the model to a format writer. ActiveThing chooses
' whether geometry, the modeler model or the active solution is shown, and ActiveModel, rendering,
' picking and bounding points all follow it. Dirty flags in ViewChanges and in the owned parts
' decide what RenderControls and RenderGraphics rebuild, and those methods clear the flags once
' done. Configurations must be assigned before ModelerModel, because the Configurations setter
' disposes and clears the modeler model.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports SlimDX.Direct3D9

Friend Class ProjectClass
    Implements IDisposable


    ''' <summary>
    ''' Full path of the save target. WriteLiml resolves geometry and picture paths against its
    ''' directory, and the window title shows its file name.
    ''' </summary>
    Private _FileNameForSaving As String


    Private _ModelerModel As ModelData


    ''' <summary>
    ''' CAD geometries. Model components refer to these through geometry ids, which ReadLimlFile and
    ''' CopyColorsToGeometries look up.
    ''' </summary>
    Private Geometries As GeometryCollection

    Private _BackgroundPictures As BackgroundPictureCollection

    Public SavedViews As SavedViewCollection

    Private _Configurations As ConfigurationCollection

    Protected _SolutionObjects As SolutionObjectCollection   '(like loads, time steps, and field variable macros)

    ''' <summary>
    ''' Set True by SaveForUndo and whenever a solution model is assigned. Cleared at the end of
    ''' loading and just before a .liml save. PromptSaveChanges asks the user only while it is True.
    ''' </summary>
    Public SaveChanges As Boolean

    ''' <summary>
    ''' Dirty flags for this object's controls, manager tree and light graphics. They are set when
    ''' state changes and cleared by RenderControls, ManagerTreeNodes and RenderGraphics after they
    ''' rebuild.
    ''' </summary>
    Public ViewChanges As ViewInvalidation
    Private _DisplayInfo As New ViewSettings

    ''' <summary>
    ''' Cached bounding points, one list for each visibility mode. Nothing means stale:
    ''' BoundingPoints recomputes a list only when it is Nothing, and InvalidateBoundingBox resets
    ''' both lists.
    ''' </summary>
    Private BoundingBoxCoordsExcludingInvisible As List(Of VectorDouble)
    Private BoundingBoxCoordsIncludingInvisible As List(Of VectorDouble)

    Public Enum ActiveThingType
        Geometry
        PrePro
        PostPro
    End Enum
    ''' <summary>
    ''' Chooses what is shown and edited: geometry, the modeler model, or the active configuration's
    ''' solution model. It starts at PrePro.
    ''' </summary>
    Private ActiveThing As ActiveThingType = ActiveThingType.PrePro
    'active thing can be prepro/postpro only after that model has been created.

    Private PreElementSurfaces As Boolean = False
    Private PreUndefOutline As Boolean = False
    Private PreUndefElementEdges As Boolean = False
    Private PreshowLoads As Boolean = True
    Private PrethickShells As Boolean = True

    ''' <summary>
    ''' The Pre* and Post* fields keep separate display toggles for the modeler view and the
    ''' solution view. The PostProActive setter saves the toggles of the mode it leaves and restores
    ''' those of the mode it enters, so each mode keeps its own look.
    ''' </summary>
    Private PostElementSurfaces As Boolean = True
    Private PostUndefOutline As Boolean = False
    Private PostUndefElementEdges As Boolean = False
    Private PostshowLoads As Boolean = False
    Private PostthickShells As Boolean = False


    ''' <summary>
    ''' Builds an empty project. Configurations is assigned first because the ModelerModel setter
    ''' reads it and the new model is given it.
    ''' </summary>
    Public Sub New()

        Configurations = New ConfigurationCollection
        ModelerModel = New ModelData(Configurations)
        Geometries = New GeometryCollection
        _BackgroundPictures = New BackgroundPictureCollection
        SavedViews = New SavedViewCollection
        _SolutionObjects = New SolutionObjectCollection

        ' Marks light graphics, controls and manager dirty so the first render pass builds
        ' everything.
        ViewChanges.LightGraphics = True
        ViewChanges.Controls = True
        ViewChanges.Manager = True

    End Sub

    ''' <summary>
    ''' Opens a file into a fresh project by choosing a reader from the upper-cased extension.
    ''' Meshes land in ModelerModel or in the active configuration's solution, CAD files become
    ''' geometries, and images become background pictures. A Nothing fileUnitSystem makes
    ''' ScaleLengthUnits ask the user for units. Any extension not listed throws.
    ''' </summary>
    Public Sub New(ByRef FileName As String, silent As Boolean,
                   fileUnitSystem As UnitSystem, Optional correctCollapsed As Boolean = True)
        'constructor for open an existing file 
        Me.New()

        If FileName.ToUpper.EndsWith(".LIML") Then

            ' Stored as a full path so later relative-path resolution does not depend on the
            ' current directory.
            FileNameForSaving = Path.GetFullPath(FileName)

            Dim cameFromV78File As Boolean
            ' Reads only up to the first element, to decide whether the file uses the old layout.
            Using reader As Xml.XmlReader = Xml.XmlReader.Create(FileName)
                Do
                    If Not reader.Read() Then Exit Do

                    If reader.NodeType = Xml.XmlNodeType.Element Then
                        If reader.Name = "liml8" Then
                            cameFromV78File = True
                            Exit Do
                        End If

                        If reader.Name = "liml" Then
                            ' A liml root without a version attribute is treated as the old
                            ' layout; with the attribute, the file is read directly. If no element
                            ' is found before the end of the file, the flag stays False.
                            cameFromV78File = Not reader.MoveToAttribute("version")
                            Exit Do
                        End If

                    End If
                Loop While True
            End Using
            ' Old-layout files are converted into a fixed temp file, which is deleted first so
            ' nothing stale is read. The original file's directory is still passed as the
            ' reference path, so relative paths inside resolve against where the file was opened.
            If cameFromV78File Then
                File.Delete(CommonCode.TempFolder & "import.liml")
                LimlConverter.MainInterface.OpenFile(FileName, silent)
                LimlConverter.MainInterface.SaveBridador(CommonCode.TempFolder & "import.liml")
                ReadLimlFile(CommonCode.TempFolder & "import.liml", Path.GetDirectoryName(FileName), cameFromV78File)
            Else
                ReadLimlFile(FileName, Path.GetDirectoryName(FileName), cameFromV78File)
            End If

        ElseIf FileName.ToUpper.EndsWith(".STL") Then
            Try
                ' Binary parsing is tried first; any exception falls back to the ASCII reader.
                ModelerModel = StlFile.ReadSTLBinaryFile(FileName, Configurations)
            Catch
                ModelerModel = StlFile.ReadSTLasciiFile(FileName, Configurations)
            End Try
            ' The True argument makes millimetres the default in the unit prompt that appears when
            ' no unit system is supplied.
            ScaleLengthUnits(ModelerModel, fileUnitSystem, True)
        ElseIf FileName.ToUpper.EndsWith(".PLY") Then
            Dim M As New ModelData(Configurations)
            ' If the reader reports failure, the empty model from Me.New stays in place and no
            ' scaling is done.
            If PlyFileReader.Read(FileName, M) Then
                ModelerModel = M
                ScaleLengthUnits(ModelerModel, fileUnitSystem, False)
            End If
        ElseIf FileName.ToUpper.EndsWith(".VOL") Then
            ModelerModel = New ModelData(Configurations)
            ModelData.ReadNetGenVolFile(FileName, Nothing, True, False, ModelerModel)
            ScaleLengthUnits(ModelerModel, fileUnitSystem, True)
        ElseIf FileName.ToUpper.EndsWith(".MESH") Then
            Dim mesh As New TetgenMeshFile(FileName)
            ModelerModel = New ModelData(Configurations)
            mesh.ToModel(ModelerModel)
            ScaleLengthUnits(ModelerModel, fileUnitSystem, True)

        ElseIf FileName.ToUpper.EndsWith(".MSH") Then
            ' Checked before reading so the target model is created either as a solution model or
            ' as a modeler model.
            Dim hasSolutionData As Boolean = GmshFile.HasSolutionData(FileName)
            Dim M As ModelData
            If hasSolutionData Then
                M = New ModelData(True, False)
            Else
                M = New ModelData(Configurations)

            End If

            ' The model's own IsSolution flag after reading decides where it goes. A failed read
            ' leaves both destinations untouched.
            If GmshFile.Read(FileName, False, M, hasSolutionData) Then
                If M.IsSolution Then
                    ' Solution meshes enter through the default SolutionModel property, which sets
                    ' the variables' units, builds macros and syncs the timeline.
                    Me.SolutionModel(Configurations.ActiveConfiguration) = M
                    ScaleLengthUnits(ActiveSolutionModel, fileUnitSystem)
                Else
                    ModelerModel = M
                    ScaleLengthUnits(ModelerModel, fileUnitSystem, True)
                End If
            End If

        ElseIf FileName.ToUpper.EndsWith(".INP") Then
            Dim inp As New InpFile(FileName, Nothing)
            ' CreateNewModel gives a model tied to this project's configurations. The unit prompt
            ' here has no millimetre default.
            ModelerModel = CreateNewModel()
            inp.ToModel(ModelerModel)
            ScaleLengthUnits(ModelerModel, fileUnitSystem)

        ElseIf FileName.ToUpper.EndsWith(".FRD") Then
            ' FRD results go straight to the active configuration, with no length-unit scaling.
            Dim frdSolution As ModelData = FrdFile.Read(FileName, Nothing)
            Me.SolutionModel(Configurations.ActiveConfiguration) = frdSolution

        ElseIf (FileName.ToUpper.EndsWith("A001")) Or FileName.ToUpper.EndsWith("_0001.THY") Then
            ' Both naming patterns reduce to a base name that the importer uses to find the file
            ' set in the same directory.
            Dim BaseNamePlusDot As String
            Dim nameOnly As String = Path.GetFileName(FileName)
            If FileName.ToUpper.EndsWith("A001") Then
                'Example file Restart.0001.A001
                If nameOnly.Length > 4 Then
                    ' For "Restart.0001.A001" (17 characters), this drops the last 4 and gives
                    ' "Restart.0001.".
                    BaseNamePlusDot = nameOnly.Substring(0, nameOnly.Length - 4)
                Else
                    Throw New Exception("File name too short " & nameOnly)
                End If
            ElseIf FileName.ToUpper.EndsWith("_0001.THY") Then
                'Example file Task_0001.thy
                If nameOnly.Length > 9 Then
                    ' For "Task_0001.thy" (13 characters), this drops the 9-character suffix and
                    ' gives "Task".
                    BaseNamePlusDot = nameOnly.Substring(0, nameOnly.Length - 9)
                Else
                    Throw New Exception("File name too short " & nameOnly)
                End If
            Else
                Throw New Exception("603411")
            End If



            ' Created as a non-solution model here. The SolutionModel setter below throws unless
            ' the importer has turned it into one.
            Dim importedSolution = New ModelData(False, False)

            SolutionImporter.Read(Path.GetDirectoryName(FileName), BaseNamePlusDot, importedSolution,
                                  New RadiossReinterpretations(True), Nothing, 0, Nothing)

            Me.SolutionModel(Configurations.ActiveConfiguration) = importedSolution

        ElseIf FileName.ToUpper.EndsWith(".DXF") Then
            Dim dxf As New DxfFile(FileName)
            ModelerModel = dxf.ToModel(Configurations)
            ScaleLengthUnits(ModelerModel, fileUnitSystem)

        ElseIf FileName.ToUpper.EndsWith(".XYZ") Then
            Dim xyzModel As ModelData = CreateNewModel()
            ModelData.ReadXYZFile(FileName, xyzModel)
            ModelerModel = xyzModel
            ScaleLengthUnits(ModelerModel, fileUnitSystem)

        ElseIf FileName.ToUpper.EndsWith(".STEP") Or FileName.ToUpper.EndsWith(".STP") Or
               FileName.ToUpper.EndsWith(".AD_PRT") Or FileName.ToUpper.EndsWith(".AD_SMP") Or
               FileName.ToUpper.EndsWith(".AD_ASM") Then
            ' CAD files become geometries rather than a mesh, so the modeler model stays empty and
            ' the check further down switches to the geometry view.
            Geometries.AddCAD(FileName, DisplayInfo)

        ElseIf FileName.ToUpper.EndsWith(".BMP") Or FileName.ToUpper.EndsWith(".JPG") Or
               FileName.ToUpper.EndsWith(".JPEG") Or FileName.ToUpper.EndsWith(".PNG") Then
            ' Images only add a background picture; the model stays empty.
            AddBackgroundPicture(FileName, silent)
        ElseIf FileName.ToUpper.EndsWith(".SVG") Then
            Dim svg As New SvgReader
            ModelerModel = svg.ReadToModel(FileName, Configurations)
            ScaleLengthUnits(ModelerModel, fileUnitSystem)
        ElseIf FileName.ToUpper.EndsWith(".UNV") Then
            Dim u = CreateNewModel()
            Dim hasLengthUnits As Boolean
            ' The reader reports through hasLengthUnits whether the file carried its own length
            ' units, and the IgnoreUnvUnits setting is passed in.
            Call New UnvFileReader().Read(FileName, u, hasLengthUnits, My.Settings.IgnoreUnvUnits)
            ModelerModel = u
            ' Scaling, and with it any unit prompt, happens only when the file gave no units.
            If hasLengthUnits = False Then
                ScaleLengthUnits(ModelerModel, fileUnitSystem)
            End If
        Else
            Throw New Exception("Unsupported file extension " & IO.Path.GetExtension(FileName))
        End If

        ' Runs for every branch, including the ones that leave the modeler model empty.
        If correctCollapsed Then
            MeshTools.CorrectCollapsed(ModelerModel, Nothing)
        End If

        Dim GeomBoundingBox As Boolean

        ' Only tests whether any geometry point exists, counting invisible geometry; the loop
        ' stops at the first point.
        For Each p In Geometries.BoundingPoints(True)
            GeomBoundingBox = True
            Exit For
        Next

        ' Done before the emptiness check so all parts have suggested their units.
        UpdateUnitSystem()
        ' An empty modeler model picks the starting view. Geometry wins if present; otherwise
        ' post-processing is chosen if the active solution has nodes; otherwise the PrePro default
        ' stays.
        If ModelerModel.NumNodes <= 0 Then
            If GeomBoundingBox Then
                SetGeometryActive()
            Else
                If ActiveSolutionModel.NumNodes > 0 Then
                    PostProActive = True
                End If
            End If
        End If
        ' Reset last, because assigning a solution model during loading sets it True.
        SaveChanges = False
    End Sub

    ''' <summary>
    ''' Converts a freshly read mesh into SI length units. fileUnitSystem gives the units the file
    ''' was written in; when it is Nothing, the user is asked, with the model's bounding-box size
    ''' shown and millimetres preselected when defaultToMm is True.
    ''' </summary>
    Private Sub ScaleLengthUnits(model As ModelData, fileUnitSystem As UnitSystem, Optional defaultToMm As Boolean = False)
        If model Is Nothing Then Exit Sub
        ' The prompt builds a unit system in which only the first quantity slot, the length, is
        ' set from the user's choice.
        If fileUnitSystem Is Nothing Then
            Dim AABB = model.BoundingBox(True, False)
            Dim unitForm As New frmLengthUnit(AABB.Size, defaultToMm)
            UIState.ShowForm(unitForm, True, Nothing)
            fileUnitSystem = New UnitSystem()
            fileUnitSystem(QuantityType.First) = unitForm.LengthUnit
        End If
        ' Converts the mesh from the file's units to the SI unit of that same quantity.
        model.Mesh.ChangeUnits(fileUnitSystem, False, UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.First), True)
    End Sub

    ''' <summary>
    ''' Gives an empty model sharing this project's configurations.
    ''' </summary>
    Public Function CreateNewModel() As ModelData
        'a little more efficient than deepcopying and clearing model data
        Dim m As New ModelData(Me.Configurations)
        Return m
    End Function

    ''' <summary>
    ''' Copies another project for undo snapshots and similar uses. Configurations, modeler model,
    ''' pictures, views, geometries and solution objects are deep-copied; the file name is copied as
    ''' a reference.
    ''' </summary>
    Public Sub New(ByVal deepCopyFrom As ProjectClass, ByVal referenceSolutions As Boolean)
        'deep copy constructor.
        Me.New()

        ' The source's copy state is reset before DeepCopyOnce is called on its configurations.
        deepCopyFrom.Configurations.ResetDeepCopy(False)
        ' Assigning Configurations disposes the empty collection and model made by Me.New, so
        ' ModelerModel is set right after.
        Configurations = deepCopyFrom._Configurations.DeepCopyOnce()
        ModelerModel = New ModelData(deepCopyFrom.ModelerModel)

        ' Assigned to the field rather than the property, so controls and manager are not flagged
        ' dirty.
        _FileNameForSaving = deepCopyFrom.FileNameForSaving
        _BackgroundPictures = deepCopyFrom._BackgroundPictures.DeepCopy()
        SavedViews = deepCopyFrom.SavedViews.DeepCopy()
        Geometries = deepCopyFrom.Geometries.DeepCopy()
        _SolutionObjects = deepCopyFrom._SolutionObjects.DeepCopy()
        ' Only referenceSolutions = True is accepted; False throws after everything above has been
        ' copied.
        If Not referenceSolutions Then Throw New Exception("E347345")
    End Sub

    ''' <summary>
    ''' Bit flags, so MergeFrom can report several excluded kinds at once; Solution Or Table gives
    ''' 3.
    ''' </summary>
    <Flags()>
    Public Enum MergeExcluded
        None = 0
        Solution = 1
        Table = 2
        SingleValue = 4
    End Enum

    ''' <summary>
    ''' Appends another project into this one and returns, combined with Or, the kinds of items the
    ''' configuration and solution-object merges left out.
    ''' </summary>
    Public Function MergeFrom(incomingProject As ProjectClass) As MergeExcluded
        Dim excluded As MergeExcluded = MergeExcluded.None
        ' Configurations are merged only when the incoming project came from a .liml file; other
        ' imports carry just their default configuration.
        If Not incomingProject.FileNameForSaving Is Nothing AndAlso incomingProject.FileNameForSaving.ToUpper.EndsWith(".LIML") Then
            excluded = excluded Or incomingProject.Configurations.MergeTo(Me.Configurations, Me)
        End If
        ' Geometries merge first because they return an old-to-new geometry-id map, which the
        ' model merge needs to relink components to the renumbered geometries.
        Dim geomIdOffset As Dictionary(Of Integer, Integer) = Me.Geometries.MergeFrom(incomingProject.Geometries)
        Me.ModelerModel.MergeFrom(incomingProject.ModelerModel, geomIdOffset)
        Me._BackgroundPictures.MergeFrom(incomingProject._BackgroundPictures)
        Me.SavedViews.MergeFrom(incomingProject.SavedViews)

        ' Solution objects are merged against this project's configurations, which were already
        ' extended above.
        excluded = excluded Or Me.SolutionObjects.MergeFrom(incomingProject.SolutionObjects, Me.Configurations)

        ' The incoming project's view mode carries over only for geometry or post-processing; a
        ' PrePro incoming project leaves the current mode alone.
        If incomingProject.GeometryActive Then
            SetGeometryActive()
        ElseIf incomingProject.PostProActive Then
            PostProActive = True
        End If
        Return excluded
    End Function

    ''' <summary>
    ''' Follows whichever configuration is active, so the result changes when the user switches
    ''' configurations.
    ''' </summary>
    Public ReadOnly Property ActiveSolutionModel As ModelData
        Get
            Return _Configurations.ActiveConfiguration.SolutionModel
        End Get
    End Property

    ''' <summary>
    ''' Installs a solution model into the given configuration. The value must already be a solution
    ''' model, or it throws. Steps run in order: set units, clear that configuration's graphs,
    ''' assign, create macros, generate the derived variables, then sync time.
    ''' </summary>
    Default Public WriteOnly Property SolutionModel(conf As ConfigurationClass, Optional createDefaultMacros As Boolean = False) As ModelData
        Set(value As ModelData)
            If Not value.IsSolution Then Throw New Exception("E822345")

            ' Existing macros are moved to the default unit system before new variables arrive, so
            ' both share units.
            For Each s In Me.SolutionObjects.TypeItems(Of ISolutionVariableMacro)()
                s.ChangeUnits(DefaultUnitSystem, True)
            Next

            value.FieldVariables.ChangeUnits(DefaultUnitSystem, True)
            value.TimeSteps.ChangeUnits(DefaultUnitSystem, True)
            value.Modes.ChangeUnits(DefaultUnitSystem, True)

            ' Extremes are computed once here and again below, after the macro-derived variables
            ' have been added.
            value.GenerateMaxAndMin()
            ' Graphs of the configuration's previous solution would refer to the replaced model.
            Me.Timeline.Graphs.Clear(conf)

            conf.SolutionModel = value

            ' Creates macros from the variable types the new solution contains;
            ' createDefaultMacros is passed through unchanged.
            Me.SolutionObjects.CreateMacrosFromSolutionVariables(value.FieldVariableGroup.ActiveFieldVariablesSummary.VariableTypes,
                                                                 createDefaultMacros,
                                                                 value)

            ' Builds the field variables that come from solution objects, so the second max/min
            ' pass covers them too.
            conf.SolutionModel.GenerateAllFieldVariables(Me.SolutionObjects)

            conf.SolutionModel.GenerateMaxAndMin()
            ' The model takes the timeline's current time, and the timeline then reads back the
            ' model's active time so the two agree.
            conf.SolutionModel.SetActiveTimeValue(Me.Timeline.ActiveTimeValue)
            Me.Timeline.ActiveTimeValue = conf.SolutionModel.TimeSteps.GetActiveTimeValue
            SaveChanges = True
        End Set
    End Property


    ''' <summary>
    ''' The modeler mesh. The private setter disposes the model it replaces, marks the new one fully
    ''' dirty, and rewires timeline and configurations to it.
    ''' </summary>
    Public Property ModelerModel As ModelData
        Get
            Return _ModelerModel
        End Get
        Private Set(value As ModelData)
            ' The old model is disposed, so no one may keep a reference to it after reassignment.
            If Not _ModelerModel Is Nothing Then _ModelerModel.Dispose()
            _ModelerModel = value
            _ModelerModel.ViewChanges.HeavyGraphics = True
            _ModelerModel.ViewChanges.LightGraphics = True
            _ModelerModel.ViewChanges.Manager = True
            ' The timeline reads preprocessor time steps and their settings from whichever model
            ' is current.
            Me.Timeline.PreProcessorTimeSteps = _ModelerModel.TimeSteps
            Me.Timeline.PreProcessorTimeStepSettings = _ModelerModel.TimeStepSettings
            ' Requires Configurations to be assigned already, or this line fails.
            Configurations.ModelerDisplayInvalidator = _ModelerModel.DisplayInvalidator
        End Set
    End Property


    Public ReadOnly Property Geometry() As GeometryCollection
        Get
            Return Geometries
        End Get
    End Property
    ''' <summary>
    ''' Setting the name marks controls and manager dirty so the title and tree pick it up.
    ''' </summary>
    Public Property FileNameForSaving() As String
        Get
            Return _FileNameForSaving
        End Get
        Set(ByVal Value As String)
            _FileNameForSaving = Value
            ViewChanges.Controls = True
            ViewChanges.Manager = True
        End Set
    End Property

    ''' <summary>
    ''' Turns a user-typed path into a usable one. "&lt;f&gt;" is replaced by the current file's
    ''' name without extension. An empty result stays empty, a rooted path is returned as is, and a
    ''' relative path is placed in the current file's directory. Example: "&lt;f&gt;_out\res.txt"
    ''' with current file "D:\jobs\beam.liml" gives "D:\jobs\beam_out\res.txt".
    ''' </summary>
    Private Function UserPathify(userPath As String, pathOfCurrentFile As String) As String
        userPath = userPath.Replace("<f>", Path.GetFileNameWithoutExtension(pathOfCurrentFile))
        If userPath = "" Then Return ""
        If Path.IsPathRooted(userPath) Then
            Return userPath
        End If
        ' With no current file, a relative path is returned unchanged and so resolves against the
        ' process's current directory.
        If Not pathOfCurrentFile = "" Then
            Return IO.Path.Combine(Path.GetDirectoryName(Path.GetFullPath(pathOfCurrentFile)), userPath)
        Else
            Return userPath
        End If
    End Function

    ''' <summary>
    ''' The save name is read now and captured, so a later rename does not change what the returned
    ''' delegate resolves against.
    ''' </summary>
    Public Function UserPathify() As DelegateStringToString
        Dim currentFile = Me.FileNameForSaving
        Return Function(userPath) Me.UserPathify(userPath, currentFile)
    End Function

    'Deletes solution data from a file stored on the hard drive
    Public Shared Sub ClearSolutions(fileName As String)
        ' Rewrites the file in place with every solution element directly under the liml root
        ' removed.
        Dim doc As New XmlDocument()
        doc.Load(fileName)

        'delete "/liml/solution"
        Dim iterator As XPath.XPathNodeIterator = doc.CreateNavigator().Select("/")
        iterator.Current.MoveToRoot()
        iterator.Current.MoveToChild("liml", "")
        ' DeleteSelf leaves the navigator on the parent, so the next MoveToChild finds the
        ' following solution element until none are left.
        If iterator.Current.MoveToChild("solution", "") Then
            Do
                iterator.Current.DeleteSelf()
            Loop While iterator.Current.MoveToChild("solution", "")
        End If

        ' The document is saved back even when nothing was removed.
        doc.Save(fileName)

    End Sub

    ''' <summary>
    ''' Writer settings shared by all project XML output: indented, fragment conformance so no XML
    ''' declaration is written, and UTF-8 without a byte-order mark.
    ''' </summary>
    Public Shared Function ReadableXmlSettings() As System.Xml.XmlWriterSettings
        Dim xmlsettings = New System.Xml.XmlWriterSettings
        xmlsettings.Indent = True
        xmlsettings.ConformanceLevel = Xml.ConformanceLevel.Fragment

        Dim myUTF8Encoding As Encoding = New UTF8Encoding(False)

        xmlsettings.Encoding = myUTF8Encoding

        Return xmlsettings
    End Function


    ''' <summary>
    ''' Loads a project XML file into this object. The order matters: solution-object macros and
    ''' configurations come first, then geometries, pictures and views, then the modeler model,
    ''' whose geometry links are checked against the geometries already read. referencePath resolves
    ''' relative geometry and picture paths.
    ''' </summary>
    Private Sub ReadLimlFile(fileName As String, referencePath As String, cameFromV78File As Boolean)

        ' Clears read errors left from an earlier read.
        FileReadErrorReset()

        Dim doc As New XPath.XPathDocument(fileName)
        Dim iterator As XPath.XPathNodeIterator = doc.CreateNavigator().Select("/")
        iterator.Current.MoveToRoot()
        iterator.Current.MoveToChild("liml", "")

        'file version
        Dim FileVersion As Integer

        ' Converted files get version 0, so every old-format branch below applies.
        If cameFromV78File Then
            FileVersion = 0
        Else
            FileVersion = CommonUtilities.ValInt(iterator.Current.GetAttribute("version", ""))
            ' Files whose version number is above 37 only trigger a warning; reading continues.
            If FileVersion > 37 Then
                MsgBox("Warning: This file was created with a future version of Bridador (" & CType(FileVersion, String) & "). Some features might not work correctly.")
            End If
        End If

        'V33 strain
        Dim V33Strain As V33StrainConverter.Meaning = V33StrainConverter.DecideConversion(iterator, FileVersion)

        ' Files of version 6 or lower keep macros and related objects inside a solution element,
        ' newer files at root level. The navigator is moved back to the root afterwards.
        If FileVersion <= 6 Then
            If iterator.Current.MoveToChild("solution", "") Then
                _SolutionObjects.ReadLimlFileFieldMacros(iterator, V33Strain)
                _SolutionObjects.ReadLimlFile2ndThings(iterator, _Configurations, V33Strain)
                iterator.Current.MoveToParent()
            End If
        Else
            _SolutionObjects.ReadLimlFileFieldMacros(iterator, V33Strain)
        End If

        ' The macro-creation callback lets configurations build macros for each solution they
        ' read.
        Me.Configurations.ReadLimlFile(iterator, FileVersion, AddressOf Me.SolutionObjects.CreateMacrosFromSolutionVariables, V33Strain)

        ' Runs for every version, including 6 or lower, which already read these from inside the
        ' solution element.
        _SolutionObjects.ReadLimlFile2ndThings(iterator, _Configurations, V33Strain)
        Geometries.ReadLimlFile(iterator, referencePath)
        _BackgroundPictures.ReadLimlFile(iterator, referencePath)
        SavedViews.ReadLimlFile(iterator)

        ' Created only after configurations are read, because the model takes them and the
        ' Configurations setter would dispose an earlier model.
        ModelerModel = New ModelData(Configurations)
        ModelerModel.ReadLimlFile(iterator, FileVersion, Nothing, V33Strain, Nothing)

        ' Named selections and components pointing at geometry ids not present among the loaded
        ' geometries are cleaned up.
        ModelerModel.NamedSelections.CleanBrokenLinks(Function(geomid) (Geometries.GetByGeomId(geomid) IsNot Nothing),
                                                      Me.ModelerModel)
        ModelerModel.Components.CleanBrokenLinks(Function(geomid) (Geometries.GetByGeomId(geomid) IsNot Nothing))
        ' Runs last, since it needs both loaded components and geometries.
        CopyColorsToGeometries()
    End Sub

    'also used for creating deep copies
    Public Sub SaveLimlFile(fileName As String, includeSolutions As Boolean, bgw As SlowThreadBgw)
        ' One progress stage per configuration, plus one.
        If Not bgw Is Nothing Then
            bgw.NumStages = 1 + Me.Configurations.Configurations.Count
            bgw.ReportProgress(0)
        End If
        Dim fn As String = fileName

        Dim f2 As System.IO.FileInfo
        f2 = My.Computer.FileSystem.GetFileInfo(fn)
        ' An existing read-only file is reported and left untouched; nothing is written.
        If f2.Exists And f2.IsReadOnly Then
            CommonCode.ShowMsgBox(fileName & vbCrLf & "This file is set to read-only.", MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If
        ' WriteLiml closes the writer itself.
        Using limlWriter As Xml.XmlWriter = Xml.XmlWriter.Create(fn, Me.ReadableXmlSettings)
            WriteLiml(limlWriter, includeSolutions, bgw)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the project XML as a string.
    ''' </summary>
    Public Function LimlText(includeSolutions As Boolean) As String
        'probably slow. Use for tests only
        Dim sets = Me.ReadableXmlSettings
        ' LF-only line breaks make the text the same on every platform.
        sets.NewLineChars = vbLf  'eliminate likely unwanted carriage returns in all text outputs
        Using strWriter As New System.IO.StringWriter
            Using limlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(strWriter, sets)
                ' A fresh SlowThreadBgw stands in for progress reporting.
                WriteLiml(limlWriter, includeSolutions, New SlowThreadBgw)
            End Using
            Return strWriter.ToString
        End Using
    End Function

    ''' <summary>
    ''' Writes one liml element: a current version attribute, then configurations, geometries,
    ''' modeler model, pictures, views and solution objects, then optionally every configuration's
    ''' solution. ReadLimlFile reads these sections back.
    ''' </summary>
    Private Sub WriteLiml(Writer As Xml.XmlWriter, includeSolutions As Boolean, bgw As SlowThreadBgw)
        Writer.WriteStartElement("liml")
        Writer.WriteAttributeString("version", "", LimlTools.VersionCurrent)

        'version
        Configurations.WriteLimlFile(Writer)
        ' Paths are written relative to the save target's directory, so FileNameForSaving should
        ' already hold the new name.
        Geometries.WriteLimlFile(Writer, Path.GetDirectoryName(FileNameForSaving))
        ModelerModel.WriteLimlFile(Writer, bgw)
        _BackgroundPictures.WriteLimlFile(Writer, Path.GetDirectoryName(FileNameForSaving))
        SavedViews.WriteLimlFile(Writer)
        _SolutionObjects.WriteLimlFile(Writer)

        If includeSolutions Then Configurations.WriteSolutionsLimlFile(Writer, bgw)

        Writer.WriteEndElement()
        ' Closes the writer even though the callers also dispose it.
        Writer.Close()
    End Sub


    ''' <summary>
    ''' Exports the project in the format given by the extension, or as a command file when
    ''' ansysCommandFile is True. A license check on node count runs first. silent suppresses
    ''' prompts and messages; some exports then fall back to SI units.
    ''' </summary>
    Public Sub SaveToFile(ByVal FileName As String, ByVal stlAscii As Boolean, ByVal ansysCommandFile As Boolean,
                          ByVal meshOnly As Boolean, silent As Boolean, bgw As SlowThreadBgw)

        Dim ext As String = Path.GetExtension(FileName).ToUpper

        Select Case ext

            ' PNG screenshots skip the license check.
            Case ".PNG"

            Case Else
                Dim DoNotSaveWarning As String
                ' PVD exports solution data, so the active solution's node count is checked; every
                ' other format checks the modeler's.
                If ext = ".PVD" Then
                    If Not (New ALicense).SaveSolveOrScriptAllowed(Me.ActiveSolutionModel.NumNodes, DoNotSaveWarning) Then
                        ShowMsgBox("Cannot save. " & vbCrLf & DoNotSaveWarning, MsgBoxStyle.OkOnly, Nothing)
                        Exit Sub
                    End If
                Else
                    If Not (New ALicense).SaveSolveOrScriptAllowed(Me.ModelerModel.NumNodes, DoNotSaveWarning) Then
                        ShowMsgBox("Cannot save. " & vbCrLf & DoNotSaveWarning, MsgBoxStyle.OkOnly, Nothing)
                        Exit Sub
                    End If
                End If
        End Select

        ' Shown before exports that write SI units.
        Dim unitMessage As String = "All quantities will be saved in the m,kg,s,K unit system."

        If ansysCommandFile Then
            If Not silent Then
                ShowMsgBox(unitMessage, MsgBoxStyle.OkOnly, Nothing)
            End If
            Dim ansysfile As New AnsysFileWriter(Me.ModelerModel)
            ' On a failed write the error text is in the written file, so only a pointer to it is
            ' shown.
            If Not ansysfile.Write(FileName) Then
                If Not silent Then
                    ShowMsgBox("Error writing file. See file contents for error messages.", MsgBoxStyle.OkOnly, Nothing)
                End If
                Exit Sub
            End If
        Else
            Select Case Path.GetExtension(FileName).ToUpper

                Case ".PNG"
                    frmMain.SavePicture(FileName)

                Case ".MSH"
                    If Not silent Then
                        ShowMsgBox(unitMessage, MsgBoxStyle.OkOnly, Nothing)
                    End If

                    GmshFile.Write(Me.ModelerModel, FileName)

                Case ".COMM"
                    If Not silent Then
                        ShowMsgBox(unitMessage, MsgBoxStyle.OkOnly, Nothing)
                    End If
                    Try
                        CodeAsterStudyFiles.Write(Me.ModelerModel, Me.SolutionObjects, FileName)
                    Catch ex As Exception
                        ' In silent mode the exception reaches the caller instead of a message
                        ' box.
                        If silent Then Throw
                        ShowMsgBox("Error writing code_aster files." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, Nothing)
                    End Try


                Case ".PVD"
                    If Not silent Then
                        Dim numfiles As String
                        ' The warning counts one .vtu per time step, else one per mode, else a
                        ' single file; 20 time steps give "Caution: 20 .vtu files".
                        If ActiveSolutionModel.TimeSteps.Count > 0 Then
                            numfiles = "Caution: " & ActiveSolutionModel.TimeSteps.Count & " .vtu files will also be generated."
                        ElseIf ActiveSolutionModel.Modes.Count > 0 Then
                            numfiles = "Caution: " & ActiveSolutionModel.Modes.Count & " .vtu files will also be generated."
                        Else
                            numfiles = "1 .vtu file will also be generated."
                        End If
                        ShowMsgBox(unitMessage & vbCrLf & vbCrLf & numfiles, MsgBoxStyle.OkOnly, Nothing)
                    End If
                    ParaviewFile.WritePvdPlusVtu(Me, FileName)


                Case ".INP"
                    Dim InpModel As InpModel
                    ' Mesh-only export asks for a length unit. In silent mode the unit system
                    ' stays empty.
                    If meshOnly Then
                        Dim inpUnits As New UnitSystem
                        If Not silent Then
                            Dim Form As New frmLengthUnit(Nothing, False)
                            UIState.ShowForm(Form, True, Nothing)
                            inpUnits(QuantityType.First) = Form.LengthUnit
                        End If
                        InpModel = (New ModelToInpConverter).Convert(Me.ModelerModel, Me.SolutionObjects, inpUnits, Nothing)
                    Else
                        If Not silent Then
                            ShowMsgBox(unitMessage, MsgBoxStyle.OkOnly, Nothing)
                        End If
                        ' Full export passes Nothing, meaning the SI units named in the message.
                        InpModel = (New ModelToInpConverter).Convert(Me.ModelerModel, Me.SolutionObjects, Nothing, Nothing)
                    End If
                    InpModel.ToInpFile.WriteInpFile(FileName)

                    ' Conversion errors are collected rather than thrown; the file is written
                    ' before they are shown.
                    Dim errs As List(Of ErrorMessage) = InpModel.ToInpErrors
                    If Not silent And errs.Count > 0 Then
                        Dim frm As New Bridador.frmErrorList
                        Dim errStrings As New List(Of String)
                        For Each message In errs
                            errStrings.Add(message.ToString)
                        Next
                        frm.SetMessages("Errors generating .inp file", errStrings, Nothing, False)
                        UIState.ShowForm(frm, True, Nothing)
                    End If

                Case ".RAD"
                    Dim f As New RadiossWriter(FileName, Me.ModelerModel, Me.SolutionObjects)
                    f.WriteFile()

                Case ".BDF"
                    Dim f As New NastranWriter(FileName, Me.ModelerModel, Me.SolutionObjects)
                    f.WriteFile()
                    Dim errs As System.Collections.Generic.List(Of String) = f.ErrorMessages
                    If Not silent And errs.Count > 0 Then
                        Dim frm As New Bridador.frmErrorList
                        frm.SetMessages("Errors generating .bdf file", f.ErrorMessages, Nothing, False)
                        UIState.ShowForm(frm, True, Nothing)
                    End If


                Case ".STL"
                    ' Defaults to the SI length unit; the prompt, shown unless silent, lets the
                    ' user pick another.
                    Dim unitOfShortestLength As UnitClass = UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.First)
                    If Not silent Then
                        Dim Form As New frmLengthUnit(Nothing, True)
                        UIState.ShowForm(Form, True, Nothing)
                        unitOfShortestLength = Form.LengthUnit
                    End If
                    If stlAscii Then
                        Call StlFile.WriteSTLasciiFile(ModelerModel, FileName, unitOfShortestLength)
                    Else
                        Call StlFile.WriteSTLBinaryFile(ModelerModel, FileName, unitOfShortestLength)
                    End If
                Case ".LIML"
                    ' The license check uses the largest solution node count over all
                    ' configurations, since every solution is saved.
                    Dim MaxNodes As Integer
                    For Each c In Configurations.Configurations
                        MaxNodes = Math.Max(MaxNodes, c.SolutionModel.NumNodes)
                    Next
                    Dim DoNotSaveWarning As String
                    If Not (New ALicense).SaveSolveOrScriptAllowed(MaxNodes, DoNotSaveWarning) Then
                        ShowMsgBox("Cannot save. " & vbCrLf & DoNotSaveWarning, MsgBoxStyle.OkOnly, Nothing)
                        Exit Sub
                    End If

                    ' Cleared before writing, so a failed write still leaves it False.
                    SaveChanges = False

                    ' Set before writing, so relative geometry and picture paths use the new
                    ' directory and the title updates.
                    FileNameForSaving = FileName
                    SaveLimlFile(FileName, True, bgw)

                Case Else
                    ShowMsgBox("Cannot save this file format", MsgBoxStyle.OkOnly, Nothing)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Runs onOK directly when there is nothing to save or the user answers No. Yes passes onOK to
    ''' the main form's save routine. Cancel returns without calling it.
    ''' </summary>
    Public Sub PromptSaveChanges(onOK As DelegateParameterlessSub)
        If Me.SaveChanges Then
            Select Case MessageBox.Show("Save changes?", "", MessageBoxButtons.YesNoCancel)
                Case DialogResult.No
                    onOK()
                Case DialogResult.Yes
                    frmMain.Save(onOK)
                Case DialogResult.Cancel
                    Exit Sub
            End Select
        Else
            onOK()
        End If
    End Sub

#Region "Undo functions and data"

    ''' <summary>
    ''' Undo history, oldest first. Each image is a project snapshot.
    ''' </summary>
    Private UndoImages As New LinkedList(Of UndoImage)
    ''' <summary>
    ''' Node whose image Undo would install next. Nothing means nothing is left to undo; nodes after
    ''' it are redo steps.
    ''' </summary>
    Private UndoCurrentItem As LinkedListNode(Of UndoImage)
    ''' <summary>
    ''' Set once old images have been dropped; HasChanged then reports a change even after undoing
    ''' everything kept.
    ''' </summary>
    Private UndoBufferTrimmed As Boolean = False

    ''' <summary>
    ''' Records a snapshot of the current state before an edit, after trimming the history to the
    ''' size budget and dropping redo steps. Also marks the project changed and refreshes units and
    ''' model caches.
    ''' </summary>
    Public Sub SaveForUndo()
        ' Budget in kB, compared against the sum of each image's MemoryEstimatekB.
        Dim UndoBufferLimit As Integer = 500 * 1000

        SaveChanges = True

        If UndoImages.Count > 0 Then
            Dim TotalBytes As Integer = 0

            'Find out how big each image is, starting with the most recent
            Dim lastItem As LinkedListNode(Of UndoImage) = UndoImages.Last
            ' Sums sizes from the newest image backwards until the budget is reached. Example with
            ' 200000 kB images X, A, B, C, D: after D, C and B the total is 600000 and lastItem
            ' stops on A.
            Do
                TotalBytes += lastItem.Value.MemoryEstimatekB
                lastItem = lastItem.Previous
            Loop While TotalBytes < UndoBufferLimit And Not lastItem Is Nothing

            'Remove the earliest items until we are within the buffer limit
            While Not lastItem Is Nothing AndAlso Not (UndoImages.First Is lastItem)
                ' Removes every image older than lastItem; in the example only X goes, so A is
                ' kept though it was not counted.
                UndoImages.RemoveFirst()
                UndoBufferTrimmed = True
            End While

            'remove any redo options
            While Not UndoImages.Last Is UndoCurrentItem
                ' Redo steps after the current node are discarded. If the current node is Nothing,
                ' the whole list empties, which also ends the loop.
                UndoImages.RemoveLast()
            End While
        End If


        ' The new snapshot becomes the current node, so Undo installs it.
        UndoCurrentItem = UndoImages.AddLast(New UndoImage(Me, True))

        ' The unit update goes through CommonCode.Project.
        CommonCode.Project.UpdateUnitSystem()
        ModelerModel.InvalidateHasElectrostaticBCs()
        ModelerModel.DisplayInvalidator.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' Installs the current node's snapshot, which swaps it with the live state, and steps back one
    ''' node.
    ''' </summary>
    Public Sub Undo()
        If CanUndo() Then
            InstallUndoImage(UndoCurrentItem.Value)
            UndoCurrentItem = UndoCurrentItem.Previous
        End If
    End Sub

    ''' <summary>
    ''' Installs the node after the current one, or the first node when everything has been undone,
    ''' and makes it current.
    ''' </summary>
    Public Sub Redo()

        Dim nextItem As LinkedListNode(Of UndoImage)
        If CanRedo(nextItem) Then
            InstallUndoImage(nextItem.Value)
            UndoCurrentItem = nextItem
        End If
    End Sub

    ''' <summary>
    ''' Swaps live state with a snapshot. The image's parts become the project's, and through ByRef
    ''' the caller's node receives a snapshot of the replaced state, so the same node can later be
    ''' swapped back for redo.
    ''' </summary>
    Private Sub InstallUndoImage(ByRef image As UndoImage)
        ModelerModel.NamedSelections.ClearTemporary()
        Timeline.Graphs.Clear()
        ' Taken before anything is replaced, so it holds the state being left.
        Dim formerProject As New UndoImage(Me, False)
        ' Configurations goes first: its setter disposes the old collection and clears the modeler
        ' model, which the next assignment replaces.
        Configurations = image.Configurations
        Configurations.Invalidate()
        ModelerModel = image.Model
        Geometries = image.Geometries
        Geometries.InvalidateDisplay()
        SolutionObjects = image.SolutionObjects
        BackgroundPictures = image.BackgroundPictures
        SavedViews = image.SavedViews
        ' Writes back into the node's Value through the ByRef argument.
        image = formerProject
    End Sub

    Private Overloads Function CanUndo() As Boolean
        Return Not UndoCurrentItem Is Nothing
    End Function

    ''' <summary>
    ''' nextItem returns the node Redo would install, or Nothing when there is none.
    ''' </summary>
    Private Overloads Function CanRedo(Optional ByRef nextItem As LinkedListNode(Of UndoImage) = Nothing) As Boolean
        If UndoCurrentItem Is Nothing Then
            nextItem = UndoImages.First
        Else
            nextItem = UndoCurrentItem.Next
        End If
        Return Not nextItem Is Nothing
    End Function

    'indicates that the application should prompt to save
    Public Function HasChanged() As Boolean
        ' True if any undo step exists or the history was ever trimmed.
        Return CanUndo() Or UndoBufferTrimmed
    End Function

#End Region

    ''' <summary>
    ''' Time control shared by the views. The setters of ModelerModel and Configurations keep it
    ''' pointed at the current model and collection.
    ''' </summary>
    Public ReadOnly Timeline As New TimelineController

    Public SolutionComponentsNodeExpanded As Boolean = False


    ''' <summary>
    ''' Builds the manager tree's top-level nodes and clears the manager dirty flag.
    ''' </summary>
    Public Function ManagerTreeNodes() As List(Of TreeNode)
        Dim treeNodes As New List(Of TreeNode)

        'code is here to allow changes in thing order
        Dim beforeGeomNodes As New List(Of TreeNode)
        Dim afterGeomNodes As New List(Of TreeNode)

        ' Modeler nodes tagged "beforegeometry" go ahead of the geometry node; all others follow
        ' it.
        For Each nd In ModelerModel.ManagerTreeNodes(Me)
            If nd.Tag = "beforegeometry" Then
                beforeGeomNodes.Add(nd)
            Else
                afterGeomNodes.Add(nd)
            End If
        Next

        treeNodes.AddRange(beforeGeomNodes)
        ' The geometry node gets the modeler model, which it needs to build its contents.
        treeNodes.Add(Geometries.ManagerTreeNode(ModelerModel))

        treeNodes.AddRange(afterGeomNodes)
        treeNodes.AddRange(_BackgroundPictures.ManagerTreeNodes())
        treeNodes.AddRange(SavedViews.ManagerTreeNodes())
        CommonCode.GraphicsTimer?.BeginSection("ProjectClass.ManagerTreeNodes solution")
        treeNodes.AddRange(ActiveSolutionModel.ManagerTreeNodes(Me))
        CommonCode.GraphicsTimer?.EndSection()
        ' Configurations.Manager runs after the tree is built, and before the dirty flag is
        ' cleared.
        Configurations.Manager()
        ViewChanges.Manager = False
        Return treeNodes
    End Function


    ''' <summary>
    ''' Brings the main form's menus, buttons, title and status bar in line with the project. Undo
    ''' and redo buttons and the status bar update on every call. The large block runs only when
    ''' this object, the UI state or the display settings flagged their controls dirty; those flags
    ''' are cleared at the end.
    ''' </summary>
    Public Sub RenderControls(ByVal mainForm As frmMain, ByVal timeGraph As ZedGraph.ZedGraphControl)

        ' Undo and redo stay disabled while open cracks or the exploded view is on.
        mainForm.BtnUndo.Enabled = (Not UIState.OpenCracks And Not UIState.ExplodedView) And CanUndo()
        mainForm.mnuUndo.Enabled = (Not UIState.OpenCracks And Not UIState.ExplodedView) And CanUndo()
        mainForm.BtnRedo.Enabled = Not UIState.OpenCracks And Not UIState.ExplodedView And CanRedo()
        mainForm.mnuRedo.Enabled = Not UIState.OpenCracks And Not UIState.ExplodedView And CanRedo()

        If ViewChanges.Controls Or UIState.ViewChanges.Controls Or DisplayInfo.ViewChanges.Controls Then

            ' Layout is suspended on every top-level control while many properties change, and
            ' resumed below.
            For Each ctrl As Control In mainForm.Controls
                ctrl.SuspendLayout()
            Next

            'default title
            Dim bridadorTitle As String = "Bridador " & LimlTools.VersionCurrent
            If FileNameForSaving = "" Then
                mainForm.Text = bridadorTitle
            Else
                mainForm.Text = Path.GetFileName(FileNameForSaving) & " - " & bridadorTitle
            End If
            Dim AL As New ALicense
            Dim isNcl, isEval As Boolean
            Dim ev As Date
            ' The license check appends a suffix to the title: non-commercial, an expiry date, or
            ' free version when the check fails.
            If AL.MasterCheck(isNcl, isEval, ev, Nothing, Nothing) Then
                If isNcl Then
                    mainForm.Text &= " (non-commercial)"
                ElseIf isEval Then
                    mainForm.Text &= " (valid until " & ev.ToString("yyyy-MM-dd") & ")"
                End If
            Else
                mainForm.Text &= " (free version)"
            End If
            mainForm.toolbarPost.Enabled = (ActiveThing = ActiveThingType.PostPro)
            mainForm.toolbarModeler.Enabled = (ActiveThing = ActiveThingType.PrePro)

            ' Measurement, selection and display tools need a mesh, so they are disabled in the
            ' geometry view.
            Dim preOrPostProcessing = (ActiveThing = ActiveThingType.PrePro) Or (ActiveThing = ActiveThingType.PostPro)
            mainForm.ToolBarSelectMethod.Enabled = preOrPostProcessing
            For Each obj As ToolStripItem In mainForm.mnuEdit.DropDownItems
                obj.Enabled = preOrPostProcessing
            Next
            mainForm.mnuInvertSelection.Enabled = True
            mainForm.mnuDelete.Enabled = (ActiveThing = ActiveThingType.PrePro)

            mainForm.toolBarSelectionMode.Enabled = preOrPostProcessing

            mainForm.mnuOpenCracks.Enabled = preOrPostProcessing
            mainForm.cmdExitOpenCracks.Visible = UIState.OpenCracks Or UIState.ExplodedView

            mainForm.MnuExplodedView.Enabled = True

            mainForm.btnShowLoads.Enabled = preOrPostProcessing
            mainForm.mnuShowLoadsAndConstraints.Enabled = preOrPostProcessing
            mainForm.btnNodeElementNumbers.Enabled = preOrPostProcessing
            mainForm.mnuShowNodeAndElementNumbers.Enabled = preOrPostProcessing
            mainForm.btnElementAxes.Enabled = preOrPostProcessing
            mainForm.mnuShowElementAxes.Enabled = preOrPostProcessing

            mainForm.btnThickShells.Enabled = preOrPostProcessing
            mainForm.mnuShowElementThickness.Enabled = preOrPostProcessing

            mainForm.btnHiddenLine.Enabled = preOrPostProcessing
            mainForm.mnuShowElementSurfaces.Enabled = preOrPostProcessing

            mainForm.btnModelEdges.Enabled = True
            mainForm.mnuShowModelEdges.Enabled = True
            mainForm.btnWireFrame.Enabled = preOrPostProcessing
            mainForm.mnuShowElementEdges.Enabled = preOrPostProcessing

            mainForm.CuttingPlaneScrollBar.Enabled = True

            mainForm.mnuMeshTools.Enabled = (ActiveThing = ActiveThingType.PrePro)

            mainForm.btnAnimate.Enabled = Not CommonCode.Project.ActiveSolutionModel.HasTime
            mainForm.btnStopAnimation.Visible = UIState.IsAnimating

            mainForm.mnuTapeMeasure.Enabled = preOrPostProcessing
            mainForm.btnTapeMeasure.Enabled = preOrPostProcessing
            mainForm.mnuSurfaceArea.Enabled = preOrPostProcessing
            mainForm.mnuMass.Enabled = preOrPostProcessing
            mainForm.mnuVolume.Enabled = preOrPostProcessing
            mainForm.MnuCenterOfMass.Enabled = preOrPostProcessing
            mainForm.SelectDuplicateElementsToolStripMenuItem.Enabled = preOrPostProcessing

            mainForm.mnuSelectRectangle.Checked = UIState.MouseMode = MouseModeType.SelectRectangle
            mainForm.btnRectangleSelect.Checked = UIState.MouseMode = MouseModeType.SelectRectangle
            mainForm.mnuSelectCircle.Checked = UIState.MouseMode = MouseModeType.SelectCircle
            mainForm.btnCircleSelect.Checked = UIState.MouseMode = MouseModeType.SelectCircle
            mainForm.mnuSelectPaint.Checked = UIState.MouseMode = MouseModeType.SelectPaint
            mainForm.btnPaintSelect.Checked = UIState.MouseMode = MouseModeType.SelectPaint
            mainForm.mnuEdgeDetectingSelection.Checked = UIState.MouseMode = MouseModeType.SelectEdgeDetecting
            mainForm.btnEdgeDetectingSelection.Checked = UIState.MouseMode = MouseModeType.SelectEdgeDetecting

            mainForm.mnuTapeMeasure.Checked = UIState.MouseMode = MouseModeType.TapeMeasure
            mainForm.btnTapeMeasure.Checked = UIState.MouseMode = MouseModeType.TapeMeasure

            mainForm.mnuOpenCracks.Checked = UIState.OpenCracks
            mainForm.MnuExplodedView.Checked = UIState.ExplodedView

            mainForm.UpdateDeformedButtonIcon()

            ' Menu texts are reset to bare axis pairs first, so the view names appended below do
            ' not pile up over repeated calls.
            mainForm.mnuXY.Text = "XY "
            mainForm.mnuYX.Text = "YX "
            mainForm.mnuZY.Text = "ZY "
            mainForm.mnuYZ.Text = "YZ "
            mainForm.mnuZX.Text = "ZX "
            mainForm.mnuXZ.Text = "XZ "

            For Each d In {ViewSettings.PresetRotationsByName.Top, ViewSettings.PresetRotationsByName.Left,
                                ViewSettings.PresetRotationsByName.Right, ViewSettings.PresetRotationsByName.Front,
                                ViewSettings.PresetRotationsByName.Bottom, ViewSettings.PresetRotationsByName.Back}

                ' Maps each named view onto the axis pair it currently uses, so the name and icon
                ' land on the matching menu item.
                Dim pr As ViewSettings.PresetRotations = DisplayInfo.PresetRotationNameToAxes(d)

                'ought to be a list of tuples
                Dim menuItem As ToolStripMenuItem
                Select Case pr
                    Case ViewSettings.PresetRotations.XY
                        menuItem = mainForm.mnuXY
                    Case ViewSettings.PresetRotations.YX
                        menuItem = mainForm.mnuYX
                    Case ViewSettings.PresetRotations.ZY
                        menuItem = mainForm.mnuZY
                    Case ViewSettings.PresetRotations.YZ
                        menuItem = mainForm.mnuYZ
                    Case ViewSettings.PresetRotations.ZX
                        menuItem = mainForm.mnuZX
                    Case ViewSettings.PresetRotations.XZ
                        menuItem = mainForm.mnuXZ
                End Select

                Dim view As String = Nothing
                Dim img As Bitmap = Nothing
                Select Case d
                    Case ViewSettings.PresetRotationsByName.Top
                        view = "(top)"
                        img = My.Resources.viewtop
                    Case ViewSettings.PresetRotationsByName.Bottom
                        view = "(bottom)"
                        img = My.Resources.viewbottom
                    Case ViewSettings.PresetRotationsByName.Left
                        view = "(left)"
                        img = My.Resources.viewleft
                    Case ViewSettings.PresetRotationsByName.Right
                        view = "(right)"
                        img = My.Resources.viewright
                    Case ViewSettings.PresetRotationsByName.Back
                        view = "(back)"
                        img = My.Resources.viewback
                    Case ViewSettings.PresetRotationsByName.Front
                        view = "(front)"
                        img = My.Resources.viewfront

                End Select
                menuItem.Text &= view
                menuItem.Image = img

            Next

            ' Toolbar view buttons copy the texts and icons just set on the menu items.
            mainForm.btnViewXY.Text = mainForm.mnuXY.Text
            mainForm.btnViewYX.Text = mainForm.mnuYX.Text
            mainForm.btnViewZY.Text = mainForm.mnuZY.Text
            mainForm.btnViewYZ.Text = mainForm.mnuYZ.Text
            mainForm.btnViewZX.Text = mainForm.mnuZX.Text
            mainForm.btnViewXZ.Text = mainForm.mnuXZ.Text

            mainForm.btnViewXY.Image = mainForm.mnuXY.Image
            mainForm.btnViewYX.Image = mainForm.mnuYX.Image
            mainForm.btnViewZY.Image = mainForm.mnuZY.Image
            mainForm.btnViewYZ.Image = mainForm.mnuYZ.Image
            mainForm.btnViewZX.Image = mainForm.mnuZX.Image
            mainForm.btnViewXZ.Image = mainForm.mnuXZ.Image

            mainForm.mnuLabs.Visible = My.Settings.Labs
            mainForm.InitialDisplacementsForModeSuperpositionToolStripMenuItem.Checked = UIState.InitialDisplacement
            mainForm.mnuIgnoreUnvUnits.Checked = My.Settings.IgnoreUnvUnits
            mainForm.MnuPerspective.Checked = UIState.Perspective
            mainForm.COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem.Checked = UIState.CouplingOptions
            mainForm.ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem.Checked = UIState.ComplexAnimation
            mainForm.PreservefrdNodeNumberingToolStripMenuItem.Checked = UIState.PreserveFrdNodeNumbering
            mainForm.Mnu2DBeamAndTrussElements.Checked = My.Settings.BeamTruss2D
            mainForm.ExtraCCXBeamFeaturesToolStripMenuItem.Checked = My.Settings.ExtraCCXBeamFeatures
            mainForm.FEMasterToolStripMenuItem.Checked = UIState.FemasterEnabled

            For Each ctrl As Control In mainForm.Controls
                ctrl.ResumeLayout()
            Next


            ' Edge-angle and explode controls take the current view's background color: the
            ' solution background in post-processing, else the normal one.
            Dim colorGradientKeyColor As Color
            If CommonCode.Project.PostProActive Then
                colorGradientKeyColor = My.Settings.BackgroundColorSolution
            Else
                colorGradientKeyColor = My.Settings.BackgroundColor
            End If
            mainForm.TrkEdgeAngle.BackColor = colorGradientKeyColor
            mainForm.LblEdgeAngle.BackColor = colorGradientKeyColor


            ' The edge-angle slider shows only in the two selection modes that use it.
            Dim pauseControlsVisible = UIState.MouseMode = MouseModeType.SelectEdgeDetecting Or
                UIState.MouseMode = MouseModeType.SelectPaint
            mainForm.TrkEdgeAngle.Visible = pauseControlsVisible
            mainForm.LblEdgeAngle.Visible = pauseControlsVisible

            mainForm.TrkExplode.BackColor = colorGradientKeyColor
            mainForm.TrkExplode.Visible = UIState.ExplodedView

        End If

        ' The color key range adjuster is updated only in post-processing and is hidden otherwise.
        If PostProActive Then
            mainForm.UpdateColorKeyRangeAdjuster(Me.DisplayInfo, Me.ActiveSolutionModel)
        Else
            mainForm.ColorKeyRangeAdjuster.Visible = False
        End If

        ' A graphics error takes the status bar, with line breaks removed; otherwise it shows
        ' selected surfaces in geometry view, or element, node and selection counts for the active
        ' model.
        If Not UIState.GraphicsError = "" Then
            mainForm.Status.Text = "Error: " & UIState.GraphicsError.Replace(vbCrLf, "")
        Else
            If GeometryActive Then
                mainForm.Status.Text = "Selected surfaces:" & Str(Geometry.SelectedSurfaces.Count)
            Else
                mainForm.Status.Text = "Elements:" & Str(Me.ActiveModel().AllRealElementIds.Count) &
                "     Nodes:" & Str(ActiveModel().NumNodes) &
                "     Selected " & ActiveModel().NamedSelections.Current.TypeWordPlural() & ":" & Str(ActiveModel().NamedSelections.Current.Count)
            End If
        End If

        Me.Timeline.RenderControls(timeGraph)
        ' ActiveModel would throw in geometry view, so this guard comes first.
        If AModelActive() Then
            Me.ActiveModel.RenderControls(mainForm.CmdCloseMaxMin, DisplayInfo)
        Else
            mainForm.CmdCloseMaxMin.Visible = False
        End If

        _DisplayInfo.RenderControls()

        If _Configurations.DoesItNeedToRenderControls() Then
            _Configurations.RenderControls(mainForm.tabConfigurations)
        End If

        ' Cleared at the end, after every control has been set.
        UIState.ViewChanges.Controls = False
        ViewChanges.Controls = False
    End Sub

    ''' <summary>
    ''' True when this object or any owned part, including the modeler model and the active
    ''' solution, needs the manager tree rebuilt.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean

        Return (ViewChanges.Manager Or _BackgroundPictures.DoesItNeedToRefreshManager Or
                SavedViews.DoesItNeedToRefreshManager() Or Configurations.DoesItNeedToRefreshManager Or
                SolutionObjects.DoesItNeedToRefreshManager Or Geometries.DoesItNeedToRefreshManager() _
                Or ModelerModel.DoesItNeedToRefreshManager _
                Or ActiveSolutionModel.DoesItNeedToRefreshManager)

    End Function

    ''' <summary>
    ''' Draws one frame. Cached bounding points are invalidated when heavy changes occurred, clip
    ''' distances are found, transforms set, then background pictures, solution objects, the active
    ''' geometry or model, center of rotation, timeline, triad and deferred HUD are drawn in that
    ''' order. Graphics dirty flags are cleared at the end.
    ''' </summary>
    Public Sub RenderGraphics(ByVal slimDXDevice As Device, ByVal updateCenterOfRotation As Boolean,
                              detailFactor As Double?, phase As Double)

        GraphicsTimer?.BeginSection("ProjectClass.RenderGraphics")

        'reset display list
        VertexBufferWrapper.ClearDeferredHud()

        ' Reset each frame; the rendering below decides whether faces are visible.
        DisplayInfo.ElementFacesAreVisible = False

        'MAIN RENDER CODE HERE
        'graphics needs to be re-initialized if any parameter changes. This includes unit system and tolerance.

        If ActiveThing = ActiveThingType.PrePro Or ActiveThing = ActiveThingType.PostPro Then

            CommonCode.GraphicsTimer?.BeginSection("Initialize")
            ' Any change that may move or reshape the drawn mesh invalidates the cached bounding
            ' points.
            If ActiveModel.ViewChanges.HeavyGraphics Or ActiveModel.ViewChanges.MeshInterior Or
                    ActiveModel.Mesh.ViewChanges.MeshInterior Or DisplayInfo.ViewChanges.HeavyGraphics Or DisplayInfo.ViewChanges.LightGraphics _
                    Or DisplayInfo.ViewChanges.MeshInterior Or UIState.ViewChanges.HeavyGraphics Or ActiveModel.Materials.DoesItNeedToRenderGraphics() _
                    Or ActiveModel.Components.DoesItNeedToRenderGraphics() Or ActiveModel.FieldVariableGroup.DoesItNeedToRebuildMesh(ActiveModel.IsDeformed) _
                    Or ActiveModel.Components.DoesItNeedToRebuidMeshInterior() _
                    Or Me.Configurations.DoesItNeedToRenderGraphics Then
                InvalidateBoundingBox()
            End If
            ' Contour textures are rebuilt only on heavy display changes.
            If DisplayInfo.ViewChanges.HeavyGraphics Then
                SlimDXCommon.InvalidateContourPlotTextures()
            End If
            If UIState.ViewChanges.HeavyGraphics Or
                DisplayInfo.ViewChanges.HeavyGraphics Or ActiveModel.ViewChanges.HeavyGraphics Then
                'possibly this duplicates InvalidateGraphics() linked to ViewChanges.HeavyGraphics
                SlimDXCommon.InvalidateMeshGeometry()
                ActiveModel.InvalidateMeshGeometry()
            End If

            ' Prepares the active model with the current display settings before clip distances
            ' are computed.
            ActiveModel.PreRenderGraphics(_DisplayInfo)
            CommonCode.GraphicsTimer?.EndSection()


            CommonCode.GraphicsTimer?.BeginSection("Clip distance")
            ' This does not need to be done at the frequency of ActiveModel.RenderGraphics
            Dim applyClipDistance As Boolean = DisplayInfo.ModelEdges Or DisplayInfo.UndeformedOutline
            ' Invisible items count toward the clip range only when model edges or the undeformed
            ' outline are shown.
            Dim cpts = BoundingPoints(applyClipDistance)
            ' Padding is the larger of the materials' padding distance and the display cache's
            ' maximum offset, so drawn offsets are not clipped.
            Dim padding = ActiveModel.Materials.PaddingDist(ActiveModel)
            padding = Math.Max(padding, ActiveModel.DisplayCache.MaximumOffset)
            DisplayInfo.FindClipDistances(cpts, padding)
            CommonCode.GraphicsTimer?.EndSection()
        Else
            'geometry active
            InvalidateBoundingBox()
            ' In geometry view the bounding points are recomputed every frame, with no padding.
            DisplayInfo.FindClipDistances(BoundingPoints(DisplayInfo.ModelEdges), 0)
        End If


        ' Transforms are set before any drawing, including the background pictures.
        slimDXDevice.SetTransform(TransformState.World, DisplayInfo.GetMatWorld)
        slimDXDevice.SetTransform(TransformState.View, DisplayInfo.GetMatView)
        slimDXDevice.SetTransform(TransformState.Projection, DisplayInfo.GetMatProj)
        _BackgroundPictures.RenderGraphics(slimDXDevice)

        If Me.ActiveThing = ActiveThingType.PostPro Then
            SolutionObjects.RenderGraphics(Me.ActiveSolutionModel, Me.DisplayInfo, slimDXDevice, phase)
        End If

        ' The center of rotation uses visible points only.
        If updateCenterOfRotation Then
            CommonCode.GraphicsTimer?.BeginSection("set center of rotation")
            DisplayInfo.SetCenterOfRotation(CommonCode.Project.BoundingPoints(False))
            CommonCode.GraphicsTimer?.EndSection()
        End If

        'The following scales with either size of of mesh or the pixels covered by the mesh. Moved here from prerendergraphics as a temp fix
        'as the nodegroup in prerendergraphics depends on camera position, is static and is never updated
        Select Case Me.ActiveThing
            Case ActiveThingType.Geometry
                Geometries.RenderGraphics(_DisplayInfo, slimDXDevice, updateCenterOfRotation, detailFactor)
            Case ActiveThingType.PrePro, ActiveThingType.PostPro
                ActiveModel().RenderGraphics(_DisplayInfo, slimDXDevice, updateCenterOfRotation, detailFactor)
        End Select

        'This method includes a call to GraphicsEnd()
        DisplayInfo.RenderCenterOfRotation(slimDXDevice)

        ' The time overlay is drawn only for solutions with time steps.
        If Me.ActiveThing = ActiveThingType.PostPro AndAlso Me.ActiveSolutionModel.HasTime Then
            Timeline.RenderGraphics(slimDXDevice, Me.ActiveSolutionModel)
        End If
        DisplayInfo.RenderTriad(slimDXDevice)

        ' Visibly, has to go above RenderDeferredHud
        VertexBufferWrapper.RenderDeferredHud()

        ' Flags are cleared after the frame is fully drawn, so nothing set during rendering is
        ' lost.
        DisplayInfo.ViewChanges.HeavyGraphics = False
        DisplayInfo.ViewChanges.LightGraphics = False
        ViewChanges.LightGraphics = False
        ViewChanges.MeshInterior = False
        Me.Configurations.RenderGraphics()

        CommonCode.GraphicsTimer?.EndSection()
    End Sub

    'temp code
    Public Function PickTriangleByPoint(ByVal screenX As Integer, ByVal screenY As Integer) As TriangleIntersection

        ' Filled by the pick call and returned only when something was hit; Nothing means no
        ' entity was under the point.
        Dim dist As New TriangleIntersection
        Dim pickedEntity As Object = Nothing

        If GeometryActive() Then
            pickedEntity = Geometry.PickEntityByPoint(DisplayInfo, screenX, screenY, dist)
        Else
            pickedEntity = ActiveModel.PickFaceByPoint(DisplayInfo, screenX, screenY, dist)
        End If

        If pickedEntity Is Nothing Then
            'found nothing.
            Return Nothing
        Else
            Return dist
        End If
    End Function

    Public ReadOnly Property GeometryActive() As Boolean
        Get
            Return ActiveThing = ActiveThingType.Geometry
        End Get
    End Property

    ''' <summary>
    ''' Invalidates and flags a redraw only when the mode actually changes.
    ''' </summary>
    Public Sub SetGeometryActive()
        If Not ActiveThing = ActiveThingType.Geometry Then
            InvalidateBoundingBox()
            ViewChanges.LightGraphics = True
            ViewChanges.Controls = True
        End If
        ActiveThing = ActiveThingType.Geometry
    End Sub

    Public Property PostProActive() As Boolean
        Get
            Return ActiveThing = ActiveThingType.PostPro
        End Get
        Set(ByVal value As Boolean)
            ' Enters when leaving geometry view, whatever the value, or when the requested state
            ' differs from the current one; setting the current post-processing state again does
            ' nothing.
            If ActiveThing = ActiveThingType.Geometry Or Not (ActiveThing = ActiveThingType.PostPro) = value Then

                InvalidateBoundingBox()
                ViewChanges.Controls = True

                'save these settings
                If ActiveThing = ActiveThingType.PostPro Then
                    PostElementSurfaces = _DisplayInfo.ShowElementSurfaces
                    PostshowLoads = _DisplayInfo.ShowLoads
                    PostthickShells = _DisplayInfo.ThickShells
                    PostUndefOutline = _DisplayInfo.UndeformedOutline
                    PostUndefElementEdges = _DisplayInfo.UndeformedElementEdges
                Else
                    PreElementSurfaces = _DisplayInfo.ShowElementSurfaces
                    PreshowLoads = _DisplayInfo.ShowLoads
                    PrethickShells = _DisplayInfo.ThickShells
                    PreUndefOutline = _DisplayInfo.UndeformedOutline
                    PreUndefElementEdges = _DisplayInfo.UndeformedElementEdges
                End If

                'set new active model
                If value Then
                    ActiveThing = ActiveThingType.PostPro
                Else
                    ActiveThing = ActiveThingType.PrePro
                End If

                ' The newly active model must recompute deformed coordinates.
                ActiveModel.InvalidateDeformedCoordinates()

                'restore previous settings a new model data object
                If ActiveThing = ActiveThingType.PostPro Then
                    _DisplayInfo.ShowElementSurfaces = PostElementSurfaces
                    _DisplayInfo.ShowLoads = PostshowLoads
                    _DisplayInfo.ThickShells = PostthickShells
                    _DisplayInfo.UndeformedOutline = PostUndefOutline
                    _DisplayInfo.UndeformedElementEdges = PostUndefElementEdges
                Else
                    _DisplayInfo.ShowElementSurfaces = PreElementSurfaces
                    _DisplayInfo.ShowLoads = PreshowLoads
                    _DisplayInfo.ThickShells = PrethickShells
                    _DisplayInfo.UndeformedOutline = PreUndefOutline
                    _DisplayInfo.UndeformedElementEdges = PreUndefElementEdges
                End If
                ' Paint and edge-detecting selection need face selections; with any other
                ' selection type, the mouse mode is switched back.
                If Not ActiveModel().NamedSelections.CurrentType = SelectionType.Faces And
                        (CommonCode.UIState.MouseMode = MouseModeType.SelectPaint Or
                        CommonCode.UIState.MouseMode = MouseModeType.SelectEdgeDetecting) Then
                    UIState.SelectRectangleOrCircle(False)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property DisplayInfo() As ViewSettings
        Get
            Return _DisplayInfo
        End Get
    End Property

    ''' <summary>
    ''' True in PrePro and PostPro; check it before ActiveModel, which throws in geometry view.
    ''' </summary>
    Public Function AModelActive() As Boolean

        Return (ActiveThing = ActiveThingType.PrePro) Or (ActiveThing = ActiveThingType.PostPro)

    End Function
    ''' <summary>
    ''' Solution model in post-processing, modeler model in PrePro; throws in geometry view.
    ''' </summary>
    Public Function ActiveModel() As ModelData

        If ActiveThing = ActiveThingType.PostPro Then
            Return ActiveSolutionModel()
        ElseIf ActiveThing = ActiveThingType.PrePro Then
            Return ModelerModel()
        Else
            Throw New Exception("E239235")
        End If
    End Function

    Public Sub AddBackgroundPicture(ByVal fileName As String, silent As Boolean)
        _BackgroundPictures.AddPicture(fileName, silent)
    End Sub

    ''' <summary>
    ''' Each part reports its units between Start and FinishSuggestingUnits on the default unit
    ''' system, so the default can be chosen from all of them.
    ''' </summary>
    Public Sub UpdateUnitSystem()
        DefaultUnitSystem.StartSuggestingUnits(True)
        ModelerModel.UpdateUnitSystem(DefaultUnitSystem)

        For Each c In Configurations.Configurations
            c.SolutionModel().UpdateUnitSystem(DefaultUnitSystem)
        Next

        Geometries.UpdateUnitSystem(DefaultUnitSystem)
        SolutionObjects.UpdateUnitSystem(DefaultUnitSystem)
        _BackgroundPictures.UpdateUnitSystem(DefaultUnitSystem)
        SavedViews.UpdateUnitSystem(DefaultUnitSystem)
        DefaultUnitSystem.FinishSuggestingUnits()

    End Sub

    ''' <summary>
    ''' Fits the visible bounding points to the screen.
    ''' </summary>
    Public Sub FitToScreen()
        Me.DisplayInfo.FitPointsToScreen(BoundingPoints(False))
    End Sub

    ''' <summary>
    ''' Drops both cached bounding point lists so the next BoundingPoints call rebuilds them.
    ''' </summary>
    Public Sub InvalidateBoundingBox()
        'could be partial invalidation
        BoundingBoxCoordsExcludingInvisible = Nothing
        BoundingBoxCoordsIncludingInvisible = Nothing
    End Sub

    ''' <summary>
    ''' Collects solution-object points plus either geometry points or the active model's node and
    ''' point coordinates.
    ''' </summary>
    Private Function FindBoundingPoints(includeInvisible As Boolean) As List(Of VectorDouble)
        Dim bbPts As New List(Of VectorDouble)
        bbPts.AddRange(SolutionObjects.BoundingPoints)

        Select Case ActiveThing
            Case ActiveThingType.Geometry
                Dim gBBPoints = Geometries.BoundingPoints(includeInvisible)
                bbPts.AddRange(gBBPoints)
            Case ActiveThingType.PrePro, ActiveThingType.PostPro
                ' Deformation is switched on only while reading coordinates, so the box covers the
                ' deformed shape, and then switched off again.
                ActiveModel.DeformEnabled = True
                bbPts.AddRange(ActiveModel.NodeAndPointCoordinates(includeInvisible))
                ActiveModel.DeformEnabled = False
        End Select
        Return bbPts
    End Function

    ''' <summary>
    ''' Returns a new list each call: the cached points for the chosen visibility mode, built on
    ''' first use, plus the background picture points, which are not cached.
    ''' </summary>
    Public Function BoundingPoints(includeInvisible As Boolean) As IEnumerable(Of VectorDouble)
        CommonCode.GraphicsTimer?.BeginSection("BoundingPoints")
        Dim bbPts As New List(Of VectorDouble)

        If includeInvisible Then
            If BoundingBoxCoordsIncludingInvisible Is Nothing Then
                BoundingBoxCoordsIncludingInvisible = FindBoundingPoints(includeInvisible)
            End If

            bbPts.AddRange(BoundingBoxCoordsIncludingInvisible)
        Else
            If BoundingBoxCoordsExcludingInvisible Is Nothing Then
                BoundingBoxCoordsExcludingInvisible = FindBoundingPoints(includeInvisible)
            End If

            bbPts.AddRange(BoundingBoxCoordsExcludingInvisible)
        End If

        bbPts.AddRange(_BackgroundPictures.BoundingPoints(includeInvisible))
        CommonCode.GraphicsTimer?.EndSection()
        Return bbPts
    End Function

    ''' <summary>
    ''' Returns the context menu for the current mode; any other ActiveThing throws.
    ''' </summary>
    Public Function GraphicsContextMenu() As System.Windows.Forms.ContextMenuStrip
        Select Case ActiveThing
            Case ActiveThingType.Geometry
                Return Geometries.GraphicsContextMenu(ModelerModel)
            Case ActiveThingType.PrePro
                Return ModelerModel.GraphicsContextMenu
            Case ActiveThingType.PostPro
                Return ActiveSolutionModel.GraphicsContextMenu
            Case Else
                Throw New Exception("E344216")
        End Select
    End Function

    ''' <summary>
    ''' Replacing the collection disposes the old one, points the timeline at the new one, and also
    ''' disposes and clears the modeler model. Callers must assign ModelerModel afterwards.
    ''' </summary>
    Public Property Configurations() As ConfigurationCollection
        Get
            Return _Configurations
        End Get
        Private Set(ByVal Value As ConfigurationCollection)
            If Not _Configurations Is Nothing Then _Configurations.Dispose()
            _Configurations = Value
            Timeline.Configurations = _Configurations
            'These are duplicate references to models that might become disposed
            If Not _ModelerModel Is Nothing Then _ModelerModel.Dispose()
            ' Left Nothing until the caller sets a new modeler model.
            _ModelerModel = Nothing
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other setters, this one disposes nothing and flags nothing dirty.
    ''' </summary>
    Public Property SolutionObjects() As SolutionObjectCollection
        Get
            Return _SolutionObjects
        End Get
        Set(ByVal Value As SolutionObjectCollection)
            _SolutionObjects = Value
        End Set
    End Property

    'Gets an exhaustive list of field variables that are possible for fields defined in the solution objects
    ' (not just from the active configuration)
    Public Function FieldVariableInfo(includeGlobal As Boolean) As IEnumerable(Of FieldVariableTitles)
        ' Starts from every field variable the solution objects could produce.
        Dim possibles = Me.SolutionObjects.PossibleFieldVariableInfo()
        If Not includeGlobal Then
            'avoid A,B,C
            For Each m In GlobalMacro.MacroIds
                For Each fvtype In GlobalMacro.IncludedFieldVariablesStatic(m)
                    possibles.Remove(fvtype)
                Next
            Next
        End If

        'variables that are possible and that are defined in this model.
        Dim definedInModel As New Dictionary(Of FieldVariableType, Boolean)
        ' Marks which of the remaining variables the active configuration's solution actually has.
        For Each v In possibles.Keys
            definedInModel(v) = False
            If Me.Configurations.ActiveConfiguration.SolutionModel().FieldVariableGroup.HasVariable(v) Then
                definedInModel(v) = True
            End If
        Next

        'remove variables possible in other models but that are not considered in this model
        For Each v In definedInModel.Keys
            ' Variables absent from the active solution are dropped, so only variables both
            ' possible and present are returned.
            If Not definedInModel(v) Then
                possibles.Remove(v)
            End If
        Next

        Return possibles.Values
    End Function

    Public Sub CopyColorsToGeometries()
        'colors are stored with coponents,but needed for geometries

        For Each c In Me.ModelerModel.Components.Items()
            ' Only components linked to a geometry, with id above 0, pass their color on.
            If Not c.LinkedGeomId <= 0 Then
                'for meshes with model edges this likely does not copy all mesh edge colors onto the geometry 
                Me.Geometries.GetByGeomId(c.LinkedGeomId).Color = c.Color
            End If
        Next
    End Sub


    Public Property BackgroundPictures() As BackgroundPictureCollection
        Get
            Return _BackgroundPictures
        End Get
        Set(ByVal Value As BackgroundPictureCollection)
            _BackgroundPictures = Value
        End Set
    End Property


    ' IDisposable
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Disposes the modeler model and configurations only when called through Dispose, and only
        ' the first time.
        If Not Me.disposedValue Then
            If disposing Then
                If Not _ModelerModel Is Nothing Then _ModelerModel.Dispose()   'this need to happen
                If Not _Configurations Is Nothing Then _Configurations.Dispose()
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Finalization is skipped because the resources were already released.
        GC.SuppressFinalize(Me)
    End Sub

End Class
