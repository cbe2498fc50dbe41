' Represents one instruction for a CCX keyword, in one of three forms: omit the keyword, set a
' parameter, or omit a parameter. The XML constructor and WriteLimlFile use the same attribute
' names. EditUI loads a frmModifyKeyword from the fields and copies the result back through
' SetValuesFromForm. ManagerTreeNode turns the current action into a short label. All three
' parameter strings are kept whatever the action is, so switching actions in the dialog, or saving
' and reloading, does not lose the values entered for the other actions.
Imports System.Xml

Class spCCXModifyKeyword
    Inherits SelectionPropertyBase0

#Region "Fields"
    ''' <summary>
    ''' Selects which label form and which stored strings apply. The default Omit is kept when the
    ''' XML action is missing or matches no case.
    ''' </summary>
    Enum ModifyKeywordAction
        Omit
        SetParameter
        OmitParameter
    End Enum
    Private _Keyword As String
    Private _Action As ModifyKeywordAction = ModifyKeywordAction.Omit
    Private _SetParameterName As String
    Private _SetParameterValue As String
    Private _OmitParameterName As String
#End Region

#Region "Creation"
    'Creates a property from an existing xml file using an iterator that is positioned at the property
    Sub New(ByVal xpiter As XPath.XPathNodeIterator, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' An action value matching none of the cases leaves _Action at its Omit default. Missing
        ' attributes produce empty strings for the other fields.
        Select Case xpiter.Current.GetAttribute("action", "")
            Case "omit"
                _Action = ModifyKeywordAction.Omit
            Case "setparameter"
                _Action = ModifyKeywordAction.SetParameter
            Case "omitparameter"
                _Action = ModifyKeywordAction.OmitParameter
        End Select
        _Keyword = xpiter.Current.GetAttribute("keyword", "")
        _SetParameterName = xpiter.Current.GetAttribute("setparameter", "")
        _SetParameterValue = xpiter.Current.GetAttribute("value", "")
        _OmitParameterName = xpiter.Current.GetAttribute("omitparameter", "")
    End Sub

    Sub New(configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    ''' <summary>
    ''' The initializer can set private fields because the new object is of the same class.
    ''' Configurations is passed as Nothing.
    ''' </summary>
    Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Return New spCCXModifyKeyword(Nothing) With {
            ._Action = _Action,
            ._Keyword = _Keyword,
            ._SetParameterName = _SetParameterName,
            ._SetParameterValue = _SetParameterValue,
            ._OmitParameterName = _OmitParameterName
        }
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' The only settable property; setting it also raises ViewChanges.Manager. The other values
    ''' change only through the constructors and SetValuesFromForm.
    ''' </summary>
    Public Property Keyword() As String
        Get
            Return _Keyword
        End Get
        Set(ByVal value As String)
            _Keyword = value
            ViewChanges.Manager = True
        End Set
    End Property

    Public ReadOnly Property Action() As ModifyKeywordAction
        Get
            Return _Action
        End Get
    End Property

    Public ReadOnly Property SetParameterName() As String
        Get
            Return _SetParameterName
        End Get
    End Property

    Public ReadOnly Property SetParameterValue() As String
        Get
            Return _SetParameterValue
        End Get
    End Property

    Public ReadOnly Property OmitParameterName() As String
        Get
            Return _OmitParameterName
        End Get
    End Property

    Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "modify keyword"
        End Get
    End Property

    Shared ReadOnly Property TypeName() As String
        Get
            Return "ccxmodifykeyword"
        End Get
    End Property
#End Region

#Region "UI"
    Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Dim dlg As New frmModifyKeyword
        dlg.Text = Capitalize(DefaultNameShared)
        dlg.PopulateList(True, _Keyword)
        ' Exactly one radio button starts checked, because _Action holds a single value.
        dlg.RdoOmit.Checked = _Action = ModifyKeywordAction.Omit
        dlg.RdoSetParameter.Checked = _Action = ModifyKeywordAction.SetParameter
        dlg.RdoOmitParameter.Checked = _Action = ModifyKeywordAction.OmitParameter
        dlg.TxtParameterName.Text = _SetParameterName
        dlg.TxtValue.Text = _SetParameterValue
        dlg.TxtParameterNameRemove.Text = _OmitParameterName

        If UIState.ShowForm(dlg) = DialogResult.OK Then
            ' The stored keyword is taken from the list selection, not from the value that was
            ' passed to PopulateList.
            _Keyword = frmModifyKeyword.SelectedKeyword(dlg.lstKeywords)
            SetValuesFromForm(dlg)
            ViewChanges.Manager = True
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "IsUnique"
    Overrides Function IsUnique() As Boolean
        Return False
    End Function
#End Region

#Region "ManagerTreeNode"
    Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As System.Windows.Forms.TreeNode
        Dim orderString As String
        ' Labels for keyword K: Omit gives "omit *K", SetParameter with name P and value 1 gives
        ' "*K,P=1", and OmitParameter with name P gives "*K omit P".
        Select Case _Action
            Case ModifyKeywordAction.Omit
                orderString = "omit *" & _Keyword
            Case ModifyKeywordAction.SetParameter
                orderString = SampleString(_Keyword, _SetParameterName, _SetParameterValue)
            Case ModifyKeywordAction.OmitParameter
                orderString = "*" & _Keyword & " omit " & _OmitParameterName
        End Select

        ' Only the suppress state is shown; no validity check runs for this property.
        Dim node As New ManagerCustomTreeNode(DisplayName & " <" & orderString & ">", New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model))
        SelectionPropertyHelper.ShowSuppressState(node, SuppressedSomehow(container))
        ViewChanges.Manager = False
        Return node
    End Function

    ''' <summary>
    ''' Each part is added only when the part before it is present. Keyword K, name P and value 1
    ''' give "*K,P=1". An empty name gives "*K", even when a value is present. An empty keyword
    ''' gives an empty string.
    ''' </summary>
    Shared Function SampleString(keyword As String, parameterName As String, value As String) As String
        Dim s = ""
        If Not String.IsNullOrEmpty(keyword) Then
            s = "*" & keyword
            If Not String.IsNullOrEmpty(parameterName) Then
                s &= "," & parameterName
                If Not String.IsNullOrEmpty(value) Then
                    s &= "=" & value
                End If
            End If
        End If
        Return s
    End Function
#End Region

#Region "WriteLimlFile"
    Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Writer.WriteStartElement(TypeName)
        ' The action names written here are the same strings the XML constructor matches when
        ' reading.
        Select Case _Action
            Case ModifyKeywordAction.Omit
                Writer.WriteAttributeString("action", "omit")
            Case ModifyKeywordAction.SetParameter
                Writer.WriteAttributeString("action", "setparameter")
            Case ModifyKeywordAction.OmitParameter
                Writer.WriteAttributeString("action", "omitparameter")
        End Select
        Writer.WriteAttributeString("keyword", _Keyword)
        ' All three parameter attributes are written for every action, so values entered for
        ' another action survive a save and reload.
        Writer.WriteAttributeString("setparameter", _SetParameterName)
        Writer.WriteAttributeString("value", _SetParameterValue)
        Writer.WriteAttributeString("omitparameter", _OmitParameterName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
#End Region

#Region "ChangeUnits"
    ''' <summary>
    ''' Holds no unit-bearing values, so unit changes, unit system updates and value instantiation
    ''' do nothing.
    ''' </summary>
    Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, convertValues As Boolean)
    End Sub
#End Region

#Region "UpdateUnitSystem"
    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
    End Sub

#End Region

#Region "NamedSelections"
    ''' <summary>
    ''' Returns a new empty list, since the instruction refers to no named selections.
    ''' </summary>
    Overrides Function NamedSelections() As List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function
#End Region

#Region "IHasValue"
    Protected Overrides Sub InstantiateValues()
    End Sub
#End Region

#Region "ByName"
    Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName
    End Function
#End Region

    ''' <summary>
    ''' The radio buttons are tested in order, so if more than one were checked the last one would
    ''' win. If none is checked, the previous action stays. The three text fields are copied
    ''' whatever the action, which matches WriteLimlFile saving all of them.
    ''' </summary>
    Public Sub SetValuesFromForm(editorForm As frmModifyKeyword)
        If editorForm.RdoOmit.Checked Then
            _Action = ModifyKeywordAction.Omit
        End If
        If editorForm.RdoSetParameter.Checked Then
            _Action = ModifyKeywordAction.SetParameter
        End If
        If editorForm.RdoOmitParameter.Checked Then
            _Action = ModifyKeywordAction.OmitParameter
        End If
        _SetParameterName = editorForm.TxtParameterName.Text
        _SetParameterValue = editorForm.TxtValue.Text
        _OmitParameterName = editorForm.TxtParameterNameRemove.Text
    End Sub

End Class
