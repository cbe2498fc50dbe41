' Holds the ordered list of components, where a component's position is the id that mesh elements
' store in componentId, and keeps names unique by passing every new or merged component through
' Rename. Add, Rename, Delete and MergeFrom raise the ViewChanges.Manager flag; ManagerNode
' rebuilds the manager tree and clears it, and DoesItNeedToRefreshManager reports it together with
' each component's own need. ReadLimlFile and WriteLimlFile convert the list to and from elset
' elements with elem children. Delete refills an emptied list with a default component.
Imports System.Xml.XPath

Friend Class ComponentCollection
    ''' <summary>
    ''' Pending refresh flags: Manager is raised by edits and cleared at the end of ManagerNode, and
    ''' MergeFrom also raises LightGraphics.
    ''' </summary>
    Private ViewChanges As ViewInvalidation
    ''' <summary>
    ''' Expanded state of this collection's tree node, applied by ManagerNode only for non-solution
    ''' models.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' RGB value given to the component created by AddDefault.
    ''' </summary>
    Private Const DefaultColor As Integer = &HDADADA
    ''' <summary>
    ''' The index in this list is the component id; Delete and ReadLimlFile change which component
    ''' sits at an index.
    ''' </summary>
    Private _Items As List(Of Component)

    ''' <summary>
    ''' Passing False gives an empty list, which DeepCopy fills itself; Manager starts raised so the
    ''' first ManagerNode call builds the tree.
    ''' </summary>
    Public Sub New(ByVal createDefault As Boolean)
        _Items = New List(Of Component)
        ViewChanges.Manager = True
        ManagerNodeExpanded = True
        If createDefault Then AddDefault()
    End Sub
    Private Sub AddDefault()
        ' Add returns the new index and may alter the name if another component already uses it.
        Dim newIndex = Add("Default")
        _Items(newIndex).SetColor(Color.FromArgb(DefaultColor))
    End Sub

    ''' <summary>
    ''' Copies the flags and deep-copies each component in list order, so every component keeps its
    ''' id; the same materialCopies dictionary is handed to each component copy.
    ''' </summary>
    Public Function DeepCopy(ByVal materialCopies As ObjectDictionary(Of MaterialProperties, MaterialProperties)) As ComponentCollection
        Dim ret As New ComponentCollection(False)
        ret.ViewChanges = ViewChanges
        ret.ManagerNodeExpanded = ManagerNodeExpanded
        ret._Items = New List(Of Component)()
        For Each c In _Items
            ret._Items.Add(c.DeepCopy(materialCopies))
        Next c
        Return ret
    End Function
    ''' <summary>
    ''' Merges information into the component collection from the incoming
    ''' collection.
    ''' </summary>
    ''' <param name="incomingComponents">Incoming components.</param>
    ''' <param name="geometryIdMap">A dictionary that maps from the <see cref="GeometryCad.IdNumber" /> in the
    ''' incoming geometry to indexes into the <see cref="_Items" /> array.</param>
    ''' <param name="mesh">The incoming mesh.</param>
    ''' <param name="materialCopies">The dictionary that will store the copies made.</param>
    Public Function MergeFrom(ByVal incomingComponents As ComponentCollection, ByVal geometryIdMap As Dictionary(Of Integer, Integer), ByVal mesh As MeshClass, ByVal materialCopies As ObjectDictionary(Of MaterialProperties, MaterialProperties)) As Dictionary(Of Integer, Integer)
        ViewChanges.Manager = True
        ViewChanges.LightGraphics = True

        ' Maps each incoming index to its new index here; a dropped component gets no key.
        Dim componentMap As New Dictionary(Of Integer, Integer)

        For k = 0 To incomingComponents.Count - 1
            ' Only incoming component 0 without a material can be dropped, and only when no mesh
            ' element (ids run from 1) has ComponentId 0. Example: three incoming components,
            ' component 0 unused and without material, merged into a list of 2 gives {1→2, 2→3}.
            Dim delete = True
            If k = 0 And incomingComponents.Items(0).Material Is Nothing Then
                For i = 1 To mesh.NumberOfElements
                    If mesh.Element(i).ComponentId = k Then delete = False
                Next
            Else
                delete = False
            End If

            If Not delete Then
                Dim newVal As Component = incomingComponents._Items(k).DeepCopy(materialCopies)
                ' Every positive LinkedGeomId must be a key of geometryIdMap or the lookup throws;
                ' 0 or less is left as is.
                If (newVal.LinkedGeomId > 0) Then newVal.LinkedGeomId = geometryIdMap(newVal.LinkedGeomId)
                ' The copy is not yet in _Items, so its name is checked against every existing
                ' name.
                Rename(newVal, newVal.Name)
                _Items.Add(newVal)
                componentMap(k) = _Items.Count - 1
            End If
        Next
        Return componentMap
    End Function
    ''' <summary>
    ''' Appends a fresh component and returns its index, which equals the count before the call.
    ''' </summary>
    Public Function Add(ByVal newName As String) As Integer
        ViewChanges.Manager = True
        Dim d As New Component(True)
        _Items.Add(d)
        ' A blank or whitespace-only name becomes Component; a Nothing name would throw at Trim.
        If newName.Trim() = "" Then newName = "Component"
        ' Renaming after appending works because Rename skips the component itself by reference.
        Rename(d, newName)
        Return _Items.Count - 1
    End Function

    Public Sub Rename(ByVal theComponent As Component, ByVal newName As String)
        ViewChanges.Manager = True
        ' Names of every component except this one, matched by reference, so the component may
        ' already be in the list or not; UniqueName gets a predicate that tests this list.
        Dim allOtherNames As New List(Of String)
        For Each co In _Items
            If Not ReferenceEquals(co, theComponent) Then _
            allOtherNames.Add(co.Name)
        Next
        theComponent.Name = UniqueName(newName, Function(s As String) allOtherNames.Contains(s), False)
    End Sub

    ''' <summary>
    ''' Returns a new list, so adding or removing on it leaves the collection unchanged, though the
    ''' Component objects are shared.
    ''' </summary>
    Public Function Items() As IList(Of Component)
        Dim ret As New List(Of Component)
        ret.AddRange(_Items)
        Return ret
    End Function
    Public Function Item(componentId As Integer) As Component
        ' Zero-based component id; an id outside 0 to Count-1 throws.
        Return _Items(componentId)
    End Function

    Public Function IdsSorted() As IList(Of Integer)
        ' Sorting by name relies on names being distinct, as Rename keeps them; a repeated name
        ' would make SortedList.Add throw. Example: names Steel, Air give ids 1, 0.
        Dim list As New SortedList(Of String, Integer)
        For i = 0 To _Items.Count - 1
            list.Add(Name(i), i)
        Next
        Return list.Values
    End Function
    ''' <summary>
    ''' Returns the first index whose name matches exactly, or -1 when none does.
    ''' </summary>
    Public Function GetIdByName(name As String) As Integer
        For i = 0 To _Items.Count - 1
            If _Items(i).Name = name Then Return i
        Next
        Return -1
    End Function
    Public Function Name(componentId As Integer) As String
        Return _Items(componentId).Name
    End Function

    Public Sub StoreExpandedState(isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub
    ''' <summary>
    ''' Builds the manager tree node: one child per component in name order, plus materials and
    ''' error reports for a non-solution model.
    ''' </summary>
    Public Function ManagerNode(ByVal theProject As ProjectClass, ByVal model As ModelData) As ManagerCustomTreeNode
        ' The timing section is closed just before the node is returned.
        If GraphicsTimer IsNot Nothing Then GraphicsTimer.BeginSection("ComponentCollection.MTN")
        Dim text As String
        If model.IsSolution Then
            text = "Components"
        Else
            text = "Components & Materials"
        End If
        Dim node As New ManagerCustomTreeNode(text, New ComponentCollectionOperations(theProject, model, Me), "")
        With node
            .ImageIndex = 12
            .SelectedImageIndex = 12

            ' Grouping of elements by component, built once and handed to every child node and to
            ' ErrorCheck.
            Dim elementsByComponent = New MaterialToElement(model)
            For Each i In IdsSorted()
                ' Children appear in name order but each is given its real index i.
                .Nodes.Add(_Items(i).ManagerNode(model, Me, i, True, elementsByComponent))
            Next i

            If Not model.IsSolution Then
                ' Materials are listed under this node only while the MaterialsBranch setting is
                ' off.
                If Not My.Settings.MaterialsBranch Then
                    .Nodes.AddRange(model.Materials.ManagerNodes(theProject, model, True).ToArray())
                End If

                ErrorCheck(node, model, elementsByComponent)

                ' Expanded state comes from this collection here and from the project for a
                ' solution.
                If ManagerNodeExpanded Then .Expand()
            Else
                model.Materials.ManagerNodes(theProject, model, True)
                ' Warns when the count of real element ids differs from NumElements.
                If model.AllRealElementIds.Count <> model.NumElements Then
                    .ReportError("Element numbers are not sequential. Some features might not work correctly or the application might crash.", ErrorSeverity.Warning)
                End If

                If theProject.SolutionComponentsNodeExpanded Then .Expand()
            End If

            ' Cleared after the rebuild so DoesItNeedToRefreshManager turns false until the next
            ' edit, unless a component still needs a refresh.
            ViewChanges.Manager = False
            If GraphicsTimer IsNot Nothing Then GraphicsTimer.EndSection()
            Return node
        End With
    End Function

    Private Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData, ByVal componentlookup As MaterialToElement)
        ' With no elements, the message also points to meshing when any CAD geometry exists.
        If model.NumElements = 0 Then
            Dim hasUnmeshed As Boolean = False
            For Each g In Project.Geometry.CadGeometries()
                hasUnmeshed = True
            Next
            If hasUnmeshed Then
                outlineNode.ReportError("The model has no elements. To generate " _
                    & "a mesh, right click Geometry, then click Generate all meshes." _
                    , ErrorSeverity.Fatal)
            Else
                outlineNode.ReportError("The model has no elements.", ErrorSeverity.Fatal)
            End If
        End If

        Dim errorString As String = ""
        ' The licence check is given the node count and fills errorString with the reason when it
        ' fails.
        If Not (New ALicense()).SaveSolveOrScriptAllowed(model.NumNodes, errorString) Then
            outlineNode.ReportError("Too many nodes. " & errorString, ErrorSeverity.Fatal)
        End If

        If model.ZTooBig() Then
            If model.ZTooBig() Then _
            outlineNode.ReportError("One or more nodes has a non-zero Z coordinate.", ErrorSeverity.Fatal)
        End If

        ' In axisymmetric models X is the radius and must not be negative; the first negative node
        ' ends the scan, so one error is reported.
        If model.IsAxisymmetric Then
            For i = 1 To model.NumNodes
                If model.Mesh.X(i) < 0 Then
                    outlineNode.ReportError("One or more nodes has a negative X coordinate (radius).", ErrorSeverity.Fatal)
                    Exit For
                End If
            Next
        End If

        ' Helmholtz acoustic analyses require every element to use one material.
        If model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Or model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D Then
            outlineNode.ReportError(HasMultipleUsedMaterials(componentlookup), ErrorSeverity.Fatal)
        End If
    End Sub
    Public Function HasMultipleUsedMaterials(ByVal componentLookup As MaterialToElement) As String
        ' Counts materials that have elements; returns the message when more than one, otherwise
        ' Nothing.
        Dim matList = componentLookup.MaterialsHavingElements(True)
        If matList.Count > 1 Then
            Return "More than one material is used. All elements must have the same material."
        End If
        Return Nothing
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean
        Dim ret As Boolean
        ' Every component is asked, with no early exit, so each one's method runs on every call.
        For Each d In _Items
            If d.DoesItNeedToRefreshManager() Then
                ret = True
            End If
        Next d
        Return ret Or ViewChanges.Manager
    End Function

    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator, ByVal model As ModelData, ByVal fileFormatVersion As Integer)
        Dim oldNewIds As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
        ' Without an elset child the existing components stay; otherwise the list is replaced and
        ' ids follow file order.
        If Not xpiter.Current.MoveToChild("elset", "") Then Return
        _Items.Clear()
        Do
            oldNewIds.Clear()
            Dim colorRgb As Nullable(Of Integer) = Nothing
            Dim componentName As String = xpiter.Current.GetAttribute("name", "")
            Dim colorText As String = xpiter.Current.GetAttribute("colorrgb", "")
            If Not String.IsNullOrEmpty(colorText) Then
                ' colorrgb holds six hex digits, as written by WriteLimlFile.
                colorRgb = Convert.ToInt32(colorText, 16)
            ElseIf fileFormatVersion <= 34 Then
                Dim oldColor = Color.FromArgb(ValInt(xpiter.Current.GetAttribute("color", "")))
                ' Adjust brightness to match new defaults
                Dim gridIntensity As Single = 0.627451
                ' The factor is (0.627451 + 0.8) / (0.627451 + 0.373), about 1.427; a red of 100
                ' becomes 143 and 200 caps at 255, then channels pack as R*65536 + G*256 + B.
                Dim colorTransform As Single = (gridIntensity + 0.8) / (gridIntensity + 0.373F)
                colorRgb = CInt(Math.Min(oldColor.R * colorTransform, 255)) * 256 * 256 + CInt(Math.Min(oldColor.G * colorTransform, 255)) * 256 + CInt(Math.Min(oldColor.B * colorTransform, 255))
            End If
            ' Newer files without colorrgb get an automatic color.
            If Not colorRgb.HasValue Then colorRgb = Component.AutoColor().ToArgb()
            Dim expanded As Boolean = WordToBool(xpiter.Current.GetAttribute("expanded", ""))
            Dim materialName As String = xpiter.Current.GetAttribute("material", "")
            ' Add may rename a duplicate name from the file; its returned index is what each elem
            ' below is assigned.
            Dim newIdForComponent As Integer = Add(componentName)
            _Items(newIdForComponent).SetColor(Color.FromArgb(colorRgb.Value))
            _Items(newIdForComponent).Material = model.Materials.GetByName(materialName)
            _Items(newIdForComponent).LinkedGeomId = ValInt(xpiter.Current.GetAttribute("geomid", ""))
            _Items(newIdForComponent).StoreExpandedState(expanded)

            ' Each elem's eid is tied to this component; MoveToParent returns to the elset so
            ' MoveToNext can reach the next one.
            If xpiter.Current.MoveToChild("elem", "") Then
                Do
                    Dim eid As Integer = ValInt(xpiter.Current.GetAttribute("eid", ""))
                    model.Element(eid).componentId = newIdForComponent
                Loop While xpiter.Current.MoveToNext("elem", "")
                xpiter.Current.MoveToParent()
            End If
        Loop While xpiter.Current.MoveToNext("elset", "")
        ' Leaves the navigator on the node it started from, for the caller.
        xpiter.Current.MoveToParent()
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal model As ModelData)
        Dim s As String
        Dim e As ElementWrapper
        ' Lists each component's element ids; elemPoses feeds the per-element geometry check.
        Dim elementsByComponent = New MaterialToElement(model)
        Dim elemPoses = model.ElementPoses(Nothing, Nothing)

        For i = 0 To _Items.Count - 1
            Writer.WriteStartElement("elset")
            Writer.WriteAttributeString("name", "", _Items(i).Name)

            ' Alpha is masked off and six hex digits written, e.g. ARGB FF123456 gives 123456,
            ' which ReadLimlFile parses back.
            Writer.WriteAttributeString("colorrgb", "", (_Items(i).Color.ToArgb() And &HFFFFFF).ToString("X6"))

            If _Items(i).ManagerNodeExpanded Then
                Writer.WriteAttributeString("expanded", BoolToWord(True))
            End If

            If _Items(i).Material IsNot Nothing Then
                Writer.WriteAttributeString("material", "", _Items(i).Material.Name)
            End If
            ' Only positive ids are written, 0 meaning no link as in CleanBrokenLinks.
            If _Items(i).LinkedGeomId > 0 Then
                Writer.WriteAttributeString("geomid", "", _Items(i).LinkedGeomId)
            End If

            For Each elemId In elementsByComponent.ElemIdsOfComponent(i)
                e = model.Element(elemId)
                Writer.WriteStartElement("elem")
                Writer.WriteAttributeString("eid", elemId)
                Writer.WriteAttributeString("shape", ElementWrapper.ShapeName(e.shape))

                ' Node numbers 1 through etype joined by spaces, e.g. nodes 4, 7 and 9 give "4 7
                ' 9".
                s = e(1)
                For j = 2 To e.etype
                    s &= " " & e(j)
                Next j

                Writer.WriteAttributeString("nodes", s)

                If e.truss Then Writer.WriteAttributeString("truss", BoolToWord(True))
                If NonZero(e.perElementShellOffset) Then Writer.WriteAttributeString("shelloffset", e.ShellOffsetWithUnit.ToString())

                Dim o = e.PerElementOrientation()
                ' Only nonzero vector parts are written; VectorV and VectorUV also write the
                ' angle, and DefaultWay writes nothing.
                Select Case (o.OrientationWay)
                    Case OrientationType.VectorU
                        If NonZero(o.VectorU.X) Then Writer.WriteAttributeString("orientationux", o.VectorU.X)
                        If NonZero(o.VectorU.Y) Then Writer.WriteAttributeString("orientationuy", o.VectorU.Y)
                        If NonZero(o.VectorU.Z) Then Writer.WriteAttributeString("orientationuz", o.VectorU.Z)
                    Case OrientationType.VectorV
                        If NonZero(o.VectorV.X) Then Writer.WriteAttributeString("orientationvx", o.VectorV.X)
                        If NonZero(o.VectorV.Y) Then Writer.WriteAttributeString("orientationvy", o.VectorV.Y)
                        If NonZero(o.VectorV.Z) Then Writer.WriteAttributeString("orientationvz", o.VectorV.Z)
                        Writer.WriteAttributeString("angle", o.AngleWithUnit.ToString())
                    Case OrientationType.VectorUV
                        If NonZero(o.VectorU.X) Then Writer.WriteAttributeString("orientationux", o.VectorU.X)
                        If NonZero(o.VectorU.Y) Then Writer.WriteAttributeString("orientationuy", o.VectorU.Y)
                        If NonZero(o.VectorU.Z) Then Writer.WriteAttributeString("orientationuz", o.VectorU.Z)
                        If NonZero(o.VectorV.X) Then Writer.WriteAttributeString("orientationvx", o.VectorV.X)
                        If NonZero(o.VectorV.Y) Then Writer.WriteAttributeString("orientationvy", o.VectorV.Y)
                        If NonZero(o.VectorV.Z) Then Writer.WriteAttributeString("orientationvz", o.VectorV.Z)
                        Writer.WriteAttributeString("angle", o.AngleWithUnit.ToString())
                    Case OrientationType.DefaultWay
                End Select

                ' Marks elements that fail the model's geometry check.
                If model.GeometryError(elemId, elemPoses(elemId)) Then Writer.WriteAttributeString("bad", BoolToWord(True))

                Writer.WriteEndElement()
            Next elemId
            Writer.WriteEndElement()
        Next
    End Sub
    ''' <summary>
    ''' Swap-remove: the last component moves into slot componentId, so its id changes; with 4
    ''' components, deleting 1 moves component 3 to 1. Element componentIds are not touched here.
    ''' </summary>
    Public Sub Delete(ByVal componentId As Integer)
        ViewChanges.Manager = True
        _Items(componentId) = _Items(_Items.Count - 1)
        _Items.RemoveAt(_Items.Count - 1)
        If _Items.Count = 0 Then AddDefault()
    End Sub

    Public Function Count() As Integer
        Return _Items.Count()
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean
        Dim ret As Boolean
        For Each c In _Items
            If c.DoesItNeedToRenderGraphics() Then ret = True
        Next c
        Return ret
    End Function
    Public Sub RenderGraphics()
        For Each c In _Items
            c.RenderGraphics()
        Next c
    End Sub
    Public Function DoesItNeedToRebuidMeshInterior() As Boolean
        ' Stops at the first component that needs a rebuild.
        For Each a In _Items
            If a.DoesItNeedToRebuidMeshInterior() Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Sub RebuiltMeshInterior()
        For Each a In _Items
            a.RebuitMeshInterior()
        Next
    End Sub

    ''' <summary>
    ''' Default property, so collection(id) returns that component's color.
    ''' </summary>
    Default Public ReadOnly Property ElementColor(ByVal componentId As Integer) As Color
        Get
            Return _Items(componentId).Color
        End Get
    End Property

    Public WriteOnly Property Material(ByVal componentId As Integer) As MaterialProperties
        Set(ByVal value As MaterialProperties)
            _Items(componentId).Material = value
        End Set
    End Property

    Public Property LinkedGeomId(ByVal componentId As Integer) As Integer
        Get
            Return _Items(componentId).LinkedGeomId
        End Get
        Set(ByVal value As Integer)
            _Items(componentId).LinkedGeomId = value
        End Set
    End Property

    Public ReadOnly Property Visible(ByVal componentId As Integer) As Boolean
        Get
            Return _Items(componentId).Visible
        End Get
    End Property

    ''' <summary>Called before a material is deleted from the material collection.</summary>
    Public Sub RemoveMaterial(ByVal removedMaterial As MaterialProperties)
        For Each c In _Items
            c.RemoveMaterial(removedMaterial)
        Next
    End Sub

    ReadOnly Property Names As List(Of String)
        Get
            Dim ret As New List(Of String)
            For Each c In _Items
                ret.Add(c.Name)
            Next
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Unlinked components have id 0 and are passed to geomIdExists too; any id it rejects becomes
    ''' 0, meaning no link.
    ''' </summary>
    Public Sub CleanBrokenLinks(geomIdExists As DelegateIntegerToBoolean)
        For Each c In _Items
            If Not geomIdExists(c.LinkedGeomId) Then c.LinkedGeomId = 0
        Next
    End Sub
End Class
