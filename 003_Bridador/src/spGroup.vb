''' <summary>
''' Acts as a grouping entry in the property tree that has no selections and no load values of its
''' own. It carries only the common base state, such as the name and suppression states. Editing
''' succeeds without showing a dialog. Unit changes do nothing, and serialization writes only the
''' common part inside a "group" element. Its tree node shows the name and suppression state, with
''' no child selections and no error checks.
''' </summary>
Friend Class spGroup
    Inherits SelectionPropertyBase0

    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    ''' <summary>
    ''' The dummy parameter only makes this signature different from the one above. The base is
    ''' given Nothing for configurations, and the suppression states are set directly.
    ''' </summary>
    Sub New(ByVal suppressStates As ConfigurationSuppressStates, dummy As Integer)
        MyBase.New(Nothing)
        SuppressedStates = suppressStates
    End Sub

    ''' <summary>
    ''' Nothing is read from the XML; this behaves the same as the configurations-only constructor.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        Me.New(configurations)
    End Sub

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "group"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName As String
        Get
            Return "group"
        End Get
    End Property

    ''' <summary>
    ''' A group reports no group name, and any value assigned is discarded.
    ''' </summary>
    Public Overrides Property GroupName As String
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' nothing to do
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' nothing to do
    End Sub

    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' On the copy, this method sets only ViewChanges.
        DeepCopyDerivedOnce = New spGroup(Nothing) With {.ViewChanges = ViewChanges}
    End Function

    ''' <summary>
    ''' No dialog is shown. Returning True reports the edit as accepted.
    ''' </summary>
    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Return True
    End Function

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As System.Windows.Forms.TreeNode
        Dim result As New ManagerCustomTreeNode(Name, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 16, "")
        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))
        If ManagerNodeExpanded Then
            result.Expand()
        End If
        ViewChanges.Manager = False
        Return result
    End Function

    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function

    ''' <summary>
    ''' A group is valid for every analysis type and solver.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return True
    End Function

    Protected Overrides Sub InstantiateValues()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName
    End Function
End Class
