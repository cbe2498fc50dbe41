''' <summary>
''' Abstract selection property whose whole value is one text string. The text is read from the
''' current XPath node when loading, edited in a modal text-editor form, and saved as a CDATA
''' section inside an element named by the subclass's TypeName2. Copying is split in two:
''' DeepCopyDerivedOnce gets a fresh subclass instance from DeepCopyDerived and then copies the text
''' itself. The unit hooks do nothing, and the selection and component queries return empty
''' collections.
''' </summary>
Friend MustInherit Class SelectionPropertyCCXText
    Inherits SelectionPropertyBase0

    Protected _Content As String

    Public ReadOnly Property Content As String
        Get
            Return _Content
        End Get
    End Property

    Public Sub New(
                xpiter As System.Xml.XPath.XPathNodeIterator,
                configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' Reads Current without moving the iterator, so the caller must already have positioned it
        ' on the node whose text value becomes the content.
        _Content = xpiter.Current.Value
    End Sub

    ''' <summary>
    ''' The content stays Nothing until an edit or a copy sets it.
    ''' </summary>
    Public Sub New(configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    Public NotOverridable Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' The subclass only creates the instance; the base copies _Content afterwards, and
        ' NotOverridable keeps that order fixed for every subclass.
        Dim newone As SelectionPropertyCCXText = DeepCopyDerived()
        newone._Content = _Content
        Return newone
    End Function
    Public MustOverride Function DeepCopyDerived() As SelectionPropertyCCXText

    Protected MustOverride ReadOnly Property EditLabelText As String

    Public MustOverride ReadOnly Property TypeName2 As String

    Public Overrides Function EditUI(
                    allowTimeDependence As Boolean,
                    namedSelections As NamedSelectionCollection,
                    maxNodeId As Integer,
                    solver As SolverType,
                    analysisType As AnalysisTypeType,
                    ic As Boolean) As Boolean
        Dim f As New frmTextEditor
        f.SetupForm(DefaultName, EditLabelText, _Content)
        ' The content changes only when the form returns OK; any other result leaves it as it was
        ' and returns False.
        If CommonCode.UIState.ShowForm(f, True, Nothing) = DialogResult.OK Then
            _Content = f.txtText.Text
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function IsUnique() As Boolean
        Return True
    End Function

    Public Overrides Function ManagerTreeNode(
                    container As SelectionPropertyCollection,
                    allowTimeDependence As Boolean,
                    namedSelections As NamedSelectionCollection,
                    model As ModelData) As System.Windows.Forms.TreeNode
        Dim node As New ManagerCustomTreeNode(
                DisplayName,
                New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model),
                30, "")
        SelectionPropertyHelper.ShowSuppressState(node, SuppressedSomehow(container))
        ViewChanges.Manager = False
        Return node
    End Function

    Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName2)
        WriteLimlFileCommon(Writer)
        ' The text is written after the common part and before the element is closed, so it ends
        ' up as the element's last child.
        Writer.WriteCData(_Content)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
    End Sub

    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
    End Sub

    ''' <summary>
    ''' A new empty list each time, so text properties never report named selections.
    ''' </summary>
    Public Overrides Function NamedSelections() As System.Collections.Generic.List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function

    Protected Overrides Sub InstantiateValues()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName
    End Function

End Class
