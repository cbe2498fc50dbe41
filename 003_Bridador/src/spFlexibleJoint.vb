''' <summary>
''' Represents a beam end release: six boolean flags saying which local translations (U, V, W) and
''' which rotations about U, V and W are freed at the beam end faces of a named selection. The flags
''' are read from and written to XML as empty child elements, edited through a dialog of six
''' checkboxes, and shown in a manager tree node whose label lists them and which reports errors for
''' unsuitable faces, solvers and analyses. ApplyReleasedDofs copies the flags into each element's
''' pose as node 1 or node 2 DOF releases, depending on which end face is selected.
''' RotatableVertexBuffer draws a double arrow for each freed translation and a cylinder for each
''' freed rotation at every visible selected beam end, using the two private mesh builders.
''' </summary>
Class spFlexibleJoint
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Release flags, false unless set from XML or the dialog; each one applies to every selected
    ''' beam end face, and the order tU, tV, tW, rU, rV, rW is kept in the label, the dialog, the
    ''' XML and the symbol loop.
    ''' </summary>
    Dim displU As Boolean
    Dim displV As Boolean
    Dim displW As Boolean
    Dim rotU As Boolean
    Dim rotV As Boolean
    Dim rotW As Boolean

    ''' <summary>
    ''' Vertex count of one double-arrow symbol: one half is 16 shaft triangles, 16 annulus
    ''' triangles and 8 cone triangles, which is 120 vertices, and the mirrored half doubles that to
    ''' 240, which is 24 * 8 + 6 * 8.
    ''' </summary>
    Const DoubleArrowVertices As Integer = 24 * 8 + 6 * 8
    ''' <summary>
    ''' Vertex count of one cylinder symbol: 16 side triangles and 8 triangles for each end cap make
    ''' 32 triangles, which is 96 vertices.
    ''' </summary>
    Const CylinderVertices As Integer = 32 * 3

    ''' <summary>
    ''' Builds a release with every flag false; DeepCopyDerived calls it with Nothing for both
    ''' arguments.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection,
            ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads a release from the XML node the iterator points at: the selection attribute names the
    ''' named selection, and each flag is set only when a child element of the same name is present.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)

        Dim str As String
        'get the attributes
        str = xpiter.Current.GetAttribute("selection", "")
        ' The name is looked up in the collection passed in, so that collection must already be
        ' loaded before releases are read.
        Me.NamedSelection = namedSelections.GetByName(str)
        ' MoveToChild moves the shared navigator onto the child, so MoveToParent must follow each
        ' hit; otherwise the next search would start inside the child and miss its siblings.
        If xpiter.Current.MoveToChild("displu", "") Then
            Me.displU = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("displv", "") Then
            Me.displV = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("displw", "") Then
            Me.displW = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotu", "") Then
            Me.rotU = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotv", "") Then
            Me.rotV = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotw", "") Then
            Me.rotW = True
            xpiter.Current.MoveToParent()
        End If
        ' Marks the manager tree node as needing a rebuild; ManagerTreeNode clears this flag once
        ' it has built the node.
        Me.ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Returns a new release with the same six flags, with ViewChanges assigned from this object.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim spf As New spFlexibleJoint(Nothing, Nothing)
        spf.ViewChanges = Me.ViewChanges
        spf.displU = Me.displU
        spf.displV = Me.displV
        spf.displW = Me.displW
        spf.rotU = Me.rotU
        spf.rotV = Me.rotV
        spf.rotW = Me.rotW
        Return spf
    End Function

    ''' <summary>
    ''' Builds the manager tree node: a label that lists the freed DOFs, the named selection as a
    ''' child node, and fatal errors when the selection, solver or analysis cannot take these
    ''' releases.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection,
                                              ByVal allowTimeDependence As Boolean,
                                              ByVal namedSelections As NamedSelectionCollection,
                                              ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim node As ManagerCustomTreeNode
        Dim str As String

        ' Builds the DOF code for the label, for example displU and rotW give "<tUrW>" and no
        ' flags give "<>".
        str = ""
        If Me.displU Then
            str += "tU"
        End If
        If Me.displV Then
            str += "tV"
        End If
        If Me.displW Then
            str += "tW"
        End If
        If Me.rotU Then
            str += "rU"
        End If
        If Me.rotV Then
            str += "rV"
        End If
        If Me.rotW Then
            str += "rW"
        End If
        node = New ManagerCustomTreeNode(DisplayName + " <" + str + ">", New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 48, "")
        SelectionPropertyHelper.ShowSuppressState(node, Me.SuppressedSomehow(container))
        ' A hidden named selection gets no child node, but the checks below still use it.
        If (Not Me.NamedSelection Is Nothing) AndAlso (Not Me.NamedSelection.Hidden) Then
            node.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If

        ' The checks run only when the release is not suppressed; ErrorCheck gets the solver and
        ' analysis ruling from ValidityAnalysisType.
        If (Not Me.SuppressedSomehow(container)) Then
            '---do error checking
            SelectionPropertyHelper.ErrorCheck(model, node, Me.AllowedSelectionTypes, Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            If Not Me.NamedSelection Is Nothing Then
                For Each face As AFace In Me.NamedSelection.FacesOrdered
                    ' VB's And binds tighter than Or, so a face fails when it is neither face 2
                    ' nor face 3, or when its element is not a LINE2; only the first bad face is
                    ' reported.
                    If face.FaceID <> 2 And face.FaceID <> 3 Or model.Mesh.Element(face.ElemID).Shape <> ShapeType.LINE2 Then
                        node.ReportError("The named selection for this beam end release contains faces which are not the end faces of beam elements. One of them is on element " & face.ElemID & ". A beam end release can only be applied to beam end faces.", ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next
            End If
            '---Radioss doesn't support released translational dofs
            If model.Solver = SolverType.Radioss Then
                ' With Radioss any freed translation is fatal, whatever else is set.
                If (Me.displU Or Me.displV Or Me.displW) Then
                    node.ReportError("Released translational DOFs are not available with the " & ModelData.SolverName(model.Solver) & " solver.", ErrorSeverity.Fatal)
                End If

                '-------- rV and rW cases +++++++++++

                'If both rV and rW are released for L section beams, or neither is, then no problem
                If Me.rotV <> Me.rotW Then
                    ' This is reached only when exactly one of rV and rW is freed; the first
                    ' selected element with an axis-aligned L section gets the error and the loop
                    ' stops.
                    If Not Me.NamedSelection Is Nothing Then

                        Dim errormessage As String
                        'If either is released for an L section, then error check it

                        For Each face As AFace In Me.NamedSelection.FacesOrdered

                            Dim shapeDef As MaterialTypeType
                            shapeDef = model.Element(face.ElemID).MaterialNeverNone.GeometricType
                            If shapeDef = MaterialTypeType.LSectionAxisAligned Then

                                errormessage = "This beam end release frees rotation about only one of V and W on an axis-aligned L section beam, element " & face.ElemID & ". With the " & ModelData.SolverName(model.Solver) & " solver, rV and rW must both be released or both not released on axis-aligned L section beams."
                                node.ReportError(errormessage, ErrorSeverity.Fatal)
                                Exit For
                            End If

                        Next

                    End If
                End If
            End If

            '----- Buckling and stress stiffening don't like every combination of beam end releases
            If model.AnalysisType = AnalysisTypeType.Buckling3D Or model.StressStiffening Then
                ' Runs for buckling analyses and whenever stress stiffening is on, whatever the
                ' analysis type.
                If Not Me.NamedSelection Is Nothing Then

                    For Each face As AFace In Me.NamedSelection.FacesOrdered

                        ' The release set read here is the one stored on the element's display
                        ' pose, not this object's own flags, so the check sees both ends of the
                        ' element together.
                        Dim msg As String = BucklingUnsupportedReleases(model.DisplayCache.Pose(face.ElemID).ReleasedDofs)
                        If msg IsNot Nothing Then
                            node.ReportError("Element " & face.ElemID & " has " & msg & ", which buckling and stress stiffening can't model.", ErrorSeverity.Fatal)
                            Exit For
                        End If

                    Next

                End If
            End If

        End If

        ' The node is rebuilt in its expanded state, and the rebuild flag is cleared so the tree
        ' is not rebuilt again until something changes.
        If Me.ManagerNodeExpanded Then node.Expand()
        Me.ViewChanges.Manager = False
        Return node
    End Function

    ''' <summary>
    ''' The default name comes from the shared property, so it can also be read without an instance.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "beam end release"
        End Get
    End Property

    ''' <summary>
    ''' Element name used by WriteLimlFile for this property.
    ''' </summary>
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "flexiblejoint"
        End Get
    End Property


    ''' <summary>
    ''' Shows the shared property editor with its six checkboxes loaded from the flags and returns
    ''' True only on OK; on cancel the selection and the flags stay as they were.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        Dim form As frmSelectionPropertyEditor

        form = New frmSelectionPropertyEditor
        form.Text = Me.DefaultName

        ' The combo box offers only face selections, in line with AllowedSelectionTypes.
        namedSelections.PopulateComboBox(form.cboNS, Me.NamedSelection, Me.AllowedSelectionTypes, Me.DefaultName, True, False)
        form.chk1.Text = "Free translation in U (axial)"
        form.chk2.Text = "Free translation in V"
        form.chk3.Text = "Free translation in W"
        form.Chk4.Text = "Free rotation about U (axial)"
        form.Chk5.Text = "Free rotation about V"
        form.Chk6.Text = "Free rotation about W"
        form.chk1.Checked = Me.displU
        form.chk2.Checked = Me.displV
        form.chk3.Checked = Me.displW
        form.Chk4.Checked = Me.rotU
        form.Chk5.Checked = Me.rotV
        form.Chk6.Checked = Me.rotW
        form.pnlCheckboxes.Visible = True
        ' The minimum height is the window border height (Height minus ClientSize.Height) plus the
        ' bottom of the checkbox panel plus Panel1, so the checkboxes cannot be resized out of
        ' view.
        form.MinimumSize = New Size(form.MinimumSize.Width, form.Height - form.ClientSize.Height + form.pnlCheckboxes.Bottom + form.Panel1.Height)
        form.SetLoadComponents(Nothing, allowTimeDependence, Nothing)

        If CommonCode.UIState.ShowForm(form, True, Nothing) = DialogResult.OK Then
            ' Marks the tree node for a rebuild before the selection and the flags change.
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, form.cboNS)
            Me.displU = form.chk1.Checked
            Me.displV = form.chk2.Checked
            Me.displW = form.chk3.Checked
            Me.rotU = form.Chk4.Checked
            Me.rotV = form.Chk5.Checked
            Me.rotW = form.Chk6.Checked
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the property as one element with a selection attribute; each freed DOF becomes an
    ''' empty child with the name the XML constructor looks for, so the file reads back to the same
    ''' flags.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        Me.WriteLimlFileCommon(Writer)
        If Me.displU Then
            Writer.WriteElementString("displu", "")
        End If
        If Me.displV Then
            Writer.WriteElementString("displv", "")
        End If
        If Me.displW Then
            Writer.WriteElementString("displw", "")
        End If
        If Me.rotU Then
            Writer.WriteElementString("rotu", "")
        End If
        If Me.rotV Then
            Writer.WriteElementString("rotv", "")
        End If
        If Me.rotW Then
            Writer.WriteElementString("rotw", "")
        End If
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Only faces are accepted, because a release is placed on a beam element's end faces.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    ''' <summary>
    ''' Builds one triangle list of symbols for the release: for each visible LINE2 element whose
    ''' end face (2 or 3) is selected, a double arrow for each freed translation and a cylinder for
    ''' each freed rotation, placed at that end.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings,
                                                    ByVal model As ModelData,
                                                    ByVal slimDXDevice As SlimDX.Direct3D9.Device,
                                                    ByVal time As Double, isActive As Boolean) As System.Collections.Generic.IList(Of VertexBufferWrapper)
        Dim vertexNum As Integer
        Dim ind As Integer
        Dim vertices() As SlimDXCommon.VertexPositionNormalColor2
        Dim endNum As Integer
        Dim verticesThisBeam As Integer
        Dim f As Single
        Dim [iN] As Integer

        ' With no named selection there is nothing to draw, and Nothing is returned instead of a
        ' list.
        If Me.NamedSelection Is Nothing Then
            Return Nothing
        End If

        '----count the vertices and initialize the buffer
        vertexNum = 0
        ' First pass: counts vertices with the same face filter as the drawing pass, so the buffer
        ' exactly fits; for example one face with displU and rotV needs 240 + 96 = 336 vertices.
        endNum = 0
        For Each face As AFace In Me.NamedSelection.FacesOrdered
            If (face.FaceID = 2 Or face.FaceID = 3) AndAlso
             model.Element(face.ElemID).Shape = ShapeType.LINE2 _
             AndAlso model.Element(face.ElemID).Visible Then
                If Me.displU Then
                    endNum += DoubleArrowVertices
                End If
                If Me.displV Then
                    endNum += DoubleArrowVertices
                End If
                If Me.displW Then
                    endNum += DoubleArrowVertices
                End If
                If Me.rotU Then
                    endNum += CylinderVertices
                End If
                If Me.rotV Then
                    endNum += CylinderVertices
                End If
                If Me.rotW Then
                    endNum += CylinderVertices
                End If
            End If
        Next
        ' With no drawable face the count is 0 and ReDim(-1) gives an empty array.
        ReDim vertices(endNum - 1)

        '----make the symbols for each beam end
        For Each face As AFace In Me.NamedSelection.FacesOrdered
            ' Second pass: the filter must stay the same as the counting pass, or writes would run
            ' past the buffer.
            If (face.FaceID = 2 Or face.FaceID = 3) AndAlso
             model.Element(face.ElemID).Shape = ShapeType.LINE2 _
             AndAlso model.Element(face.ElemID).Visible Then
                Dim signEnd As Integer
                Dim ElemPose As ElementPose

                ' Face 2 is the end at node 1 and face 3 the end at node 2; the same number later
                ' picks the node coordinates and the mirror direction.
                If face.FaceID = 2 Then signEnd = 1
                If face.FaceID = 3 Then signEnd = 2

                ElemPose = model.DisplayCache.Pose(face.ElemID)

                '----make the symbols
                For i = 1 To 6
                    'cylinders for rotations
                    Dim cyl As Boolean
                    ' For i = 1 to 6, maj is 1, 2, 3, 1, 2, 3, the local axis of the symbol, and
                    ' cyl picks a cylinder for i above 3.
                    Dim maj As Integer
                    cyl = (i > 3)
                    maj = (i - 1) Mod 3 + 1
                    ' Only symbols for freed DOFs are built; the Make functions add vertices at
                    ' vertexNum and move it past them, and return how many they added.
                    If (Me.displU And i = 1) _
                     OrElse (Me.displV And i = 2) _
                     OrElse (Me.displW And i = 3) _
                     OrElse (Me.rotU And i = 4) _
                     OrElse (Me.rotV And i = 5) _
                     OrElse (Me.rotW And i = 6) Then
                        If cyl Then
                            verticesThisBeam = MakeCylinder(vertices, vertexNum)
                        Else
                            verticesThisBeam = MakeDoubleArrow(vertices, vertexNum)
                        End If
                        endNum += verticesThisBeam

                        '----rotate to make it perpendicular to the beam and located and pointing properly
                        Dim RotationMatrix As SlimDX.Matrix
                        ' Matrix that takes local beam coordinates to the element's orientation
                        ' and pose for display.
                        RotationMatrix = ElementMatrices.OrientationTransformMatrixLine(model.Element(face.ElemID), model.Is3D, ElemPose).ToD3DMatrix
                        ' Both shapes span X from 0 to 10, so subtracting 5 centres each one on
                        ' the origin before it is turned onto its axis.
                        For ind = vertexNum - verticesThisBeam To vertexNum - 1
                            '---move the origin to the end so the symbol pokes out from the end of the beam
                            vertices(ind).position.X -= 5
                            '---rotate the symbols to point the right way. 
                            Select Case maj
                                ' Axial symbols are halved in length; at node 2 they are mirrored
                                ' in X, position and normal, so the arrow faces the other way.
                                Case 1
                                    vertices(ind).position.X /= 2.0
                                    If signEnd = 2 Then
                                        vertices(ind).position.X = -vertices(ind).position.X
                                        vertices(ind).normal.X = -vertices(ind).normal.X
                                    End If
                                Case 2
                                    ' Swapping X with Y turns the symbol to lie along V; the
                                    ' normal is swapped too so the shading matches.
                                    f = vertices(ind).position.X : vertices(ind).position.X = vertices(ind).position.Y : vertices(ind).position.Y = f
                                    f = vertices(ind).normal.X : vertices(ind).normal.X = vertices(ind).normal.Y : vertices(ind).normal.Y = f
                                Case 3
                                    ' Swapping X with Z turns the symbol to lie along W.
                                    f = vertices(ind).position.X : vertices(ind).position.X = vertices(ind).position.Z : vertices(ind).position.Z = f
                                    f = vertices(ind).normal.X : vertices(ind).normal.X = vertices(ind).normal.Z : vertices(ind).normal.Z = f
                            End Select
                            '----reduce the offset for moments (cylinder)
                            If maj = 1 Then f = 5.0 Else f = 3.0
                            ' Offset along local X: 5 for axial symbols and 3 for the others,
                            ' positive at node 1 and negative at node 2. For example an axial
                            ' arrow at node 1 goes from -5..5 to -2.5..2.5 and then to 2.5..7.5.
                            If signEnd = 1 Then
                                vertices(ind).position.X += f
                            Else
                                vertices(ind).position.X -= f
                            End If
                            '---now rotate and move into place
                            vertices(ind).position = SlimDX.Vector3.TransformCoordinate(vertices(ind).position, RotationMatrix)
                            ' Normals use TransformNormal so the matrix's translation part does
                            ' not move them.
                            vertices(ind).normal = SlimDX.Vector3.TransformNormal(vertices(ind).normal, RotationMatrix)
                        Next
                        'Scale it to be a uniform size on screen
                        For [iN] = vertexNum - verticesThisBeam To vertexNum - 1
                            ' Screen scaling runs after rotation but before the node offset, so it
                            ' acts on the symbol while it is still centred on the origin.
                            Display.ScaleSymbolToScreen(vertices([iN]).position, 4)
                        Next
                        ' Last step, which moves the symbol onto the coordinates of node 1 or node
                        ' 2 of the element, as chosen by signEnd.
                        Dim nodecoord As VectorDouble = model.Element(face.ElemID).GetCoordinatesForDisplay(signEnd, ElemPose)
                        For ind = vertexNum - verticesThisBeam To vertexNum - 1
                            vertices(ind).position += nodecoord.ToVector3
                        Next
                    End If
                Next
            End If
        Next

        ' The whole release is drawn as a single triangle-list buffer.
        Return New VertexBufferWrapper() {New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertices, False)}
    End Function

    ''' <summary>
    ''' Appends a double-headed arrow along X at VertexIndex and moves VertexIndex past it: one half
    ''' with the shaft from X = 5 to 7 and the head tip at 10, then a copy mirrored about X = 5.
    ''' </summary>
    Private Function MakeDoubleArrow(ByRef Vertices() As SlimDXCommon.VertexPositionNormalColor2,
                                     ByRef VertexIndex As Integer) As Integer

        ' Index 0 is unused. Points 1-8 are a ring of radius 0.7 at X = 5, points 9-16 a ring of
        ' radius 0.7 at X = 7, points 17-24 a ring of radius 2 at X = 7, and point 25 is the tip.
        Dim SelectionVertices(8 * 3 + 1) As SlimDXCommon.VertexPositionNormalColor2

        Dim startVertexNum As Integer
        Dim verticesThisBeam As Integer
        Dim ang As Double
        Dim cosT, sinT As Single
        Dim vtemp As SlimDX.Vector3

        'shaft radius is 0.7, arrowhead base radius is 2
        For i = 0 To 7
            ' Eight steps of 45 degrees give an octagon; the same angle is used for all three
            ' rings, so point k of one ring lines up with point k of the next.
            ang = i * Math.PI / 4.0
            cosT = Math.Cos(ang)
            sinT = Math.Sin(ang)
            SelectionVertices(i + 1).position.X = 5
            SelectionVertices(i + 1).position.Y = 0.7F * cosT
            SelectionVertices(i + 1).position.Z = 0.7F * sinT
            SelectionVertices(i + 9).position.X = 7
            SelectionVertices(i + 9).position.Y = 0.7F * cosT
            SelectionVertices(i + 9).position.Z = 0.7F * sinT
            SelectionVertices(i + 17).position.X = 7
            SelectionVertices(i + 17).position.Y = 2.0F * cosT
            SelectionVertices(i + 17).position.Z = 2.0F * sinT
        Next
        'And the the point of the arrow
        SelectionVertices(25).position.X = 10
        SelectionVertices(25).position.Y = 0
        SelectionVertices(25).position.Z = 0

        '----Normals
        For i = 1 To 16
            'first cylinder
            vtemp.X = 0.0
            ' Ring normals are the negated YZ offset, normalized, with no X part.
            vtemp.Y = -SelectionVertices(i).position.Y
            vtemp.Z = -SelectionVertices(i).position.Z
            SelectionVertices(i).normal = SlimDX.Vector3.Normalize(vtemp)
        Next
        For i = 17 To 24
            'cone
            vtemp.X = -1.0
            vtemp.Y = -SelectionVertices(i).position.Y
            vtemp.Z = -SelectionVertices(i).position.Z
            SelectionVertices(i).normal = SlimDX.Vector3.Normalize(vtemp)
        Next
        ' The tip has no radial direction, so it gets a normal along X.
        SelectionVertices(25).normal.X = -1.0 : SelectionVertices(25).normal.Y = 0.0 : SelectionVertices(25).normal.Z = 0.0

        'Produce the triangles    
        startVertexNum = VertexIndex
        ' Shaft sides: each octagon edge between the two small rings becomes a quad of two
        ' triangles, and iN wraps so that i = 8 pairs with point 1.
        Dim [iN] As Integer
        'Middle
        For i = 1 To 8
            [iN] = i Mod 8 + 1
            SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(i), SelectionVertices(i + 8), SelectionVertices([iN]))
            SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices([iN]), SelectionVertices(i + 8), SelectionVertices([iN] + 8))
        Next
        'other ring of cylinder
        For i = 9 To 16
            ' The second loop joins the small ring at X = 7 to the large ring, which makes the
            ' flat annulus at the back of the head; i = 16 wraps to point 9.
            [iN] = (i - 8) Mod 8 + 9
            SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(i), SelectionVertices(i + 8), SelectionVertices([iN]))
            SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices([iN]), SelectionVertices(i + 8), SelectionVertices([iN] + 8))
        Next
        'Fix the normals at this end
        For i = VertexIndex - 8 * 3 * 2 To VertexIndex - 1
            ' The last 48 vertices are the annulus; they all get one flat normal along X instead
            ' of radial ones.
            Vertices(i).normal = New SlimDX.Vector3(1, 0, 0)
        Next
        'Now the cone
        For i = 17 To 24
            'all the little end triangles share the point.  
            Dim j As Integer
            ' Cone as a fan from the big ring to the tip; j wraps so that i = 24 pairs with point
            ' 17.
            j = (i - 16) Mod 8 + 17
            SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(i), SelectionVertices(25), SelectionVertices(j))
        Next
        verticesThisBeam = VertexIndex - startVertexNum

        'Make the other end by duplicating these, reversing the X normal and mirroring the points about X = 5
        Dim baseVertexInd As Integer
        ' Mirror pass: each triangle of the first half is copied with X replaced by 10 - X, so X =
        ' 7 becomes 3 and the tip at 10 becomes 0, and with the X normal negated.
        baseVertexInd = startVertexNum
        For ind = baseVertexInd To baseVertexInd + verticesThisBeam - 1 Step 3
            For N = 0 To 2
                ' Vertices are copied in the order 0, 2, 1; the mirror reverses handedness, so
                ' swapping two vertices keeps the winding of the copy the same as the original.
                [iN] = ind + If(N = 1, 2, If(N = 2, 1, 0))
                Vertices(VertexIndex + N) = Vertices([iN])
                Vertices(VertexIndex + N).position.X = 10 - Vertices([iN]).position.X
                Vertices(VertexIndex + N).normal.X = -Vertices([iN]).normal.X
            Next
            VertexIndex += 3
        Next

        'Set color
        For i = startVertexNum To VertexIndex - 1
            ' Every vertex of both halves gets the same packed colour value.
            Vertices(i).color = -21931 'VStress4vertex
        Next

        ' The constant matches what was written here: 120 vertices in the first half plus 120
        ' mirrored.
        Return DoubleArrowVertices
    End Function


    ''' <summary>
    ''' Appends an eight-sided closed cylinder along X from 0 to 10 with radius 0.8 at VertexIndex,
    ''' and moves VertexIndex past its 96 vertices.
    ''' </summary>
    Private Function MakeCylinder(ByRef Vertices() As SlimDXCommon.VertexPositionNormalColor2,
                                  ByRef VertexIndex As Integer) As Integer
        ' Index 0 is unused. Points 1-8 are the octagon at X = 0, points 9-16 the octagon at X =
        ' 10, and points 17 and 18 are the cap centres.
        Dim SelectionVertices(2 * 8 + 2) As SlimDXCommon.VertexPositionNormalColor2
        Dim startVertexNum As Integer
        Dim vNormal As SlimDX.Vector3

        '----Cylinder from 0 to 10 in X with r = 0.8, based on an octagon
        SelectionVertices(1).position.X = 0 : SelectionVertices(1).position.Y = 0.8 : SelectionVertices(1).position.Z = 0
        ' Diagonal points use 0.8 * sin(pi/4), about 0.566, for both Y and Z, so they lie on the
        ' same 0.8 circle.
        SelectionVertices(2).position.X = 0 : SelectionVertices(2).position.Y = 0.8 * Math.Sin(Math.PI / 4.0) : SelectionVertices(2).position.Z = 0.8 * Math.Sin(Math.PI / 4.0)
        SelectionVertices(3).position.X = 0 : SelectionVertices(3).position.Y = 0 : SelectionVertices(3).position.Z = 0.8
        SelectionVertices(4).position.X = 0 : SelectionVertices(4).position.Y = -0.8 * Math.Sin(Math.PI / 4.0) : SelectionVertices(4).position.Z = 0.8 * Math.Sin(Math.PI / 4.0)
        SelectionVertices(5).position.X = 0 : SelectionVertices(5).position.Y = -0.8 : SelectionVertices(5).position.Z = 0
        SelectionVertices(6).position.X = 0 : SelectionVertices(6).position.Y = -0.8 * Math.Sin(Math.PI / 4.0) : SelectionVertices(6).position.Z = -0.8 * Math.Sin(Math.PI / 4.0)
        SelectionVertices(7).position.X = 0 : SelectionVertices(7).position.Y = 0 : SelectionVertices(7).position.Z = -0.8
        SelectionVertices(8).position.X = 0 : SelectionVertices(8).position.Y = 0.8 * Math.Sin(Math.PI / 4.0) : SelectionVertices(8).position.Z = -0.8 * Math.Sin(Math.PI / 4.0)

        SelectionVertices(9).position.X = 10 : SelectionVertices(9).position.Y = 0.8 : SelectionVertices(9).position.Z = 0
        SelectionVertices(10).position.X = 10 : SelectionVertices(10).position.Y = 0.8 * Math.Sin(Math.PI / 4.0) : SelectionVertices(10).position.Z = 0.8 * Math.Sin(Math.PI / 4.0)
        SelectionVertices(11).position.X = 10 : SelectionVertices(11).position.Y = 0 : SelectionVertices(11).position.Z = 0.8
        SelectionVertices(12).position.X = 10 : SelectionVertices(12).position.Y = -0.8 * Math.Sin(Math.PI / 4.0) : SelectionVertices(12).position.Z = 0.8 * Math.Sin(Math.PI / 4.0)
        SelectionVertices(13).position.X = 10 : SelectionVertices(13).position.Y = -0.8 : SelectionVertices(13).position.Z = 0
        SelectionVertices(14).position.X = 10 : SelectionVertices(14).position.Y = -0.8 * Math.Sin(Math.PI / 4.0) : SelectionVertices(14).position.Z = -0.8 * Math.Sin(Math.PI / 4.0)
        SelectionVertices(15).position.X = 10 : SelectionVertices(15).position.Y = 0 : SelectionVertices(15).position.Z = -0.8
        SelectionVertices(16).position.X = 10 : SelectionVertices(16).position.Y = 0.8 * Math.Sin(Math.PI / 4.0) : SelectionVertices(16).position.Z = -0.8 * Math.Sin(Math.PI / 4.0)
        SelectionVertices(17).position.X = 0 : SelectionVertices(17).position.Y = 0 : SelectionVertices(17).position.Z = 0
        SelectionVertices(18).position.X = 10 : SelectionVertices(18).position.Y = 0 : SelectionVertices(18).position.Z = 0
        'Normals
        For i = 1 To 16
            '----first cylinder
            vNormal.X = 0.0
            ' Side normals are the negated YZ offset of each ring point, normalized; the cap
            ' centres get their normals later from the cap loops.
            vNormal.Y = -SelectionVertices(i).position.Y
            vNormal.Z = -SelectionVertices(i).position.Z
            vNormal = SlimDX.Vector3.Normalize(vNormal)
            SelectionVertices(i).normal = vNormal
        Next
        'Produce the faces
        startVertexNum = VertexIndex
        '----Sides
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(1), SelectionVertices(9), SelectionVertices(2))
        ' The eight side quads are two triangles each, joining ring point k at X = 0 to point k +
        ' 8 at X = 10; the last pair wraps from point 8 back to point 1.
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(2), SelectionVertices(9), SelectionVertices(10))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(2), SelectionVertices(10), SelectionVertices(3))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(3), SelectionVertices(10), SelectionVertices(11))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(3), SelectionVertices(11), SelectionVertices(4))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(4), SelectionVertices(11), SelectionVertices(12))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(4), SelectionVertices(12), SelectionVertices(5))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(5), SelectionVertices(12), SelectionVertices(13))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(5), SelectionVertices(13), SelectionVertices(6))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(6), SelectionVertices(13), SelectionVertices(14))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(6), SelectionVertices(14), SelectionVertices(7))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(7), SelectionVertices(14), SelectionVertices(15))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(7), SelectionVertices(15), SelectionVertices(8))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(8), SelectionVertices(15), SelectionVertices(16))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(8), SelectionVertices(16), SelectionVertices(1))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(1), SelectionVertices(16), SelectionVertices(9))
        '----End faces
        'first end
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(1), SelectionVertices(2), SelectionVertices(17))
        ' Fan from the X = 0 octagon to centre 17.
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(2), SelectionVertices(3), SelectionVertices(17))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(3), SelectionVertices(4), SelectionVertices(17))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(4), SelectionVertices(5), SelectionVertices(17))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(5), SelectionVertices(6), SelectionVertices(17))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(6), SelectionVertices(7), SelectionVertices(17))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(7), SelectionVertices(8), SelectionVertices(17))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(8), SelectionVertices(1), SelectionVertices(17))
        'set the end normals
        For i = VertexIndex - 8 * 3 To VertexIndex - 1
            ' The 24 vertices just written are this cap, and they get one flat normal along +X.
            Vertices(i).normal.X = 1 : Vertices(i).normal.Y = 0 : Vertices(i).normal.Z = 0
        Next
        '----second end
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(9), SelectionVertices(16), SelectionVertices(18))
        ' The X = 10 cap runs in the opposite vertex order (9, 16, 15 and so on), so its winding
        ' is the reverse of the first cap.
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(16), SelectionVertices(15), SelectionVertices(18))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(15), SelectionVertices(14), SelectionVertices(18))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(14), SelectionVertices(13), SelectionVertices(18))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(13), SelectionVertices(12), SelectionVertices(18))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(12), SelectionVertices(11), SelectionVertices(18))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(11), SelectionVertices(10), SelectionVertices(18))
        SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, SelectionVertices(10), SelectionVertices(9), SelectionVertices(18))
        'set the end normals
        For i = VertexIndex - 8 * 3 To VertexIndex - 1
            ' The normal of this cap is along -X.
            Vertices(i).normal.X = -1 : Vertices(i).normal.Y = 0 : Vertices(i).normal.Z = 0
        Next

        For i = startVertexNum To VertexIndex - 1
            ' All 96 vertices share one packed colour value, different from the arrow's.
            Vertices(i).color = -11162966 'VVESS2vertex
        Next

        Return CylinderVertices
    End Function

    ''' <summary>
    ''' Says whether releases are valid for a solver and analysis type: the internal solver takes
    ''' static, eigen, dynamic response and buckling; Mystran takes static, eigen and buckling;
    ''' Radioss takes only nonlinear dynamic response; CCX depends only on a user setting; any other
    ''' solver gets False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean

        'This code indicates how to make this make sense for various solver too.
        Select Case solver
            Case SolverType.Internal
                Return (analysisType = AnalysisTypeType.Static3D _
                        Or analysisType = AnalysisTypeType.Eigen3D _
                        Or analysisType = AnalysisTypeType.DynResp3D _
                        Or analysisType = AnalysisTypeType.Buckling3D)
            Case SolverType.CCX
                Return My.Settings.ExtraCCXBeamFeatures
            Case SolverType.Radioss 'Means we have a reason to rule this way, not that there is necessarily a problem. 
                Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D _
                        Or analysisType = AnalysisTypeType.Eigen3D _
                        Or analysisType = AnalysisTypeType.Buckling3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Sets the release bits of this object's flags on the pose of each selected element: face 2
    ''' sets node 1 DOFs and face 3 sets node 2 DOFs. Bits are only ever set, never cleared, so
    ''' releases from several sources add up, and any other face is ignored.
    ''' </summary>
    Public Sub ApplyReleasedDofs(ByVal model As ModelData, ByVal poses As List(Of ElementPose))
        If Not Me.NamedSelection Is Nothing Then
            For Each face As AFace In Me.NamedSelection.FacesOrdered
                If face.FaceID = 2 Then
                    ' poses is indexed by element ID, so it needs an entry for every selected
                    ' element.
                    If displU Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node1TU) = True
                    If displV Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node1TV) = True
                    If displW Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node1TW) = True
                    If rotU Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node1RU) = True
                    If rotV Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node1RV) = True
                    If rotW Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node1RW) = True
                ElseIf face.FaceID = 3 Then
                    If displU Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node2TU) = True
                    If displV Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node2TV) = True
                    If displW Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node2TW) = True
                    If rotU Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node2RU) = True
                    If rotV Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node2RV) = True
                    If rotW Then poses(face.ElemID).DofRelease(ElementPose.BeamLocalDofs.Node2RW) = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Checks a combined release set and returns a message for the first combination buckling
    ''' cannot model, or Nothing when none applies.
    ''' </summary>
    Public Shared Function BucklingUnsupportedReleases(ByVal releases As ElementPose.BeamLocalDofs) As String
        'Check allowed combinations of beam releases
        Dim allReleased As Func(Of ElementPose.BeamLocalDofs, Boolean) = Function(dofs As ElementPose.BeamLocalDofs) (releases And dofs) = dofs
        ' Checks run in order, so a set that matches more than one case reports only the first:
        ' free spin about U, then free motion in V, then free motion in W.
        If allReleased(ElementPose.BeamLocalDofs.Node1RU Or ElementPose.BeamLocalDofs.Node2RU) Then
            Return "rU released at both ends, so it can spin freely about its axis"
        ElseIf allReleased(ElementPose.BeamLocalDofs.Node1TV Or ElementPose.BeamLocalDofs.Node1RW Or ElementPose.BeamLocalDofs.Node2TV Or ElementPose.BeamLocalDofs.Node2RW) Then
            'Not allowed when the whole beam can translate in V
            Return "tV and rW released at both ends, so it can move freely in the V direction"
        ElseIf allReleased(ElementPose.BeamLocalDofs.Node1TW Or ElementPose.BeamLocalDofs.Node1RV Or ElementPose.BeamLocalDofs.Node2TW Or ElementPose.BeamLocalDofs.Node2RV) Then
            'Not allowed when the whole beam can translate in W
            Return "tW and rV released at both ends, so it can move freely in the W direction"
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The release holds only boolean flags, so a unit change has nothing to convert.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
    End Sub

    Protected Overrides Sub InstantiateValues()
    End Sub

    ''' <summary>
    ''' No load components exist here, so an empty collection is returned.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName()
    End Function
End Class
