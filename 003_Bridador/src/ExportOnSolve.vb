' Holds the settings shared by solver-time export properties: an output file path, a
' dense-versus-sparse format flag, and a flag that chooses the user's culture over the invariant
' culture. The constructor reads these settings from XML attributes. EditUI can change them
' through FrmExportOnSolve, and WriteLimlFile writes them back as attributes. Derived classes
' supply the element name, icon, validity test and which options apply. HasDenseOption and
' HasLocalizeOption control both the dialog controls and what is saved, so a dense flag read from
' XML for a type without that option is not written back.
Imports System.Xml

MustInherit Class ExportOnSolve
    Inherits SelectionPropertyBase0

#Region "Fields"

    Protected _Path As String
    ''' <summary>
    ''' True when the "format" attribute was "dense". It affects the dialog and the saved file only
    ''' when HasDenseOption is true.
    ''' </summary>
    Dim _Dense As Boolean

#End Region

#Region "Types"
    MustOverride ReadOnly Property TypeName() As String
#End Region

#Region "ValidityAnalysisType"
    Protected MustOverride Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean

#End Region

#Region "IconIndex"
    Protected MustOverride ReadOnly Property IconIndex() As Integer

#End Region

#Region "HasUnitSystem"

    Protected MustOverride ReadOnly Property HasUnitSystem() As Boolean

#End Region

#Region "UseUserLocaleforCsv"
    ''' <summary>
    ''' Read from the "localize" attribute and used only to choose the culture returned by Culture.
    ''' </summary>
    Dim UseUserLocaleforCsv As Boolean

#End Region

#Region "Creation"
    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    ''' <summary>
    ''' GetAttribute returns an empty string for a missing attribute. An element without "filename"
    ''' therefore gives an empty path, and one without "format" is sparse. The format test trims and
    ''' lowercases, so " Dense " also counts as dense.
    ''' </summary>
    Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        Me.New(configurations)
        _Path = xpiter.Current.GetAttribute("filename", "")
        If xpiter.Current.GetAttribute("format", "").Trim.ToLower = "dense" Then
            _Dense = True
        Else
            _Dense = False
        End If
        UseUserLocaleforCsv = WordToBool(xpiter.Current.GetAttribute("localize", ""))
    End Sub

    ''' <summary>
    ''' Copies the three settings into an instance that a derived class has just created. Each
    ''' derived DeepCopyDerivedOnce calls this so that its constructor's default path is overwritten
    ''' with the source's values.
    ''' </summary>
    Protected Sub DeepCopyHelper(newObject As ExportOnSolve)
        newObject._Path = _Path
        newObject._Dense = _Dense
        newObject.UseUserLocaleforCsv = UseUserLocaleforCsv
    End Sub
#End Region

#Region "Properties"

    Public ReadOnly Property Path() As String
        Get
            Return _Path
        End Get
    End Property

    Public ReadOnly Property Dense() As Boolean
        Get
            Return _Dense
        End Get
    End Property

    ''' <summary>
    ''' Culture for CSV number formatting: the invariant culture unless the localize flag is set.
    ''' </summary>
    Public ReadOnly Property Culture() As Globalization.CultureInfo
        Get
            If UseUserLocaleforCsv Then
                Return UserCulture
            Else
                Return Globalization.CultureInfo.InvariantCulture
            End If
        End Get
    End Property

#End Region

#Region "WriteLimlFile"
    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("filename", "", _Path)
        ' The format attribute is left out for sparse output and for types without the dense
        ' option, so reading the element back yields sparse.
        If HasDenseOption AndAlso _Dense Then
            Writer.WriteAttributeString("format", "", "dense")
        End If
        ' Written only when set, so the default leaves no localize attribute in the file.
        If UseUserLocaleforCsv Then
            Writer.WriteAttributeString("localize", BoolToWord(True))
        End If
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
#End Region

#Region "ManagerTreeNode"
    Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As System.Windows.Forms.TreeNode
        Dim fName As String
        ' Resolving the path or taking its file name can throw ArgumentException. In that case the
        ' label shows empty angle brackets, and the node is still built.
        Try
            fName = IO.Path.GetFileName(Project.UserPathify().Invoke(_Path))
        Catch ex As ArgumentException
            fName = ""
        End Try
        Dim node As New ManagerCustomTreeNode(DisplayName & " <" & fName & ">", New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), IconIndex)
        SelectionPropertyHelper.ShowSuppressState(node, SuppressedSomehow(container))

        ' Validity is checked only for unsuppressed nodes. The check receives whether the model's
        ' analysis type and solver accept this export.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, node, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType, model.Solver))
        End If

        ' Cleared once the node reflects the current settings; EditUI sets it again after an
        ' accepted edit.
        ViewChanges.Manager = False
        Return node
    End Function
#End Region

#Region "EditUI"
    Overrides Function EditUI(ByVal allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        Dim dlg As New FrmExportOnSolve
        dlg.Text = Capitalize(DefaultName)
        dlg.TxtPath.Text = _Path
        dlg.LblFormat.Visible = HasDenseOption
        dlg.rdoSparse.Visible = HasDenseOption
        dlg.rdoDense.Visible = HasDenseOption
        dlg.rdoSparse.Checked = Not _Dense
        dlg.rdoDense.Checked = _Dense
        dlg.chkUserLocale.Visible = HasLocalizeOption
        dlg.chkUserLocale.Checked = UseUserLocaleforCsv
        dlg.LblUnits.Visible = HasUnitSystem

        If UIState.ShowForm(dlg) = DialogResult.OK Then
            ViewChanges.Manager = True
            _Path = dlg.TxtPath.Text
            ' Values from hidden controls are ignored, so types without these options keep their
            ' stored dense and localize flags unchanged.
            If HasDenseOption Then
                _Dense = dlg.rdoDense.Checked
            End If
            If HasLocalizeOption Then
                UseUserLocaleforCsv = dlg.chkUserLocale.Checked
            End If
            Return True
        Else
            Return False
        End If


    End Function
#End Region

#Region "UpdateUnitSystem"
    ''' <summary>
    ''' The class holds only a path and flags, with no unit-dependent values, so unit system
    ''' updates, unit changes and value instantiation have nothing to do.
    ''' </summary>
    Overrides Sub UpdateUnitSystem(system As UnitSystem)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Defaults that hide the format and localize controls; derived classes override them to show
    ''' either one.
    ''' </summary>
    Protected Overridable ReadOnly Property HasDenseOption() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overridable ReadOnly Property HasLocalizeOption() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region "IsUnique"
    Overrides Function IsUnique() As Boolean
        Return False
    End Function

#End Region

    Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, convertValues As Boolean)

    End Sub

#Region "NamedSelections"
    ''' <summary>
    ''' Returns a new empty list on each call, since the export refers to no named selections.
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

End Class
