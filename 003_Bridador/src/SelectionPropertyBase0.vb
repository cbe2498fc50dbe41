' Forms the abstract base for selection properties that are applied to named selections. It holds
' the state they all share: name, optional group, suppression per configuration, a manager-refresh
' flag and the manager tree expansion. The constructor builds the suppression states and then
' calls InitializeValues, which has the derived class create its values before the component
' collection is created. Most interface members are empty overridables or return defaults, so a
' derived class overrides only the steps it takes part in. DeepCopy and WriteLimlFileCommon handle
' the common fields, and the derived class supplies its own copy and file content.
Imports System.Windows.Forms
Imports SlimDX.Direct3D9
Imports System.Xml
Imports System.Xml.XPath
Imports System.ComponentModel

Friend MustInherit Class SelectionPropertyBase0
    Implements ISelectionProperty

    ''' <summary>
    ''' Dirty flag for the manager tree. Changing suppression or the group sets it, and
    ''' DoesItNeedToRefreshManager reads it. Being a structure, it is copied by value in DeepCopy.
    ''' </summary>
    Protected ViewChanges As ViewNotificationType
    Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

    'to not be saved in liml
    Public Property LastTreeNode As TreeNode Implements ISelectionProperty.LastTreeNode

    'configuration dependence
    Protected SuppressedStates As ConfigurationSuppressStates

    'general
    Protected _Name As String = Nothing
    ''' <summary>
    ''' Empty strings are stored as Nothing by the GroupName setter, so Nothing means "no group".
    ''' </summary>
    Dim _GroupName As String = Nothing

    'stuff not stored in liml
    Protected ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' Set from outside and read by checks such as the non-ramped warning. Like
    ''' ManagerNodeExpanded, it is not written by WriteLimlFileCommon.
    ''' </summary>
    Dim _FromV4or5 As Boolean

    ''' <summary>
    ''' The configuration collection sets up the suppression states, one per configuration, before
    ''' any derived values exist.
    ''' </summary>
    Public Sub New(ByVal configurations As IConfigurationCollection)
        SuppressedStates = New ConfigurationSuppressStates(configurations)

        ' This calls an overridden InstantiateValues from the base constructor. In VB the derived
        ' class's field initializers and constructor body have not run yet at that point, so
        ' InstantiateValues must not rely on them.
        InitializeValues()
    End Sub

    Public Overridable Property FromV4or5 As Boolean Implements ISelectionProperty.FromV4or5
        Get
            Return _FromV4or5
        End Get
        Set(value As Boolean)
            _FromV4or5 = value
        End Set
    End Property

    Protected MustOverride Sub InstantiateValues()

    ''' <summary>
    ''' The order matters: InstantiateValues creates the derived values first, so ComponentsByName
    ''' has something to return before CreateComponents is called on it.
    ''' </summary>
    Public Sub InitializeValues()
        InstantiateValues()
        ComponentsByName().CreateComponents()
    End Sub

    ''' <summary>
    ''' Must return a fresh derived instance with its own values. Its creation goes through
    ''' InitializeValues, so components are rebuilt there rather than copied by DeepCopy.
    ''' </summary>
    Public MustOverride Function DeepCopyDerivedOnce() As SelectionPropertyBase0

    Public Overridable Sub Activate(ByVal namedSelections As NamedSelectionCollection, ByVal numNodes As Integer) Implements ISelectionProperty.Activate

    End Sub

    Public Overridable Sub AddCurrentToSelection(ByVal namedSelections As NamedSelectionCollection) Implements ISelectionProperty.AddCurrentToSelection

    End Sub

    Public Overridable Sub ApplyMatrices(model As ModelData, ByVal stiffnessMatrix As ILoadable, ByVal massMatrix As ILoadable, ByVal dampingMatrix As ILoadable, ByVal poses As List(Of ElementPose)) Implements ISelectionProperty.ApplyMatrices
    End Sub

    Public Overridable Sub ApplyLoads(model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures As Double(), ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose)) Implements ISelectionProperty.ApplyLoads
    End Sub

    Public Overridable Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures As Double(), ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose)) Implements ISelectionProperty.ApplyLoadsAtTime
    End Sub

    Public Overridable Sub ApplyRotatedConstraint(model As ModelData, target As RotatedConstraintCombiner, displacements As GlobalVector, reactions As GlobalVector, poses As List(Of ElementPose), ByVal timeTableIndex As Integer) Implements ISelectionProperty.ApplyRotatedConstraint
    End Sub

    Public Overridable Sub ApplyMpcs(model As ModelData, ByVal target As MpcCombiner, ByVal poses As List(Of ElementPose)) Implements ISelectionProperty.ApplyMpcs
    End Sub

    Public Overridable Sub ApplyMpcsAtTime(model As ModelData, ByVal target As MpcCombiner, ByVal time As Double, ByVal poses As List(Of ElementPose)) Implements ISelectionProperty.ApplyMpcsAtTime
    End Sub

    Public Overridable Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection) Implements ISelectionProperty.BeingDeleted
    End Sub

    ''' <summary>
    ''' Combines the derived copy with the common state. SuppressedStates is replaced with the
    ''' result of DeepCopyOnce instead of sharing the original reference. LastTreeNode is left unset
    ''' on the copy.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy

        Dim selectionProperty As SelectionPropertyBase0 = DeepCopyDerivedOnce()
        selectionProperty.SuppressedStates = SuppressedStates.DeepCopyOnce()
        selectionProperty._Name = Me._Name
        selectionProperty._GroupName = Me._GroupName
        selectionProperty.ManagerNodeExpanded = Me.ManagerNodeExpanded
        selectionProperty._FromV4or5 = _FromV4or5
        selectionProperty.ViewChanges = Me.ViewChanges
        'don't copy components(), the deepcopydrivedoncecalls InstantiateValues which will populate them
        Return selectionProperty

    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        ' True when this object's own flag is set or when the component collection reports a
        ' change.
        Return ViewChanges.Manager OrElse ComponentsByName().DoesItNeedToRefreshManager()
    End Function

    Public Overridable Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
    End Sub

    Public Overridable Sub NodesOrElementsWereDeleted(ByVal namedSelections As NamedSelectionCollection) Implements ISelectionProperty.NodesOrElementsWereDeleted

    End Sub

    Public Overridable Sub RemoveCurrentFromSelection(ByVal namedSelections As NamedSelectionCollection) Implements ISelectionProperty.RemoveCurrentFromSelection

    End Sub

    Public Overridable Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render

    End Sub

    Public Overridable Sub RenderActive(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double) Implements ISelectionProperty.RenderActive

    End Sub

    'used to draw the current unrotated object in rotated coordinates
    Public Overridable Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper) Implements ISelectionProperty.RotatableVertexBuffer

        ' Nothing means the property has no rotatable geometry to draw unless a derived class
        ' supplies it.
        Return Nothing

    End Function

    Public Overridable Function SelectionModifiable() As Boolean Implements ISelectionProperty.SelectionModifiable
        ' By default a property's selection cannot be modified through AddCurrentToSelection or
        ' RemoveCurrentFromSelection.
        Return False
    End Function

    Public Overridable Sub ShowGraph() Implements ISelectionProperty.ShowGraph

    End Sub

    ''' <summary>
    ''' Kept only so the manager tree can restore its expansion. DeepCopy copies it, but it is not
    ''' part of the liml output.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        Me.ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' The getter only answers for the current configuration and throws if asked about all of them.
    ''' The setter compares against the current configuration even when allConfigurations is True.
    ''' For example, if the current value is False, setting True in all configurations still raises
    ''' the manager flag.
    ''' </summary>
    Public Overridable Property SuppressedSelf(Optional ByVal allConfigurations As Boolean = False) As Boolean Implements ISelectionProperty.SuppressedSelf
        Get
            If allConfigurations Then
                Throw New Exception("E043732")
            End If
            Return SuppressedStates.Suppressed
        End Get
        Set(ByVal value As Boolean)
            If SuppressedStates.Suppressed <> value Then
                ViewChanges.Manager = True
            End If
            If allConfigurations Then
                SuppressedStates.SuppressedInAll = value
            Else
                SuppressedStates.Suppressed = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checks the group first. If GroupName names a property that exists but is not an spGroup,
    ''' that is treated as an error. If the group is suppressed, the item counts as suppressed.
    ''' Otherwise the item's own current-configuration state decides. For example, a group "G" that
    ''' is suppressed makes an unsuppressed member return True.
    ''' </summary>
    Public ReadOnly Property SuppressedSomehow(ByVal selectionProperties As SelectionPropertyCollection) As Boolean Implements ISelectionProperty.SuppressedSomehow
        Get
            Dim selectionPropertyGroup As ISelectionProperty = selectionProperties.GetByName(GroupName)
            If selectionPropertyGroup IsNot Nothing Then
                If Not TypeOf selectionPropertyGroup Is spGroup Then
                    Throw New Exception("E201151")
                End If
                If DirectCast(selectionPropertyGroup, spGroup).SuppressedSelf(False) Then
                    Return True
                End If
            End If
            Return SuppressedSelf(False)
        End Get
    End Property

    Public Overridable Function TypeWordPlural() As String Implements ISelectionProperty.TypeWordPlural
        Return Nothing
    End Function

    '---------------------------------------

    Public MustOverride ReadOnly Property DefaultName As String Implements ISelectionProperty.DefaultName

    Public MustOverride Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean Implements ISelectionProperty.EditUI

    Public Property Name() As String Implements ISelectionProperty.Name
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Text shown for the item. With _Name "Left" and DefaultName "Force" the result is "Left -
    ''' Force". With no name it is just "Force".
    ''' </summary>
    Public ReadOnly Property DisplayName As String Implements ISelectionProperty.DisplayName
        Get
            Dim displayNameText As String
            If _Name IsNot Nothing Then
                displayNameText = _Name & " - " & DefaultName
            Else
                displayNameText = DefaultName
            End If
            Return displayNameText
        End Get
    End Property

    Public Overridable Property GroupName() As String Implements ISelectionProperty.GroupName
        Get
            Return _GroupName
        End Get
        Set(ByVal value As String)
            ' Normalizing "" to Nothing means WriteLimlFileCommon omits the group attribute, and
            ' SuppressedSomehow sees no group.
            If String.IsNullOrEmpty(value) Then
                value = Nothing
            End If
            _GroupName = value
            ' Raised on every assignment, even if the value is unchanged, so the tree is
            ' regrouped.
            ViewChanges.Manager = True
        End Set
    End Property

    Public MustOverride Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique

    Public MustOverride Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode Implements ISelectionProperty.ManagerTreeNode

    Public Overridable Sub ApplyRotatedConstraintsAtTime(model As ModelData, target As RotatedConstraintCombiner, time As Double, poses As List(Of ElementPose)) Implements ISelectionProperty.ApplyRotatedConstraintsAtTime
    End Sub

    'liml
    Public MustOverride Sub WriteLimlFile(ByVal Writer As XmlWriter) Implements ISelectionProperty.WriteLimlFile

    Public Sub ReadSuppressedStates(ByVal xpiter As XPathNodeIterator) Implements ISelectionProperty.ReadSuppressedStates
        ' Reads back what SuppressedStates.WriteLimlFile produced in WriteLimlFileCommon.
        SuppressedStates.ReadLimlFile(xpiter)
    End Sub

    ''' <summary>
    ''' Writes the state shared by all derived classes and is called from their WriteLimlFile. The
    ''' name and group attributes go first because XmlWriter only accepts attributes before any
    ''' element content.
    ''' </summary>
    Public Sub WriteLimlFileCommon(ByVal Writer As XmlWriter)

        If Name IsNot Nothing Then
            Writer.WriteAttributeString("name", "", Name)
        End If
        If GroupName IsNot Nothing Then
            Writer.WriteAttributeString("group", "", GroupName)
        End If

        SuppressedStates.WriteLimlFile(Writer)

        Dim components As LoadComponentsByName = ComponentsByName()
        ' Each component is written under its own label, so the labels from ComponentsByName
        ' decide the names used in the file.
        For Each Label As String In components.Labels()
            components.Item(Label).WriteLimlFile(Writer, Label)
        Next

    End Sub

    Public MustOverride Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean) Implements ISelectionProperty.ChangeUnits

    Public MustOverride Sub UpdateUnitSystem(system As UnitSystem) Implements ISelectionProperty.UpdateUnitSystem

    Public MustOverride Function NamedSelections() As List(Of INamedSelection) Implements ISelectionProperty.NamedSelections

    Public MustOverride Function ComponentsByName() As LoadComponentsByName Implements ISelectionProperty.ComponentsByName

End Class
