''' <summary>
''' Defines a thermal contact conductance between a master face selection and a slave face
''' selection, with a per-area conductance held in a LoadScalar. It is valid only for steady or
''' transient 3D thermal analyses solved with CCX. Both selections are read from and written to the
''' LIML attributes "selectionmaster" and "selectionslave", and they are edited in the contact
''' dialog. The manager tree node checks that both selections exist, are different objects, and
''' share no faces. The deletion handlers keep both references in step with the selection
''' collection, removing selections marked IsDirect along with this property.
''' </summary>
Friend Class spThermalContactConductance
    Inherits SelectionPropertyBase0

    Private _MasterNamedSelection As INamedSelection
    Private _SlaveNamedSelection As INamedSelection
    ''' <summary>
    ''' False here means EditUI always passes False to the load editors, whatever the caller allows.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False
    Private ConductancePerArea As LoadScalar

    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim nsName As String = xpiter.Current.GetAttribute("selectionmaster", "")
        _MasterNamedSelection = namedSelections.GetByName(nsName)
        nsName = xpiter.Current.GetAttribute("selectionslave", "")
        _SlaveNamedSelection = namedSelections.GetByName(nsName)
    End Sub

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim t As New frmContact
        t.Text = DefaultName
        namedSelections.PopulateComboBox(t.cboNsMaster, _MasterNamedSelection, AllowedSelectionTypes, DefaultName, True)
        namedSelections.PopulateComboBox(t.cboNsSlave, _SlaveNamedSelection, AllowedSelectionTypes, DefaultName, False)
        ' The tied panel is hidden, and the conductance editor takes its left edge, 4 pixels below
        ' the picture.
        t.pnlTied.Visible = False
        Dim loadControls As List(Of ILoadComponentEditor) = New List(Of ILoadComponentEditor)
        loadControls.Add(CType(ConductancePerArea.Component.UiEditControlSimple("Thermal conductance per unit area", False), ILoadComponentEditor))
        loadControls(0).ControlLocation = New Point(t.pnlTied.Left, t.picPicture.Bottom + 4)
        t.SetLoadComponents(loadControls, allowTimeDependence)
        ' On OK both selections are replaced and the conductance is rebuilt from the first editor
        ' as a HeatFluxPerUnitTemperature quantity. On cancel nothing changes.
        If UIState.ShowForm(t, True, Nothing) = DialogResult.OK Then
            ViewChanges.Manager = True
            ChangeNamedSelections(_MasterNamedSelection, _SlaveNamedSelection, namedSelections, t.cboNsMaster, t.cboNsSlave)
            ConductancePerArea = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, CType(t.LoadControls(0), ILoadComponentEditor), CType(Nothing, UnitChooserControl))
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the new selections from both combo boxes. A previous selection marked IsDirect is
    ''' deleted from the collection only when neither new choice still refers to the same object. So
    ''' swapping master and slave deletes nothing, while replacing a direct master with another
    ''' selection deletes the old one.
    ''' </summary>
    Public Shared Sub ChangeNamedSelections(ByRef namedSelection1 As INamedSelection, ByRef namedSelection2 As INamedSelection, ByVal namedSelections As NamedSelectionCollection, ByVal combo1 As ComboBox, ByVal combo2 As ComboBox)
        Dim previous As INamedSelection = namedSelection1
        Dim previous2 As INamedSelection = namedSelection2
        namedSelection1 = CType(combo1.SelectedItem, NamedSelectionProvider).GetIt
        namedSelection2 = CType(combo2.SelectedItem, NamedSelectionProvider).GetIt
        If previous IsNot Nothing Then
            If previous.IsDirect And namedSelection1 IsNot previous And namedSelection2 IsNot previous Then namedSelections.Delete(previous)
        End If
        If previous2 IsNot Nothing Then
            If previous2.IsDirect And namedSelection1 IsNot previous2 And namedSelection2 IsNot previous2 Then namedSelections.Delete(previous2)
        End If
    End Sub

    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim newObject As New spThermalContactConductance(Nothing)
        ' Each selection is copied through CopyOfMe rather than shared. The configurations are
        ' Nothing in the copy.
        If _MasterNamedSelection IsNot Nothing Then newObject._MasterNamedSelection = _MasterNamedSelection.CopyOfMe
        If _SlaveNamedSelection IsNot Nothing Then newObject._SlaveNamedSelection = _SlaveNamedSelection.CopyOfMe
        newObject.ConductancePerArea = ConductancePerArea.DeepCopy
        Return newObject
    End Function

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selectionmaster", "", NsNameMaster)
        Writer.WriteAttributeString("selectionslave", "", NsNameSlave)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim result As New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.SpThermalExt, "")
        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))
        If _MasterNamedSelection IsNot Nothing Then
            result.Nodes.Add(_MasterNamedSelection.ManagerTreeNode(model, namedSelections, "Master"))
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            result.Nodes.Add(_SlaveNamedSelection.ManagerTreeNode(model, namedSelections, "Slave"))
        End If
        If Not SuppressedSomehow(container) Then
            ' The master check is always given True for validity, so an analysis-type error is
            ' reported once, through the slave check.
            SelectionPropertyHelper.ErrorCheck(result, AllowedSelectionTypes, _MasterNamedSelection, True)
            SelectionPropertyHelper.ErrorCheck(result, AllowedSelectionTypes, _SlaveNamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            ErrorCheck(model, result)
        End If
        If ManagerNodeExpanded Then result.Expand()
        ViewChanges.Manager = False
        Return result
    End Function

    Private Sub ErrorCheck(ByVal model As ModelData, ByVal result As ManagerCustomTreeNode)
        If _MasterNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection IsNot Nothing Then
            ' Identical references are fatal. Otherwise the faces are compared, with the work
            ' capped at 10000 per side, which is why the reported count reads "or more".
            If _MasterNamedSelection Is _SlaveNamedSelection Then
                result.ReportError("Master and slave face selections are the same.", ErrorType.Fatal)
            Else
                Dim duplicates As IList(Of AFace) = FindDuplicateFaces(10000)
                If duplicates.Count > 0 Then
                    result.ReportError(duplicates.Count & " or more faces are common to both master and slave.", ErrorType.Fatal)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a key set from the master faces, then collects each slave face found in it; matching
    ''' relies on AFace equality and hashing. The master loop stops after maximum + 1 distinct
    ''' faces, and the slave loop stops after examining maximum + 1 faces. For example, with 10000
    ''' the loops end at 10001. A slave face listed twice is collected twice.
    ''' </summary>
    Private Function FindDuplicateFaces(Optional ByVal maximum As Integer = Integer.MaxValue) As IList(Of AFace)
        Dim junk As New List(Of AFace)
        Dim slaveFaces As New Dictionary(Of AFace, Integer)
        For Each it As AFace In _MasterNamedSelection.FacesOrdered
            slaveFaces(it) = 0
            If slaveFaces.Count > maximum Then Exit For
        Next
        Dim junk2 As Integer = 0
        For Each it As AFace In _SlaveNamedSelection.FacesOrdered
            If slaveFaces.ContainsKey(it) Then
                junk.Add(it)
            End If
            junk2 += 1
            If junk2 > maximum Then Exit For
        Next
        Return junk
    End Function

    ''' <summary>
    ''' An unset selection is written as an empty attribute value.
    ''' </summary>
    Public ReadOnly Property NsNameMaster() As String
        Get
            If _MasterNamedSelection Is Nothing Then
                Return ""
            Else
                Return _MasterNamedSelection.Name
            End If
        End Get
    End Property

    Public ReadOnly Property NsNameSlave() As String
        Get
            If _SlaveNamedSelection Is Nothing Then
                Return ""
            Else
                Return _SlaveNamedSelection.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' Matching is by reference, and both slots are checked, so a selection used as both master and
    ''' slave clears both.
    ''' </summary>
    Public Overrides Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        If _MasterNamedSelection Is deletedNamedSelection Then
            _MasterNamedSelection = Nothing
        End If
        If _SlaveNamedSelection Is deletedNamedSelection Then
            _SlaveNamedSelection = Nothing
        End If
    End Sub

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "thermal contact conductance"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "thermalcontactconductance"
        End Get
    End Property

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' The parentheses make the CCX requirement apply to both the steady and the transient
        ' type.
        Return (analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D) And solver = SolverType.CCX
    End Function

    ''' <summary>
    ''' Only selections marked IsDirect are removed from the collection; other selections stay.
    ''' </summary>
    Public Overrides Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection)
        If _MasterNamedSelection IsNot Nothing Then
            If _MasterNamedSelection.IsDirect Then namedSelections.Delete(_MasterNamedSelection)
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            If _SlaveNamedSelection.IsDirect Then namedSelections.Delete(_SlaveNamedSelection)
        End If
    End Sub

    ''' <summary>
    ''' A selection flagged ToBeDeleted is removed from the collection, and its reference is cleared
    ''' so it is not used again.
    ''' </summary>
    Public Overrides Sub NodesOrElementsWereDeleted(ByVal namedSelections As NamedSelectionCollection)
        If _MasterNamedSelection IsNot Nothing Then
            If _MasterNamedSelection.ToBeDeleted Then
                namedSelections.Delete(_MasterNamedSelection)
                _MasterNamedSelection = Nothing
            End If
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            If _SlaveNamedSelection.ToBeDeleted Then
                namedSelections.Delete(_SlaveNamedSelection)
                _SlaveNamedSelection = Nothing
            End If
        End If
    End Sub

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ConductancePerArea = New LoadScalar(ConductancePerArea, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean)
        Dim vertexList As New List(Of SlimDXCommon.VertexPositionColor2)
        ' Drawing happens only when the property is active and both selections are set. Master
        ' faces are drawn in blue and slave faces in black, each only if that selection matches
        ' the Faces type.
        If isActive And _MasterNamedSelection IsNot Nothing And _SlaveNamedSelection IsNot Nothing Then
            If _MasterNamedSelection.MatchesType(SelectionType.Faces) Then
                CommonCode.VertexBufferCircles(Display, model, slimDXDevice, _MasterNamedSelection, Nothing, 4, Drawing.Color.Blue.ToArgb).Render(True)
            End If
            If _SlaveNamedSelection.MatchesType(SelectionType.Faces) Then
                CommonCode.VertexBufferCircles(Display, model, slimDXDevice, _SlaveNamedSelection, Nothing, 4, Drawing.Color.Black.ToArgb).Render(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The value is in native units and is always time-free, matching CanAllowTimeDependence.
    ''' </summary>
    Public ReadOnly Property ConductancePerAreaNative() As Double
        Get
            Return ConductancePerArea.NativeValueTimeless
        End Get
    End Property

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ConductancePerArea.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Returns zero, one or two selections, master first, leaving out any that are unset.
    ''' </summary>
    Public Overrides Function NamedSelections() As System.Collections.Generic.List(Of INamedSelection)
        Dim junk As New List(Of INamedSelection)
        If _MasterNamedSelection IsNot Nothing Then
            junk.Add(_MasterNamedSelection)
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            junk.Add(_SlaveNamedSelection)
        End If
        Return junk
    End Function

    Protected Overrides Sub InstantiateValues()
        ConductancePerArea = New LoadScalar
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim junk As New LoadComponentsByName
        ' The scalar is exposed under the key "conductanceperarea".
        junk.AddScalar(ConductancePerArea, QuantityType.HeatFluxPerUnitTemperature, "conductanceperarea")
        Return junk
    End Function

End Class
