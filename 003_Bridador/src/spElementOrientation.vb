' Holds an element orientation for a named selection of elements, stored as a U axis vector, a V
' axis vector and an angle about U, each a load component that may vary with position. The XML
' constructor and EditUI fill these values, and WriteLimlFile writes them back. The Way property
' works out the orientation mode from which of those components are set. That mode then drives the
' checks in ManagerTreeNode and the per-element evaluation in GetOrientation. Every change that
' can move element poses ends with InvalidatePoses, so meshes are rebuilt from the new
' orientation.
Imports System.Xml
Imports System.Xml.XPath

Class spElementOrientation
    Inherits SelectionPropertyBaseWithNamedSelection

    Private UAxis As LoadVector

    ''' <summary>
    ''' VAxis and AngleU together make up the V definition: in Way, a non-default value in any V
    ''' component or in the angle counts as V being set.
    ''' </summary>
    Private VAxis As LoadVector
    Private AngleU As LoadScalar 'Angle of V about U in radians  'N.B. will always have component name "angleu"

    ''' <summary>
    ''' EditUI ANDs the caller's time-dependence flag with this constant, so the edit form never
    ''' offers time dependence.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = True

#Region "Initialisation/Construction"

    ''' <summary>
    ''' Builds a bare instance holding only the configurations and the named selection; model and
    ''' dummy are not read. DeepCopyDerived calls it with Nothing and 0, then fills in copied
    ''' components.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection, model As ModelData, dummy As Integer)
        MyBase.New(configurations)

        Me.NamedSelection = namedSelection
    End Sub

    'Construction from limlReader
    Public Sub New(xpiter As XPathNodeIterator, namedSelections As NamedSelectionCollection,
                   configurations As IConfigurationCollection)
        ' Reads the selection name from the "selection" attribute, then reads the optional "u" and
        ' "v" child elements as dimensionless vectors whose missing values default to 0.
        MyBase.New(configurations)
        Dim nsname As String

        'Get named selection
        nsname = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsname)

        'Get U Axis vector
        If xpiter.Current.MoveToChild("u", "") Then
            UAxis = New LoadVector(QuantityType.Dimensionless, xpiter, 0, 0, 0)
            ' Moving back to the parent is needed so the lookup for "v" starts from the
            ' orientation element and not from inside "u".
            xpiter.Current.MoveToParent()
        End If

        'Get V Axis vector
        If xpiter.Current.MoveToChild("v", "") Then
            VAxis = New LoadVector(QuantityType.Dimensionless, xpiter, 0, 0, 0)
            xpiter.Current.MoveToParent()
        End If

        ' Marks the tree node for refresh; ManagerTreeNode clears this flag once it has rebuilt
        ' the node.
        ViewChanges.Manager = True
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' The three components are deep-copied, so editing the copy leaves this instance
        ' unchanged; ViewChanges is assigned as it stands.
        Return New spElementOrientation(Nothing, Nothing, Nothing, 0) With {.ViewChanges = ViewChanges, .UAxis = UAxis.DeepCopy, .VAxis = VAxis.DeepCopy, .AngleU = AngleU.DeepCopy}
    End Function

#End Region

#Region "Manager"

    ''' <summary>
    ''' Mode trace: U set with V and angle default gives VectorU; U and V both set gives VectorUV;
    ''' only V or only the angle set gives VectorV. With nothing set the mode also falls back to
    ''' VectorV. Example: U=(0,0,1) and everything else default gives VectorU.
    ''' </summary>
    Private ReadOnly Property Way As OrientationType
        Get
            'Check which way the user want to define the orientation of the element
            Way = OrientationType.VectorV

            If Not UAxis(AxisType.X).IsDefault Or Not UAxis(AxisType.Y).IsDefault Or Not UAxis(AxisType.Z).IsDefault Then
                Way = OrientationType.VectorU
            End If

            If Not VAxis(AxisType.X).IsDefault Or Not VAxis(AxisType.Y).IsDefault Or Not VAxis(AxisType.Z).IsDefault Or Not AngleU.Component.IsDefault Then
                If Way = OrientationType.VectorU Then
                    Way = OrientationType.VectorUV
                Else
                    Way = OrientationType.VectorV
                End If
            End If
        End Get

    End Property

    ''' <summary>
    ''' Returns Nothing when way is absent, when its integer value is 0, or when the element accepts
    ''' it. Otherwise it returns a message naming the orientation option and the element category.
    ''' </summary>
    Public Shared Function OrientationWayCheck(model As ModelData, elemId As Integer, way As OrientationType?) As String

        'Check if the element orientation type has sense with the element shape
        If way.HasValue AndAlso CInt(way.Value) <> 0 Then

            Dim thisElement As ElementWrapper = model.Element(elemId)

            ' if (the type of the element orientation is not appropriate for the shape of this element) then
            If thisElement.ValidityOrientationWay(way.Value) = VALID.NOTALLOWED Then

                'create an error or warning message
                Dim orientationName As String = Nothing
                ' The option wording comes from the radio button captions on the form's default
                ' instance, so the message uses the same labels as the dialog. Any other mode
                ' value leaves the name Nothing, which joins into the text as empty.
                Select Case way
                    Case OrientationType.VectorU
                        orientationName = frmElementOrientation.optU.Text
                    Case OrientationType.VectorV
                        orientationName = frmElementOrientation.optV.Text
                    Case OrientationType.VectorUV
                        orientationName = frmElementOrientation.optUandV.Text
                End Select

                Dim elementType As String
                ' The tests run in order and the first match wins. An element that fits none of
                ' them is described by its shape name.
                If thisElement.IsBeam Then
                    elementType = "beam"
                ElseIf thisElement.IsShell Then
                    elementType = "shell"
                ElseIf thisElement.IsVolume Then
                    elementType = "solid"
                ElseIf thisElement.IsGap Then
                    elementType = "gap"
                ElseIf thisElement.IsSixDofSpring Then
                    elementType = "6 DOF spring"
                Else
                    elementType = ElementWrapper.ShapeName(thisElement.Shape)
                End If

                Return "The orientation type, """ & orientationName & """, can not be used with an element that it is applied to " & "(" & elementType & ")."
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the tree node with the named selection as a child. Validation runs only when the
    ''' property is not suppressed in any way, and every problem found is reported on the node as a
    ''' fatal error.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean,
                                              namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
        'create the managerTreeNode 
        Dim positionDependence As Boolean = False
        ManagerTreeNode = New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.ElementAxes, "")
        SelectionPropertyHelper.ShowSuppressState(ManagerTreeNode, SuppressedSomehow(container))

        'in this selection based load, add the named selection name 
        If Not NamedSelection Is Nothing Then
            If Not NamedSelection.Hidden Then
                ManagerTreeNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
            End If
        End If

        If Not SuppressedSomehow(container) Then
            'Check for errors for the selection
            SelectionPropertyHelper.ErrorCheck(model, ManagerTreeNode, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)

            ' positionDependence is fixed at False here, so the time-dependence flag passed on is
            ' always False.
            SelectionPropertyHelper.ComponentErrorCheck(ManagerTreeNode, allowTimeDependence And positionDependence, True, ValidityAnalysisType(model.AnalysisType, model.Solver),
                                            UAxis, VAxis, AngleU, Nothing)

            ' The display cache decides whether another orientation also covers one of these
            ' elements. That overlap is reported as fatal.
            If model.DisplayCache.ElementOrientationConflict(Me) Then
                DirectCast(ManagerTreeNode, ManagerCustomTreeNode).ReportError("An element that this " & DefaultName & " is applied to already has its orientation defined elsewhere.", ErrorSeverity.Fatal)
            End If

            ' Per-element checks run only for analysis and solver pairs that ValidityAnalysisType
            ' accepts.
            If ValidityAnalysisType(model.AnalysisType, model.Solver) Then

                'Selection in selection based load should pick elements 
                '(never can be selected a 0d) 
                For Each e In model.NamedSelections.ElementsInSelection(model, False, NamedSelection) 'Get element list

                    ' Way gives the same mode on every pass. The loop stops at the first element
                    ' that rejects it, so at most one such error is reported.
                    Dim res = OrientationWayCheck(model, e, way:=Way)
                    If Not String.IsNullOrEmpty(res) Then
                        DirectCast(ManagerTreeNode, ManagerCustomTreeNode).ReportError(res, ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next

                ' A zero-vector check applies only to the vectors that the current mode actually
                ' uses.
                If Way = OrientationType.VectorU Or Way = OrientationType.VectorUV Then
                    ' VectorNonZero fails only when no axis component might be nonzero.
                    If Not VectorNonZero(UAxis) Then
                        DirectCast(ManagerTreeNode, ManagerCustomTreeNode).ReportError("U axis vector is zero.", ErrorSeverity.Fatal)
                    End If
                End If

                If Way = OrientationType.VectorV Or Way = OrientationType.VectorUV Then
                    If Not VectorNonZero(VAxis) Then
                        DirectCast(ManagerTreeNode, ManagerCustomTreeNode).ReportError("V axis vector is zero.", ErrorSeverity.Fatal)
                    End If
                End If

                ' Only for the CCX solver: the first element in the selection with a
                ' Ramberg-Osgood plastic material adds one fatal error, then the scan stops.
                If model.Solver = SolverType.CCX Then
                    For Each thisElement In model.NamedSelections.ElementsInSelection(model, False, NamedSelection)
                        If model.Element(thisElement).MaterialNeverNone.PlasticType = MaterialTypeType.RambergOsgood Then
                            DirectCast(ManagerTreeNode, ManagerCustomTreeNode).ReportError(
                                "Element orientation with Ramberg-Osgood material type produces wrong results.",
                                ErrorSeverity.Fatal)
                            Exit For
                        End If
                    Next
                End If
            End If

        End If

        If ManagerNodeExpanded Then ManagerTreeNode.Expand()

        ' Clears the refresh flag set by the constructors and EditUI.
        ViewChanges.Manager = False
    End Function

    ''' <summary>
    ''' Checks every axis with no early exit and returns True if any component might be nonzero.
    ''' Example: (0, 0, a formula that might be nonzero) returns True.
    ''' </summary>
    Private Function VectorNonZero(ByVal vector As LoadVector) As Boolean
        VectorNonZero = False
        For Each ax In CommonCode.AllAxes
            If vector(ax).MightBeNonZero Then VectorNonZero = True
        Next
    End Function

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "element orientation" ' should be lower case to fit with "Create element orientation"
        End Get
    End Property

    ''' <summary>
    ''' Element name written by WriteLimlFile.
    ''' </summary>
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "orientation"
        End Get
    End Property

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
                                     ByVal maxNodeId As Integer, solver As SolverType,
                                     analysisType As AnalysisTypeType, ic As Boolean) As Boolean

        ' Narrows the parameter locally, so the form is built without time dependence whatever the
        ' caller passed.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence

        'First create the form 
        Dim form As New frmElementOrientation
        form.Text = DefaultName
        With form

            'Set the form using current values so we can use LoadComponentEditors
            namedSelections.PopulateComboBox(.cboNS, NamedSelection, AllowedSelectionTypes, Me.DefaultName, True, False)

            'Get position unit
            Dim positionUnit As New UnitClass(QuantityType.First)
            'Units used for components corresponding to position coordinates Px Py Pz
            For Each comp In {UAxis(AxisType.X), UAxis(AxisType.Y), UAxis(AxisType.Z), VAxis(AxisType.X), VAxis(AxisType.Y), VAxis(AxisType.Z), AngleU.Component}
                ' If several components depend on position, the last one in list order sets the
                ' unit shown. If none do, the default unit built above is kept.
                If comp.DependsOnPosition Then
                    positionUnit = DirectCast(comp, LoadComponentFormula).GetPositionUnit
                End If
            Next

            'Corresponding to selected radio button, set ui with components to be edited 
            .SetOrientationComponents(Way, UAxis(AxisType.X).UiEditControlSimple("X", True), UAxis(AxisType.Y).UiEditControlSimple("Y", True), UAxis(AxisType.Z).UiEditControlSimple("Z", True),
            VAxis(AxisType.X).UiEditControlSimple("X", True), VAxis(AxisType.Y).UiEditControlSimple("Y", True), VAxis(AxisType.Z).UiEditControlSimple("Z", True),
            AngleU.Component.UiEditControlSimple("Angle about U", True), positionUnit)

            'If its accepted, we need to store all edit control values
            If CommonCode.UIState.ShowForm(form, True, Nothing) = Windows.Forms.DialogResult.OK Then
                ViewChanges.Manager = True 'Make changes visible on manager as node expanded

                'Get new NS
                SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, .cboNS)

                ' The checked radio button decides which vectors are read back from the edit
                ' controls. The V branch also reads the angle. Vectors that are not selected are
                ' reset to zero-valued formulas.
                If .optU.Checked Or .optUandV.Checked Then
                    UAxis = New LoadVector(QuantityType.Dimensionless, {.ux, .uy, .uz}, .PositionUnitControl)
                Else
                    UAxis(AxisType.X) = New LoadComponentFormula(QuantityType.Dimensionless, 0, .PositionUnitControl.GetUnit)
                    UAxis(AxisType.Y) = New LoadComponentFormula(QuantityType.Dimensionless, 0, .PositionUnitControl.GetUnit)
                    UAxis(AxisType.Z) = New LoadComponentFormula(QuantityType.Dimensionless, 0, .PositionUnitControl.GetUnit)
                End If

                If .optV.Checked Or .optUandV.Checked Then
                    VAxis = New LoadVector(QuantityType.Dimensionless, {.vx, .vy, .vz}, .PositionUnitControl)
                    AngleU = New LoadScalar(QuantityType.Angle, .angleU, .PositionUnitControl)
                Else
                    VAxis(AxisType.X) = New LoadComponentFormula(QuantityType.Dimensionless, 0, .PositionUnitControl.GetUnit)
                    VAxis(AxisType.Y) = New LoadComponentFormula(QuantityType.Dimensionless, 0, .PositionUnitControl.GetUnit)
                    VAxis(AxisType.Z) = New LoadComponentFormula(QuantityType.Dimensionless, 0, .PositionUnitControl.GetUnit)
                    ' Resetting V also resets the angle, because Way treats a non-default angle as
                    ' a V definition.
                    AngleU.Component = New LoadComponentFormula(QuantityType.Angle, 0, .PositionUnitControl.GetUnit)
                End If

                'N.B. so view changes can be updated or reversed 
                InvalidatePoses()
                ' True tells the caller the user accepted the dialog; Cancel leaves all values as
                ' they were and returns False.
                Return True
            Else
                Return False
            End If
        End With
    End Function


    'This actually produces the limlfile, either normal or macro
    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        ' The named selection goes in an attribute. WriteLimlFileCommon writes the contents inside
        ' the element before it is closed.
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Only element selections are allowed. The checks in ManagerTreeNode walk elements by id.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return (SelectionType.Elements)
    End Function

    ''' <summary>
    ''' Example: CCX with Nonlinear3D returns True, Internal with Nonlinear3D returns False, and any
    ''' unlisted solver returns False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                Return (analysisType = AnalysisTypeType.Static3D Or
                        analysisType = AnalysisTypeType.Eigen3D Or
                        analysisType = AnalysisTypeType.DynResp3D Or
                        analysisType = AnalysisTypeType.ThermalSteady3D Or
                        analysisType = AnalysisTypeType.ThermalTransient3D Or
                        analysisType = AnalysisTypeType.DCCurrent3D Or
                        analysisType = AnalysisTypeType.Buckling3D)
            Case SolverType.CCX
                Return (analysisType = AnalysisTypeType.Static3D Or
                        analysisType = AnalysisTypeType.Eigen3D Or
                        analysisType = AnalysisTypeType.DynResp3D Or
                        analysisType = AnalysisTypeType.ThermalSteady3D Or
                        analysisType = AnalysisTypeType.ThermalTransient3D Or
                        analysisType = AnalysisTypeType.DCCurrent3D Or
                        analysisType = AnalysisTypeType.Buckling3D Or
                        analysisType = AnalysisTypeType.Nonlinear3D Or
                        analysisType = AnalysisTypeType.NonlinearDynResp3D)
            Case SolverType.Radioss
                Return (analysisType = AnalysisTypeType.NonlinearDynResp3D)
            Case SolverType.Mystran
                Return (analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.Buckling3D) Or (analysisType = AnalysisTypeType.Eigen3D)
            Case SolverType.CodeAster
                Return (analysisType = AnalysisTypeType.Nonlinear3D)
            Case Else
                Return False
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Only the angle carries a unit that depends on the system; both axis vectors are
    ''' dimensionless, so they are left as they are.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, convertValues As Boolean)
        ' need to convert angle
        AngleU = New LoadScalar(AngleU, newSystem, convertValues)
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        AngleU.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Evaluates each component at the element's undeformed node midpoint, so position-dependent
    ''' formulas can give each element its own direction. Vectors the mode does not use are left
    ''' unassigned, and the angle stays 0 unless V is used. Way is then passed on so the pose knows
    ''' which inputs apply.
    ''' </summary>
    Public Function GetOrientation(ThisElement As ElementWrapper, Pose As ElementPose) As ElementPose
        Dim X As VectorDouble = ThisElement.MidpointOfNodesNonDeformed(Pose)
        Dim AngleV As Double = 0

        Dim usv As VectorDouble
        If Way = OrientationType.VectorU Or Way = OrientationType.VectorUV Then
            usv = New VectorDouble(UAxis(AxisType.X).NativeValue(X), UAxis(AxisType.Y).NativeValue(X), UAxis(AxisType.Z).NativeValue(X))
        End If

        Dim vsv As VectorDouble
        If Way = OrientationType.VectorV Or Way = OrientationType.VectorUV Then
            vsv = New VectorDouble(VAxis(AxisType.X).NativeValue(X), VAxis(AxisType.Y).NativeValue(X), VAxis(AxisType.Z).NativeValue(X))
            AngleV = AngleU.Component.NativeValue(X)
        End If

        GetOrientation = New ElementPose()
        GetOrientation.SetOrientation(Way, usv, vsv, AngleV)
    End Function

    ''' <summary>
    ''' Clears cached mesh geometry and face spheres so that element poses are worked out again from
    ''' the current orientation.
    ''' </summary>
    Private Sub InvalidatePoses()
        'N.B. this may change elem poses 
        SlimDXCommon.InvalidateMeshGeometry()
        CommonCode.Project.ModelerModel.InvalidateFaceSpheres()
    End Sub

    Public Overrides Property SuppressedSelf(Optional ByVal allConfigurations As Boolean = False) As Boolean
        Get
            Return MyBase.SuppressedSelf(allConfigurations)
        End Get
        Set(ByVal use As Boolean)
            MyBase.SuppressedSelf(allConfigurations) = use
            ' The base state is updated before invalidating, so rebuilt poses see the new
            ' suppression.
            InvalidatePoses()
        End Set
    End Property

    Public Overrides Sub AddCurrentToSelection(ByVal namedSelections As NamedSelectionCollection)
        MyBase.AddCurrentToSelection(namedSelections)
        ' Invalidates after the base has changed the selection, since the set of oriented elements
        ' has changed.
        InvalidatePoses()
    End Sub
    Public Overrides Sub RemoveCurrentFromSelection(ByVal namedSelections As NamedSelectionCollection)
        MyBase.RemoveCurrentFromSelection(namedSelections)
        InvalidatePoses()
    End Sub
    Public Overrides Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection)
        MyBase.BeingDeleted(namedSelections)
        ' Deleting this property removes its orientation, so poses must be rebuilt.
        InvalidatePoses()
    End Sub
    Public Overrides Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection)
        MyBase.NamedSelectionWasDeleted(deletedNamedSelection)
        ' Invalidates only when the deleted selection left this property with no named selection.
        If NamedSelection Is Nothing Then
            InvalidatePoses()
        End If
    End Sub
    ''' <summary>
    ''' Creates empty components before any values are read or edited.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()

        UAxis = New LoadVector()
        VAxis = New LoadVector()
        AngleU = New LoadScalar()

    End Sub
    ''' <summary>
    ''' Registers the components under coordinate-type names (UxUyUz and VxVyVz) and the scalar name
    ''' "angleu", which is the name given to AngleU in its field comment.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        ComponentsByName = New LoadComponentsByName
        With ComponentsByName
            .AddVector(UAxis, QuantityType.Dimensionless, LoadComponentsByName.CoordinateType.UxUyUz)
            .AddVector(VAxis, QuantityType.Dimensionless, LoadComponentsByName.CoordinateType.VxVyVz)
            .AddScalar(AngleU, QuantityType.Angle, "angleu")
        End With
    End Function

End Class
