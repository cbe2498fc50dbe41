''' <summary>
''' Defines a nodal internal heat-generation load whose values are powers per unit volume, valid
''' only for steady or transient 3D thermal analyses with the Mecsol or Calculix solver. It reads
''' from an XPath iterator and writes back under the same element name, and it builds a manager tree
''' node that is error-checked only while not suppressed. Both load paths share ApplyToNodes, which
''' turns the nodal values into consistent element body loads and adds them to each element's nodes
''' as heat-flux point loads.
''' </summary>
Friend Class spNodeHeatGeneration
    Inherits SelectionPropertyNodeValuesBase

    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator,
   ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, namedSelections, configurations)
    End Sub

    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' The copy starts with no configurations; DeepCopyHelper then copies this instance's state
        ' into it.
        Dim spc2 = New spNodeHeatGeneration(Nothing)
        DeepCopyHelper(spc2)
        Return spc2
    End Function


    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        WriteLimlFileCommon(Writer)
        WriteNodeValueList(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection,
        ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
        model As ModelData) As System.Windows.Forms.TreeNode
        ' The label shows the number of listed nodes, for example "node internal heat generation
        ' <12 nodes>".
        Dim tn = New ManagerCustomTreeNode(DisplayName + " <" + CStr(Count()) + " nodes>", New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), "")
        SelectionPropertyHelper.ShowSuppressState(tn, SuppressedSomehow(container))
        ' Suppressed loads skip both the solver/analysis check and the node-range check.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, tn, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            ErrorCheck(tn, model.NumNodes)
        End If
        ViewChanges.Manager = False
        Return tn
    End Function

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "node internal heat generation"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName As String
        Get
            Return "nodeheatgeneration"
        End Get
    End Property

    Public Overrides ReadOnly Property NodeTagName As String
        Get
            Return TypeName
        End Get
    End Property

    Public Overrides ReadOnly Property Quantity As QuantityType
        Get
            Return QuantityType.PowerPerUnitVolume
        End Get
    End Property

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes
    End Function

    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Mecsol, SolverType.Calculix
                Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Sub ApplyLoads(ByVal model As ModelData,
                                    ByVal equations As ILoadable, ByVal nodalTemperatures() As Double,
                                    ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ApplyToNodes(model, AddressOf equations.ApplyLoad, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable,
        ByVal time As Double, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' The time argument is not used, so transient steps apply the same values as the steady
        ' case.
        ApplyToNodes(model, AddressOf equations.ApplyLoad, poses)
    End Sub

    Private Sub ApplyToNodes(ByVal model As ModelData, ByVal applyLoad As DelegateApplyLoad, ByVal poses As List(Of ElementPose))
        ' Used as a set, so an element touching several listed nodes is integrated once.
        Dim elemset = New Dictionary(Of Integer, Integer)
        For Each nd In NodeListExisting(model.NumNodes)
            For Each ie In model.Mesh.ElementsConnectedToNode(nd)
                elemset(ie) = 0
            Next
        Next

        Dim elemps = New Dictionary(Of Integer, Double())
        For Each ie In elemset.Keys
            Dim elem = model.Element(ie)
            ' The arrays run from 1 to Etype to match the element's node indexing, and slot 0
            ' stays unused. Every node of an affected element gets a value, including nodes that
            ' are not in the list.
            Dim ps = New Double(elem.Etype) {}
            For i = 1 To elem.Etype
                ps(i) = NativeValue(elem(i))
            Next
            elemps(ie) = ps
        Next

        For Each ie In elemps.Keys
            Dim elem = model.Element(ie)
            ' Poses is indexed by element number, so it needs an entry for every element reached
            ' here. Each element adds its own share at a shared node, so a node on three affected
            ' elements receives three contributions.
            Dim fs = ElementMatrices.Get1DofBodyLoad(elem, Nothing, elemps(ie), poses(ie))
            For i = 1 To elem.Etype
                applyLoad(elem(i), PointLoad.PointLoadType.HeatFlux, fs(i))
            Next
        Next
    End Sub
End Class
