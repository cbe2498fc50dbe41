' Marks a model as using stress stiffening; it carries no values and no named selection, so
' copying, editing and unit changes do nothing. ManagerTreeNode shows the node, runs the validity
' check only when the node is not suppressed, and takes that check from ValidityAnalysisType,
' which accepts only Eigen3D analyses. WriteLimlFile writes an element containing only the
' suppressed states. LoadErrorCheck is a shared helper that reads model.StressStiffening to warn
' on other tree nodes when an Eigen3D analysis lacks stress stiffening.
#Region " Imports "

Imports System.Xml
Imports System.Xml.XPath

#End Region

Friend Class spStressStiffening
    Inherits SelectionPropertyBase0

#Region " Constructors "
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
#End Region

#Region " Named Selection Movement With Changing Model Shape "

    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' With no fields to copy, a new instance with Nothing configurations is the whole copy.
        Return New spStressStiffening(Nothing)
    End Function

#End Region ' Named Selection Movement With Changing Model Shape

#Region " Properties "

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "stress stiffening"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "stressstiffening"
        End Get
    End Property

#End Region ' Properties

#Region " User Interface "

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        ' set view changes true if you want to automatically update the pic
        ' but really it won't be needed here
        Return True
    End Function

#End Region ' User Interface

#Region " Exists Many Times "

    Public Overrides Function IsUnique() As Boolean
        ' Returns True, unlike the keyword and named-selection properties, which return False.
        Return True
    End Function

#End Region ' Exists Many Times

#Region " Manager Tree View "

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode
        Dim newNode As New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), "")
        SelectionPropertyHelper.ShowSuppressState(newNode, SuppressedSomehow(container))
        ' The error check is skipped for a suppressed node.
        If Not SuppressedSomehow(container) Then
            ' Passes SelectionType.None and Nothing because this property has no selection to
            ' check.
            SelectionPropertyHelper.ErrorCheck(model, newNode, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType, model.Solver))
        End If
        ViewChanges.Manager = False
        Return newNode
    End Function

#End Region ' Manager Tree View

#Region " Writing Liml File "

    Public Overrides Sub WriteLimlFile(ByVal writer As XmlWriter)
        writer.WriteStartElement(TypeName)
        ' The element's only content is what SuppressedStates writes.
        SuppressedStates.WriteLimlFile(writer)
        writer.WriteEndElement()
    End Sub

#End Region

#Region " Solver And Validity Control "
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' The solver argument is ignored; only the analysis type decides, so Eigen3D gives True
        ' and every other type False.
        Return analysisType = AnalysisTypeType.Eigen3D
    End Function
#End Region

    Public Shadows Sub StoreExpandedState(ByVal isExpanded As Boolean)
    End Sub

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
    End Sub

    Public Shared Sub LoadErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData)
        ' Non-short-circuit And evaluates both sides; for example, Eigen3D with StressStiffening
        ' False reports the load as ignored, while any other analysis type reports nothing.
        If model.AnalysisType = AnalysisTypeType.Eigen3D And Not model.StressStiffening Then
            outlineNode.ReportError("Load will be ignored unless stress stiffening is also applied", ErrorType.Ignored)
        End If
    End Sub
    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        ' Returns a new empty list each call.
        Return New List(Of INamedSelection)
    End Function

    Protected Overrides Sub InstantiateValues()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName()
    End Function
End Class
