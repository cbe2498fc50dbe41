''' <summary>
''' Holds the settings of one table output object and implements the solution-object contract:
''' editing through frmTable, suppression per configuration, manager-tree display and XML save/load.
''' Suppression changes raise a flag that DoesItNeedToRefreshManager reports and ManagerTreeNode
''' clears. When a solve finishes, SaveOnSolve fills a TableData from the model and writes it as
''' CSV, unless the table is suppressed or has no file name. It draws nothing and contributes no
''' bounding points.
''' </summary>
Class Table
    Implements ISolutionObjectGlobal

    Private _Options As New TableOptions()

    ''' <summary>
    ''' Stores one suppression state per configuration; Suppressed reads and writes the active one
    ''' unless the all-configurations setter form is used.
    ''' </summary>
    Private SuppressedStates As ConfigurationSuppressStates
    Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType

    Public Shared ReadOnly Property TypeNameShared As String = "table"
    Public Sub New(configurations As IConfigurationCollection)

        SuppressedStates = New ConfigurationSuppressStates(configurations)

    End Sub
    ''' <summary>
    ''' Used only by DeepCopy, which fills every field itself.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Options and suppression states get their own copies; ViewChanges is a structure, so it is
    ''' copied by value.
    ''' </summary>
    Public Function DeepCopy() As ISolutionObject Implements ISolutionObject.DeepCopy

        Dim x As New Table()

        x._Options = _Options.DeepCopy
        x.SuppressedStates = SuppressedStates.DeepCopyOnce
        x.ViewChanges = ViewChanges
        x._Name = _Name

        Return x

    End Function

    Dim _Name As String
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Function IsEmpty() As Boolean
        Return _Options.IsDefault
    End Function

    ''' <summary>
    ''' Options are replaced only when the form closes with OK; on cancel the table is unchanged and
    ''' False is returned.
    ''' </summary>
    Public Function EditUI(configurations As ConfigurationCollection) As Boolean Implements ISolutionObject.EditUI

        'To EditUI, we need a Solution and Model. 

        Dim form = New frmTable()
        form.Setup(configurations.ActiveConfiguration.SolutionModel, Project.ModelerModel, _Options)

        If CommonCode.UIState.ShowForm(form) = DialogResult.OK Then
            _Options = form.ReadOptionsFromForm()
            Return True
        End If

        Return False 'Cancel

    End Function

    Public Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean Implements ISolutionObject.Suppressed

        Get
            ' Reading across all configurations is not supported and always throws.
            If allConfigurations Then Throw New Exception("E174345")
            Return SuppressedStates.Suppressed
        End Get

        Set(value As Boolean)

            ' The refresh flag is raised only when the active configuration's state actually
            ' changes, compared before the new value is stored.
            If SuppressedStates.Suppressed <> value Then ViewChanges.Manager = True

            'Suppression state is recorded in each Configuration:
            If allConfigurations Then
                SuppressedStates.SuppressedInAll = value
            Else
                SuppressedStates.Suppressed = value
            End If

        End Set

    End Property

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISolutionObject.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    Public Function ManagerTreeNode(solutionModel As ModelData) As TreeNode Implements ISolutionObjectGlobal.ManagerTreeNode

        Dim node As New ManagerCustomTreeNode(_Name, New SolutionObjectOperations(Project, Me), ImageIndex.PartImage, "")

        SelectionPropertyHelper.ShowSuppressState(node, Suppressed)
        ' Clears the refresh flag, so DoesItNeedToRefreshManager stays False until suppression
        ' changes again.
        ViewChanges.Manager = False

        Return node

    End Function

    ''' <summary>
    ''' Writes a "table" element holding the name attribute, then the suppression states, then the
    ''' options. The three-argument ReadLimlFile reads suppression and options in that same order.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements ISolutionObject.WriteLimlFile

        Writer.WriteStartElement(TypeNameShared)
        Writer.WriteAttributeString("name", _Name)

        SuppressedStates.WriteLimlFile(Writer)

        _Options.WriteLimlFile(Writer)

        Writer.WriteEndElement() 'table

    End Sub

    ''' <summary>
    ''' The interface form without field-variable info is not supported and always throws.
    ''' </summary>
    Public Sub ReadLimlFile(xpiter As System.Xml.XPath.XPathNodeIterator) Implements ISolutionObject.ReadLimlFile
        Throw New Exception("E236732")
    End Sub

    Public Sub ReadLimlFile(xpiter As System.Xml.XPath.XPathNodeIterator, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), v33Strain As V33StrainConverter.Meaning)

        SuppressedStates.ReadLimlFile(xpiter)

        _Options.ReadLimlFile(xpiter, fieldVarInfo, v33Strain)

    End Sub

    Public Sub SaveOnSolve(userPathify As DelegateStringToString, model As ModelData, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), reportError As DelegateStringSub, configurationName As String) Implements ISolutionObject.SaveOnSolve
        'if we user click solve all, this _Options might be edited by other form of the same table. 
        'so _Options is waht generated table can use. :)
        'this _Options will be edit any time table edited in ui

        If _Options.SaveOnSolveFileName <> "" And Not Suppressed Then 'scripts use this too
            Dim tableData = New TableData(_Options)
            model.FillTable(tableData, fieldVarInfo)
            Dim filename = _Options.SaveOnSolveFileName
            filename = filename.Replace("<c>", FileNameify(configurationName))
            filename = filename.Replace("<t>", FileNameify(_Name))
            filename = userPathify(filename)
            tableData.ToCsvFile(filename, reportError)
        End If

    End Sub


    Public ReadOnly Property Options As TableOptions
        Get
            Return _Options
        End Get
    End Property


    Public ReadOnly Property Suppressable As Boolean Implements ISolutionObject.Suppressable
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanBeActive As Boolean Implements ISolutionObject.CanBeActive
        Get
            Return False
        End Get
    End Property

    Public Function BoundingPoints() As IEnumerable(Of VectorDouble) Implements ISolutionObject.BoundingPoints
        Return New List(Of VectorDouble)
    End Function

    Public Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double) Implements ISolutionObject.RenderGraphics

    End Sub

    Public Sub UpdateUnitSystem(system As UnitSystem) Implements ISolutionObject.UpdateUnitSystem
        _Options.UpdateUnitSystem(system)
    End Sub

End Class
