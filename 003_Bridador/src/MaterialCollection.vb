Imports System.Xml.XPath

''' <summary>
''' Owns the model's materials in the order they were added, which is the order they are written
''' to the file. Names are kept unique. Composite materials refer to other materials of the same
''' collection as plies.
''' </summary>
Friend Class MaterialCollection
    Private ReadOnly Items As New List(Of MaterialProperties)
    Private ViewChanges As ViewInvalidation
    Private ManagerNodeExpanded As Boolean = True
    Private UnusedNodeExpanded As Boolean = False

    Public Sub New()
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' A blank name becomes "Material"; a name already taken gets a number, e.g. "Steel(2)".
    ''' </summary>
    Public Function Add(ByVal materialName As String) As MaterialProperties
        ViewChanges.Manager = True
        Dim mat As New MaterialProperties
        Items.Add(mat)
        If materialName Is Nothing OrElse materialName.Trim = "" Then materialName = "Material"
        mat.Rename(materialName, Me)
        Return mat
    End Function

    ''' <summary>
    ''' Adds a copy of existingMaterial under a free name and returns it. plyReplacements maps
    ''' originals to the materials to use instead: a ply material found there is used as it is,
    ''' any other ply material is copied and added too. The copies made are recorded in it, so a
    ''' material already copied through the same map is returned without copying it again.
    ''' </summary>
    Public Function AddDuplicate(ByVal existingMaterial As MaterialProperties, ByVal plyReplacements As ObjectDictionary(Of MaterialProperties, MaterialProperties)) As MaterialProperties
        ViewChanges.Manager = True
        For Each original In existingMaterial.DeepCopy(plyReplacements)
            Dim copy = plyReplacements(original)
            Items.Add(copy)
            copy.Rename(copy.Name, Me)
        Next
        Return plyReplacements(existingMaterial)
    End Function

    ''' <summary>
    ''' candidateName made unique among the other materials (material itself is not counted), in
    ''' the way names are made unique elsewhere (CommonUtilities.UniqueName).
    ''' </summary>
    Public Function FixName(ByVal candidateName As String, ByVal material As MaterialProperties) As String
        Dim otherNames As New HashSet(Of String)
        For Each mat In Items
            If Not ReferenceEquals(mat, material) Then otherNames.Add(mat.Name)
        Next
        Return CommonUtilities.UniqueName(candidateName, Function(s As String) otherNames.Contains(s), False)
    End Function

    ''' <summary>
    ''' Removes the material and takes it out of any composite that has it as a ply. Callers
    ''' remove it from the components first (ModelDataBase.DeleteMaterial).
    ''' </summary>
    Public Sub Delete(ByVal material As MaterialProperties)
        For Each composite In FindPlyReferences(material)
            For ply = 1 To composite.NumberOfPlies
                If composite.PlyMaterial(ply) Is material Then composite.PlyMaterial(ply) = Nothing
            Next
        Next
        Items.Remove(material)
        ViewChanges.Manager = True
        ViewChanges.LightGraphics = True
    End Sub

    ''' <summary>
    ''' A new list, so callers may delete materials while going through it.
    ''' </summary>
    Public Function GetItems() As List(Of MaterialProperties)
        Return New List(Of MaterialProperties)(Items)
    End Function

    ''' <summary>
    ''' Sorted by name (MaterialProperties.CompareTo).
    ''' </summary>
    Public Function AllSorted() As List(Of MaterialProperties)
        Dim sorted As New List(Of MaterialProperties)(Items)
        sorted.Sort()
        Return sorted
    End Function

    Public Function IsEmpty() As Boolean
        Return Items.Count = 0
    End Function

    ''' <summary>
    ''' Exact match; Nothing when no material has the name.
    ''' </summary>
    Public Function GetByName(ByVal materialName As String) As MaterialProperties
        For Each material In Items
            If material.Name = materialName Then Return material
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The composites that use material as a ply, each once.
    ''' </summary>
    Public Function FindPlyReferences(ByVal material As MaterialProperties) As List(Of MaterialProperties)
        Dim result As New List(Of MaterialProperties)
        For Each composite In Items
            If composite.GeometricType <> MaterialTypeType.Composite Then Continue For
            For ply = 1 To composite.NumberOfPlies
                If composite.PlyMaterial(ply) Is material Then
                    result.Add(composite)
                    Exit For
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Materials that no component uses, directly or as a ply of a composite a component uses.
    ''' </summary>
    Public Function UnusedMaterials(ByVal components As ComponentCollection) As List(Of MaterialProperties)
        Dim used As New ObjectDictionary(Of MaterialProperties, Integer)
        For Each c In components.Items()
            Dim mat As MaterialProperties = c.Material
            If mat Is Nothing Then Continue For
            used(mat) = 0
            For ply = 1 To mat.NumberOfPlies
                If mat.PlyMaterial(ply) IsNot Nothing Then used(mat.PlyMaterial(ply)) = 0
            Next
        Next
        Dim result As New List(Of MaterialProperties)
        For Each mat In Items
            If Not used.ContainsKey(mat) Then result.Add(mat)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Copies every material, with the same names and order. materialCopies maps each original
    ''' to its copy, so components copied afterwards with the same map point at the copies.
    ''' </summary>
    Public Function DeepCopy(ByVal materialCopies As ObjectDictionary(Of MaterialProperties, MaterialProperties)) As MaterialCollection
        Dim copy As New MaterialCollection
        For Each mat In Items
            mat.DeepCopy(materialCopies)
            copy.Items.Add(materialCopies(mat))
        Next
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        copy.UnusedNodeExpanded = UnusedNodeExpanded
        Return copy
    End Function

    Public Function DeepCopy() As MaterialCollection
        Return DeepCopy(New ObjectDictionary(Of MaterialProperties, MaterialProperties))
    End Function

    ''' <summary>
    ''' Adds copies of all incoming materials under free names. materialCopies receives the map
    ''' from each incoming material to its copy here.
    ''' </summary>
    Public Sub MergeFrom(ByVal incoming As MaterialCollection, ByVal materialCopies As ObjectDictionary(Of MaterialProperties, MaterialProperties))
        For Each mat In incoming.Items
            AddDuplicate(mat, materialCopies)
        Next
    End Sub

    ''' <summary>
    ''' Reads every "mat" child of the current node, then links composite plies by name. An old
    ''' spring with both stiffness and damping is kept as a spring, and a damper material is added
    ''' for it: the two go into springsNeedingConverting and dampersForSprings at the same index.
    ''' A spring preload gives an entry under the material's name in springPretensions.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator, ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType,
                            ByVal springsNeedingConverting As List(Of MaterialProperties), ByVal dampersForSprings As List(Of MaterialProperties),
                            ByVal fileFormatVersion As Integer, ByVal springPretensions As Dictionary(Of String, ValueWithUnit), ByVal isSolution As Boolean)
        Dim plyNames As New List(Of KeyValuePair(Of MaterialProperties, Dictionary(Of Integer, String)))
        If xpiter.Current.MoveToChild("mat", "") Then
            Do
                Dim mat As MaterialProperties = Add(xpiter.Current.GetAttribute("name", ""))
                Dim springPreload As ValueWithUnit = Nothing
                Dim dampingCoeff As ValueWithUnit = Nothing
                Dim plyMaterialNames As New Dictionary(Of Integer, String)
                mat.ReadLimlFile(xpiter, analysisType, fileFormatVersion, springPreload, dampingCoeff, plyMaterialNames)
                If plyMaterialNames.Count > 0 Then plyNames.Add(New KeyValuePair(Of MaterialProperties, Dictionary(Of Integer, String))(mat, plyMaterialNames))
                If springPreload IsNot Nothing Then springPretensions(mat.Name) = springPreload
                If dampingCoeff IsNot Nothing Then
                    Dim damper As MaterialProperties = Add(mat.Name & " damper")
                    damper.MechanicalType = MaterialTypeType.Damper
                    damper(MaterialProp.DampingCoefficient) = dampingCoeff
                    springsNeedingConverting.Add(mat)
                    dampersForSprings.Add(damper)
                End If
            Loop While xpiter.Current.MoveToNext("mat", "")
            xpiter.Current.MoveToParent()
        End If
        ' Plies may name materials that come later in the file, so they are linked at the end.
        For Each entry In plyNames
            For Each ply In entry.Value
                If ply.Value <> "" Then entry.Key.PlyMaterial(ply.Key) = GetByName(ply.Value)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes the materials in list order.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef writer As System.Xml.XmlWriter, ByVal analysisType As AnalysisTypeType, ByVal model As ModelData)
        For Each mat In Items
            mat.WriteLimlFile(writer, analysisType)
        Next
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        For Each mat In Items
            mat.UpdateUnitSystem(system)
        Next
    End Sub

    ''' <summary>
    ''' How far drawn elements stand out from their nodes because of their materials: half the
    ''' thickness of shells and the largest radius of beam sections, over the materials the
    ''' components use.
    ''' </summary>
    Public Function PaddingDist(ByVal model As ModelData) As Double
        Dim padding As Double = 0
        For Each c In model.Components.Items()
            Dim mat As MaterialProperties = c.Material
            If mat Is Nothing Then Continue For
            Select Case mat.GeometricType
                Case MaterialTypeType.Plate, MaterialTypeType.Composite
                    padding = Math.Max(padding, Math.Abs(mat.CalcProp(MaterialProp.Thickness)) / 2)
                Case MaterialTypeType.NoGeometricType
                Case Else
                    Dim section As New BeamSection(mat)
                    If section.IsValid Then padding = Math.Max(padding, section.MaximumRadius())
            End Select
        Next
        Return padding
    End Function

    ''' <summary>
    ''' inverted False: the Materials branch, one node holding every material (ply materials also
    ''' under their composites). inverted True: the materials are shown under the components, so
    ''' only an "Unused materials" node is returned, and only when there are unused materials.
    ''' </summary>
    Public Function ManagerNodes(ByVal theProject As ProjectClass, ByVal model As ModelData, ByVal inverted As Boolean) As List(Of TreeNode)
        Dim result As New List(Of TreeNode)
        Dim lookup As New MaterialToElement(model)
        If inverted Then
            Dim unused = UnusedMaterials(model.Components)
            If unused.Count > 0 Then
                Dim node As New ManagerCustomTreeNode("Unused materials", New MaterialCollectionOperations(theProject, model, Me, True), 1)
                unused.Sort()
                For Each mat In unused
                    node.Nodes.Add(mat.ManagerTreeNodeInverted(model, Me, lookup, True))
                Next
                If UnusedNodeExpanded Then node.Expand()
                result.Add(node)
            End If
        Else
            Dim node As New ManagerCustomTreeNode("Materials", New MaterialCollectionOperations(theProject, model, Me, False), 1)
            For Each mat In AllSorted()
                node.Nodes.Add(mat.ManagerTreeNode(model, Me, lookup))
            Next
            If ManagerNodeExpanded Then node.Expand()
            result.Add(node)
        End If
        ViewChanges.Manager = False
        Return result
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean, ByVal onlyUnused As Boolean)
        If onlyUnused Then
            UnusedNodeExpanded = isExpanded
        Else
            ManagerNodeExpanded = isExpanded
        End If
    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean
        If ViewChanges.Manager Then Return True
        For Each mat In Items
            If mat.DoesItNeedToRefreshManager() Then Return True
        Next
        Return False
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean
        If ViewChanges.LightGraphics Or ViewChanges.HeavyGraphics Then Return True
        For Each mat In Items
            If mat.DoesItNeedToRenderGraphics() Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Clears the graphics flags once the model has been redrawn.
    ''' </summary>
    Public Sub RenderGraphics()
        ViewChanges.LightGraphics = False
        ViewChanges.HeavyGraphics = False
        For Each mat In Items
            mat.RenderGraphics()
        Next
    End Sub
End Class
