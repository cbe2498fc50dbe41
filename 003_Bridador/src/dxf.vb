''' <summary>
''' Holds the display and material state of one mesh component, and reads DXF point, line and
''' lightweight-polyline entities from a group stream into a model. A Component records pending view
''' work in its ViewChanges flags whenever its colour, material, visibility or linked geometry
''' changes. The renderer and the manager tree clear those flags through the DoesItNeed queries, the
''' Render and Rebuild calls, and ManagerNode. ManagerNode builds the tree node for the component
''' and, when the model is not a solution, runs ErrorCheck to attach fatal errors and warnings about
''' the component's elements. Each DXF entity class parses its groups in its constructor until the
''' next group code zero. DiscoverLayers then registers the entity's layer, and AddToModel creates
''' nodes and elements, so layers must be mapped to component ids before lines and polylines are
''' added.
''' </summary>
Class Component
    ''' <summary>
    ''' Passing False leaves the colour and icon unset, which DeepCopy relies on because it copies
    ''' both afterwards.
    ''' </summary>
    Sub New(ByVal assignColor As Boolean)
        If assignColor Then SetColor(AutoColor)
    End Sub

    ''' <summary>
    ''' Draws up to five random valid LAB colours and returns the first that is at least 50
    ''' perceptual units from black and at least 30 from the fixed ARGB reference colour, converted
    ''' with ToRGB(False).
    ''' </summary>
    Public Shared Function AutoColor() As System.Drawing.Color
        Dim baseColor As New Bridador.LABColor(0, 0, 0) 'Black.
        Dim matColor As Bridador.LABColor
        For i As Integer = 1 To 5
            matColor = LABColor.RandomValid()
            ' Candidates too close to black are rejected here, so the second distance test only
            ' runs for colours that pass this one.
            If matColor.PerceptualDistance(baseColor) >= 50 Then
                Dim diffFromBlue As Bridador.LABColor =
                        Bridador.LABColor.FromRGB(System.Drawing.Color.FromArgb(&HFF0000FF))
                If matColor.PerceptualDistance(diffFromBlue) >= 30 Then
                    Return matColor.ToRGB(False)
                End If
            End If
        Next
        ' Reached only when all five draws failed a test; matColor then holds the fifth draw, so a
        ' colour is returned in every case.
        Return matColor.ToRGB(False)
    End Function

    Public Property Name As String

    Private ViewChanges As ViewInvalidation

    ''' <summary>
    ''' Stores the colour with alpha forced to 255, rebuilds the tree icon by recolouring the jigsaw
    ''' template, and flags heavy graphics and the manager tree for refresh.
    ''' </summary>
    Public Sub SetColor(ByVal newColor As System.Drawing.Color)
        ViewChanges.HeavyGraphics = True
        ViewChanges.Manager = True
        _Color = System.Drawing.Color.FromArgb(255, newColor.R, newColor.G, newColor.B)
        ' A fresh bitmap is taken from the resource each time, because earlier recolouring has
        ' already replaced the marker pixels in the previous icon.
        Icon = New System.Drawing.Bitmap(My.Resources.JigsawPiece)
        Dim componentColor As System.Drawing.Color
        Dim grey As System.Drawing.Color = System.Drawing.Color.FromArgb(&HFFA0A0A0)
        Dim lightgrey As System.Drawing.Color = System.Drawing.Color.FromArgb(SlimDXCommon.DimLightARGB)
        ' Each channel is scaled by the grey channel and by the light-grey channel, and the two
        ' products are summed and capped at 255. For R = 200 the grey term is 200 * 160 \ 255 =
        ' 125, and the light-grey term is added on top; integer division truncates each term
        ' separately.
        Dim nr As Integer = Math.Min(CInt(_Color.R) * grey.R \ 255 + CInt(_Color.R) * lightgrey.R \ 255, 255)
        Dim ng As Integer = Math.Min(CInt(_Color.G) * grey.G \ 255 + CInt(_Color.G) * lightgrey.G \ 255, 255)
        Dim nb As Integer = Math.Min(CInt(_Color.B) * grey.B \ 255 + CInt(_Color.B) * lightgrey.B \ 255, 255)
        componentColor = System.Drawing.Color.FromArgb(255, nr, ng, nb)
        ' A result equal to Fuchsia is nudged to blue 254, so the icon colour never matches
        ' Fuchsia exactly.
        If componentColor.ToArgb = System.Drawing.Color.Fuchsia.ToArgb Then
            componentColor = System.Drawing.Color.FromArgb(255, 255, 0, 254)
        End If
        ' Only pixels equal to the template's marker colour (34, 177, 76) are replaced; every
        ' other pixel keeps its colour.
        For x As Integer = 0 To Icon.Width - 1
            For y As Integer = 0 To Icon.Height - 1
                If Icon.GetPixel(x, y) = System.Drawing.Color.FromArgb(255, 34, 177, 76) Then
                    Icon.SetPixel(x, y, componentColor)
                End If
            Next
        Next
    End Sub

    Private _Color As System.Drawing.Color

    ''' <summary>
    ''' Read-only; changes go through SetColor so the icon and refresh flags stay in step with the
    ''' colour.
    ''' </summary>
    Public ReadOnly Property Color As System.Drawing.Color
        Get
            Return _Color
        End Get
    End Property

    Private _Material As MaterialProperties

    ''' <summary>
    ''' Setting the material, including to Nothing, marks heavy graphics and the manager tree for
    ''' refresh; the mesh interior flag is left alone.
    ''' </summary>
    Public Property Material As MaterialProperties
        Get
            Return _Material
        End Get
        Set(ByVal value As MaterialProperties)
            ViewChanges.HeavyGraphics = True
            ViewChanges.Manager = True
            _Material = value
        End Set
    End Property

    Private _Visible As Boolean = True

    ''' <summary>
    ''' Visibility is the only setter that also flags the mesh interior for rebuild, in addition to
    ''' heavy graphics and the manager.
    ''' </summary>
    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            ViewChanges.HeavyGraphics = True
            ViewChanges.MeshInterior = True
            ViewChanges.Manager = True
            _Visible = value
        End Set
    End Property

    ''' <summary>
    ''' True after any change that affects the tree node; ManagerNode clears it once the node has
    ''' been rebuilt.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function

    Private _ManagerNodeExpanded As Boolean = True

    ''' <summary>
    ''' Records the tree node's expanded state so that the next ManagerNode call can restore it.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        _ManagerNodeExpanded = isExpanded
    End Sub

    Public ReadOnly Property ManagerNodeExpanded As Boolean
        Get
            Return _ManagerNodeExpanded
        End Get
    End Property

    Private Icon As System.Drawing.Bitmap

    ''' <summary>
    ''' Scans every element id from 1 to NumElements and returns the ids whose ComponentId matches,
    ''' in ascending order; an empty list means no element belongs to the component.
    ''' </summary>
    Public Shared Function ElementsInComponent(ByVal model As ModelData, ByVal componentId As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        For elemId = 1 To model.NumElements
            If model.Mesh.Element(elemId).ComponentId = componentId Then result.Add(elemId)
        Next
        Return result
    End Function

    Private _LinkedGeomId As Integer
    ''' <summary>
    ''' Builds the manager node labelled with the name, element count and link marker, for example
    ''' "Beam &lt;12 elements linked&gt;". Outside solutions it attaches the material node and error
    ''' reports. It then remembers the node and clears the manager refresh flag.
    ''' </summary>
    Public Function ManagerNode(ByVal model As ModelData, ByVal components As ComponentCollection,
                                ByVal componentId As Integer,
                            ByVal includeMaterials As Boolean,
                            ByVal componentLookup As MaterialToElement) As TreeNode
        ' GraphicsTimer sections are nested, so each BeginSection here is matched by an EndSection
        ' before the method returns.
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Component.MTN")

        ' The element list comes from the supplied lookup rather than from ElementsInComponent,
        ' and the same list is passed to ErrorCheck, so the label and the checks see the same
        ' elements.
        Dim elementIdsInThisComponent As List(Of Integer) =
                componentLookup.ElemIdsOfComponent(componentId)
        Dim componentText As String = "<" & elementIdsInThisComponent.Count & " elements"
        If _LinkedGeomId > 0 Then componentText &= " linked"
        componentText &= ">"

        Dim outlineNode As ManagerCustomTreeNode
        outlineNode = New ManagerCustomTreeNode(Me.Name & " " & componentText,
                                                New ComponentOperations(model, components, componentId, Me),
                                                "")
        If Me.Visible Then
            ' The recoloured icon is appended to the shared image list, and the node uses the last
            ' index, which is the image just added.
            frmMain.tvManager.ImageList.Images.Add(Icon)
            outlineNode.ImageIndex = frmMain.tvManager.ImageList.Images.Count - 1
            outlineNode.SelectedImageIndex = frmMain.tvManager.ImageList.Images.Count - 1
        Else
            outlineNode.ImageIndex = 26 'Grey jigsaw piece.
            outlineNode.SelectedImageIndex = 26 'Grey jigsaw piece.
        End If

        If Not Me.Material Is Nothing Then
            ' The material node is built whenever materials are requested, but it is attached only
            ' when the model is not a solution.
            If includeMaterials Then
                Dim materialNode As TreeNode = Me.Material.ManagerTreeNode(model, model.Materials, componentLookup)
                If Not model.IsSolution Then outlineNode.Nodes.Add(materialNode)
            End If
        End If

        ' Restores the state saved by StoreExpandedState; a new component starts expanded.
        If _ManagerNodeExpanded Then outlineNode.Expand()

        If Not model.IsSolution Then ErrorCheck(outlineNode, model, componentId,
                                                elementIdsInThisComponent)

        ' Kept so that callers can reach the most recently built node through LastTreeNode.
        _LastTreeNode = outlineNode
        ViewChanges.Manager = False

        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()

        Return outlineNode
    End Function

    Private _LastTreeNode As TreeNode

    Public ReadOnly Property LastTreeNode As TreeNode
        Get
            Return _LastTreeNode
        End Get
    End Property

    ''' <summary>
    ''' Runs a series of independent checks on the component's elements and reports each problem on
    ''' the tree node, as fatal where the analysis cannot accept it and as a warning otherwise. A
    ''' single elementsWithErrors list is reused, so it is cleared before each check; without a
    ''' Clear, ids from the previous check would appear in the next report. Id lists are shortened
    ''' by GenerateCompactList with a limit of 100.
    ''' </summary>
    Private Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData,
                           ByVal componentId As Integer,
                           ByVal elementIdsInThisComponent As List(Of Integer))
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Component.ErrorCheck")

        Dim elementsWithErrors As New List(Of Integer)

        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Shapes")
        Dim wrap As ElementWrapper
        'Check element shape.
        Dim shapesNotChosen As New Dictionary(Of ShapeType, Integer)
        elementsWithErrors.Clear()
        For Each elemId As Integer In elementIdsInThisComponent
            If Not model.ShapeAllowed(model.Mesh.Element(elemId).Shape) Then
                elementsWithErrors.Add(elemId)
                shapesNotChosen(model.Mesh.Element(elemId).Shape) = 0
            End If
        Next
        If elementsWithErrors.Count > 0 Then
            'Display shapes.
            Dim shapeText As String
            Dim count As Integer = 0
            ' Joins the shape names with commas and puts "and" before the last one. Three shapes
            ' give "A, B and C which are", and one shape gives "A which is".
            For Each shape As ShapeType In shapesNotChosen.Keys
                If count <> 0 Then
                    If count = shapesNotChosen.Count - 1 Then
                        shapeText &= " and "
                    Else
                        shapeText &= ", "
                    End If
                End If
                shapeText &= ElementWrapper.ShapeName(shape)
                count += 1
            Next
            If shapesNotChosen.Count > 1 Then
                shapeText &= " which are"
            Else
                shapeText &= " which is"
            End If
            'Display options.
            Dim allowedShapes As String
            allowedShapes = ""
            ' Builds ", A, B" from every allowed shape id from 1 to 14, then strips the leading
            ' separator to give "A, B". If no shape is allowed, the text stays empty.
            For shape As Integer = 1 To 14
                If model.ShapeAllowed(shape) Then
                    allowedShapes &= ", " & ElementWrapper.ShapeName(shape)
                End If
            Next
            If allowedShapes.Length >= 2 Then allowedShapes = allowedShapes.Remove(0, 2)
            outlineNode.ReportError("Some elements in this component are of shape " & shapeText & " not supported by the analysis type and solver. Supported shapes are " & allowedShapes & ". Incorrect elements are numbered: " & GenerateCompactList(elementsWithErrors, 100), ErrorSeverity.Fatal)
        End If
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()

        ' Only a component that has elements needs a material; an empty component passes this
        ' check.
        If elementIdsInThisComponent.Count > 0 And Me.Material Is Nothing Then _
            outlineNode.ReportError("This component has no material assigned to it.", ErrorSeverity.Fatal)

        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Beams")
        'Check beams.
        If model.AnalysisType = AnalysisTypeType.Static3D Or
           model.AnalysisType = AnalysisTypeType.DynResp3D Or
           model.AnalysisType = AnalysisTypeType.Eigen3D Or
           model.AnalysisType = AnalysisTypeType.Nonlinear3D Or
           model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D Or
           model.AnalysisType = AnalysisTypeType.Buckling3D Then
            Dim beamOrientationError As New List(Of Integer)

            For Each elemId In elementIdsInThisComponent
                If ElementWrapper.IsLine(model.Mesh.Element(elemId).Shape) Then
                    wrap = model.Element(elemId)
                    If wrap.IsBeam() Then
                        Dim pose As ElementPose = model.DisplayCache.Pose(elemId)
                        ' Only beams oriented by an explicit V vector are checked; elements with
                        ' no cached pose are skipped.
                        If pose IsNot Nothing AndAlso pose.Way = OrientationType.VectorV Then
                            Dim bestV As VectorDouble = pose.V.Normalized
                            Dim start As VectorDouble = wrap.GetCoordinatesNonDeformed(1, pose)
                            Dim [end] As VectorDouble = wrap.GetCoordinatesNonDeformed(2, pose)
                            Dim elemDir As VectorDouble = [end].Minus(start).Normalized
                            ' The dot product of two unit vectors is the cosine of the angle
                            ' between them. An absolute value above 0.999998 means V lies within
                            ' about 0.11 degrees (acos 0.999998 ≈ 0.0020 rad) of the beam axis, in
                            ' either direction.
                            If Math.Abs(bestV.Dot(elemDir)) > 0.999998 Then beamOrientationError.Add(elemId)
                        End If
                    End If
                End If
            Next

            If beamOrientationError.Count > 0 Then _
                outlineNode.ReportError("Some beam elements have their orientation vector almost parallel to themselves (within 0.1 degrees). The orientation vector must not be parallel to the element. They are elements numbered: " & GenerateCompactList(beamOrientationError, 100), ErrorSeverity.Fatal)
        End If
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()

        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Shell orientation")
        'Check shells.
        If model.Is3D() Then
            Dim orientationError As New List(Of Integer)
            For Each elemId As Integer In elementIdsInThisComponent
                If ElementWrapper.IsFlat(model.Mesh.Element(elemId).Shape) Then
                    Dim pose As ElementPose = model.DisplayCache.Pose(elemId)
                    If pose IsNot Nothing AndAlso pose.Way = OrientationType.VectorU Then
                        wrap = model.Element(elemId)
                        Dim bestU As VectorDouble = pose.U.Normalized
                        Using shell As CurvedShell = CurvedShell.Create(wrap, pose, Nothing)
                            ' Compares U with the director vector at midface point 5. An absolute
                            ' cosine above 0.999998 means the two are within about 0.11 degrees of
                            ' parallel; the Using block disposes each shell after its test.
                            If Math.Abs(bestU.Dot(shell.DirectorVectorAtMidface(5))) > 0.999998 Then
                                orientationError.Add(elemId)
                            End If
                        End Using
                    End If
                End If
            Next
            If orientationError.Count > 0 Then
                outlineNode.ReportError("Some shell elements have their orientation vector almost perpendicular to their surface normal (within 0.1 degrees). The orientation vector must not be perpendicular to the element. They are elements numbered: " & GenerateCompactList(orientationError, 100), ErrorSeverity.Fatal)
            End If
        End If
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()

        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Truss not set")
        elementsWithErrors.Clear()
        ' Reports line elements whose properties require the truss flag but lack it. Elements are
        ' not reported when the material is a 6 DOF spring, damper or gap. They are also not
        ' reported when there is no material, which the no-material check above already flags.
        For Each elemId As Integer In elementIdsInThisComponent
            If ElementWrapper.IsLine(model.Mesh.Element(elemId).Shape) Then
                If model.Element(elemId).ValidityElemProperties(ElementWrapper.ElemPropID.Truss) = VALID.REQD Then
                    If Not model.Element(elemId).Truss Then
                        'Skip 6 Dof Spring Elements as they are always trusses
                        If Not (Me.Material Is Nothing) AndAlso Not (Me.Material.IsSpring6DofSpringDamperGap) Then
                            'Error.
                            elementsWithErrors.Add(elemId)
                        End If
                    End If
                End If
            End If
        Next
        If elementsWithErrors.Count > 0 Then _
            outlineNode.ReportError("Some elements are beams. Line elements must be truss elements for this analysis type and solver. They are elements numbered: " & GenerateCompactList(elementsWithErrors, 100) & ". Turn on Element properties -> Truss.", ErrorSeverity.Fatal)
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()

        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Truss set")
        elementsWithErrors.Clear()
        ' The reverse case: the truss flag is set where the analysis type and solver do not allow
        ' it.
        For Each elemId As Integer In elementIdsInThisComponent
            If ElementWrapper.IsLine(model.Mesh.Element(elemId).Shape) Then
                If model.Element(elemId).ValidityElemProperties(ElementWrapper.ElemPropID.Truss) = VALID.NOTALLOWED Then
                    If model.Element(elemId).Truss Then
                        'Error.
                        elementsWithErrors.Add(elemId)
                    End If
                End If
            End If
        Next
        If elementsWithErrors.Count > 0 Then _
            outlineNode.ReportError("Some line elements are truss elements. Line elements must be beams for this analysis type and solver. They are elements numbered: " & GenerateCompactList(elementsWithErrors, 100) & ". Turn off Element properties -> Truss.", ErrorSeverity.Fatal)
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()

        elementsWithErrors.Clear()
        ' The null-conditional yields Nothing when there is no material, the comparison then fails
        ' the If, and the check is skipped.
        If Me.Material?.MechanicalType = MaterialTypeType.SixDofSpring Then
            For Each elemId As Integer In elementIdsInThisComponent
                If model.Mesh.Element(elemId).Shape = ShapeType.LINE2 AndAlso
                        model.Element(elemId).Truss Then
                    elementsWithErrors.Add(elemId)
                End If
            Next
            If elementsWithErrors.Count > 0 Then
                outlineNode.ReportError("Some 6 DOF spring elements have the truss flag set. They are elements numbered: " & GenerateCompactList(elementsWithErrors, 100) & ". Turn off Element properties -> Truss.", ErrorSeverity.Fatal)
            End If
        End If
        elementsWithErrors.Clear()
        ' Gives a warning rather than a fatal error when a 6 DOF spring's two nodes are not at the
        ' same position, as judged by ZeroLength.
        If Me.Material?.MechanicalType = MaterialTypeType.SixDofSpring Then
            For Each elemId As Integer In elementIdsInThisComponent
                If model.Mesh.Element(elemId).Shape = ShapeType.LINE2 AndAlso
                        Not model.Element(elemId).ZeroLength Then
                    elementsWithErrors.Add(elemId)
                End If
            Next
            If elementsWithErrors.Count > 0 Then
                outlineNode.ReportError("Some 6 DOF spring elements have non-coincident nodes. They are elements numbered: " & GenerateCompactList(elementsWithErrors, 100) & ".", ErrorSeverity.Warning)
            End If
        End If
        elementsWithErrors.Clear()
        ' Runs only for the code_aster solver with a 6 DOF spring material that has rotational
        ' stiffness. For each LINE2 element, every element connected to either end node is tested
        ' with IsBeam.
        If Not Me.Material Is Nothing AndAlso Me.Material.MechanicalType = MaterialTypeType.SixDofSpring AndAlso
                model.Solver = SolverType.CodeAster AndAlso
                Me.Material.HasSixDofSpringRotationalStiffness Then
            For Each elemId In elementIdsInThisComponent
                If model.Mesh.Element(elemId).Shape = ShapeType.LINE2 Then
                    Dim sharesANodeWithABeam As Boolean = False
                    For n As Integer = 1 To 2
                        For Each elemIdConnectedToNode In model.ElementsConnectedToNode(model.Element(elemId)(n))
                            If model.Element(elemIdConnectedToNode).IsBeam Then
                                sharesANodeWithABeam = True
                            End If
                        Next
                    Next
                    If sharesANodeWithABeam Then elementsWithErrors.Add(elemId)
                End If
            Next
            If elementsWithErrors.Count > 0 Then
                outlineNode.ReportError("Some 6 DOF spring elements with rotational stiffness share a node with a beam. With the code_aster solver, their stiffness and moment may be wrong. They are elements numbered: " & GenerateCompactList(elementsWithErrors, 100) & ".", ErrorSeverity.Warning)
            End If
        End If
        elementsWithErrors.Clear()
        ' The Line3 truss warning applies only to the CCX solver.
        If model.Solver = SolverType.CCX Then
            For Each elemId As Integer In elementIdsInThisComponent
                If model.Mesh.Element(elemId).Shape = ShapeType.LINE3 AndAlso
                        model.Element(elemId).Truss Then
                    elementsWithErrors.Add(elemId)
                End If
            Next
            If elementsWithErrors.Count > 0 Then
                outlineNode.ReportError("Line3 truss elements have inaccurate stiffness. They are elements numbered: " & GenerateCompactList(elementsWithErrors, 100) & ". To change to line2, use Mesh tools -> Change element shape.", ErrorSeverity.Warning)
            End If
        End If

        elementsWithErrors.Clear()
        ' foundOffset records any flat element with a non-zero offset. The deprecation warning is
        ' shown only when no offset is disallowed; otherwise the fatal error is shown instead.
        Dim foundOffset As Boolean = False
        For Each elemId As Integer In elementIdsInThisComponent
            If ElementWrapper.IsFlat(model.Mesh.Element(elemId).Shape) AndAlso
                    NonZero(model.Element(elemId).PerElementShellOffset) Then
                foundOffset = True
                If model.Element(elemId).ValidityElemProperties(ElementWrapper.ElemPropID.ShellOffset) = VALID.NOTALLOWED Then
                    elementsWithErrors.Add(elemId)
                End If
            End If
        Next
        If elementsWithErrors.Count > 0 Then
            outlineNode.ReportError("Some elements have a shell offset specified. It is not allowed for this analyis type and solver. They are elements numbered: " & GenerateCompactList(elementsWithErrors, 100), ErrorSeverity.Fatal)
        ElseIf foundOffset Then
            outlineNode.ReportError("Shell offset is deprecated in favour of Loads & Constraints -> Element offset.", ErrorSeverity.Warning)
        End If


        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Orientation")
        'Check element orientation.
        For Each elemId As Integer In elementIdsInThisComponent
            Dim pose As ElementPose = model.DisplayCache.Pose(elemId)
            Dim poseError As String = spElementOrientation.OrientationWayCheck(
                model, elemId, pose.Way)
            If (Not String.IsNullOrEmpty(poseError)) Then
                outlineNode.ReportError(poseError, ErrorSeverity.Fatal)
                Exit For
            End If
        Next
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()

        elementsWithErrors.Clear()
        ' The gap check runs only when gap materials are useful for LINE2 elements in this
        ' analysis type and solver.
        If MaterialTypeValidity.Useful(MaterialTypeType.Gap,
                                        model.AnalysisType, model.Solver, ShapeType.LINE2, False, False, Nothing) Then
            For Each elemId As Integer In elementIdsInThisComponent
                If model.Mesh.Element(elemId).Shape = ShapeType.LINE2 Then
                    wrap = model.Element(elemId)
                    If wrap.IsGap() Then
                        Dim pose As ElementPose = model.DisplayCache.Pose(elemId)
                        If wrap.GapZeroDirectionError(pose) Then
                            elementsWithErrors.Add(elemId)
                        End If
                    End If
                End If
            Next
            If elementsWithErrors.Count > 0 Then
                outlineNode.ReportError("Gap elements with coincident nodes have no element orientation defined. They are elements numbered: " & GenerateCompactList(elementsWithErrors, 100) & ".", ErrorSeverity.Fatal)
            End If
        End If

        If Not GraphicsTimer Is Nothing Then GraphicsTimer.BeginSection("Topology error")
        elementsWithErrors.Clear()
        For Each elemId As Integer In elementIdsInThisComponent
            Dim pose As ElementPose = model.DisplayCache.Pose(elemId)
            If model.GeometryError(elemId, pose) Then
                elementsWithErrors.Add(elemId)
            End If
        Next
        If elementsWithErrors.Count > 0 Then
            Dim meshingSuggestion As String = ""
            ' The meshing advice is added only when the component is linked to geometry, that is,
            ' when LinkedGeomId is above 0.
            If _LinkedGeomId > 0 Then
                meshingSuggestion = vbNewLine & vbNewLine &
                        "Change meshing parameters to reduce element size in those areas"
                meshingSuggestion &= " or turn on ""Straighten bad elements"" then generate the mesh again."
            End If
            outlineNode.ReportError("Some elements are badly shaped. They are each marked with a red cross." & meshingSuggestion, ErrorSeverity.Fatal)
        End If
        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()

        ' Reports once, at the first element oriented by U and V vectors, when the material's
        ' plastic type is Ramberg-Osgood; the null-conditional skips components without a
        ' material.
        If Me.Material?.PlasticType = MaterialTypeType.RambergOsgood Then
            For Each elemId As Integer In elementIdsInThisComponent
                If model.Element(elemId).PerElementOrientation.OrientationWay = OrientationType.VectorUV Then
                    'Error
                    outlineNode.ReportError("Element orientation with Ramberg-Osgood material type produces wrong results.", ErrorSeverity.Fatal)
                    Exit For
                End If
            Next
        End If

        If Not GraphicsTimer Is Nothing Then GraphicsTimer.EndSection()
    End Sub

    ''' <summary>
    ''' Returns a new component with the same settings. The icon bitmap is duplicated, so
    ''' recolouring one component does not change the other. The material is replaced by the copy
    ''' found in materialCopies, and _LastTreeNode is not carried over.
    ''' </summary>
    Public Function DeepCopy(ByVal materialCopies As ObjectDictionary(Of MaterialProperties, MaterialProperties)
                            ) As Bridador.Component
        Dim result As New Bridador.Component(False)
        result.Name = Me.Name
        result._Color = Me._Color
        result._Visible = Me._Visible
        result.ViewChanges = Me.ViewChanges
        result.Icon = New System.Drawing.Bitmap(Me.Icon)
        result._LinkedGeomId = Me._LinkedGeomId
        result._ManagerNodeExpanded = Me._ManagerNodeExpanded
        ' A component without a material keeps Nothing; otherwise the copy is looked up using the
        ' original material as the key.
        If Not Me._Material Is Nothing Then _
            result._Material = materialCopies(Me._Material)
        Return result
    End Function

    ''' <summary>
    ''' Shows the material chooser with the current material preselected. On OK it sets newMaterial
    ''' through ByRef and returns True; otherwise it returns False and leaves newMaterial unchanged.
    ''' </summary>
    Public Shared Function ChangeMaterialUI(ByVal materials As MaterialCollection,
                                            ByVal currentMaterial As MaterialProperties,
                                            ByRef newMaterial As MaterialProperties) As Boolean
        Dim frm As New frmMaterialChooser
        frm.SetupForm("Assign Material to Component", materials, currentMaterial)
        If UIState.ShowForm(frm, True, Nothing) = DialogResult.OK Then
            newMaterial = frm.SelectedMaterial(materials)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Paired with RenderGraphics, which clears the flag once the caller has redrawn.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        Return ViewChanges.HeavyGraphics
    End Function

    Public Sub RenderGraphics()
        ViewChanges.HeavyGraphics = False
    End Sub

    ''' <summary>
    ''' Paired with RebuitMeshInterior, which clears the flag; within this class only the Visible
    ''' setter raises it.
    ''' </summary>
    Public Function DoesItNeedToRebuidMeshInterior() As Boolean
        Return ViewChanges.MeshInterior
    End Function

    Public Sub RebuitMeshInterior()
        ViewChanges.MeshInterior = False
    End Sub

    'Called when a material is deleted.
    Public Sub RemoveMaterial(ByVal removedMaterial As MaterialProperties)
        ' Compares by reference, so only the exact deleted instance is cleared; going through the
        ' Material setter also flags the view for refresh.
        If Me._Material Is removedMaterial Then
            Me.Material = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Affects only the tree label and the meshing advice in ErrorCheck, so only the manager
    ''' refresh flag is set.
    ''' </summary>
    Public Property LinkedGeomId As Integer
        Get
            Return _LinkedGeomId
        End Get
        Set(ByVal value As Integer)
            ViewChanges.Manager = True
            _LinkedGeomId = value
        End Set
    End Property
End Class

''' <summary>
''' Reads a single DXF point and adds it to the model as a lone node, with no element.
''' </summary>
Class DxfPoint
  Implements IDxfEntity

  Private StartX, StartY, StartZ As Double
  Private LayerName As String = "0" 'Default layer name, if none given.
    ''' <summary>
    ''' Reads the entity's groups until the next group code is zero, which starts the next entity.
    ''' Codes 10, 20 and 30 give the coordinates, other codes are ignored, and a missing coordinate
    ''' stays 0.
    ''' </summary>
    Public Sub New(ByVal group As DxfGroupList)
        Do
            group.MoveToNext()
            Select Case group.GroupCode
                Case 8 'Layer.
                    LayerName = group.Value
                Case 10 'X of start.
                    StartX = group.ValueDouble
                Case 20 'Y
                    StartY = group.ValueDouble
                Case 30 'Z.
                    StartZ = group.ValueDouble
            End Select
        Loop While Not group.NextIsZero
    End Sub

    ''' <summary>
    ''' Creates only a node, so the point's layer is registered but no component is assigned.
    ''' </summary>
    Public Sub AddToModel(ByVal model As ModelData, ByVal blocks As List(Of DxfBlock), ByVal layersToComponents As Dictionary(Of String, Integer)) Implements IDxfEntity.AddToModel
        model.AddNode(StartX, StartY, StartZ)
    End Sub

    ''' <summary>
    ''' The value 0 is a placeholder; the key marks the layer as present, and repeated layers
    ''' collapse into one entry.
    ''' </summary>
    Public Sub DiscoverLayers(ByVal layerLookup As Dictionary(Of String, Integer)) Implements IDxfEntity.DiscoverLayers
        layerLookup(LayerName) = 0
    End Sub
