' Keeps one block of free text for an external solver: read from an XML node's value, changed in a
' text editor dialog and written back as the text of an element named by TypeName2. Subclasses
' supply only identity: tag, default name, editor label, icon and a bare instance for copying, and
' DeepCopyDerivedOnce then copies the text onto it. Units, named selections and load components do
' not apply, so those overrides do nothing or return empty results.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath

Friend MustInherit Class SelectionPropertyExternalSolverText : Inherits SelectionPropertyBase0

    Protected _Content As String

    Public MustOverride Function DeepCopyDerived() As SelectionPropertyExternalSolverText

    Protected MustOverride ReadOnly Property EditLabelText As String

    Protected MustOverride Function IconIndex() As Integer

    Public MustOverride ReadOnly Property TypeName2 As String

    Public ReadOnly Property Content As String
        Get
            Return _Content
        End Get
    End Property

    Public Sub New(xpiter As XPathNodeIterator, configurations As IConfigurationCollection)
        MyBase.new(configurations)
        ' Takes the whole text value of the current node, matching what WriteLimlFile writes as
        ' element text.
        _Content = xpiter.Current.Value
    End Sub

    ''' <summary>
    ''' Content stays Nothing until edited.
    ''' </summary>
    Public Sub New(configurations As IConfigurationCollection)
        MyBase.new(configurations)
    End Sub

    ''' <summary>
    ''' Sealed so the text is copied for every subclass, whose DeepCopyDerived builds only an empty
    ''' instance.
    ''' </summary>
    Public NotOverridable Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim newObject = DeepCopyDerived()
        newObject._Content = _Content
        Return newObject
    End Function

    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean

        Dim frm As New frmTextEditor
        frm.SetupForm(DefaultName, EditLabelText, _Content, FieldGuide, True)
        If UIState.ShowForm(frm, True, Nothing) = DialogResult.OK Then
            ' The typed text passes through XmlSafeText before it is stored; on any result other
            ' than OK the content is left as it was and False tells the caller nothing changed.
            _Content = CommonUtilities.XmlSafeText(frm.txtText.Text)
            Return True
        End If
        Return False
    End Function

    Protected Overridable ReadOnly Property FieldGuide As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As Windows.Forms.TreeNode
        ' The node shows DisplayName with the subclass icon and carries an operations object
        ' bundling the container, this property, the named selections and the model.
        Dim propnode As New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), IconIndex, "")
        ' The suppress state is taken from SuppressedSomehow against the container.
        SelectionPropertyHelper.ShowSuppressState(propnode, SuppressedSomehow(container))
        ViewChanges.Manager = False 'Repainting the entire tree is slow
        Return propnode
    End Function

    Public Overrides Sub WriteLimlFile(Writer As XmlWriter)
        Writer.WriteStartElement(TypeName2)
        WriteLimlFileCommon(Writer)
        ' Content is written as element text after the common part, so the XPath constructor reads
        ' it back from the node's Value.
        Writer.WriteString(_Content)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' No value here carries a unit, so unit changes leave it untouched.
    ''' </summary>
    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
    End Sub

    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
    End Sub

    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function

    Protected Overrides Sub InstantiateValues()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName
    End Function

End Class
