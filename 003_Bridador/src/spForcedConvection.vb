''' <summary>
''' Models forced convection between a set of element faces and a fluid network made of line
''' elements, with one scalar heat transfer coefficient. An instance can come from a single named
''' selection, which is routed to the faces or the network by its type. It can also come from a face
''' selection plus a coefficient, or from XML attributes that name the two selections. EditUI lets
''' the user choose both selections and edit the coefficient. MatchNodes pairs each face with the
''' nearest network node, and RotatableVertexBuffer draws those pairs as line segments. Every member
''' that uses the two selection fields checks them for Nothing first, because either may be absent.
''' </summary>
Friend Class spForcedConvection
    Inherits SelectionPropertyBase0
    Private _FacesNamedSelection As INamedSelection
    Private _NetworkNamedSelection As INamedSelection
    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False

    ''' <summary>
    ''' Assigned a new LoadScalar on construction with a value, on dialog OK and on ChangeUnits.
    ''' UpdateUnitSystem is the only member that changes the existing object in place.
    ''' </summary>
    Private HeatTransferCoefficient As LoadScalar

    ''' <summary>
    ''' A selection that is neither faces nor elements, or Nothing, leaves both selection fields
    ''' Nothing. DeepCopyDerivedOnce relies on this by passing Nothing.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        If namedSelection IsNot Nothing Then
            If namedSelection.MatchesType(SelectionType.Faces) Then
                _FacesNamedSelection = namedSelection
            ElseIf namedSelection.MatchesType(SelectionType.Elements) Then
                _NetworkNamedSelection = namedSelection
            End If
        End If
    End Sub

    Public Sub New(ByVal facesSelection As FaceSelection, coefficientValue As Double, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        _FacesNamedSelection = facesSelection
        HeatTransferCoefficient = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, coefficientValue)
    End Sub

    ''' <summary>
    ''' XPathNavigator.GetAttribute returns an empty string when an attribute is missing.
    ''' WriteLimlFile writes an empty name for an absent selection, so GetByName can receive an
    ''' empty string on a round trip. This constructor does not read the coefficient.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim nsName As String
        nsName = xpiter.Current.GetAttribute("selectionfaces", "")
        _FacesNamedSelection = namedSelections.GetByName(nsName)
        nsName = xpiter.Current.GetAttribute("selectionnetwork", "")
        _NetworkNamedSelection = namedSelections.GetByName(nsName)
    End Sub

    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType,
                                     analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Dim dlg = New FrmForcedConvection()
        dlg.Text = DefaultName

        Dim comboBoxSelectFaces As Boolean = False, comboBoxSelectNetwork As Boolean = False

        ' Only the combo box whose selection type matches the collection's current type gets the
        ' auto-select flag.
        If namedSelections.CurrentType = SelectionType.Faces Then
            comboBoxSelectFaces = True
        ElseIf namedSelections.CurrentType = SelectionType.Elements Then
            comboBoxSelectNetwork = True
        End If
        Call namedSelections.PopulateComboBox(dlg.cboNsMaster, _FacesNamedSelection, SelectionType.Faces, DefaultName, comboBoxSelectFaces, False)
        Call namedSelections.PopulateComboBox(dlg.cboNsSlave, _NetworkNamedSelection, SelectionType.Elements, DefaultName, comboBoxSelectNetwork, False)

        Dim newLoadComponents As New List(Of ILoadComponentEditor)
        newLoadComponents.Add(HeatTransferCoefficient.Component.UiEditControlSimple("Heat transfer coefficient", False))
        ' The coefficient editor is cast to Control so it can be placed 4 pixels below the
        ' picture, aligned with the left edge of pnlTied.
        CType(newLoadComponents(0), Control).Location = New Point(dlg.pnlTied.Left, dlg.picPicture.Bottom + 4)
        dlg.SetLoadComponents(newLoadComponents)

        ' On Cancel, the selections and the coefficient keep their old values. On OK, the Manager
        ' flag asks for the tree to be rebuilt, and ManagerTreeNode clears it again.
        If UIState.ShowForm(dlg, True, Nothing) = DialogResult.OK Then
            ViewChanges.Manager = True
            Call SelectionPropertyHelper.ChangeNamedSelections(_FacesNamedSelection, _NetworkNamedSelection, namedSelections, dlg.cboNsMaster, dlg.cboNsSlave)
            ' Rebuilt from the single load control added above, index 0.
            HeatTransferCoefficient = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, dlg.LoadControls(0), Nothing)
            EditUI = True
        Else
            EditUI = False
        End If
    End Function

    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' The copy starts with no selections. Each selection is copied only if it exists. The
        ' coefficient is deep-copied without a Nothing check, so it must exist.
        Dim res = New spForcedConvection(Nothing, Nothing) With {.ViewChanges = ViewChanges}
        If _FacesNamedSelection IsNot Nothing Then
            res._FacesNamedSelection = _FacesNamedSelection.CopyOfMe
        End If
        If _NetworkNamedSelection IsNot Nothing Then
            res._NetworkNamedSelection = _NetworkNamedSelection.CopyOfMe
        End If
        res.HeatTransferCoefficient = HeatTransferCoefficient.DeepCopy
        DeepCopyDerivedOnce = res
    End Function

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)

        ' NsNameFaces and NsNameNetwork return an empty string for an absent selection, so both
        ' attributes are always written.
        Writer.WriteAttributeString("selectionfaces", "", NsNameFaces)
        Writer.WriteAttributeString("selectionnetwork", "", NsNameNetwork)
        WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()
    End Sub

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean,
                                              ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim result As New ManagerCustomTreeNode(DisplayName & HeatTransferCoefficient.SummaryForManager, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 76, "")
        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))
        If _FacesNamedSelection IsNot Nothing Then
            result.Nodes.Add(_FacesNamedSelection.ManagerTreeNode(model, namedSelections, "Faces"))
        End If
        If _NetworkNamedSelection IsNot Nothing Then
            result.Nodes.Add(_NetworkNamedSelection.ManagerTreeNode(model, namedSelections, "Fluid network"))
        End If
        ' A suppressed property gets no error checks. The faces check is passed True, while the
        ' network check is passed the result of ValidityAnalysisType for the model's analysis type
        ' and solver.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, result, SelectionType.Faces, _FacesNamedSelection, True, Nothing)
            SelectionPropertyHelper.ErrorCheck(model, result, SelectionType.Elements, _NetworkNamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            Call ErrorCheck(model, result)
        End If
        If ManagerNodeExpanded Then
            result.Expand()
        End If
        ' Clears the flag that EditUI sets on OK, now that the node has been rebuilt.
        ViewChanges.Manager = False
        Return result
    End Function

    ''' <summary>
    ''' The loops do not stop at the first failure, but each check reports at most one fatal error.
    ''' For example, three faces with two on fluid-network elements still give one message.
    ''' </summary>
    Private Sub ErrorCheck(model As ModelData, result As ManagerCustomTreeNode)

        If _FacesNamedSelection IsNot Nothing AndAlso _FacesNamedSelection.MatchesType(SelectionType.Faces) Then
            Dim failed As Boolean = False
            For Each face As AFace In _FacesNamedSelection
                If model.Element(face.ElemID).IsFluidNetwork Then
                    failed = True
                End If
            Next
            If failed Then
                result.ReportError("At least one of the faces is on a fluid network element.", ErrorSeverity.Fatal)
            End If
        End If

        If _NetworkNamedSelection IsNot Nothing AndAlso _NetworkNamedSelection.MatchesType(SelectionType.Elements) Then
            Dim failed As Boolean = False
            For Each elem As Integer In _NetworkNamedSelection
                ' Any element shape other than LINE3 fails this check, because MatchNodes only
                ' gathers nodes from LINE3 elements.
                If model.Element(elem).Shape <> ShapeType.LINE3 Then
                    failed = True
                End If
            Next
            If failed Then
                result.ReportError("An element for the fluid network is not the line3 element shape.", ErrorSeverity.Fatal)
            End If
        End If
    End Sub

    Public ReadOnly Property NsNameFaces() As String
        Get
            If _FacesNamedSelection Is Nothing Then
                NsNameFaces = ""
            Else
                NsNameFaces = _FacesNamedSelection.Name
            End If

        End Get
    End Property

    Public ReadOnly Property NsNameNetwork() As String
        Get
            If _NetworkNamedSelection Is Nothing Then
                NsNameNetwork = ""
            Else
                NsNameNetwork = _NetworkNamedSelection.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' Compares by reference, not by name. If both fields hold the deleted object, both are
    ''' cleared.
    ''' </summary>
    Public Overrides Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        If _FacesNamedSelection Is deletedNamedSelection Then
            _FacesNamedSelection = Nothing
        End If
        If _NetworkNamedSelection Is deletedNamedSelection Then
            _NetworkNamedSelection = Nothing
        End If
    End Sub

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "forced convection"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName As String
        Get
            Return "forcedconvection"
        End Get
    End Property

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return (SelectionType.Faces Or SelectionType.Elements)
    End Function

    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        ' Both sides of And are evaluated. The result is True only for the CCX solver with a
        ' steady or transient 3D thermal analysis.
        Return solver = SolverType.CCX And (analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D)
    End Function

    ''' <summary>
    ''' Removes only the selections marked IsDirect from the collection. The fields themselves are
    ''' not cleared here.
    ''' </summary>
    Public Overrides Sub BeingDeleted(namedSelections As NamedSelectionCollection)
        If _FacesNamedSelection IsNot Nothing Then
            If _FacesNamedSelection.IsDirect Then namedSelections.Delete(_FacesNamedSelection)
        End If
        If _NetworkNamedSelection IsNot Nothing Then
            If _NetworkNamedSelection.IsDirect Then namedSelections.Delete(_NetworkNamedSelection)
        End If
    End Sub

    ''' <summary>
    ''' Unlike BeingDeleted, this also sets the field to Nothing, so later calls see no selection.
    ''' </summary>
    Public Overrides Sub NodesOrElementsWereDeleted(namedSelections As NamedSelectionCollection)
        If _FacesNamedSelection IsNot Nothing Then
            If _FacesNamedSelection.ToBeDeleted Then
                namedSelections.Delete(_FacesNamedSelection)
                _FacesNamedSelection = Nothing
            End If
        End If
        If _NetworkNamedSelection IsNot Nothing Then
            If _NetworkNamedSelection.ToBeDeleted Then
                namedSelections.Delete(_NetworkNamedSelection)
                _NetworkNamedSelection = Nothing
            End If
        End If
    End Sub

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        HeatTransferCoefficient = New LoadScalar(HeatTransferCoefficient, newSystem, convertValues)
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        HeatTransferCoefficient.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Adds two vertices for each matched face whose node and element are both visible: the face
    ''' centre, then the node. LineList then draws each pair as one segment. Matching uses
    ''' undeformed geometry, while the drawn positions use display coordinates.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean) As IList(Of VertexBufferWrapper)
        Dim convection As Dictionary(Of AFace, Integer) = MatchNodes(model, model.DisplayCache.Poses)
        Dim tmplist As New List(Of SlimDXCommon.VertexPositionColor2)

        For Each face As AFace In convection.Keys
            Dim node As Integer = convection(face)
            Dim elem = model.Element(face.ElemID)
            If model.NodeVisible(node) AndAlso elem.Visible Then
                Dim vpc As New SlimDXCommon.VertexPositionColor2
                vpc.Color = &HFFFF8800
                Dim pose As ElementPose = model.DisplayCache.Pose(face.ElemID)
                vpc.Position = elem.FaceCenterApproxForDisplay(face.FaceID, pose).ToVector3
                tmplist.Add(vpc)
                vpc.Position = model.NodeCoordinatesDisplay(node).ToVector3
                tmplist.Add(vpc)
            End If
        Next

        Return New VertexBufferWrapper() {New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, tmplist.ToArray, False)}
    End Function

    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        NamedSelections = New List(Of INamedSelection)
        If _FacesNamedSelection IsNot Nothing Then
            Call NamedSelections.Add(_FacesNamedSelection)
        End If
        If _NetworkNamedSelection IsNot Nothing Then
            Call NamedSelections.Add(_NetworkNamedSelection)
        End If
    End Function

    Protected Overrides Sub InstantiateValues()
        HeatTransferCoefficient = New LoadScalar()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        ComponentsByName = New LoadComponentsByName
        Call ComponentsByName.AddScalar(HeatTransferCoefficient, QuantityType.HeatFluxPerUnitTemperature, "coefficient")
    End Function

    ''' <summary> Maps faces gathered with a network to nodes in the network </summary>
    Public Function MatchNodes(model As ModelData, poses As List(Of ElementPose)) As Dictionary(Of AFace, Integer)
        ' Finds the nearest node by brute force, comparing every face against every gathered node,
        ' with squared distances so no square root is needed.
        MatchNodes = New Dictionary(Of AFace, Integer)
        ' If either selection is missing, the result is an empty dictionary and nothing is drawn.
        If _FacesNamedSelection IsNot Nothing AndAlso _NetworkNamedSelection IsNot Nothing Then
            ' Gather nodes in the network
            Dim networkNodes As New Dictionary(Of Integer, VectorDouble)
            For Each elem In _NetworkNamedSelection.ElementsOrdered
                Dim ele = model.Element(elem)
                If ele.Shape = ShapeType.LINE3 Then
                    ' Assigning through Item overwrites earlier entries, so a node shared by
                    ' neighbouring elements is stored once. For example, elements with nodes
                    ' (a,b,c) and (c,d,e) store a, c and e.
                    networkNodes.Item(ele(1)) = ele.GetCoordinatesNonDeformed(1, Nothing)
                    networkNodes.Item(ele(3)) = ele.GetCoordinatesNonDeformed(3, Nothing)
                End If
            Next

            ' match gathered faces
            For Each face In _FacesNamedSelection.FacesOrdered
                ' The poses list is indexed by element ID, so it must hold an entry at every
                ' face's element ID.
                Dim pose As ElementPose = poses(face.ElemID)
                Dim faceCenter As VectorDouble = model.Element(face.ElemID).FaceCenterApproxNonDeformed(face.FaceID, pose)

                Dim closestSquaredDist As Double = Double.MaxValue
                Dim closestNode As Integer = 0
                For Each node In networkNodes.Keys
                    Dim dist As Double = faceCenter.Minus(networkNodes(node)).MagnitudeSquared
                    ' The strict less-than means that, for equal distances, the first node found
                    ' is kept.
                    If dist < closestSquaredDist Then
                        closestNode = node
                        closestSquaredDist = dist
                    End If
                Next
                ' closestNode stays 0 when no network nodes were gathered, so such faces are left
                ' out rather than mapped to node 0.
                If closestNode > 0 Then
                    MatchNodes.Item(face) = closestNode
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns the stored LoadScalar itself, so the caller can change it.
    ''' </summary>
    Public Function HeatTransferCoeffLoad() As LoadScalar
        Return HeatTransferCoefficient
    End Function

End Class
