' Represents a model-wide thermal stress setting that holds one reference temperature and has no
' named selection. ApplyLoads and ApplyLoadsAtTime pass that temperature to the equations as a
' ThermalStrainRefTemperature load on node 1, either timeless or evaluated at a given time.
' Editing, tree-node validation and XML output all work on this single scalar. IsUnique and the
' empty NamedSelections list mark it as a single global entry, and spTemperature calls the shared
' ValidityAnalysisType to decide whether to warn about a missing thermal stress property.
Imports XPath = System.Xml.XPath

Class spThermalStress
    Inherits SelectionPropertyBase0

    ''' <summary>
    ''' The reference temperature; nothing is tied to a selection or a position.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Const CanAllowTimeDependence As Boolean = False
    Const AllowPositionDependence As Boolean = False

    Sub New(configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    ''' <summary>
    ''' Reads no attributes itself; the element only selects this constructor.
    ''' </summary>
    Sub New(xpiter As XPath.XPathNodeIterator, configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    ''' <summary>
    ''' Node id 1 is passed in both load paths, because the reference temperature is a single
    ''' model-wide value.
    ''' </summary>
    Overrides Sub ApplyLoads(model As ModelData, equations As ILoadable, nodalTemperatures As Double(), displacements As IGlobalVector, poses As List(Of ElementPose))
        equations.ApplyLoad(1, PointLoad.PointLoadType.ThermalStrainRefTemperature, ScalarValue.NativeValueTimeless)
    End Sub

    Overrides Sub ApplyLoadsAtTime(model As ModelData, equations As ILoadable, time As Double, nodalTemperatures As Double(), displacements As IGlobalVector, poses As List(Of ElementPose))
        equations.ApplyLoad(1, PointLoad.PointLoadType.ThermalStrainRefTemperature, ScalarValue.NativeValueAtTime(time))
    End Sub

    ''' <summary>
    ''' The copy receives only the reference temperature scalar, made through DeepCopy.
    ''' </summary>
    Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Return New spThermalStress(Nothing) With {.ScalarValue = ScalarValue.DeepCopy}
    End Function


    Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "thermal stress"
        End Get
    End Property

#Region "Tree"
    Shared ReadOnly Property TypeName As String
        Get
            Return "thermalstress"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' PositionOK is False, so allowTimeDependence always ends up False and only a constant
    ''' reference temperature can be entered. The selection combo and its label are hidden.
    ''' </summary>
    Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Const PositionOK As Boolean = False
        allowTimeDependence = allowTimeDependence And PositionOK

        Dim f As New frmSelectionPropertyEditor()
        f.Text = DefaultName
        f.Label4.Visible = False
        f.cboNS.Visible = False
        f.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, "Reference temperature", False), allowTimeDependence, Nothing)

        ' On OK the reference temperature is rebuilt from the first load control, and True is
        ' returned.
        If UIState.ShowForm(f, True, Nothing) = DialogResult.OK Then
            ViewChanges.Manager = True
            ScalarValue = New LoadScalar(QuantityType.Temperature, f.LoadControls(0), Nothing)
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Validation uses SelectionType.None with no selection, so only the analysis type and the
    ''' value itself are checked.
    ''' </summary>
    Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As System.Windows.Forms.TreeNode
        Const PositionOK As Boolean = False
        Dim tn As New ManagerCustomTreeNode(Me.DisplayName & ScalarValue.SummaryForManager, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 62, "")
        SelectionPropertyHelper.ShowSuppressState(tn, Me.SuppressedSomehow(container))


        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, tn, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(tn, allowTimeDependence And PositionOK, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, ScalarValue, Nothing)

            ' With the Internal solver in 3D, the first piezoelectric element found raises a fatal
            ' error and stops the scan.
            If model.Is3D AndAlso model.Solver = SolverType.Internal Then
                For ielem As Integer = 1 To model.NumElements
                    If model.Element(ielem).IsPiezoElectric Then
                        tn.ReportError("Thermal stress cannot be used with piezoelectric material.", ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next
            End If
            ' With code_aster in 3D, the first TRI6 or QUAD8 element raises a single warning.
            If model.Is3D AndAlso model.Solver = SolverType.CodeAster Then
                For ielem As Integer = 1 To model.NumElements
                    If model.Mesh.Element(ielem).Shape = ShapeType.TRI6 OrElse model.Mesh.Element(ielem).Shape = ShapeType.QUAD8 Then
                        tn.ReportError("Thermal loads on curved quadratic shells are incorrect with code_aster.", ErrorSeverity.Warning)
                        Exit For
                    End If
                Next
            End If
        End If
        ' Clearing ViewChanges.Manager marks the tree node as rebuilt.
        ViewChanges.Manager = False
        Return tn
    End Function

    ''' <summary>
    ''' The element carries no selection attribute, because the property applies to the whole model.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Returns True, marking this property as one that exists at most once per model.
    ''' </summary>
    Overrides Function IsUnique() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Every accepted pair is a mechanical analysis type; no thermal type appears for any solver,
    ''' and unknown solvers are invalid.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.Eigen3D
            Case SolverType.CCX
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the scalar in the new unit system, converting its value when convertValues is True.
    ''' </summary>
    Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Returns the stored scalar itself rather than a native value.
    ''' </summary>
    Function ReferenceTemperature() As LoadScalar
        Return ScalarValue
    End Function

    ''' <summary>
    ''' Returns an empty list, since this property has no named selection.
    ''' </summary>
    Overrides Function NamedSelections() As System.Collections.Generic.List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function

    ''' <summary>
    ''' Creates an empty reference temperature scalar.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar()
    End Sub

    ''' <summary>
    ''' Exposes the single scalar under the name "referencetemperature" as a temperature quantity.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim lc As New LoadComponentsByName()
        lc.AddScalar(ScalarValue, QuantityType.Temperature, "referencetemperature")
        Return lc
    End Function

End Class
