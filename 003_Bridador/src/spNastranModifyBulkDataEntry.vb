' Records one change to a Nastran bulk data entry as an entry name plus an action; Omit is the
' only action. Both are stored in the "entryname" and "action" attributes of a
' "nastranmodifybulkdataentry" element. They are chosen in FrmModifyBulkDataEntry, and the manager
' tree shows them as the display name followed by "<omit NAME>".
Imports System.Xml.XPath
Imports System.Xml
Imports System.Windows.Forms
Friend Class spNastranModifyBulkDataEntry
  Inherits SelectionPropertyBase0


#Region "Members"
  Private _EntryName As String
  ''' <summary>
  ''' The field starts at Omit, the only member, so it holds a valid action even when the attribute
  ''' is missing or has another value.
  ''' </summary>
  Private _Action As ModifyBulkDataEntryAction = ModifyBulkDataEntryAction.Omit
#End Region

#Region "Class Methods"
  Public Sub New(xpiter As XPathNodeIterator, configurations As IConfigurationCollection)
    MyBase.New(configurations)
    Dim actionAttribute As String = xpiter.Current.GetAttribute("action", "")
    If actionAttribute = "omit" Then
      _Action = ModifyBulkDataEntryAction.Omit
    End If
    ' GetAttribute returns an empty string for a missing attribute, so the name is empty rather
    ' than Nothing.
    _EntryName = xpiter.Current.GetAttribute("entryname", "")
  End Sub
  Public Sub New(configurations As IConfigurationCollection)
    MyBase.New(configurations)
  End Sub
  Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
    ' The copy gets Nothing for configurations and takes over only the action and the entry name.
    Dim spNew As New spNastranModifyBulkDataEntry(Nothing)
    spNew._Action = _Action
    spNew._EntryName = _EntryName
    Return spNew
  End Function
#End Region

#Region "Properties"
  Public Property EntryName As String
    Get
      Return _EntryName
    End Get
    Set(ByVal value As String)
      _EntryName = value
      ' Raises ViewChanges.Manager, which ManagerTreeNode clears once it has built the node.
      ViewChanges.Manager = True
    End Set
  End Property
  Public ReadOnly Property Action As ModifyBulkDataEntryAction
    Get
      Return _Action
    End Get
  End Property
  Public Overrides ReadOnly Property DefaultName As String
    Get
      Return DefaultNameShared
    End Get
  End Property
  Public Shared ReadOnly Property DefaultNameShared As String
    Get
      Return "modify bulk data entry"
    End Get
  End Property
  Public Shared ReadOnly Property TypeName() As String
    Get
      Return "nastranmodifybulkdataentry"
    End Get
  End Property
#End Region

#Region "Interfaces"
  Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
    Dim form As New FrmModifyBulkDataEntry()
    form.Text = CommonUtilities.Capitalize(DefaultNameShared)
    ' The form opens on the current name and action. On OK, the name comes from the list's
    ' selected item and the action from the radio button. Cancelling leaves both unchanged.
    form.PopulateList(True, _EntryName)
    form.RdoOmit.Checked = _Action = ModifyBulkDataEntryAction.Omit
    If CommonCode.UIState.ShowForm(form, True) = DialogResult.OK Then
      _EntryName = FrmModifyBulkDataEntry.SelectedEntryName(form.lstEntryNames)
      SetValuesFromForm(form)
      ViewChanges.Manager = True
      Return True
    End If
    Return False
  End Function
  Public Overrides Function IsUnique() As Boolean
    Return False
  End Function
  Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
    Dim actionText As String
    ' With Omit as the only member, this case always sets actionText. Any new action needs a case
    ' here and in WriteLimlFile.
    Select Case _Action
      Case ModifyBulkDataEntryAction.Omit
        actionText = "omit " & _EntryName
    End Select
    Dim thisNode As New ManagerCustomTreeNode(DisplayName & " <" & actionText & ">", New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model))
    SelectionPropertyHelper.ShowSuppressState(thisNode, SuppressedSomehow(container))
    ViewChanges.Manager = False
    Return thisNode
  End Function
  Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
    Writer.WriteStartElement(TypeName)
    Select Case _Action
      Case ModifyBulkDataEntryAction.Omit
        Writer.WriteAttributeString("action", "omit")
    End Select
    ' The entry name is always written, even when empty. Both attributes come before
    ' WriteLimlFileCommon because XmlWriter takes no attributes after content.
    Writer.WriteAttributeString("entryname", _EntryName)
    MyBase.WriteLimlFileCommon(Writer)
    Writer.WriteEndElement()
  End Sub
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
  Public Sub SetValuesFromForm(editorForm As FrmModifyBulkDataEntry)
    ' An unchecked radio button keeps the current action.
    If editorForm.RdoOmit.Checked Then
      _Action = ModifyBulkDataEntryAction.Omit
    End If
  End Sub
  Public Enum ModifyBulkDataEntryAction
    Omit = 0
  End Enum
#End Region

End Class
