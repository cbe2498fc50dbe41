Option Explicit On
Option Infer On

Imports SlimDX.Direct3D9
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath

''' <summary>Holds CAD geometry parameters</summary>
Friend Class GeometryCad

    '----------------- Version Changes ----------------
    Private ViewChanges As ViewInvalidation
    '--------------------------------------------------

    ''' <summary>Path to the CAD file</summary>
    Private AbsolutePathFileName As String
    Private Parameters As MesherParameters = New MesherParameters(Nothing)

    ''' <summary>The Color of the hull as shown in the viewport.</summary>
    Private _Color As Color
    Public ReadOnly GeomId As Integer
    ''' <summary>
    ''' The preview uses a deflection ten times larger than MesherDeflection.
    ''' </summary>
    Public Shared ReadOnly PreviewDeflection As Double = 0.01
    Public Shared ReadOnly MesherDeflection As Double = 0.001

    ''' <summary>only filled if cad came from an assembly</summary>
    Private _OccurrenceInfo As GeometryOccurrenceInfo

    Private ManagerNodeExpanded As Boolean ' made to store the state of the expanded window in the manager (so it doesnt lose it state when closing)

    ' <summary>hash for CAD file</summary>
    Private Hash As FileHash

    Private VisualizationTriangulation As CadTriangulation = New CadTriangulation()

    ''' <summary>
    ''' The selection is not saved to the project and not carried over by DeepCopy.
    ''' </summary>
    Private _SelectedSurfaces As New List(Of ASurfaceId)

    ''' <summary>Visibility of geometry in the viewport</summary>
    Private _Visible As Boolean = True


    Private MeshingErrors As New List(Of String) 'used to give the user alerts in the manager

    ''' <summary>
    ''' This is set by GetStepFileName. A non-empty value is shown as a fatal error in the
    ''' manager.
    ''' </summary>
    Private RenvonixError As String = Nothing

    ''' <summary>Colored icon based on Color </summary>
    Private Icon As Bitmap

    Public Sub New(geomId As Integer, cadFileName As String, occurrenceInfo As GeometryOccurrenceInfo)
        Me.New(geomId)
        ' These 3 attributes persist for each model
        Me.AbsolutePathFileName = cadFileName


        ' If instantiating from a file name, this is a part that is not part of an assembly
        Me._OccurrenceInfo = occurrenceInfo

        ' The getter builds a new object on every call, so this part gets its own copy of the
        ' defaults.
        Me.Parameters = UserDefaultParameters
        Me.ManagerNodeExpanded = True

        Me.GenerateTriangulation(Sub()
                                 End Sub)
    End Sub

    Public Sub New(geomId As Integer, xpiter As XPathNodeIterator, referencePath As String, assemblySource As GeometryAssemblySource?)
        Me.New(geomId)

        ' Occurrence info has to be set before the IsStepAssemblyBody test below, which reads
        ' it.
        If assemblySource IsNot Nothing Then
            Me._OccurrenceInfo = New GeometryOccurrenceInfo(xpiter, assemblySource.Value)
        End If

        ' These 3 attributes persist for each model
        If IsStepAssemblyBody Then
            'assembly bodies are contained in the active component, atm there is no filename backing them.
            Me.AbsolutePathFileName = Nothing
        Else
            ' Path.Combine returns the stored name unchanged when it is already rooted.
            ' Otherwise the name is resolved against the project folder.
            Me.AbsolutePathFileName = Path.Combine(referencePath, xpiter.Current.GetAttribute("filename", ""))
        End If
        ' The settings are read into the instance created with no unit system at the field
        ' declaration.
        Me.Parameters.ReadLimlFile(xpiter)

        'when no color was saved, an automatic color is used.
        Dim temp = xpiter.Current.GetAttribute("colorrgb", "")
        If String.IsNullOrEmpty(temp) Then
            Me.Color = Component.AutoColor
        Else
            ' The parsed value has alpha 0, e.g. "123456" reads as 0x00123456. The Color
            ' setter makes it opaque again.
            Me.Color = Color.FromArgb(Convert.ToInt32(temp, 16))
        End If

        ' The hash and cached triangulation are read before GenerateTriangulation, so an
        ' unchanged file reuses the cached preview instead of rebuilding it.
        Me.Hash = FileHash.ReadLimlFile(xpiter)

        Me.VisualizationTriangulation.ReadLimlFile(xpiter)

        Me.ManagerNodeExpanded = True 'since reading not tracked by txf, just mark this so when loading saved project all nodes are set to expand

        Me.GenerateTriangulation(Sub()
                                 End Sub)
    End Sub

    ''' <summary>Used by the other constructors and by DeepCopy</summary>
    Private Sub New(geomId As Integer)
        Me.GeomId = geomId
        Me.ManagerNodeExpanded = True

        Me.Color = Component.AutoColor
    End Sub

    ''' <summary>
    ''' if set to null, then the part is loaded, but its triangulation is reset, and the file hash is cleared
    ''' </summary>
    Public Property OccurrenceInfo As GeometryOccurrenceInfo
        Get
            Return Me._OccurrenceInfo
        End Get
        Set(value As GeometryOccurrenceInfo)
            ' Clearing the triangulation and hash makes the next GenerateTriangulation rebuild
            ' the preview for the new occurrence.
            Me._OccurrenceInfo = value
            Me.VisualizationTriangulation.Clear()
            Me.Hash = Nothing
        End Set
    End Property


    ''' <summary> returns true if the part is in an assembly</summary>
    Public ReadOnly Property InAssembly As Boolean
        Get
            Return Me._OccurrenceInfo IsNot Nothing
        End Get
    End Property

    ''' <summary> while assemblies actually have a backing file and could easily be exploded
    ''' this special case is only used for the handling of the site/ize plug-in
    ''' if true the part is an assembly part and will never have a filename</summary>
    Public ReadOnly Property IsStepAssemblyBody As Boolean
        Get
            Return Me._OccurrenceInfo IsNot Nothing AndAlso Me._OccurrenceInfo.Source = GeometryAssemblySource.Step
        End Get
    End Property

    ''' <summary>
    ''' this function is only called by ImportStepFromAlibree
    ''' it fills in the missing information not provided by alibree for step export and step export dialog.
    ''' </summary>
    ''' <param name="occurrence"></param>
    Public Sub AttachStepBodyData(occurrence As GeometryOccurrenceInfo)
        ' This requires occurrence info to be present already. Only the STEP body data and
        ' signals are replaced.
        Me._OccurrenceInfo.StepBodyData = occurrence.StepBodyData
        Me._OccurrenceInfo.StepSignals = occurrence.StepSignals
    End Sub

    Public Shared Function FactoryDefaultParameters() As MesherParameters
        'init meshingparameters
        Return New MesherParameters(DefaultUnitSystem) With {.ElementsPerCurve = 1.0, .ElementsPerEdge = 2.0, .Grading = 0.3, .QuadDominated = True, .SecondOrder = True, .StraightEdges = False, .StraightenBadElements = True, .VolumeMesh = True}
    End Function

    Public Shared Property UserDefaultParameters As MesherParameters
        Get
            ' Defaults are stored as XML text in the user settings. An empty setting falls
            ' back to the factory values.
            If String.IsNullOrEmpty(My.Settings.DefaultMeshingParameters) Then
                Return FactoryDefaultParameters()
            Else
                ' The navigator is put on the document root, where ReadLimlFile expects to
                ' start.
                Dim ds = New XPathDocument(New StringReader(My.Settings.DefaultMeshingParameters))
                Dim iter = ds.CreateNavigator().Select("/")
                iter.Current.MoveToRoot()
                Dim result = New MesherParameters(DefaultUnitSystem)
                result.ReadLimlFile(iter)
                Return result
            End If
        End Get
        Set(value As MesherParameters)
            Dim sb = New StringBuilder
            Using writer = XmlWriter.Create(sb, ProjectClass.ReadableXmlSettings)
                value.WriteLimlFile(writer)
            End Using

            My.Settings.DefaultMeshingParameters = sb.ToString
        End Set
    End Property

    Public Function DeepCopy(Optional newGeomId As Integer? = Nothing) As GeometryCad
        ' By default the copy keeps the same GeomId.
        If newGeomId Is Nothing Then newGeomId = GeomId
        'create empty copy
        Dim copy = New GeometryCad(newGeomId.Value)

        copy._OccurrenceInfo = Me._OccurrenceInfo?.DeepCopy
        copy.AbsolutePathFileName = Me.AbsolutePathFileName
        copy.Parameters = Me.Parameters.DeepCopy
        ' The field is set directly, so the Color setter does not run. The icon is copied on
        ' the next line instead of being rebuilt.
        copy._Color = Me._Color
        copy.ManagerNodeExpanded = Me.ManagerNodeExpanded
        copy.ViewChanges = Me.ViewChanges
        copy.VisualizationTriangulation = Me.VisualizationTriangulation.DeepCopy
        copy.Hash = Me.Hash?.DeepCopy
        copy.Icon = New Bitmap(Me.Icon)

        'copy all mutable properties
        copy.MeshingErrors = New List(Of String)(Me.MeshingErrors)
        copy.RenvonixError = Me.RenvonixError
        copy._Visible = Me._Visible

        Return copy
    End Function

    ''' <summary>Visibility of geometry in the viewport</summary>
    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            Me.ViewChanges.Manager = True
            Me._Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Clip function for material selection
    ''' </summary>
    ''' <param name="Display">The current display settings</param>
    ''' <param name="Clipdist">The clip distance</param>
    Public Sub ClipPlane(ByRef Display As ViewSettings, ByRef Clipdist As Double)
        Me.VisualizationTriangulation.Triangulation?.ClipPlane(Display, Clipdist)
    End Sub

    ''' <summary>Returns the name string for display in manager and the like</summary>
    Public Function DisplayName() As String
        If Me._OccurrenceInfo Is Nothing Then
            Return Path.GetFileName(Me.AbsolutePathFileName)
        Else
            Return Me._OccurrenceInfo.OccurrenceName
        End If
    End Function

    ''' <summary>Returns a tree node for the Geometry Manager</summary>
    Public Function ManagerTreeNode(geometries As GeometryCollection, modelerModel As ModelData, rootAssembly As GeometryAssembly) As TreeNode
        'base node... also holds representation buttons, user material, etc.
        Dim Result As New ManagerCustomTreeNode(Me.DisplayName, New GeometryCadOperations(Me, geometries, modelerModel, rootAssembly), "")

        ' Geometry bodies should be represented with an icon with apropriate color
        If Me.Visible Then
            ' Each call appends the icon and uses the last index, so the node always shows
            ' this part's current colour.
            frmMain.tvManager.ImageList.Images.Add(Icon)
            Result.ImageIndex = frmMain.tvManager.ImageList.Images.Count - 1
            Result.SelectedImageIndex = frmMain.tvManager.ImageList.Images.Count - 1
        Else
            Result.ImageIndex = 27 'folder icon
            Result.SelectedImageIndex = 27 'folder icon
        End If

        'add on our children
        Result.Nodes.AddRange(Me.Parameters.ManagerTreeNodes(Me, Nothing).ToArray)

        Result.ReportError(Me.RenvonixError, ErrorSeverity.Fatal)
        ' The file and preview checks only run when no Renvonix error was reported.
        If String.IsNullOrEmpty(Me.RenvonixError) Then
            'Exclude step bodies from file name check
            If Not IsStepAssemblyBody AndAlso Not Me.FileExists() Then
                Result.ReportError("File not found " & Me.AbsolutePathFileName, ErrorSeverity.Fatal)
            ElseIf Not VisualizationTriangulation.Exists Then
                Result.ReportError("Could not generate geometry preview", ErrorSeverity.Warning)
            End If
        End If
        'igs files will not mesh with gmsh on linux. They also contain other problems when meshed.
        If Not IsStepAssemblyBody AndAlso (Me.AbsolutePathFileName.ToLower.EndsWith(".iges") Or Me.AbsolutePathFileName.ToLower.EndsWith(".igs")) Then
            Result.ReportError("IGES files are no longer supported. Use STEP format.", ErrorSeverity.Fatal)
        End If

        For Each item In Me.MeshingErrors
            Result.ReportError(item, ErrorSeverity.Warning)
        Next
        If Me.ManagerNodeExpanded Then
            Result.Expand()
        End If

        ' Building the full tree clears the refresh flag.
        Me.ViewChanges.Manager = False 'reset to false, after we expose the entire tree from scratch.
        Return Result
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean
        ' Both parts are evaluated, because Or does not short-circuit.
        Return Me.ViewChanges.Manager = True Or Me.Parameters.DoesItNeedToRefreshManager()
    End Function

    Public Sub RenderGraphics(ByRef display As ViewSettings, slimDXDevice As Device, detailFactor As Double?, parentVisible As Boolean, offset As VectorDouble)
        ' The triangulation is drawn as hidden unless both this part and its parent are
        ' visible. Refinements are rendered either way.
        Me.VisualizationTriangulation.Triangulation?.RenderGraphics(display, slimDXDevice, detailFactor, Not (Me.Visible And parentVisible), Me._Color, offset)
        Me.Parameters.Render(Me, display, slimDXDevice, offset)
    End Sub


    Public Function SelectedSurfaces() As List(Of ASurfaceId)
        Dim result = New List(Of ASurfaceId)
        ' A copy is returned, so callers can change the list without changing the selection.
        result.AddRange(Me._SelectedSurfaces)
        Return result
    End Function


    ''' <summary>
    ''' Sets or gets the highlight state for each surface (individually)
    ''' </summary>
    Default Public Property SurfaceSelected(surfaceId As ASurfaceId) As Boolean
        Get
            Return Me._SelectedSurfaces.Contains(surfaceId)
        End Get
        Set(value As Boolean)
            If value Then
                ' Selecting twice does not add a duplicate. The highlight call below still
                ' runs each time.
                If Not Me._SelectedSurfaces.Contains(surfaceId) Then
                    Me._SelectedSurfaces.Add(surfaceId)
                End If
            Else
                Me._SelectedSurfaces.Remove(surfaceId)
            End If

            If value Then
                Me.VisualizationTriangulation.Triangulation?.SelectSurface(surfaceId)
            Else
                Me.VisualizationTriangulation.Triangulation?.DeSelectSurface(surfaceId)
            End If
        End Set
    End Property


    ''' <summary> this can be used to unhighlight everything (in our case the selected surfaces are highlighted)
    ''' convenient for testing because retriangulating costs +- 10 minutes right now.</summary>
    Public Sub UnHighlightAll()
        Me.VisualizationTriangulation.Triangulation?.HighlightSurface(Nothing)
    End Sub

    Public Sub HighlightWholePart()
        Me.VisualizationTriangulation.Triangulation?.HighlightAll()
    End Sub

    ''' <summary>This is used to unhighlight surfaces selected with the Geometry Surface. It is currently not used, but could be in the future
    ''' </summary>
    Public WriteOnly Property Highlighted(surfaceId As ASurfaceId) As Boolean
        Set(value As Boolean)
            If value Then
                Me.VisualizationTriangulation.Triangulation?.HighlightSurface(surfaceId)
            Else
                ' Passing Nothing clears the highlight.
                Me.VisualizationTriangulation.Triangulation?.HighlightSurface(Nothing)
            End If
        End Set
    End Property


    Public Function AxisAlignedBoundingBox(includeInvisible As Boolean) As AxisAlignedBoundingBox
        'get min and max values across all models
        If Me.VisualizationTriangulation.Exists And (Me.Visible Or includeInvisible) Then
            Return Me.VisualizationTriangulation.Triangulation.BoundingBox
        Else
            Return Nothing
        End If
    End Function

    Public Function DetectFileChanges() As Boolean
        ' Assembly bodies have no backing file and never report a change.
        If Me.IsStepAssemblyBody Then
            Return False
        End If
        ' A missing hash counts as a change. Loading a project without a hash, or setting
        ' OccurrenceInfo, therefore forces a rebuild.
        If Me.Hash Is Nothing Then
            Return True
        End If

        Dim newHash = FileHash.Generate(Me.AbsolutePathFileName)
        ' if hash fails, regen triangulation
        If newHash Is Nothing Then
            Return True
        End If
        ' if file doesn't match prior hash, also regen triangulation
        If Not Me.Hash.Compare(newHash) Then
            Return True
        End If
        Return False
    End Function

    Public Sub GenerateTriangulation(invalidateExploder As Bridador.DelegateParameterlessSub)
        ' This must run before Hash is replaced below, because it compares the stored hash
        ' with a fresh one. With no stored hash it always reports a change, so the cached
        ' triangulation is dropped.
        If Me.DetectFileChanges Then
            Me.VisualizationTriangulation.Clear()
        End If

        If IsStepAssemblyBody Then
            Me.Hash = Nothing
        Else
            ' If hashing fails, Hash stays Nothing, and no preview is built for a file-backed
            ' part.
            Me.Hash = FileHash.Generate(Me.AbsolutePathFileName)
        End If

        'preview quality triangulation
        If (Me.Hash IsNot Nothing) OrElse (IsStepAssemblyBody AndAlso Me._OccurrenceInfo.StepBodyData IsNot Nothing) Then
            If Not Me.VisualizationTriangulation.Exists Then
                ' A cached triangulation from the project file is kept when the file is
                ' unchanged. Otherwise it is rebuilt at preview deflection, in assembly space
                ' when an occurrence transform exists.
                Me.VisualizationTriangulation.Make(Me.GetStepFileName(), PreviewDeflection, Me._OccurrenceInfo?.Transform, Me._OccurrenceInfo?.InverseTransform)
            End If
            ' A rebuilt triangulation has no selection state, so the stored selection is
            ' applied again.
            For Each surfaceId In Me._SelectedSurfaces
                Me.VisualizationTriangulation.Triangulation?.SelectSurface(surfaceId)
            Next
        End If

        invalidateExploder()

        Me.ViewChanges.Manager = True
    End Sub

    Public Function ContextMenu(modelerModel As ModelData, geometries As GeometryCollection, rootAssembly As GeometryAssembly) As ContextMenuStrip
        If Me._SelectedSurfaces.Count > 0 Then
            Return CadGeometryContextMenu.MakeMenu(Me, geometries, modelerModel, rootAssembly)
        Else
            Return Nothing
        End If
    End Function


    ''' <summary> Absolute path and filename of STEP or CAD part</summary>
    Public Property AbsolutePath As String
        Get
            Return Me.AbsolutePathFileName
        End Get
        Set(value As String)
            ' Relative paths are ignored and the previous path is kept.
            If IO.Path.IsPathRooted(value) Then
                Me.AbsolutePathFileName = value
            End If
        End Set
    End Property


    Public Function FileExists() As Boolean
        Return My.Computer.FileSystem.FileExists(Me.AbsolutePathFileName)
    End Function

    Public Sub DeleteRefinement(refinement As IRefinement)
        Me.ViewChanges.Manager = True
        Me.Parameters.DeleteRefinement(refinement)
    End Sub

    Public Sub AddRefinement(refinement As IRefinement)
        Me.ViewChanges.Manager = True
        Me.Parameters.AddRefinement(refinement)
    End Sub

    Public Sub NewRefinementSurface_Click(sender As Object, e As EventArgs)
        Dim selectedSurfaces = Me.SelectedSurfaces()
        If selectedSurfaces.Count > 0 Then
            Dim refinement = New RefinementSurface(selectedSurfaces)
            refinement.ChangeUnits(DefaultUnitSystem, True)

            If refinement.EditUI() Then
                ' The undo snapshot is taken only after the dialog is accepted, and before the
                ' refinement is added.
                Project.SaveForUndo()
                Me.AddRefinement(refinement)
                WindowView.RefreshAll(False, True, Nothing, True)
            End If
        Else
            MsgBox("No surfaces selected.")
        End If
    End Sub

    Public Sub NewRefinement(position As VectorDouble, radius As Double, maxElementSize As Double)
        ' The snapshot is taken before the sphere is added, so undo returns to the state
        ' without it.
        Project.SaveForUndo()
        Dim refinement = New RefinementSphere()
        refinement.X.NativeValue = position.X
        refinement.Y.NativeValue = position.Y
        refinement.Z.NativeValue = position.Z
        refinement.Radius.NativeValue = radius
        refinement.MaxSize.NativeValue = maxElementSize
        refinement.ChangeUnits(DefaultUnitSystem, True)
        ' Radius and size are rounded to two significant digits in user units. E.g. 0.01234
        ' becomes 0.012 and 1234.5 becomes 1200.
        refinement.Radius.UserValue = Double.Parse(refinement.Radius.UserValue.ToString("G2"))
        refinement.MaxSize.UserValue = Double.Parse(refinement.MaxSize.UserValue.ToString("G2"))
        Me.AddRefinement(refinement)

        ' The sphere is already added while its dialog is open. Cancelling removes it again.
        If refinement.EditUI() Then
            WindowView.RefreshAll(False, True, Nothing, True)
        Else
            DeleteRefinement(refinement)
        End If
    End Sub

    ''' <summary>
    ''' The result alternates label and pattern separated by "|". With parts only it starts "All
    ''' Supported Files|*.step;*.stp;*.ad_prt;*.ad_smp|STEP geometry|*.step;*.stp".
    ''' </summary>
    Public Shared Function FileOpenFilterString(parts As Boolean, assemblies As Boolean) As String
        ' All Supported Entries
        Dim temp As String = ""
        If parts Then
            temp &= "*.step;*.stp"
            temp &= ";*.ad_prt"
            temp &= ";*.ad_smp"
        End If
        If assemblies Then
            If Not String.IsNullOrEmpty(temp) Then
                temp &= ";"
            End If
            temp &= "*.ad_asm"
        End If

        ' All supported files string
        Dim result As String = "All Supported Files|" & temp
        If parts Then
            result &= "|STEP geometry|*.step;*.stp"
            result &= "|Renvonix Design part|*.ad_prt"
            result &= "|Renvonix Design sheet-metal part|*.ad_smp"
        End If

        If assemblies Then
            result &= "|Renvonix Design assembly|*.ad_asm"
        End If

        Return result
    End Function


    ''' <summary>Returns the relevant filename for the mesher for the appropriate file type</summary>
    ''' <returns>Filename, or nothing if file couldn't be determined or created.</returns>
    Public Function GetStepFileName() As String
        If Me.IsStepAssemblyBody Then
            If Me._OccurrenceInfo.StepBodyData Is Nothing Then
                ' While this error is set, ManagerTreeNode reports it as fatal and skips the
                ' file-not-found and preview checks.
                Me.RenvonixError = "Assembly isn't loaded. Reload the root assembly."
                Return Nothing
            End If

            ' Every assembly body writes to this same temp file, so the returned file is
            ' replaced by the next call for any body. It has to be used before another part
            ' calls this. TempFolder must end with a path separator, because nothing is
            ' inserted between it and the file name.
            Dim bodyFileName = TempFolder & "step_assembly_body.stp"
            Try
                StepWriter.Write(bodyFileName, Me._OccurrenceInfo.StepBodyData, True)
                Me.RenvonixError = Nothing
                Return bodyFileName
            Catch ex As Exception
                Me.RenvonixError = "Couldn't write " & bodyFileName & ". " & ex.Message

                Return Nothing
            End Try

        ElseIf Me.AbsolutePathFileName.ToUpper.EndsWith(".AD_PRT") Or
                Me.AbsolutePathFileName.ToUpper.EndsWith(".AD_SMP") Then
            ' Renvonix parts and sheet-metal parts are converted to STEP, using the occurrence's
            ' configuration id when the part sits in an assembly. The extension test is
            ' case-insensitive.
            Return RenvonixInterface.GetInstance.GetStep(AbsolutePathFileName, _OccurrenceInfo?.RenvonixConfigurationId, Me.RenvonixError)

        Else
            Me.RenvonixError = Nothing 'sometimes it should clear errors, but this version of getStepfileName is easily called before the triangulation.
            Return AbsolutePathFileName
        End If
    End Function

    Public Function GenerateMesh(model As ModelData, invalidateExploder As DelegateParameterlessSub) As Boolean
        ' Warnings are cleared each run so that messages from a previous mesh don't stay in
        ' the manager.
        Me.MeshingErrors.Clear()

        Dim success As Boolean

        'create a fresh new modeler model
        Dim meshModel As ModelData = CommonCode.Project.CreateNewModel
        Dim numStraightened As Integer = 0

        'set the mesh parameter units to the model we are importing into
        Dim instanceMesherParameters = Me.Parameters.TransformFromAssemblySpace(Me._OccurrenceInfo)
        Select Case instanceMesherParameters.Mesher
            ' Default and Netgen 6 are meshed with Netgen too. Any other mesher value throws.
            Case Bridador.MesherParameters.MesherType.Netgen, Bridador.MesherParameters.MesherType.Default, Bridador.MesherParameters.MesherType.Netgen6
                'netgen gets its elements as a relative to # of elements per edge.
                success = AutoMesh.MeshFileWithNetgen(Me.GetStepFileName,
                                                           Nothing,
                                                           Me,
                                                           instanceMesherParameters,
                                                           meshModel,
                                                           0,
                                                           numStraightened,
                                                           Me._OccurrenceInfo?.Transform)
            Case Bridador.MesherParameters.MesherType.Gmsh
                success = Gmsh.MeshCadFile(Me.GetStepFileName,
                                           Me,
                                           instanceMesherParameters,
                                           meshModel,
                                           Nothing,
                                           0,
                                           numStraightened,
                                           Me._OccurrenceInfo?.Transform)
            Case Else
                Throw New Exception("E972313")
        End Select


        If success Then
            ' One warning is added when any elements were straightened, with singular or
            ' plural wording.
            If numStraightened > 0 Then
                If numStraightened = 1 Then
                    Me.MeshingErrors.Add(numStraightened & " bad element was straightened. Its midside nodes don't conform to curved geometry surfaces.")
                Else
                    Me.MeshingErrors.Add(numStraightened & " bad elements were straightened. Their midside nodes don't conform to curved geometry surfaces.")
                End If
            End If

            'build a matching netgen CAD preview triangulation so that Named Selections can be matched
            'between the preview quality geometry and the mesh quality geometry.

            Dim netgenCadTriangulation = GeometryTriangulation.MakeTriangulationWithNetgen(Me.GetStepFileName,
                                                                      CInt(GeometryTriangulation.ExtendedTimeOut * 1.1),
                                                                      PreviewDeflection,
                                                                      Me._OccurrenceInfo?.Transform,
                                                                      Me._OccurrenceInfo?.InverseTransform)

            ' Without a triangulation no matching is possible, and the mesh is imported with
            ' the mesher's own numbering.
            If netgenCadTriangulation IsNot Nothing Then

                'get a list of surfaces present in both, or just mesh present...

                Dim meshPreviewSurfaces As New Dictionary(Of Integer, Integer)
                For Each surfaceId As Integer In netgenCadTriangulation.SurfaceNumbers
                    meshPreviewSurfaces(surfaceId) = Nothing
                Next

                'similarly get the list if any named selections from the mesh
                Dim meshedSurfaceIds As New Dictionary(Of Integer, Integer)
                For Each [set] In meshModel.NamedSelections.Items(Of FaceSelection)()
                    ' Only master-linked selections count, and only the first linked surface
                    ' is used for each.
                    If [set].MasterLinked Then
                        Dim surfaceId = [set].LinkedSurfaces(0).SurfaceId
                        If surfaceId.FrontFace Then
                            meshedSurfaceIds(surfaceId.SurfaceNumber) = Nothing
                        End If
                    End If
                Next

                'combine both meshed surfaceIds and the triangulation surfaceIds... we just want the list of IDs
                Dim allSurfaceIds As New Dictionary(Of Integer, Integer)
                For Each surfaceId In meshPreviewSurfaces.Keys
                    allSurfaceIds(surfaceId) = Nothing
                Next
                For Each surfaceId In meshedSurfaceIds.Keys
                    allSurfaceIds(surfaceId) = Nothing
                Next

                Dim badMatch = False

                DebugLog.GetInstance.AppendLine("      " & "Surface IDs in", DebugLog.LogLevel.Info)
                DebugLog.GetInstance.AppendLine("      " & "Triangulation Mesh", DebugLog.LogLevel.Info)
                'if every meshed id is not present in the triangulation, then we need to renumber
                For Each surfaceId In allSurfaceIds.Keys
                    Dim triExists = meshPreviewSurfaces.ContainsKey(surfaceId)
                    Dim meshExists = meshedSurfaceIds.ContainsKey(surfaceId)

                    ' Any id present in only one of the two sets marks a mismatch. Those ids
                    ' are logged with "-" for the side that lacks them.
                    If triExists And meshExists Then

                    Else
                        badMatch = True
                        DebugLog.GetInstance.AppendLine("      " & If(triExists, surfaceId.ToString, "-").PadRight(14, " ") & If(meshExists, surfaceId.ToString, "-").PadRight(5, " "), DebugLog.LogLevel.Info)
                    End If
                Next
                DebugLog.GetInstance.AppendLine("Count " & meshPreviewSurfaces.Count.ToString.PadRight(14, " ") & meshedSurfaceIds.Count.ToString.PadRight(5, " "), DebugLog.LogLevel.Info)

                ' Renumbering only runs when the two id sets differ. When every id is in both
                ' sets, the mesher's numbering is kept as is.
                If badMatch Then

                    'e.g. if we had a cube face1, face2, face3
                    'and we made a triangulation surfaces: 
                    '   A,1,2
                    '   A,2,3
                    '   B,3,4
                    'and matching the named selections we only found face2->surface A 
                    'then, netgen would remesh face1 and face 3 and say A,B,C,D->1,2,3,4
                    'we need to figure out to match A,1,2 with the surface number that netgen initial 
                    'remesh had for it (which it changed from A to say 3).
                    'So, the triangulation A with center and surface area of 1,2 would match nicely with a new point 7 center and surface area of 1,2
                    'if netgen finds a face, we cannot expect that renumbering all faces will not renumber a face we already meshed
                    '   assume... D->A
                    '   A,1,2
                    '   A,2,3
                    '   D,3,4
                    '
                    '
                    'but that wont make sense with the model, since both triangulations meet face2 exactly once, so we get
                    ' 1->1
                    ' 2->A 'center 2 is only a rotation and parallel translation to A-> which should be eg -2
                    ' 3->3
                    Dim renumber = MatchSurfacesGeometrically(meshModel, netgenCadTriangulation)

                    If renumber Is Nothing Then
                        MeshingErrors.Add("Surfaces may not be correctly matched between the geometry preview and the mesh.")
                    Else
                        'we found a renumbering match, apply it... any faces we meshed but were not part of the preview triangulation will at least 
                        'appear in the manager.

                        'AFAIK, we don't need the command history or any resultant command histories for newly added selections...
                        'more than foolproof, it actually will protect us from losing any imported named selections when remeshing (fs)

                        For Each faceSelection In meshModel.NamedSelections.Items(Of FaceSelection)()
                            If faceSelection.MasterLinked Then
                                Dim surfaceNumber = faceSelection.LinkedSurfaces(0).SurfaceId.SurfaceNumber
                                If renumber.ContainsKey(surfaceNumber) Then
                                    'renumber it to the new surface number
                                    Dim newSurfaceNumber = renumber(surfaceNumber)
                                    ' Renumbering moves a mesh surface number onto the
                                    ' matching preview number, so picks made on the preview
                                    ' refer to the same face in the mesh.
                                    faceSelection.ChangeMasterLinkedSurfaceNumber(newSurfaceNumber)
                                Else
                                    'a rare case, but somehow netgen made a selection that did not exist before
                                    'surface number is not present in the triangulation preview, can't match it to anything.
                                    meshModel.NamedSelections.Delete(faceSelection)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            'Finally add the mesh on top of the triangulation with its named selections.
            model.ImportCad(meshModel, Me.GeomId, New Nullable(Of Color)(Me.Color))
        Else
            MeshingErrors.Add("Error generating mesh.")
        End If

        ' The preview is refreshed after every attempt, successful or not, and the callback is
        ' invoked there.
        Me.GenerateTriangulation(invalidateExploder)
        Return success
    End Function

    Private Shared Function MatchSurfacesGeometrically(meshModel As ModelData, previewQualityTriangulation As GeometryTriangulation) As Dictionary(Of Integer, Integer)

        'there are special cases when the preview geometry does not exactly match the mesh geometry.
        'When this happens, a surface itself is always tangent, the number of surfaces in the model does not change
        'when remeshing.  However the outer surface ids, among other changes, would differ.. 
        'therefore we need to test whether or not the difference between the preview quality and mesh quality geometries require remapping the surface ids.
        'To do this, we assume that at least one surface in each model matches.  If no surfaces match, the geometry=test will fail.
        'If at least matches, then compare all the surfaces.

        'use element class for getting new element normals
        'to allow use of the element class, we need to create the element wrapper object with the model data
        'it gets used in CurvedShell.DefaultNormals.
        'the element class element pose gets priority over the element wrapper normals.
        Dim triangulationSurfaceAreas As New Dictionary(Of Integer, Double)
        Dim triangulationSurfaceCentroids As New Dictionary(Of Integer, VectorDouble)
        For Each triangle In previewQualityTriangulation.Items
            Dim surfaceId = triangle.SurfaceNumber
            Dim area = triangle.Area
            If Not triangulationSurfaceAreas.ContainsKey(surfaceId) Then triangulationSurfaceAreas(surfaceId) = 0.0
            triangulationSurfaceAreas(surfaceId) += area
            Dim centroid = triangle.Centroid
            If Not triangulationSurfaceCentroids.ContainsKey(surfaceId) Then triangulationSurfaceCentroids(surfaceId) = Nothing
            triangulationSurfaceCentroids(surfaceId) = triangulationSurfaceCentroids(surfaceId).Plus(centroid.Times(area))
        Next

        Dim triangulationSurfaceMoments As New Dictionary(Of Integer, VectorDouble)
        For Each surfaceId In triangulationSurfaceCentroids.Keys
            ' Area-weighted centroid: the sum of centroid times area, divided by total area.
            ' E.g. triangles of area 1 at (0,0,0) and area 3 at (4,0,0) give (3,0,0).
            triangulationSurfaceMoments(surfaceId) = triangulationSurfaceCentroids(surfaceId).Times(1.0 / triangulationSurfaceAreas(surfaceId))
        Next

        'this array is then used in face centroid 
        Dim meshSurfaceAreas As New Dictionary(Of Integer, Double)
        Dim meshFaceCentroids As New Dictionary(Of Integer, VectorDouble)
        Dim poses As New List(Of ElementPose)
        ' Element numbers start at 1, so slot 0 is padding that keeps poses(i) aligned with
        ' element i.
        poses.Add(New ElementPose) 'filler for element-off.
        For i = 1 To meshModel.NumElements
            'assume that every surface is curved until an element calculates a surface normal (to filter out first order element stuff)
            'If a flat surface of an otherwise curved part has an odd normal, the validity check will fail.
            'in reality am not sure if this flat surface of a curved part snafu ever happens.  It only happens when
            'a curve c0 disconnects from a plane.
            Dim pose = New ElementPose
            ' Only flat elements get explicit shell normals. Every other element keeps a
            ' default pose.
            If ElementWrapper.IsFlat(meshModel.Mesh.Element(i).Shape) Then
                Dim element = meshModel.Element(i)
                Dim normals() As VectorDouble = Nothing
                CurvedShell.DefaultNormals(element, normals)
                For j = 1 To element.Etype
                    pose.ShellNormal(j) = normals(j)
                Next
            End If
            poses.Add(pose)
        Next

        For Each faceSelection In meshModel.NamedSelections.Items(Of FaceSelection)()
            'note that enforcing that the faceSelection needs to be typed to a face selection implicitly
            'assumes that front surface normal vs back surface normal makes a difference in a selection.
            'will solve the geometry tangent discontinuity in the same correct way as they do for the preview quality g
            'geometry.
            If faceSelection.MasterLinked Then
                Dim surfaceNumber = faceSelection.LinkedSurfaces(0).SurfaceId
                ' Only front-face selections are measured. This is the same filter
                ' GenerateMesh uses when it collects the mesh surface ids.
                If surfaceNumber.FrontFace Then
                    ' This is the total area of the selection's faces, and it is stored as
                    ' that surface's mesh area.
                    Dim sumAreaTimesMoment = 0.0
                    For Each face In faceSelection.FacesOrdered()
                        sumAreaTimesMoment += meshModel.Element(face.ElemID).AreaOfFace(face.FaceID, poses(face.ElemID), Nothing)
                    Next
                    Dim net = ElementMatrices.FaceCentroid(faceSelection.FacesOrdered(), meshModel, False, poses, Nothing)
                    meshSurfaceAreas(surfaceNumber.SurfaceNumber) = sumAreaTimesMoment
                    meshFaceCentroids(surfaceNumber.SurfaceNumber) = net
                End If

            End If
        Next

        Dim numSurfaceAreas = triangulationSurfaceAreas.Count
        Dim numMeshAreas = meshSurfaceAreas.Count

        'numMeshAreas should be smaller if the mesher is doing correction to tangent
        If numMeshAreas = 0 Or numSurfaceAreas = 0 Then
            'this is a rare case when other error messages would populate to the manager... means there was a geometry load, or mesh error.
            'in any case, we cannot renumber anything
            Return Nothing
        ElseIf numSurfaceAreas * numMeshAreas > 100000000.0 Then
            DebugLog.GetInstance.AppendLine("Too many surfaces to match.", DebugLog.LogLevel.Warn)
            Return Nothing
        End If

        'match together the centroids of the total arears of surfaces that are the same.
        Dim triangulationSolution As New Fast2DArray(Of Double)(numSurfaceAreas, 5)
        Dim i1 As Integer
        i1 = 0 'i1 used as index to set stuff (could be an extra loop and set extra 2 variables)
        For Each surfaceId In triangulationSurfaceAreas.Keys
            triangulationSolution(i1, 0) = surfaceId
            ' The square root of the area is a length, so it weighs against centroid
            ' coordinates in the same units. E.g. an area of 4 becomes 2.
            triangulationSolution(i1, 1) = Math.Sqrt(triangulationSurfaceAreas(surfaceId))
            triangulationSolution(i1, 2) = triangulationSurfaceMoments(surfaceId).X
            triangulationSolution(i1, 3) = triangulationSurfaceMoments(surfaceId).Y
            triangulationSolution(i1, 4) = triangulationSurfaceMoments(surfaceId).Z
            i1 += 1
        Next

        Dim meshSolution As New Fast2DArray(Of Double)(numMeshAreas, 5)
        i1 = 0 'i1 used as index to set stuff (could be an extra loop and set extra 2 variables)
        For Each surfaceId In meshSurfaceAreas.Keys
            meshSolution(i1, 0) = surfaceId
            meshSolution(i1, 1) = Math.Sqrt(meshSurfaceAreas(surfaceId))
            meshSolution(i1, 2) = meshFaceCentroids(surfaceId).X
            meshSolution(i1, 3) = meshFaceCentroids(surfaceId).Y
            meshSolution(i1, 4) = meshFaceCentroids(surfaceId).Z
            i1 += 1
        Next

        Dim debugPaddings = 15

        'find the closest meshSolution for each triangulationSolution
        Dim meshSurfaceIDsToMatchingTriangulationSurface = MatchSurfaceIdsOneWay(triangulationSolution, meshSolution)

        'find the closest triangulationSolution for each meshSolution.
        Dim triangulationSurfaceIDsToMatchingMeshSurface = MatchSurfaceIdsOneWay(meshSolution, triangulationSolution)


        Dim renumbering = New Dictionary(Of Integer, Integer)
        'keep the pair only if both directions match each other
        For Each id In triangulationSurfaceIDsToMatchingMeshSurface.Keys
            Dim meshSurfaceId = triangulationSurfaceIDsToMatchingMeshSurface(id)
            ' Keys of this map are mesh surface numbers and values are preview numbers, so the
            ' result maps mesh to preview. A pair is kept only when each side is the other's
            ' nearest. E.g. mesh 5 nearest preview 3 and preview 3 nearest mesh 5 gives 5->3;
            ' if preview 3 were nearest mesh 7 instead, mesh 5 gets no entry.
            If meshSurfaceIDsToMatchingTriangulationSurface(meshSurfaceId) = id Then
                renumbering(id) = meshSurfaceId
            End If
        Next

        'debugging
        DebugLog.GetInstance.AppendLine("MATCHING", DebugLog.LogLevel.Debug)
        DebugLog.GetInstance.AppendLine(
            """Mesh ID""".PadLeft(debugPaddings) &
            "Area".PadLeft(debugPaddings) &
            """Centroid x""".PadLeft(debugPaddings) &
            """Centroid y""".PadLeft(debugPaddings) &
            """Centroid z""".PadLeft(debugPaddings) &
            """Triang. ID""".PadLeft(debugPaddings) &
            "Area".PadLeft(debugPaddings) &
            """Centroid x""".PadLeft(debugPaddings) &
            """Centroid y""".PadLeft(debugPaddings) &
            """Centroid z""".PadLeft(debugPaddings),
            DebugLog.LogLevel.Debug)
        For Each meshId In renumbering.Keys
            Dim triangulationId = renumbering(meshId)
            DebugLog.GetInstance.AppendLine(
                    meshId.ToString.PadLeft(debugPaddings) &
                    meshSurfaceAreas(meshId).ToString("0.0000000000").PadLeft(debugPaddings) &
                    meshFaceCentroids(meshId).X.ToString("0.0000000000").PadLeft(debugPaddings) &
                    meshFaceCentroids(meshId).Y.ToString("0.0000000000").PadLeft(debugPaddings) &
                    meshFaceCentroids(meshId).Z.ToString("0.0000000000").PadLeft(debugPaddings) &
                    triangulationId.ToString.PadLeft(debugPaddings) &
                    triangulationSurfaceAreas(triangulationId).ToString("0.0000000000").PadLeft(debugPaddings) &
                    triangulationSurfaceMoments(triangulationId).X.ToString("0.0000000000").PadLeft(debugPaddings) &
                    triangulationSurfaceMoments(triangulationId).Y.ToString("0.0000000000").PadLeft(debugPaddings) &
                    triangulationSurfaceMoments(triangulationId).Z.ToString("0.0000000000").PadLeft(debugPaddings),
                DebugLog.LogLevel.Debug)
        Next

        'return the final renumbering of ids if needed
        Return renumbering
    End Function

    Private Shared Function MatchSurfaceIdsOneWay( _
        surfacesA As Fast2DArray(Of Double),
        surfacesB As Fast2DArray(Of Double)) _
        As Dictionary(Of Integer, Integer)


        'matches each of the surfaces A to the closest of the surfaces B, using the squared distance
        'of the root area and the centroid coordinates
        Dim result As New Dictionary(Of Integer, Integer)

        For row1 = 0 To surfacesA.NumRows - 1
            Dim minNorm = Double.MaxValue
            Dim minIdB = 0
            For row2 = 0 To surfacesB.NumRows - 1
                Dim temp = Math.Pow((surfacesA(row1, 1) - surfacesB(row2, 1)), 2) +
                           Math.Pow((surfacesA(row1, 2) - surfacesB(row2, 2)), 2) +
                           Math.Pow((surfacesA(row1, 3) - surfacesB(row2, 3)), 2) +
                           Math.Pow((surfacesA(row1, 4) - surfacesB(row2, 4)), 2)

                If temp < minNorm Then
                    minNorm = temp
                    minIdB = row2
                End If
            Next
            ' Nearest neighbour in a 4-value space: root area plus centroid x, y, z, compared
            ' by squared distance. On a tie the first row of B wins, because only a strictly
            ' smaller distance replaces it. The caller only gets here with both tables
            ' non-empty, since it returns early when either count is zero.
            result(CInt(surfacesA(row1, 0))) = CInt(surfacesB(minIdB, 0))
        Next

        Return result
    End Function


    Public Sub EditUI_Click(sender As Object, e As EventArgs)
        Dim cadMesher = New frmCADmesher
        cadMesher.SetValues(frmCADmesher.MesherMode.Cad, Me.Parameters, Me)

        If UIState.ShowForm(cadMesher, True, Nothing) = DialogResult.OK Then
            ' The snapshot is taken before the parameters are replaced, so undo restores the
            ' previous settings.
            Project.SaveForUndo()

            Me.Parameters = cadMesher.GetValues()

            Me.ViewChanges.Manager = True
            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub


    Public Sub WriteLimlFile(ByRef writer As XmlWriter, geomId As Integer, referenceDirectory As String)
        writer.WriteStartElement("geometry")

        writer.WriteAttributeString("id", "", geomId)
        ' Assembly bodies save no file name, which matches the constructor setting it to
        ' Nothing on load.
        If Not IsStepAssemblyBody Then
            writer.WriteAttributeString("filename", "", CommonUtilities.RelativizePath(Me.AbsolutePathFileName, referenceDirectory))
        End If
        ' Only RGB is written, as six hex digits. E.g. opaque RGB(0x12,0x34,0x56) is written
        ' as "123456".
        writer.WriteAttributeString("colorrgb", "", (Me.Color.ToArgb() And &HFFFFFF).ToString("X6"))    ' mask to remove alpha channel and write as html-style RGB hex (big-endian)

        Me._OccurrenceInfo?.WriteLimlFile(writer, referenceDirectory)

        Me.Parameters.WriteLimlFile(writer)

        Me.Hash?.WriteLimlFile(writer)

        ' The cached preview is saved only when the setting is on, together with the hash that
        ' the loader compares against.
        If My.Settings.CacheGeometry Then
            Me.VisualizationTriangulation.WriteLimlFile(writer, Me.Hash)
        End If

        writer.WriteEndElement()
    End Sub

    Public Sub StoreExpandedState(isExpanded As Boolean)
        Me.ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Changes the unit system of all the proerties in the model
    ''' </summary>
    ''' <param name="system">new unit system</param>
    Public Sub UpdateUnitSystem(system As UnitSystem)
        Me.Parameters.UpdateUnitSystem(system)
    End Sub

    Public Property MeshParameters As MesherParameters
        Get
            Return Me.Parameters
        End Get
        Set(value As MesherParameters)
            Me.Parameters = value

        End Set
    End Property

    Public Function PickByPoint(displayInfo As ViewSettings, X As Single, Y As Single, ByRef distance As Single, offset As VectorDouble, Optional ByRef triangle As TriangleIntersection = Nothing) As IGeomEntity
        Dim surfacePickedId As ASurfaceId
        ' Picking only works on a visible part that has a preview.
        If Me.VisualizationTriangulation.Exists And Me.Visible Then
            If Me.VisualizationTriangulation.Triangulation.FindSurfaceByPoint(displayInfo, X, Y, distance, surfacePickedId, offset, triangle) Then
                Return New GeomCADSurface(Me, surfacePickedId)
            End If
        End If
        Return Nothing
    End Function

    Public Sub DeselectAll()
        Me._SelectedSurfaces.Clear()
        Me.VisualizationTriangulation.Triangulation?.DeSelectAll()
    End Sub

    Public Function Surfaces() As List(Of ASurfaceId)
        ' With no preview the result is an empty list, not Nothing.
        If Me.VisualizationTriangulation.Exists Then
            Return Me.VisualizationTriangulation.Triangulation.SurfaceIds
        End If

        Return New List(Of ASurfaceId)
    End Function

    Public Function NameForComponent() As String
        If Me._OccurrenceInfo Is Nothing Then
            Return Path.GetFileNameWithoutExtension(Me.AbsolutePathFileName)
        Else
            Return Me._OccurrenceInfo.OccurrenceName
        End If
    End Function

    Public Sub AddMeshingError(message As String)
        Me.MeshingErrors.Add(message)
    End Sub

    Public Property Color As Color
        Get
            Return Me._Color
        End Get
        Set(value As Color)
            Me.ViewChanges.Manager = True

            ' Alpha is always forced to 255, whatever the caller passes.
            Me._Color = Drawing.Color.FromArgb(255, value.R, value.G, value.B)

            'create a new icon
            Me.Icon = New Bitmap(My.Resources.GeometryColored)
            Dim cad_icon_red = Color.FromArgb(-6250336)
            Dim cad_icon_green = Color.FromArgb(SlimDXCommon.DimLightARGB)


            ' Each icon channel is the part colour scaled by two reference channels, added,
            ' and capped at 255, using integer division. E.g. a channel of 200 with reference
            ' channels of 128 and 64 gives 100 + 50 = 150.
            Dim r = Math.Min(CInt(Me._Color.R) * cad_icon_red.R \ 255 + CInt(Me._Color.R) * cad_icon_green.R \ 255, 255)
            Dim g = Math.Min(CInt(Me._Color.G) * cad_icon_red.G \ 255 + CInt(Me._Color.G) * cad_icon_green.G \ 255, 255)
            Dim b = Math.Min(CInt(Me._Color.B) * cad_icon_red.B \ 255 + CInt(Me._Color.B) * cad_icon_green.B \ 255, 255)
            Dim cl0 = Color.FromArgb(255, r, g, b)
            ' The shaded variant is 80% of the base colour. The next line's highlight variant
            ' adds 64 to each channel, capped at 255.
            Dim cl2 = Color.FromArgb(255, CInt(r * 0.8), CInt(g * 0.8), CInt(b * 0.8))
            Dim cl1 = Color.FromArgb(255, Math.Min(r + 64, 255), Math.Min(g + 64, 255), Math.Min(b + 64, 255))

            'that way if the user has the meshsuite, or linux
            If cl0.ToArgb = Color.Fuchsia.ToArgb Then
                cl0 = Color.FromArgb(255, 255, 0, 254)
            End If

            If cl1.ToArgb = Color.Fuchsia.ToArgb Then
                cl1 = Color.FromArgb(255, 255, 0, 254)
            End If

            For i = 0 To Icon.Width - 1
                For j = 0 To Icon.Height - 1
                    Dim p = Icon.GetPixel(i, j)
                    Dim clrAfterSwap As Color = Nothing
                    ' Pure red, green and blue pixels in the template mark where the base,
                    ' highlight and shade colours go. All other pixels are left as drawn.
                    If p = Color.FromArgb(255, 255, 0, 0) Then
                        clrAfterSwap = cl0
                    ElseIf p = Color.FromArgb(255, 0, 255, 0) Then
                        clrAfterSwap = cl1
                    ElseIf p = Color.FromArgb(255, 0, 0, 255) Then
                        clrAfterSwap = cl2
                    End If
                    ' The swap colours all have alpha 255, so they never equal the default
                    ' Color. Every matched pixel is therefore written.
                    If clrAfterSwap <> Nothing Then
                        Icon.SetPixel(i, j, clrAfterSwap)
                    End If
                Next
            Next

        End Set
    End Property
End Class
