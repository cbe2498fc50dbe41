''' <summary>
''' Keeps one CAD geometry's source file path and its meshing parameters, and connects them to the
''' manager tree, the mesher, undo and the XML project file. Refinement changes and accepted dialog
''' edits set a Manager flag. DoesItNeedToRefreshManager reports that flag until ManagerTreeNode
''' rebuilds the node and clears it. Both public constructors chain to the private one, which stores
''' the id. The XML constructor resolves a relative file path that WriteLimlFile produces, so the
''' two form a round trip.
''' </summary>
Friend Class CadGeometryClass
    Public Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure

    ''' <summary>
    ''' Refresh flag for the manager tree. Refinement changes and accepted dialog edits set it, and
    ''' only ManagerTreeNode clears it.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    Private AbsolutePathFileName As String
    Private Parameters As New MesherParameters
    Private GeomId As Integer
    Private ManagerNodeExpanded As Boolean

#Region "Constructor"
    Public Sub New(ByVal geomId As Integer, ByVal cadFileName As String, ByVal referencePath As String)
        Me.New(geomId)

        Me.AbsolutePathFileName = cadFileName

        Parameters.ElementsPerCurve = 1.0
        Parameters.ElementsPerEdge = 2.0
        Parameters.Grading = 0.3

        Parameters.QuadDominated = True
        Parameters.secondOrder = True

        ' These are defaults for a newly added file. The extension test ignores case, so
        ' "Part.IGS" gets a surface-only mesh with VolumeMesh False, and any other extension gets
        ' a volume mesh.
        If AbsolutePathFileName.ToLower.EndsWith(".iges") Or AbsolutePathFileName.ToLower.EndsWith(".igs") Then
            Parameters.VolumeMesh = False
        Else
            Parameters.VolumeMesh = True
        End If

        ManagerNodeExpanded = True
    End Sub

    Public Sub New(ByVal geomId As Integer, ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal referencePath As String)
        Me.New(geomId)

        ' The stored filename attribute is resolved against referencePath. This is the inverse of
        ' the RelativizePath call in WriteLimlFile.
        Me.AbsolutePathFileName = System.IO.Path.Combine(referencePath, xpiter.Current.GetAttribute("filename", ""))
        Parameters.ReadLimlFile(xpiter)

        ManagerNodeExpanded = True
    End Sub

    Private Sub New(ByVal geomId As Integer)
        Me.GeomId = geomId
        ManagerNodeExpanded = True
    End Sub
#End Region

#Region "Copy"
    Public Function DeepCopy(Optional ByVal newGeomId As Integer = -1) As CadGeometryClass
        Dim newObj As CadGeometryClass

        ' A value of -1 keeps this object's id, and any other value gives the copy a new id.
        ' Parameters are deep-copied so that later edits to one object's settings do not reach the
        ' other.
        If newGeomId = -1 Then
            newObj = New CadGeometryClass(GeomId)
        Else
            newObj = New CadGeometryClass(newGeomId)
        End If

        newObj.AbsolutePathFileName = Me.AbsolutePathFileName

        newObj.Parameters = Me.Parameters.DeepCopy

        newObj.ManagerNodeExpanded = Me.ManagerNodeExpanded

        newObj.ViewChanges = Me.ViewChanges
        Return newObj
    End Function
#End Region

#Region "Manager tree"
    Public Function ManagerTreeNode(ByVal geometries As GeometryCollection) As TreeNode
        Dim Out As New ManagerCustomTreeNode(System.IO.Path.GetFileName(AbsolutePathFileName), New CadGeometryOperations(Me, geometries, GeomId))
        Out.Nodes.AddRange(Parameters.ManagerTreeNodes(Nothing).ToArray)
        If ManagerNodeExpanded Then Out.Expand()
        ' Only this object's flag is cleared here; Parameters reports its own state through
        ' DoesItNeedToRefreshManager.
        ViewChanges.Manager = False
        Return Out
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager Or Parameters.DoesItNeedToRefreshManager()
    End Function

    Public Sub DeleteRefinement(ByVal refinement As RefinementSphere)
        ViewChanges.Manager = True
        Parameters.DeleteRefinement(refinement)
    End Sub

    Public Sub AddRefinement(ByVal refinement As RefinementSphere)
        ViewChanges.Manager = True
        Parameters.AddRefinement(refinement)
    End Sub


#End Region

    Public Sub Mesh_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Model As ModelData = Nothing
        Dim success As Boolean = AutoMesh.MeshFileWithNetgen(Model, AbsolutePathFileName, Nothing, True, Parameters)

        ' The undo snapshot is taken only after meshing succeeds and before ImportCad changes the
        ' model, so undo returns to the state before the import. A failed mesh changes nothing and
        ' only shows the message.
        If success Then
            CommonCode.Project.SaveForUndo()

            CommonCode.Project.MDLModel.ImportCad(Model, GeomId)

            frmModel.Fit_Click(Nothing, Nothing)
        Else
            MsgBox("Meshing failed" & vbCrLf & vbCrLf & "Try different meshing options or modify the geometry to remove fine detail, intersecting surfaces, non-manifold geometry, etc.")
        End If
    End Sub

    Public Sub EditUI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlog As New frmCADmesher
        dlog.FileName = AbsolutePathFileName
        dlog.SetValues(AbsolutePathFileName, Parameters)

        ' Cancelling leaves Parameters untouched. On OK, the undo snapshot is taken before the
        ' parameters are replaced, and the flag makes the tree pick up the new values.
        If CommonCode.UIState.ShowForm(dlog, True) = DialogResult.OK Then
            CommonCode.Project.SaveForUndo()

            Parameters = dlog.GetValues

            ViewChanges.Manager = True
            CommonCode.WindowView.RefreshAll()
        End If
    End Sub

    Public Sub WriteLimlFile(ByRef writer As System.Xml.XmlWriter, ByVal geomId As Integer, ByVal referenceDirectory As String)
        writer.WriteStartElement("geometry")
        ' The id written comes from the caller rather than GeomId, so geometries can be renumbered
        ' when saving.
        writer.WriteAttributeString("id", "", geomId)
        writer.WriteAttributeString("filename", "", RelativizePath(AbsolutePathFileName, referenceDirectory))

        Parameters.WriteLimlFile(writer)

        writer.WriteEndElement()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ' This is remembered so that a node rebuilt by ManagerTreeNode reopens expanded or
        ' collapsed as the user left it.
        Me.ManagerNodeExpanded = isExpanded
    End Sub

#Region "Units"
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Parameters.ChangeUnits(newSystem, convertValues)
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Parameters.UpdateUnitSystem(system)
    End Sub
#End Region
End Class
