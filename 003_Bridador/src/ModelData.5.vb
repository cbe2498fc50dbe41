' Draws one frame of the model with Direct3D 9 through SlimDX, and builds the element-face vertex
' buffers that the frame uses. RenderGraphics paints its layers in a fixed order: wireframe, the
' undeformed mesh or outline, edges, center of mass, node dots, axes, faces, selection, loads,
' numbers, error symbols, labels, mode or time-step graphics and the deformation text. Each layer
' is wrapped in a GraphicsTimer section. Buffers held in the SlimDXResources singleton are built
' only while they are Nothing and are reused on later frames. The DeformEnabled flag is switched
' between layers, and is False around the undeformed layers. When detailFactor has a value, edges,
' node dots and loads are skipped on large models, and selection symbols are capped.
Option Strict On
Option Explicit On

Imports SlimDX.Direct3D9

Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' When detailFactor is Nothing, every size check below is passed and all layers are drawn; a
    ''' larger detailFactor raises each threshold in proportion.
    ''' </summary>
    Public Sub RenderGraphics(displayInfo As ViewSettings, slimDXDevice As Device,
                              updateCenterOfRotation As Boolean, detailFactor As Double?)

        ' The outer section opened here is closed at the end of the method, and every inner
        ' BeginSection is paired with an EndSection before the next one opens.
        GraphicsTimer?.BeginSection("ModelData.RenderGraphics")

        DeformEnabled = True

        GraphicsTimer?.BeginSection("wireframe")
        If displayInfo.WireFrame Then
            ' The wireframe buffer is made once in the mesh color with False as the last argument;
            ' only this cache test decides whether MakeElementEdges runs again under the current
            ' DeformEnabled value.
            If SlimDXResources.GetInstance().VB_Mesh Is Nothing Then
                SlimDXResources.GetInstance().VB_Mesh = MakeElementEdges(
                    slimDXDevice,
                    My.Settings.MeshColor.ToArgb(),
                    False)
            End If
            SlimDXResources.GetInstance().VB_Mesh.Render(False, False)
        End If
        GraphicsTimer?.EndSection()


        DeformEnabled = False


        GraphicsTimer?.BeginSection("Undeformed mesh")
        ' Plain And evaluates all three tests; the undeformed mesh is drawn only when both
        ' undeformed options are on and the model is deformed, in UndeformedColor, with True as
        ' the last MakeElementEdges argument, unlike the wireframe above.
        If displayInfo.UndeformedOutline And displayInfo.UndeformedElementEdges And IsDeformed Then
            If SlimDXResources.GetInstance().VB_UndeformedMesh Is Nothing Then
                SlimDXResources.GetInstance().VB_UndeformedMesh = MakeElementEdges(
                    slimDXDevice,
                    My.Settings.UndeformedColor.ToArgb(),
                    True)
            End If
            SlimDXResources.GetInstance().VB_UndeformedMesh.Render(False, False)
        End If
        GraphicsTimer?.EndSection()

        GraphicsTimer?.BeginSection("Undeformed model edges")
        ' This is the outline-only alternative to the mesh above: model edges and line elements in
        ' the undeformed color, without every element edge.
        If displayInfo.UndeformedOutline And Not displayInfo.UndeformedElementEdges _
            And IsDeformed Then

            DisplayCache.ModelEdgesVertexBuffer(
                displayInfo,
                slimDXDevice,
                My.Settings.UndeformedColor.ToArgb()).Render(True, False)
            WireFrameLineElements(
                displayInfo,
                slimDXDevice,
                My.Settings.UndeformedColor.ToArgb(),
                False).Render(True, False)

            ' The same line-element call with True as the last argument is made only when the
            ' hidden-edges setting is on.
            If My.Settings.ShowHiddenModelEdges Then
                WireFrameLineElements(
                    displayInfo,
                    slimDXDevice,
                    My.Settings.UndeformedColor.ToArgb(),
                    True).Render(True, False)
            End If
        End If
        GraphicsTimer?.EndSection()

        DeformEnabled = True

        GraphicsTimer?.BeginSection("Thick lines")
        ' Thick line elements in the mesh color are skipped once ColoredLinesDone is set, even
        ' when edges or wireframe are requested.
        If (displayInfo.ModelEdges Or displayInfo.WireFrame) And Not ColoredLinesDone Then
            WireFrameLineElements(
                displayInfo,
                slimDXDevice,
                My.Settings.MeshColor.ToArgb(),
                False).Render(True, False)
        End If
        GraphicsTimer?.EndSection()

        GraphicsTimer?.BeginSection("model edges")
        If displayInfo.ModelEdges Then
            ' Example: with detailFactor 2 and wireframe or surfaces on, a count above 10000 skips
            ' the edges; with neither wireframe nor surfaces, or when ModelEdgesCount has no
            ' value, all edges are drawn.
            If (detailFactor.HasValue AndAlso
                (displayInfo.WireFrame Or displayInfo.ShowElementSurfaces) _
                AndAlso DisplayCache.ModelEdgesCount().HasValue AndAlso
                DisplayCache.ModelEdgesCount().Value > 5000 * detailFactor) Then

                ' Do not show all lines
            Else
                DisplayCache.ModelEdgesVertexBuffer(
                    displayInfo,
                    slimDXDevice,
                    My.Settings.MeshColor.ToArgb()).Render(True, False)

                If My.Settings.ShowHiddenModelEdges Then
                    WireFrameLineElements(
                        displayInfo,
                        slimDXDevice,
                        My.Settings.MeshColor.ToArgb(),
                        True).Render(True, False)
                End If
            End If
        End If
        GraphicsTimer?.EndSection()

        GraphicsTimer?.BeginSection("CoM")
        If CoMDisplay IsNot Nothing Then
            CoMDisplay.Render(displayInfo, slimDXDevice)
        End If
        GraphicsTimer?.EndSection()

        GraphicsTimer?.BeginSection("node dots")
        ' And and AndAlso bind left to right, so when detailFactor has no value the AndAlso stops
        ' before the nullable comparison. Example: detailFactor 0.5 hides dots above 50000 nodes,
        ' but only when elements exist, so a model of nodes alone always gets its dots.
        If detailFactor.HasValue And (displayInfo.WireFrame Or displayInfo.ShowElementSurfaces) _
            And NumElements > 0 AndAlso NumNodes > 100000 * detailFactor Then

            ' Leave out nodes for performance
        Else
            RenderNodeDots(displayInfo, slimDXDevice)
        End If
        GraphicsTimer?.EndSection()

        GraphicsTimer?.BeginSection("Origin axes")
        displayInfo.RenderAxes(slimDXDevice, Me.Is2D(), Me.IsAxisymmetric())
        GraphicsTimer?.EndSection()

        GraphicsTimer?.BeginSection("Element faces")
        ' Faces are skipped when a solution with active field variables is shown. Culling is set
        ' to Clockwise only for the two surface draws and reset to None at once, so the layers
        ' after them are not culled.
        If displayInfo.ShowElementSurfaces And Not (IsSolution And FieldVariablesActive) Then
            If SlimDXResources.GetInstance().VB_Surfaces Is Nothing Then
                ' Nothing for vertexColors leaves each vertex in the element color chosen in
                ' CreateVertexBufferElements.
                CreateVertexBufferElements(displayInfo, slimDXDevice, AllNodeCoordinatesSingle(), Nothing)
            End If

            If SlimDXResources.GetInstance().VB_SurfacesBeams Is Nothing Then
                CreateVertexBufferElementsBeams(displayInfo, slimDXDevice, AllNodeCoordinatesSingle(), Nothing)
            End If
            slimDXDevice.SetRenderState(RenderState.CullMode, Cull.Clockwise)

            SlimDXResources.GetInstance().VB_Surfaces.Render(False, True)
            SlimDXResources.GetInstance().VB_SurfacesBeams.Render(False, True)
            slimDXDevice.SetRenderState(RenderState.CullMode, Cull.None)

            displayInfo.ElementFacesAreVisible = True
        End If
        GraphicsTimer?.EndSection()

        GraphicsTimer?.BeginSection("Selection")
        ' maxSymbols stays Nothing, meaning no cap, when detailFactor is Nothing or the selection
        ' is none of these types. Example: detailFactor 1.5 caps node symbols at 7500 and face or
        ' element symbols at 750.
        Dim maxSymbols As Integer? = Nothing
        If detailFactor IsNot Nothing Then
            If NamedSelections.Current.MatchesType(SelectionType.Faces) Then
                maxSymbols = CInt((500 * detailFactor))
            ElseIf NamedSelections.Current.MatchesType(SelectionType.Nodes) Then
                maxSymbols = CInt(5000 * detailFactor)
            ElseIf NamedSelections.Current.MatchesType(SelectionType.Elements) Then
                maxSymbols = CInt(500 * detailFactor)

            End If
        End If


        NamedSelections.RenderCurrentSelection(displayInfo, slimDXDevice, Me, maxSymbols)
        GraphicsTimer?.EndSection()

        GraphicsTimer?.BeginSection("Loads and constraints")
        If displayInfo.ShowLoads Then
            ' Example: detailFactor 2 skips loads and constraints on models above 2000 nodes.
            If detailFactor IsNot Nothing AndAlso NumNodes > 1000 * detailFactor Then
                'do not render
            Else
                ' While initial conditions are active they are drawn in place of the load and
                ' constraint symbols, but the rotatable load buffers below are still drawn.
                If _InitialConditionsActive Then
                    InitialConditions.RenderGraphics(Me, displayInfo, slimDXDevice)
                Else
                    SelectionProperties.Render(
                        displayInfo,
                        Me,
                        slimDXDevice,
                        LoadsActive,
                        TimeSteps.GetActiveTimeValue)
                End If

                For Each vb As VertexBufferWrapper In DisplayCache.RotatableLoadsVertexBuffers(
                        displayInfo, slimDXDevice, LoadsActive, TimeSteps.GetActiveTimeValue)

                    vb.Render(False, False)
                Next
            End If
        End If


        ' This runs outside the ShowLoads and node-count checks, so it draws even when the loads
        ' above are skipped.
        SelectionProperties.RenderActive(displayInfo, Me, slimDXDevice, LoadsActive, TimeSteps.GetActiveTimeValue)
        GraphicsTimer?.EndSection()


        If displayInfo.OrientationVectors Then
            MakeElementLocalAxes(displayInfo, Me, slimDXDevice).Render(True, False)
        End If

        If displayInfo.ShowNodeNumbers Then
            ' Node numbers use the regular font texture and element numbers the bold one; the
            ' numeric argument picks the kind passed to MakeNumbers.
            MakeNumbers(displayInfo, Me, slimDXDevice, 1).RenderWithTexture(
                SlimDXResources.GetInstance().Texture_Font, True, 0, -1, False, Nothing)
        End If

        If displayInfo.ShowElementNumbers Then
            MakeNumbers(displayInfo, Me, slimDXDevice, 3).RenderWithTexture(
                SlimDXResources.GetInstance().Texture_FontBold, True, 0, -1, False, Nothing)
        End If

        GraphicsTimer?.BeginSection("Element error")
        ' This runs every frame; with no visible bad elements the buffer holds no vertices.
        ElementErrorSymbols(displayInfo, slimDXDevice).RenderWithTexture(
            SlimDXResources.GetInstance().Tex_ElementError, True, 0, -1, False, Nothing)
        GraphicsTimer?.EndSection()

        GraphicsLabels.Render(displayInfo, slimDXDevice, Me)

        ' Mode or time-step graphics and the deformation text are drawn with DeformEnabled False,
        ' whichever field-variable group is current.
        DeformEnabled = False
        If FieldVariableGroup Is Modes Then
            Modes.RenderGraphics(displayInfo, slimDXDevice)
        End If

        If FieldVariableGroup Is TimeSteps Then
            TimeSteps.RenderGraphics(displayInfo, slimDXDevice)
        End If

        RenderDeformFactor(displayInfo, slimDXDevice)

        ' Cleared after a full draw has completed.
        ViewChanges.LightGraphics = False

        GraphicsTimer?.EndSection()
    End Sub

    Private Sub RenderDeformFactor(
            ByRef Display As ViewSettings, slimDXDevice As Device)

        MakeDeformFactorText(Display, slimDXDevice).RenderHud(
            SlimDXResources.GetInstance().Texture_Font, False)

    End Sub

    ''' <summary>
    ''' An undeformed model gives a wrapper built with no vertices; otherwise the scale factor text
    ''' is placed 50 and 20 units in from the (-width/2, -height/2) corner, e.g. (-350, -280) for an
    ''' 800 by 600 view.
    ''' </summary>
    Private Function MakeDeformFactorText(ByRef Display As ViewSettings, slimDXDevice As Device) _
        As VertexBufferWrapper

        If IsDeformed = False Then
            Return New VertexBufferWrapper(slimDXDevice)
        Else

            Dim text = "Deformation scale factor " & DeformAmplitude.ToString(CommonCode.CompactNumberFormat)

            ' A fixed array of 240 vertices (upper bound 239) is handed to MakeScreenText,
            ' whatever the text length.
            Dim normColorSize = New SlimDXCommon.VertexPositionNormalColorTexture2(239) {}


            SlimDXCommon.MakeScreenText(
                text,
                CSng(-GraphicsWidth / 2 + 50),
                CSng(-GraphicsHeight / 2 + 20),
                normColorSize,
                0)

            Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, normColorSize, True)
        End If

    End Function

    Private Sub RenderNodeDots(displayInfo As ViewSettings, slimDXDevice As Device)
        ' Dots appear only while nodes are the selection type or the mouse is picking points or
        ' measuring, and never when there are no nodes.
        If (NamedSelections.CurrentType = SelectionType.Nodes _
            Or UIState.MouseMode = MouseModeType.PickPoint _
            Or UIState.MouseMode = MouseModeType.TapeMeasure) _
            AndAlso NumNodes > 0 Then

            ' Both dot buffers come from one MakeNodeDots call, so they are rebuilt together when
            ' either is missing.
            If SlimDXResources.GetInstance().VB_NodeDots Is Nothing _
                Or SlimDXResources.GetInstance().VB_NodeDotsUnused Is Nothing Then

                MakeNodeDots(displayInfo, Me, slimDXDevice)
            End If

            Dim maxModelArea = SlimDXResources.GetInstance().NodeDotsMaxModelArea
            ' maxScreenArea is the square root of the cached model area times the zoom. Below 0.5
            ' the used dots take the unused size; otherwise min(0.1*maxScreenArea/NumNodes^0.4, 5)
            ' is scaled and rounded. Example with scale 1: for 1000 on screen and 100000 nodes,
            ' 1000/100*0.1 gives 1 pixel; for 1000 nodes the value of about 6.3 is capped at 5.
            Dim maxScreenArea = displayInfo.ZoomFactor * Math.Sqrt(maxModelArea)
            Dim pointSizeUnused = 4 * displayInfo.CommonScaleFactor

            Dim pointSize As Single
            If maxScreenArea < 0.5 Then pointSize = pointSizeUnused Else _
                pointSize = CSng(Math.Round(
                    Math.Min(0.1 * maxScreenArea / NumNodes ^ 0.4, 5.0) * _
                    displayInfo.CommonScaleFactor))
            ' When the rounded size is 0.5 or less the used-node dots are not drawn, but the
            ' unused dots are always drawn at 4 times the common scale.
            If pointSize > 0.5 Then
                slimDXDevice.SetRenderState(RenderState.PointSize, pointSize)

                SlimDXResources.GetInstance().VB_NodeDots.Render(False, False)
            End If
            slimDXDevice.SetRenderState(RenderState.PointSize, pointSizeUnused)

            SlimDXResources.GetInstance().VB_NodeDotsUnused.Render(False, False)
        End If
    End Sub

    ''' <summary>
    ''' One triangle, 40 units out from its center and scaled by the symbol size factors, is built
    ''' in screen space about the projected model origin. It is unprojected into model space and
    ''' copied onto the display midpoint of each visible bad element, so every symbol keeps one
    ''' model-space size.
    ''' </summary>
    Private Function ElementErrorSymbols(
            displayInfo As ViewSettings, slimDXDevice As Device) As VertexBufferWrapper

        ' The array starts with 10001 slots and, when fewer than 10 are left, grows to 2*Length+1,
        ' e.g. 10001 to 20003.
        Dim normColorSize = New SlimDXCommon.VertexPositionNormalColorTexture2(10000) {}

        Dim symbolsNormColorSize = New SlimDXCommon.VertexPositionNormalColorTexture2(2) {}
        symbolsNormColorSize(0).position = New SlimDX.Vector3(-40, 40, -0.001)
        symbolsNormColorSize(1).position = New SlimDX.Vector3(40, 40, -0.001)
        symbolsNormColorSize(2).position = New SlimDX.Vector3(0, -40, -0.001)
        symbolsNormColorSize(0).position *= CSng(displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor)
        symbolsNormColorSize(1).position *= CSng(displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor)
        symbolsNormColorSize(2).position *= CSng(displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor)

        ' Texture corners run (0,0), (1,0) at the top and (0.5,1) at the bottom tip, matching the
        ' triangle's vertex order.
        symbolsNormColorSize(0).tu = 0
        symbolsNormColorSize(0).tv = 0
        symbolsNormColorSize(1).tu = 1
        symbolsNormColorSize(1).tv = 0
        symbolsNormColorSize(2).tu = 0.5
        symbolsNormColorSize(2).tv = 1.0

        ' Offsets are added to the projected origin so they are in screen units; the normal
        ' (0,0,1) is unprojected as a point and then normalized.
        Dim Center = displayInfo.ProjectPoint(SlimDX.Vector3.Zero)
        For vertex = 0 To 2
            symbolsNormColorSize(vertex).position.X += Center.X
            symbolsNormColorSize(vertex).position.Y += Center.Y
            symbolsNormColorSize(vertex).position.Z += Center.Z
            symbolsNormColorSize(vertex).normal.Z = 1
            symbolsNormColorSize(vertex).color = -1
            symbolsNormColorSize(vertex).position = displayInfo.UnProjectPoint(symbolsNormColorSize(vertex).position)
            symbolsNormColorSize(vertex).normal = displayInfo.UnProjectPoint(symbolsNormColorSize(vertex).normal)
            symbolsNormColorSize(vertex).normal = SlimDX.Vector3.Normalize(symbolsNormColorSize(vertex).normal)
        Next

        Dim numFaces = 0
        Dim elem As ElementWrapper
        For Each ElemId In DisplayCache.BadElemIds()
            elem = Element(ElemId)
            If elem.Visible Then
                If numFaces > normColorSize.Length - 10 Then _
                    ReDim Preserve normColorSize(2 * normColorSize.Length)

                normColorSize(numFaces + 0) = symbolsNormColorSize(0)
                normColorSize(numFaces + 1) = symbolsNormColorSize(1)
                normColorSize(numFaces + 2) = symbolsNormColorSize(2)

                Dim model As VectorDouble = elem.MidpointOfNodesForDisplay(Nothing)
                Dim modelV3 = model.ToVector3()

                For vertex = 0 To 2
                    normColorSize(numFaces + vertex).position = SlimDX.Vector3.Add(normColorSize(numFaces + vertex).position, modelV3)
                Next
                numFaces += 3
            End If
        Next

        ' numFaces counts vertices, three per symbol, so this trims the array to exactly the
        ' vertices written; with no bad elements it becomes empty.
        Array.Resize(normColorSize, numFaces - 1 + 1)
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, normColorSize, True)
    End Function

    Public Sub RenderControls(
            graphicsLabelsCloseButton As Button,
            displayInfo As ViewSettings)

        ' The time panel is collapsed whenever the model has no time data.
        frmMain.spltGraphicAndTime.Panel2Collapsed = Not HasTime()
        NamedSelections.RenderControls()

        GraphicsLabels.RenderControls(graphicsLabelsCloseButton, displayInfo)
    End Sub

    Public Sub CreateVertexBufferElements(
            displayInfo As ViewSettings, slimDXDevice As Device, nodeCoords As SlimDX.Vector3(),
            Optional vertexColors As IList(Of Integer) = Nothing)

        If slimDXDevice IsNot Nothing Then
            Dim vertexCount As Integer = 0
            ' Each texture is a grid of 256\texSideRes squared faces. Example: texSideRes 16 gives
            ' 256 faces per texture, so 600 faces need (599\256)+1 = 3 textures and a
            ' FirstVertexInTexture array of 4.
            Dim texSideRes As Integer = ElementFacesForRendering.TexSideRes(displayInfo.ContourRes, Me, 1)
            Dim numFacesToRender As Integer = 0
            Dim numVertices As Integer = 0

            GraphicsTimer?.BeginSection("Faces to render")
            Dim faces As List(Of AFace) = FacesToRender(displayInfo, False, numFacesToRender, numVertices)
            GraphicsTimer?.EndSection()

            Dim facesPerTexture As Integer = 256 \ texSideRes * (256 \ texSideRes)
            Dim numTextures As Integer = (numFacesToRender - 1) \ facesPerTexture + 1
            SlimDXResources.GetInstance().FirstVertexInTexture = New Integer(numTextures) {}
            ' numVertices from FacesToRender sizes the array; after the loop the running
            ' vertexCount is taken as the count actually written.
            Dim vertices = New SlimDXCommon.VertexPositionNormalColorTexture2(numVertices - 1) {}

            GraphicsTimer?.BeginSection("face loop")
            Dim textureIndex As Integer = 0
            Dim elem As ElementWrapper = Nothing
            Dim elemColor As Integer = 0
            Dim faceCache As New ElementFacesForRendering.ElementFaceCache()
            For Each face As AFace In faces
                ' The element and its ARGB color are looked up again only when the element id
                ' changes from the previous face.
                If elem Is Nothing OrElse elem.ElemId <> face.ElemID Then
                    elem = Element(face.ElemID)
                    elemColor = elem.ElementColor().ToArgb()
                End If
                ElementFacesForRendering.MakeAnElementFace(
                    Me, displayInfo, elem, DisplayCache.Pose(face.ElemID), vertexCount, texSideRes,
                    SlimDXResources.GetInstance().FirstVertexInTexture, textureIndex, elemColor, face.FaceID,
                    vertices, nodeCoords, True, False, faceCache)
            Next
            GraphicsTimer?.EndSection()

            If vertexColors IsNot Nothing Then
                ' Caller colors must match the written vertices one to one; a mismatch throws with
                ' both counts in the message.
                If vertexColors.Count <> vertexCount Then
                    Throw New Exception("E342934-" & vertexColors.Count & "-" & vertexCount)
                End If
                For vertex As Integer = 0 To vertexCount - 1
                    vertices(vertex).color = vertexColors(vertex)
                Next
            End If

            ' The extra last slot stores the total vertex count, so the range for texture i runs
            ' up to the start of slot i+1.
            SlimDXResources.GetInstance().FirstVertexInTexture(numTextures) = vertexCount

            GraphicsTimer?.BeginSection("vertex buffers")
            ' The array is trimmed when fewer vertices were written than estimated; for zero
            ' vertices it becomes empty.
            If vertices.Length <> vertexCount Then
                ReDim Preserve vertices(vertexCount - 1)
            End If
            SlimDXResources.GetInstance().VB_Surfaces = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertices, True)
            GraphicsTimer?.EndSection()
        End If
    End Sub

    ''' <summary>
    ''' Works as the surface version, but asks FacesToRender for the beam faces (True) and passes
    ''' displayInfo.MinBeamRes to TexSideRes in place of 1. Results go to the Beams texture table
    ''' and buffer, with no timer sections.
    ''' </summary>
    Public Sub CreateVertexBufferElementsBeams(
            displayInfo As ViewSettings, slimDXDevice As Device, nodeCoords As SlimDX.Vector3(),
            Optional vertexColors As IList(Of Integer) = Nothing)

        If slimDXDevice IsNot Nothing Then
            Dim vertexCount As Integer = 0
            Dim texSideRes As Integer = ElementFacesForRendering.TexSideRes(displayInfo.ContourRes, Me, displayInfo.MinBeamRes)
            Dim numFacesToRender As Integer = 0
            Dim numVertices As Integer = 0

            Dim faces As List(Of AFace) = FacesToRender(displayInfo, True, numFacesToRender, numVertices)

            Dim facesPerTexture As Integer = 256 \ texSideRes * (256 \ texSideRes)
            Dim numTextures As Integer = (numFacesToRender - 1) \ facesPerTexture + 1
            SlimDXResources.GetInstance().FirstVertexInTextureBeams = New Integer(numTextures) {}
            Dim vertices = New SlimDXCommon.VertexPositionNormalColorTexture2(numVertices - 1) {}

            Dim textureIndex As Integer = 0
            Dim elem As ElementWrapper = Nothing
            Dim elemColor As Integer = 0
            Dim faceCache As New ElementFacesForRendering.ElementFaceCache()
            For Each face As AFace In faces
                If elem Is Nothing OrElse elem.ElemId <> face.ElemID Then
                    elem = Element(face.ElemID)
                    elemColor = elem.ElementColor().ToArgb()
                End If
                ElementFacesForRendering.MakeAnElementFace(
                    Me, displayInfo, elem, DisplayCache.Pose(face.ElemID), vertexCount, texSideRes,
                    SlimDXResources.GetInstance().FirstVertexInTextureBeams, textureIndex, elemColor, face.FaceID,
                    vertices, nodeCoords, True, False, faceCache)
            Next

            If vertexColors IsNot Nothing Then
                If vertexColors.Count <> vertexCount Then
                    Throw New Exception("E342934-" & vertexColors.Count & "-" & vertexCount)
                End If
                For vertex As Integer = 0 To vertexCount - 1
                    vertices(vertex).color = vertexColors(vertex)
                Next
            End If

            SlimDXResources.GetInstance().FirstVertexInTextureBeams(numTextures) = vertexCount

            If vertices.Length <> vertexCount Then
                ReDim Preserve vertices(vertexCount - 1)
            End If
            SlimDXResources.GetInstance().VB_SurfacesBeams = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertices, True)
        End If
    End Sub


    ''' <summary>
    ''' _InitialConditionsActive picks initial-condition drawing over loads in RenderGraphics,
    ''' LoadsActive is passed to every load renderer, and CoMDisplay is drawn only when it is not
    ''' Nothing.
    ''' </summary>
    Dim _InitialConditionsActive As Boolean
    Dim LoadsActive As Boolean
    Public CoMDisplay As CenterOfMassDisplayer

End Class