End Class

''' <summary>
''' A DXF line becomes one LINE2 element between two newly added nodes.
''' </summary>
Class DxfLine
  Implements IDxfEntity

  Private StartX, StartY, StartZ As Double
  Private EndX, EndY, EndZ As Double
  Private LayerName As String = "0" 'Default layer name, if none given.
    ''' <summary>
    ''' Uses the same parsing loop as DxfPoint, with codes 11, 21 and 31 giving the end point.
    ''' </summary>
    Public Sub New(ByVal group As DxfGroupList)
        Do
            group.MoveToNext()
            Select Case group.GroupCode
                Case 8 'Layer.
                    LayerName = group.Value
                Case 10 'X of start.
                    StartX = group.ValueDouble
                Case 20 'Y
                    StartY = group.ValueDouble
                Case 30 'Z.
                    StartZ = group.ValueDouble
                Case 11 'X of end.
                    EndX = group.ValueDouble
                Case 21 'Y
                    EndY = group.ValueDouble
                Case 31 'Z.
                    EndZ = group.ValueDouble
            End Select
        Loop While Not group.NextIsZero
    End Sub

    Public Sub AddToModel(ByVal model As ModelData, ByVal blocks As List(Of DxfBlock), ByVal layersToComponents As Dictionary(Of String, Integer)) Implements IDxfEntity.AddToModel
        Dim startNodeId As Integer = model.AddNode(StartX, StartY, StartZ)
        Dim endNodeId As Integer = model.AddNode(EndX, EndY, EndZ)
        model.AddElement(ShapeType.LINE2, startNodeId, endNodeId)
        ' The element just added is taken to be the last one, numbered NumElements. The layer name
        ' must already be a key of layersToComponents, or the Dictionary indexer throws
        ' KeyNotFoundException.
        model.SetElementComponent(model.NumElements, layersToComponents(LayerName))
    End Sub

    Public Sub DiscoverLayers(ByVal layerLookup As Dictionary(Of String, Integer)) Implements IDxfEntity.DiscoverLayers
        layerLookup(LayerName) = 0
    End Sub
