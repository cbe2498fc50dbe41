''' <summary>
''' Element links typed by the user, validity questions of dialogs, and solver run information.
''' </summary>
Partial Friend Class ModelData

    ''' <summary>
    ''' Set by a solver run that stopped before the last step; the results are partial.
    ''' </summary>
    Public Property SolutionIncomplete As Boolean

    ''' <summary>
    ''' Number of iterations the internal static solver took (contact and nonlinear materials).
    ''' </summary>
    Public Property SolverInfoIterations As Integer

    ''' <summary>
    ''' Set when CCX results came from a model with rotational constraints on beams, which CCX
    ''' expands into volume elements.
    ''' </summary>
    Public Property HasRotationBoundaryConditionsOnCcxBeams As Boolean

    ''' <summary>
    ''' Whether volume elements form the analysed mesh, as in every 3D analysis.
    ''' </summary>
    Public Function Volume3DMesh() As Boolean
        Return Is3D()
    End Function

    ''' <summary>
    ''' True when the node is a midside node of an element that uses it.
    ''' </summary>
    Public Function IsMidSide(nodeId As Integer) As Boolean
        For Each elemId In Mesh.ElementsConnectedToNode(nodeId)
            Dim thisElement As ElementWrapper = [Element](elemId)
            Dim localNode = thisElement.LocalNodeFromGlobal(nodeId)
            If localNode > 0 AndAlso Not thisElement.IsCorner(localNode) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sets the element's nodes from a list typed by the user, e.g. "1 2 3 4" or "1,2,3,4". Gives
    ''' False, changing nothing, unless the list holds exactly as many existing node ids as the
    ''' element has nodes.
    ''' </summary>
    Public Function SetLinksWithList(elemId As Integer, listOfLinks As String) As Boolean
        If elemId < 1 Or elemId > NumElements Then Return False
        Dim parts = If(listOfLinks, "").Split({" "c, ","c, vbTab(0), ";"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim element = Mesh.Element(elemId)
        If parts.Length <> element.EType Then Return False
        Dim nodeIds(parts.Length - 1) As Integer
        For i = 0 To parts.Length - 1
            If Not Integer.TryParse(parts(i), nodeIds(i)) Then Return False
            If nodeIds(i) < 1 Or nodeIds(i) > NumNodes Then Return False
        Next
        For i = 0 To nodeIds.Length - 1
            Mesh(elemId, i + 1) = nodeIds(i)
        Next
        DisplayInvalidator.InvalidatePoses()
        ViewChanges.HeavyGraphics = True
        Return True
    End Function

    ''' <summary>
    ''' A dof can be coupled only where the analysis solves for it.
    ''' </summary>
    Public Function ValidityCoupledDOF(dof As PointLoad.PointLoadType) As VALID
        Return If(ValidDofs().Contains(dof), VALID.USEFUL, VALID.NOTALLOWED)
    End Function

    ''' <summary>
    ''' Whether the analysis starts from initial conditions: the transient ones.
    ''' </summary>
    Public Function ValidityInitialConditions() As Boolean
        Return CanHaveTime(AnalysisType) AndAlso AnalysisType <> AnalysisTypeType.Nonlinear3D
    End Function

    ''' <summary>
    ''' Adds a mesh made from a geometry (by a mesher, in a separate model) to this model, with its
    ''' materials and named selections, in place of the geometry's earlier mesh: the elements of
    ''' the components linked to geometry geomId are replaced, and the selections linked to its
    ''' surfaces take the new faces. The components it brings are linked to geomId (0 links none)
    ''' and, when given, take the geometry's colour.
    ''' </summary>
    Public Sub ImportCad(meshModel As ModelData, geomId As Integer, color As Color?)
        ' Done first, as NamedSelections.ImportCad numbers the new faces' elements from NumElements.
        Dim linkedComponents = Enumerable.Range(0, Components.Count).Where(Function(i) geomId > 0 AndAlso Components.LinkedGeomId(i) = geomId).ToList()
        DeleteElements(Enumerable.Range(1, NumElements).Where(Function(e) linkedComponents.Contains(Mesh.Element(e).ComponentId)).ToList(), True)
        Dim firstNewComponent = Components.Count
        ' The mesher's face selections of the geometry's surfaces are linked to geomId by
        ' NamedSelections.ImportCad, which replaces those of an earlier mesh; the rest is merged.
        NamedSelections.ImportCad(meshModel.NamedSelections, NumElements, geomId, Me)
        ' The other selections linked to its surfaces (as those of loads put on them) take the
        ' surfaces' new faces.
        For Each selection In NamedSelections.Items(Of FaceSelection)().Where(Function(s) geomId > 0 AndAlso s.IsLinked AndAlso Not s.MasterLinked)
            NamedSelections.AddToLinkedFaceSelection(selection, selection.LinkedSurfaces().Where(Function(id) id.GeomId = geomId).ToList())
        Next
        For Each selection In meshModel.NamedSelections.Items(Of FaceSelection)().Where(Function(s) s.MasterLinked)
            meshModel.DeleteNamedSelection(selection)
        Next
        MergeFrom(meshModel, New Dictionary(Of Integer, Integer))
        For componentId = firstNewComponent To Components.Count - 1
            Dim component = Components.Item(componentId)
            If geomId > 0 Then component.LinkedGeomId = geomId
            If color.HasValue Then component.SetColor(color.Value)
        Next
        ' The geometry's earlier components, which keep their materials, take the new ones'
        ' elements in turn; new components beyond them stay.
        Dim replaced = Math.Min(linkedComponents.Count, Components.Count - firstNewComponent)
        For Each elemId In Enumerable.Range(1, NumElements).Where(Function(e) Mesh.Element(e).ComponentId >= firstNewComponent AndAlso Mesh.Element(e).ComponentId < firstNewComponent + replaced).ToList()
            SetElementComponent(elemId, linkedComponents(Mesh.Element(elemId).ComponentId - firstNewComponent))
        Next
        For componentId = firstNewComponent + replaced - 1 To firstNewComponent Step -1
            DeleteComponent(componentId)
        Next
        ViewChanges.Manager = True
        ViewChanges.HeavyGraphics = True
        DisplayInvalidator.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' Whether the model's tree node is expanded, kept for the next time the tree is built.
    ''' </summary>
    Public Sub StoreExpandedState(isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' The older name of ElementPoses: each element's orientation and offsets, indexed by element
    ''' id from 1.
    ''' </summary>
    Public Function OrientationsAndOffsets(orientationConflicts As List(Of spElementOrientation), offsetConflicts As List(Of spElementOffset)) As List(Of ElementPose)
        Return ElementPoses(orientationConflicts, offsetConflicts)
    End Function

End Class
