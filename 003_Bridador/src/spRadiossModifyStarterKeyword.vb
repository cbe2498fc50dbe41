' Records one change to a Radioss starter keyword as a keyword plus an action; Omit is the only
' action. Both are kept in the "keyword" and "action" attributes of a
' "radiossmodifystarterkeyword" element. They are chosen in FrmModifyStarterKeyword, and the
' manager tree shows them as the display name followed by "<omit KEYWORD>".
Imports CodersLab.Windows.Controls
Imports System.Xml.XPath
Imports System.Xml
Imports System.Windows.Forms
Friend Class spRadiossModifyStarterKeyword
  Inherits SelectionPropertyBase0


#Region "Members"
  Private _Keyword As String
  ''' <summary>
  ''' Omit is the enum's only member, so this default stands whether the action attribute is absent,
  ''' is "omit" or holds anything else.
  ''' </summary>
  Private _Action As ModifyKeywordAction = ModifyKeywordAction.Omit
#End Region

#Region "Class Methods"
  Public Sub New(xpiter As XPathNodeIterator, configurations As IConfigurationCollection)
    MyBase.New(configurations)
    Dim actionAttribute As String = xpiter.Current.GetAttribute("action", "")
    If actionAttribute = "omit" Then
      _Action = ModifyKeywordAction.Omit
    End If
    ' A missing keyword attribute reads as an empty string, not Nothing.
    _Keyword = xpiter.Current.GetAttribute("keyword", "")
  End Sub
  Public Sub New(configurations As IConfigurationCollection)
    MyBase.New(configurations)
  End Sub
  Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
    ' The copy is made with Nothing for configurations, then receives the action and the keyword.
    Dim spNew As New spRadiossModifyStarterKeyword(Nothing)
    spNew._Action = _Action
    spNew._Keyword = _Keyword
    Return spNew
  End Function
#End Region

#Region "Properties"
  Public Property Keyword As String
    Get
      Return _Keyword
    End Get
    Set(ByVal value As String)
      _Keyword = value
      ' The ViewChanges.Manager flag set here is reset by ManagerTreeNode when it builds the node.
      ViewChanges.Manager = True
    End Set
  End Property
  Public ReadOnly Property Action As ModifyKeywordAction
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
      Return "modify starter keyword"
    End Get
  End Property
  Public Shared ReadOnly Property TypeName() As String
    Get
      Return "radiossmodifystarterkeyword"
    End Get
  End Property
#End Region

#Region "Interfaces"
  Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
    Dim form As New FrmModifyStarterKeyword()
    form.Text = CommonUtilities.Capitalize(DefaultNameShared)
    ' The list starts on the current keyword. After OK, the keyword is taken from the list
    ' selection and the action from the radio button. Any other dialog result changes nothing and
    ' returns False.
    form.PopulateList(True, _Keyword)
    form.RdoOmit.Checked = _Action = ModifyKeywordAction.Omit
    If CommonCode.UIState.ShowForm(form, True) = DialogResult.OK Then
      _Keyword = FrmModifyStarterKeyword.SelectedKeyword(form.LstKeywords)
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
    ' Only the Omit case exists, so actionText is always assigned. A new enum member would need a
    ' case here and in WriteLimlFile.
    Select Case _Action
      Case ModifyKeywordAction.Omit
        actionText = "omit " & _Keyword
    End Select
    Dim thisNode As New ManagerCustomTreeNode(DisplayName & " <" & actionText & ">", New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model))
    SelectionPropertyHelper.ShowSuppressState(thisNode, SuppressedSomehow(container))
    ViewChanges.Manager = False
    Return thisNode
  End Function
  Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
    Writer.WriteStartElement(TypeName)
    Select Case _Action
      Case ModifyKeywordAction.Omit
        Writer.WriteAttributeString("action", "omit")
    End Select
    ' The keyword attribute is written even when empty. Attributes go before WriteLimlFileCommon,
    ' as XmlWriter rejects attributes after content.
    Writer.WriteAttributeString("keyword", _Keyword)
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
  Public Sub SetValuesFromForm(editorForm As FrmModifyStarterKeyword)
    ' If the radio button is not checked, the previous action stays.
    If editorForm.RdoOmit.Checked Then
      _Action = ModifyKeywordAction.Omit
    End If
  End Sub
  Public Enum ModifyKeywordAction
    Omit = 0
  End Enum
#End Region

End Class
