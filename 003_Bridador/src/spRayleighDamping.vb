' Represents Rayleigh damping, C = αM + βK, as a selection property holding two scalar
' coefficients: α as an angular-velocity quantity and β as a time quantity. The coefficients reach
' the solver by one of two routes that exclude each other. With no named selection they apply to
' the whole model, either as a modal damping ratio or by scaling the whole mass and stiffness
' matrices into the damping matrix. With a selection, ApplyMatrices builds and scales matrices for
' the selected elements only. EditUI sets ViewChanges.Manager after an accepted edit, and
' ManagerTreeNode clears it once the tree node is rebuilt.
Imports System.Xml
Imports SlimDX.Direct3D9

Friend Class spRayleighDamping
  Inherits SelectionPropertyBaseWithNamedSelection

  ''' <summary>
  ''' Coefficient of the mass matrix, stored as an angular-velocity quantity so that αM comes out in
  ''' mass per time.
  ''' </summary>
  Private Alpha As LoadScalar
  ''' <summary>
  ''' Coefficient of the stiffness matrix, stored as a time quantity so that βK has the same units
  ''' as αM.
  ''' </summary>
  Private Beta As LoadScalar
  ''' <summary>
  ''' ANDed into the incoming flag in EditUI and ManagerTreeNode, so the coefficients are never
  ''' edited or checked as time-dependent.
  ''' </summary>
  Private Const CanAllowTimeDependence As Boolean = False
  Private Const AllowPositionDependence As Boolean = False

  Public Sub New(ByVal configurations As IConfigurationCollection)
    MyBase.New(configurations)
  End Sub

  ''' <summary>
  ''' Restores the property from a LIML element, reading only its selection attribute, which matches
  ''' the one attribute WriteLimlFile writes directly.
  ''' </summary>
  Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection,
                 ByVal configurations As IConfigurationCollection)
    MyBase.New(configurations)
    Dim sSelection As String
    sSelection = xpiter.Current.GetAttribute("selection", "")
    NamedSelection = namedSelections.GetByName(sSelection)
  End Sub

  Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
    ' The copy is built with no configurations, and only the two coefficients are duplicated here.
    Dim spCopy As New spRayleighDamping(Nothing)
    spCopy.Alpha = Alpha.DeepCopy
    spCopy.Beta = Beta.DeepCopy
    Return spCopy
  End Function

  Public Overrides ReadOnly Property DefaultName As String
    Get
      Return DefaultNameShared
    End Get
  End Property

  Public Shared ReadOnly Property DefaultNameShared As String
    Get
      Return "Rayleigh damping"
    End Get
  End Property

  Public Shared ReadOnly Property TypeName As String
    Get
      Return "rayleighdamping"
    End Get
  End Property

  ''' <summary>
  ''' Returns False and leaves the property unchanged if the dialog is cancelled; only on OK are the
  ''' selection and both coefficients replaced.
  ''' </summary>
  Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
                                   ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType,
                                   ByVal ic As Boolean) As Boolean
    allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
    Dim ui As New frmSelectionPropertyEditor
    ui.Text = DefaultName
    ' The modal flag is passed as False here, so among the choices offered only the CCX solver
    ' narrows them to whole model.
    namedSelections.PopulateComboBox(ui.cboNS, NamedSelection, AllowedSelectionTypes(False, solver), DefaultName, True, False)
    ui.lblComment.Text = "C=αM+βK"
    ui.lblComment.Visible = True
    Dim controls As New List(Of ILoadComponentEditor)
    ' Order matters: α's controls are added first and β's second, which is why LoadControls(0) and
    ' LoadControls(1) are read back as α and β below.
    controls.AddRange(Alpha.UiEditControls(allowTimeDependence, "α", False))
    controls.AddRange(Beta.UiEditControls(allowTimeDependence, "β", False))
    ui.SetLoadComponents(controls, allowTimeDependence, Nothing)
    If CommonCode.UIState.ShowForm(ui, True, Nothing) <> DialogResult.OK Then Return False
    ' Flags the manager tree for rebuilding; ManagerTreeNode resets the flag to False when it
    ' builds the node.
    ViewChanges.Manager = True
    SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, ui.cboNS)
    ' These quantity types must match the ones in ComponentsByName so that both coefficients are
    ' handled in the same units everywhere.
    Alpha = New LoadScalar(QuantityType.AngularVelocity, ui.LoadControls(0), Nothing)
    Beta = New LoadScalar(QuantityType.Time, ui.LoadControls(1), Nothing)
    Return True
  End Function


  Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
    Const allowPositionDependence As Boolean = False
    Dim node As New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(
                                          container, Me, allowTimeDependence, namedSelections, model),
                                          70, "")
    SelectionPropertyHelper.ShowSuppressState(node, SuppressedSomehow(container))
    If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
      node.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
    End If
    ' The selection and component checks are skipped while the property is suppressed, so a
    ' suppressed damping reports no errors.
    If Not SuppressedSomehow(container) Then
      SelectionPropertyHelper.ErrorCheck(model, node, AllowedSelectionTypes(model.ModalResponse, model.Solver), NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
      SelectionPropertyHelper.ComponentErrorCheck(node, allowTimeDependence And CanAllowTimeDependence, allowPositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, Alpha, Beta)
    End If
    If ManagerNodeExpanded Then node.Expand()
    ViewChanges.Manager = False
    Return node
  End Function

  ''' <summary>
  ''' Whole model only for a modal response or the CCX solver; otherwise an element selection is
  ''' also allowed. For example, the internal solver with modalResponse False gives Elements Or
  ''' WholeModel.
  ''' </summary>
  Public Shared Function AllowedSelectionTypes(Optional ByVal modalResponse As Boolean = False,
                                               Optional ByVal solver As SolverType = SolverType.Internal) As SelectionType
    If modalResponse Or solver = SolverType.CCX Then Return SelectionType.WholeModel
    Return SelectionType.Elements Or SelectionType.WholeModel
  End Function

  Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
    Writer.WriteStartElement(TypeName)            'start
    Writer.WriteAttributeString("selection", "", NsName)
    WriteLimlFileCommon(Writer)
    Writer.WriteEndElement()          'end
  End Sub

  ''' <summary>
  ''' Damping is valid only in dynamic-response analyses: 2D, 3D and axisymmetric for the internal
  ''' solver, those plus nonlinear 3D for CCX, only nonlinear 3D for Radioss, and none for any other
  ''' solver.
  ''' </summary>
  Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
    Select Case solver
      Case SolverType.Internal
        Return analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi
      Case SolverType.CCX
        Return analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D
      Case SolverType.Radioss
        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
      Case Else
        Return False
    End Select
  End Function

  ' Returns the modal damping ratio for a single mode.
  Public Function ModalDampingRatio(ByVal angularFrequency As Double) As Double
    ' Computes ζ = (α/ω + βω)/2. For example, α = 0.2, β = 0.001 and ω = 100 give (0.002 + 0.1)/2
    ' = 0.051. A single ratio exists only for the whole model, so any selection throws. An ω of
    ' zero is not guarded against.
    If Not ApplyToWholeModel Then Throw New SolverException("Rayleigh damping is not applied to the whole model.")
    Return .5! * (Alpha.NativeValueTimeless / angularFrequency + Beta.NativeValueTimeless * angularFrequency)
  End Function

  ''' <summary>
  ''' True exactly when no named selection is set. This picks between ApplyMatrixWholeModel and
  ''' ApplyMatrices, and each of them returns early in the other's case.
  ''' </summary>
  Public ReadOnly Property ApplyToWholeModel As Boolean
    Get
      Return (NamedSelection Is Nothing)
    End Get
  End Property

  Public Sub ApplyMatrixWholeModel(ByVal stiffness As LoadableKuEqualsF, ByVal mass As LoadableKuEqualsF, ByVal damping As LoadableKuEqualsF)
    If Not ApplyToWholeModel Then Return
    ' Both terms go into the same damping matrix, using the fully assembled mass and stiffness
    ' matrices scaled by α and β.
    damping.AddMatrix(mass, Alpha.NativeValueTimeless)
    damping.AddMatrix(stiffness, Beta.NativeValueTimeless)
  End Sub

  Public Overrides Sub ApplyMatrices(ByVal model As ModelData, stiffnessMatrix As ILoadable, massMatrix As ILoadable, dampingMatrix As ILoadable, poses As List(Of ElementPose))
    ' Per-element route: it runs only when there is a selection and a damping matrix to fill.
    If NamedSelection Is Nothing OrElse dampingMatrix Is Nothing Then Return
    For Each id In model.NamedSelections.ElementsInSelection(model, False, NamedSelection)
      ' Each selected element's stiffness and mass matrices are rebuilt with that element's pose,
      ' scaled by β and α, and assembled into the damping system. The mass part also goes through
      ' ApplyStiffnessMatrix because it is being placed into dampingMatrix.
      Dim k As ElementMatrix = ElementMatrices.ElementStiffness(model.Element(id), model.AnalysisType, Nothing, poses(id), model.IncompatibleModeHex8)
      k.InternalMatrix.MultiplyByScalar(Beta.NativeValueTimeless) ' Add the stiffness component of the Rayleigh damping.
      dampingMatrix.ApplyStiffnessMatrix(k)
      Dim m As ElementMatrix = ElementMatrices.ElementMass(model.AnalysisType, model.Element(id), id, poses(id))
      m.InternalMatrix.MultiplyByScalar(Alpha.NativeValueTimeless)  ' Add the mass component of the Rayleigh damping.
      dampingMatrix.ApplyStiffnessMatrix(m)
    Next
  End Sub

  Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    ' Rebuilt through the LoadScalar constructor so that the stored numbers are converted to
    ' newSystem when convertValues is set.
    Alpha = New LoadScalar(Alpha, newSystem, convertValues)
    Beta = New LoadScalar(Beta, newSystem, convertValues)
    ViewChanges.Manager = True
  End Sub

  Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
    Alpha.UpdateUnitSystem(system)
    Beta.UpdateUnitSystem(system)
  End Sub

  Public ReadOnly Property AlphaNative As Double
    Get
      Return Alpha.NativeValueTimeless
    End Get
  End Property

  Public ReadOnly Property BetaNative As Double
    Get
      Return Beta.NativeValueTimeless
    End Get
  End Property

  Protected Overrides Sub InstantiateValues()
    ' Gives both coefficients default LoadScalar values.
    Alpha = New LoadScalar
    Beta = New LoadScalar
  End Sub

  Public Overrides Function ComponentsByName() As LoadComponentsByName
    Dim components As New LoadComponentsByName
    ' Exposes the coefficients under the names alpha and beta, with the same quantity types that
    ' EditUI uses.
    components.AddScalar(Alpha, QuantityType.AngularVelocity, "alpha")
    components.AddScalar(Beta, QuantityType.Time, "beta")
    Return components
  End Function

End Class