End Class

''' <summary>
''' Turns a lightweight polyline into LINE2 elements for straight segments and arcs for bulged ones.
''' Everything is built in object coordinates and then placed using the elevation and extrusion
''' direction.
''' </summary>
Class DxfLwPolyLine
  Implements IDxfEntity

  Private NumberOfVertices As Integer
  ''' <summary>
  ''' Vertex lists are indexed from 0, in the order the code 10 groups arrive.
  ''' </summary>
  Private VertexX As New IndexedList(Of Double)
  Private VertexY As New IndexedList(Of Double)
  Private Bulges As New IndexedList(Of Double)
  ''' <summary>
  ''' The default extrusion (0, 0, 1) applies when no 210, 220 or 230 groups appear.
  ''' </summary>
  Private ExtrusionX As Double = 0
  Private ExtrusionY As Double = 0
  Private ExtrusionZ As Double = 1.0#
  Private Closed As Boolean
  ''' <summary>
  ''' Set from code 38; it becomes the Z of every node the polyline creates.
  ''' </summary>
  Private Elevation As Double
  Private LayerName As String = "0" 'Default layer name, if none given.

    Public Sub New(ByVal group As DxfGroupList)
        ' Starts at -1 so that the first code 10 group makes it 0. Codes 20 and 42 attach to the
        ' most recent vertex and are ignored before any code 10.
        Dim vertexCount As Integer = -1
        Do
            group.MoveToNext()
            Select Case group.GroupCode
                Case 8 'Layer.
                    LayerName = group.Value
                Case 90 'Number of vertices.
                    NumberOfVertices = ValInt(group.Value)
                Case 10 'X coordinate of vertices.
                    vertexCount += 1
                    VertexX(vertexCount) = group.ValueDouble
                Case 20 'Y coordinate of vertices.
                    If vertexCount >= 0 Then VertexY(vertexCount) = group.ValueDouble
                Case 42 'Bulge amount for arcs (woc for line).
                    If vertexCount >= 0 Then Bulges(vertexCount) = group.ValueDouble
                Case 38 'Height/elevation.
                    Elevation = group.ValueDouble
                Case 70 'Polyline flags.
                    ' Bit 1 of the flags marks a closed polyline; other bits are ignored.
                    If (ValInt(group.Value()) And 1) > 0 Then Closed = True
                Case 210 'Extrusion direction X.
                    ExtrusionX = group.ValueDouble
                Case 220 'Y.
                    ExtrusionY = group.ValueDouble
                Case 230 'Z.
                    ExtrusionZ = group.ValueDouble
            End Select
        Loop While Not group.NextIsZero
    End Sub


    Public Sub AddToModel(ByVal model As ModelData, ByVal blocks As List(Of DxfBlock), ByVal layersToComponents As Dictionary(Of String, Integer)) Implements IDxfEntity.AddToModel
        ' Captures the next node id, so that every node created below, including those made by
        ' arcs, can later be given the elevation and extrusion.
        Dim firstNode As Integer = model.NumNodes + 1
        ' A closed polyline copies vertex 0 after the last vertex, so the loop also draws the
        ' closing segment; NumberOfVertices then counts that extra vertex. The closing segment
        ' uses the last original vertex's bulge.
        If Closed Then
            VertexX(NumberOfVertices) = VertexX(0)
            VertexY(NumberOfVertices) = VertexY(0)
            NumberOfVertices += 1
        End If
        Dim i As Integer
        For i = 1 To NumberOfVertices - 1
            ' Segment i runs from vertex i-1 to vertex i and takes its bulge from vertex i-1. A
            ' zero bulge gives a straight LINE2 element between fresh nodes at Z 0.
            If Not NonZero(Bulges(i - 1)) Then
                Dim startNodeId As Integer = model.AddNode(VertexX(i - 1), VertexY(i - 1), 0)
                Dim endNodeId As Integer = model.AddNode(VertexX(i), VertexY(i), 0)
                model.AddElement(ShapeType.LINE2, startNodeId, endNodeId)
                model.SetElementComponent(model.NumElements, layersToComponents(LayerName))
            Else
                ' The arc spans 4·atan(bulge), and the radius comes from the chord as
                ' chord·(b²+1)/(4b). With vertices (0,0) and (2,0) and bulge 1, the angle is π,
                ' the radius 1, the centre angle 0 and the centre (1,0), giving a semicircle from
                ' 180 to 360 degrees.
                Dim bulgeAngle As Double = 4 * Math.Atan(Bulges(i - 1))
                Dim bulgeRadius As Double = Math.Sqrt((VertexX(i) - VertexX(i - 1)) ^ 2 + (VertexY(i) - VertexY(i - 1)) ^ 2) *
                                            (Bulges(i - 1) ^ 2 + 1) /
                                            (4 * Bulges(i - 1))
                Dim bulgeCenterAngle As Double = Math.PI / 2 - bulgeAngle / 2 + Math.Atan2(VertexY(i) - VertexY(i - 1), VertexX(i) - VertexX(i - 1))
                Dim bulgeCenterX As Double = VertexX(i - 1) + bulgeRadius * Math.Cos(bulgeCenterAngle)
                Dim bulgeCenterY As Double = VertexY(i - 1) + bulgeRadius * Math.Sin(bulgeCenterAngle)
                Dim startAngle As Double = Math.Atan2(VertexY(i - 1) - bulgeCenterY, VertexX(i - 1) - bulgeCenterX)
                Dim endAngle As Double = startAngle + bulgeAngle
                Dim arc As DxfArcOrCircle
                ' A negative bulge gives a negative radius, so the start and end angles are
                ' swapped and the radius is passed as positive, with the angles in degrees.
                If bulgeRadius < 0 Then
                    arc = New DxfArcOrCircle(LayerName, bulgeCenterX, bulgeCenterY, Math.Abs(bulgeRadius), endAngle * 180 / Math.PI, startAngle * 180 / Math.PI)
                Else
                    arc = New DxfArcOrCircle(LayerName, bulgeCenterX, bulgeCenterY, Math.Abs(bulgeRadius), startAngle * 180 / Math.PI, endAngle * 180 / Math.PI)
                End If
                ' The arc adds its own nodes and elements; they fall inside the firstNode to
                ' lastNode range and are placed along with the rest.
                arc.AddToModel(model, Nothing, layersToComponents)
            End If
        Next i
        ' Read after all segments, so the range covers every node this polyline created.
        Dim lastNode As Integer = model.NumNodes
        Dim rotationMatrix As LittleMatrix = DxfFile.RotationMatrix(New VectorDouble(ExtrusionX, ExtrusionY, ExtrusionZ))
        ' Z is set to the elevation in object coordinates before each node's coordinates go
        ' through the extrusion rotation built by DxfFile.RotationMatrix.
        For i = firstNode To lastNode
            model.Mesh.Z(i) = Elevation
            rotationMatrix.Times(model.Mesh.Coordinates(i))
        Next
    End Sub

    ''' <summary>
    ''' Registers the polyline's layer with a placeholder value, as the other entity classes do.
    ''' </summary>
    Public Sub DiscoverLayers(ByVal layerLookup As Dictionary(Of String, Integer)) Implements IDxfEntity.DiscoverLayers
        layerLookup(LayerName) = 0
    End Sub
End Class
