' Holds one keyword string as a selection property with no named selection behind it. The XPath
' constructor reads the keyword from a "keyword" attribute, EditUI changes it through a dialog,
' ManagerTreeNode labels the tree node with it, and WriteLimlFile writes it back under the same
' attribute name, so a written element can be read again by the first constructor. Changing the
' keyword through the property or the dialog sets ViewChanges.Manager to True, and building the
' tree node clears it again.
Imports System.Xml
Imports System.Xml.XPath

Friend Class spCCXDontGenerateKeyword
    Inherits SelectionPropertyBase0

    Private _Keyword As String

#Region "Constructors"
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' GetAttribute returns an empty string when the attribute is absent, so a missing keyword
        ' becomes "" rather than Nothing.
        _Keyword = xpiter.Current.GetAttribute("keyword", "")
    End Sub

    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
#End Region
#Region "Cloning"
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' The copy gets Nothing for configurations; only the keyword string is carried over.
        Return New spCCXDontGenerateKeyword(Nothing) With {
            ._Keyword = Me._Keyword
        }
    End Function
#End Region
#Region "Properties"
    Public Property Keyword() As String
        Get
            Return _Keyword
        End Get
        Set(ByVal Value As String)
            _Keyword = Value
            ' Setting the flag marks the manager tree as out of date; ManagerTreeNode resets it to
            ' False after building the node.
            ViewChanges.Manager = True
        End Set
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "don't generate keyword"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "ccxdontgenerate"
        End Get
    End Property
#End Region
#Region "UI"
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        Dim f As New frmDontGenerateKeyword()
        f.PopulateList(True)

        ' An empty keyword leaves the dialog's own initial selection in place.
        If _Keyword <> "" Then
            f.SelectedKeyword = _Keyword
        End If

        ' Only OK stores the choice and returns True; any other result leaves _Keyword unchanged
        ' and returns False.
        If CommonCode.UIState.ShowForm(f, True, New System.Nullable(Of System.Drawing.Point)) = DialogResult.OK Then
            _Keyword = f.SelectedKeyword
            ViewChanges.Manager = True
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#Region "Exists Many Times"
    Public Overrides Function IsUnique() As Boolean
        ' Returns False, so several instances with different keywords are allowed, unlike
        ' spStressStiffening.
        Return False
    End Function
#End Region
#Region "Manager Tree View"
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        ' The label prefixes the keyword with an asterisk: a keyword of "STEP" shows as "don't
        ' generate *STEP".
        Dim newNode As New ManagerCustomTreeNode("don't generate *" & _Keyword, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), "don't generate keyword")
        SelectionPropertyHelper.ShowSuppressState(newNode, SuppressedSomehow(container))
        ViewChanges.Manager = False
        Return newNode
    End Function
#End Region

    Public Shadows Sub StoreExpandedState(ByVal isExpanded As Boolean)
    End Sub

    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Writer.WriteStartElement(Me.TypeName)
        ' The suppressed attribute is written only when the property itself is suppressed;
        ' otherwise it is left out entirely.
        If Me.SuppressedSelf() Then
            Writer.WriteAttributeString("suppressed", CommonUtilities.BoolToWord(True))
        End If
        ' The attribute name must match the one read by the XPath constructor, or the keyword is
        ' lost on reload.
        Writer.WriteAttributeString("keyword", _Keyword)
        Writer.WriteEndElement()
    End Sub
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
    End Sub
    Public Overrides Function NamedSelections() As System.Collections.Generic.List(Of INamedSelection)
        ' A fresh empty list each call, since this property refers to no named selection.
        Return New List(Of INamedSelection)
    End Function

    Protected Overrides Sub InstantiateValues()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName()
    End Function
End Class
