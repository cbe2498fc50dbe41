' Computes single numbers from a solved model: a sum over nodes, a surface integral and a surface
' mean of one field variable, each limited to the nodes, elements or faces picked by component and
' named-selection names. The abstract base holds the shared state (id, field variable, display
' unit, name lists, error text). It also loads and saves that state as XML, deep-copies it, builds
' the manager tree label and runs the edit dialog. Each subclass supplies its own evaluation,
' result quantity and selection highlighting. Generate must run before ManagerTreeNode can show a
' value: it stores the result in the solution variable collection under SingleValueId and raises
' the refresh flag that ManagerTreeNode later clears.
Imports System.Xml
Imports System.Xml.XPath
Imports CodersLab.Windows.Controls
Imports Bridador.CommonUtilities
Imports SlimDX.Direct3D9
Imports System.Runtime.InteropServices

''' <summary>
''' Subclasses pass their own quantity conversion into the XML constructor and return a bare
''' instance from DeepCopyDerived. The base fills in everything else, so any new shared field must
''' also be copied in DeepCopy and written in WriteLimlFile to survive copies and saves.
''' </summary>
Friend MustInherit Class SolutionSingleValueFunction
    Implements ISolutionObjectNonGlobal

    ''' <summary>
    ''' Only the Manager flag is tracked. Generate sets it, ManagerTreeNode clears it and
    ''' DoesItNeedToRefreshManager reports it, so a new evaluation leads to a relabel of the tree
    ''' node.
    ''' </summary>
    Protected ViewChanges As ViewNotificationType

    Public MustOverride ReadOnly Property DisplayName As String

    Protected MustOverride ReadOnly Property TypeName As String
    ''' <summary>
    ''' None means no operand has been chosen. In that case Generate replaces any evaluated number
    ''' with an error, WriteLimlFile omits the attribute, and the subclasses' QuantityIdShared
    ''' answer Dimensionless.
    ''' </summary>
    Protected FieldVariableId As FieldVariableType = FieldVariableType.None
    ''' <summary>
    ''' Components and named selections are combined as a union when nodes or elements are gathered.
    ''' The surface functions read only NamedSelectionNames, because faces come from named
    ''' selections alone.
    ''' </summary>
    Protected ComponentNames As New List(Of String)

    Protected NamedSelectionNames As New List(Of String)

    Protected MustOverride ReadOnly Property functionId As frmIntegral.FunctionType
    Protected MustOverride ReadOnly Property IconIndex As Integer
    ''' <summary>
    ''' Stays Nothing when the saved entry names no field variable. The label, copy, save and
    ''' unit-update paths each check for Nothing before using it.
    ''' </summary>
    Private _DisplayUnit As UnitClass
    Protected MustOverride Function DeepCopyDerived(newSingleValueId As Integer) As SolutionSingleValueFunction
    Public MustOverride Function QuantityId() As QuantityType

    ''' <summary>
    ''' An implementation may set errorMessage and return Nothing. Generate stores whichever value
    ''' and message it gets, and ManagerTreeNode later reports that message as fatal.
    ''' </summary>
    Public MustOverride Function EvaluateNative(model As ModelData, fieldVariables As SolutionVariableCollection, ByRef errorMessage As String) As Double?

    Public MustOverride Sub Activate(model As ModelData)

    Public Property DisplayUnit As UnitClass
        Get
            Return _DisplayUnit
        End Get
        Set(value As UnitClass)
            _DisplayUnit = value
        End Set
    End Property

    Private _SingleValueId As Integer

    Public ReadOnly Property SingleValueId As Integer
        Get
            Return _SingleValueId
        End Get
    End Property

    ''' <summary>
    ''' Sets only the id. The rest keeps its field defaults (no field variable, empty lists, no
    ''' unit) until DeepCopy, the XML constructor or EditUI fills it in.
    ''' </summary>
    Protected Sub New(singleValueId As Integer)
        _SingleValueId = singleValueId
    End Sub

    ''' <summary>
    ''' Reads one saved function element at xpiter.Current. The unit quantity comes from
    ''' fieldVarInfo when the variable is listed there, from the built-in table when it is not
    ''' user-defined, and is Multiple otherwise. That quantity is then mapped through the subclass's
    ''' convertToResultQuantity: unchanged for a sum or mean, passed through
    ''' UnitClass.MultiplyByArea for a surface integral.
    ''' </summary>
    Protected Sub New(xpiter As XPathNodeIterator, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), convertToResultQuantity As DelegateQuantityTypeToQuantityType, v33Strain As V33StrainConverter.Meaning)
        Me.New(ValInt(xpiter.Current.GetAttribute("id", "")))
        Dim fieldvariableName = xpiter.Current.GetAttribute("fieldvariable", "")
        ' A display unit is created only when a field variable is named; without the attribute,
        ' DisplayUnit stays Nothing.
        If Not String.IsNullOrEmpty(fieldvariableName) Then
            FieldVariableId = FieldVariableNames.GetInstance().FieldVariableFromShortNameGenerate(fieldvariableName, v33Strain)
            Dim displayUnitString As String = xpiter.Current.GetAttribute("displayunit", "")
            Dim beforeConversion As QuantityType
            If fieldVarInfo.ContainsKey(FieldVariableId) Then
                beforeConversion = fieldVarInfo(FieldVariableId).Unit.Quantity
            Else
                If Not FieldVariableNames.IsUserDefined(FieldVariableId) Then
                    beforeConversion = FieldMacroBase.BuiltInFieldVariableQuantity(FieldVariableId)
                Else
                    beforeConversion = QuantityType.Multiple
                End If
            End If
            Dim resultQuantity As QuantityType = convertToResultQuantity(beforeConversion)
            DisplayUnit = New UnitClass(resultQuantity)
            ' With an Unknown strain meaning, the saved unit string is ignored and the unit keeps
            ' whatever New UnitClass gives for resultQuantity.
            If v33Strain <> V33StrainConverter.Meaning.Unknown Then
                DisplayUnit.SetFromFileString(displayUnitString)
            End If
        End If

        ' Children are read by moving the iterator's own navigator across siblings. Names other
        ' than component and namedselection are ignored, and values are appended in file order,
        ' duplicates included.
        If xpiter.Current.MoveToFirstChild() Then
            Do
                Select Case xpiter.Current.Name
                    Case "component"
                        ComponentNames.Add(xpiter.Current.Value)
                    Case "namedselection"
                        NamedSelectionNames.Add(xpiter.Current.Value)
                End Select
            Loop While xpiter.Current.MoveToNext()
            ' Moves the navigator back to the function element, so the caller's iterator is left
            ' on the same element it passed in.
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' DeepCopyDerived makes a fresh subclass instance with the same SingleValueId. The base state
    ''' is then copied onto it, so the copy writes its value to the same slot in a solution variable
    ''' collection.
    ''' </summary>
    Public Function DeepCopy() As ISolutionObject Implements ISolutionObject.DeepCopy
        Dim fn = DeepCopyDerived(SingleValueId)
        fn.ViewChanges = ViewChanges
        fn.FieldVariableId = FieldVariableId
        ' New lists are made so that later edits to the copy's names do not change the original's
        ' lists.
        fn.ComponentNames = New List(Of String)(ComponentNames)
        fn.NamedSelectionNames = New List(Of String)(NamedSelectionNames)
        ' The unit is cloned through its own DeepCopy for the same reason; Nothing stays Nothing.
        fn.DisplayUnit = If(DisplayUnit Is Nothing, Nothing, DisplayUnit.DeepCopy())
        Return fn
    End Function

    ''' <summary>
    ''' Writes the same element shape the XML constructor reads: the element name comes from
    ''' TypeName, with id, fieldvariable and displayunit attributes and one child per component or
    ''' named selection. A saved function can therefore be reloaded with its settings.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements ISolutionObject.WriteLimlFile
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("id", SingleValueId)
        If FieldVariableId <> FieldVariableType.None Then
            Writer.WriteAttributeString("fieldvariable", FieldVariableNames.GetInstance().FieldVariableShortName(FieldVariableId))
        End If

        If DisplayUnit IsNot Nothing Then
            Writer.WriteAttributeString("displayunit", DisplayUnit.ToString())
        End If
        For Each component In ComponentNames
            Writer.WriteElementString("component", component)
        Next
        For Each ns In NamedSelectionNames
            Writer.WriteElementString("namedselection", ns)
        Next
        Writer.WriteEndElement()
    End Sub

    Public Sub ReadLimlFile(xpiter As XPathNodeIterator) Implements ISolutionObject.ReadLimlFile
        ' because of the need to have fieldVarInfo to read in the fieldvariableid
        Throw New Exception("E236733")
    End Sub

    Public Function ManagerTreeNode(fieldVariables As SolutionVariableCollection, solutionModel As ModelData, modelerModel As ModelData, modelerStressStiffening As Boolean, hasSectionForces As Boolean, modelerHasElasticSupport As Boolean) As TreeNode Implements ISolutionObjectNonGlobal.ManagerTreeNode
        Dim displayUnitString As String = ""
        ' Reads the value stored by the last Generate. A label shows a number only when that value
        ' exists and a display unit is set; the value is converted to user units and formatted by
        ' PrettyString with 3, giving a label like "Sum <formatted value>".
        Dim valueAsDouble As Double? = fieldVariables(SingleValueId)
        If valueAsDouble.HasValue And DisplayUnit IsNot Nothing Then
            displayUnitString = " <" & DisplayUnit.PrettyString(DisplayUnit.ConvertToUser(valueAsDouble.Value), 3) & ">"
        End If

        Dim a = New ManagerCustomTreeNode(DisplayName & displayUnitString, New SolutionObjectOperations(CommonCode.Project, Me), IconIndex, "")
        SelectionPropertyHelper.ShowSuppressState(a, Suppressed)
        ' The error text comes from the last Generate, so a missing variable or a failed
        ' evaluation is shown on the node.
        If Not String.IsNullOrEmpty(ErrorMessage) Then
            a.ReportError(ErrorMessage, ErrorSeverity.Fatal)
        End If
        ' Clearing the flag here means DoesItNeedToRefreshManager answers False until the next
        ' Generate sets it again.
        Me.ViewChanges.Manager = False
        Return a
    End Function

    ''' <summary>
    ''' These functions cannot be suppressed. The per-configuration getter always answers False,
    ''' while asking across all configurations, or assigning any value, throws.
    ''' </summary>
    Public Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean Implements ISolutionObject.Suppressed
        Get
            If allConfigurations Then
                Throw New Exception("E199678")
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            Throw New Exception("E196225")
        End Set
    End Property

    Public ReadOnly Property Suppressable As Boolean Implements ISolutionObject.Suppressable
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanBeActive As Boolean Implements ISolutionObject.CanBeActive
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Writes nothing at solve time; the computed value is held in the solution variable collection
    ''' by Generate.
    ''' </summary>
    Public Sub SaveOnSolve(userPathify As DelegateStringToString, model As ModelData, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), reportError As DelegateStringSub, configurationName As String) Implements ISolutionObject.SaveOnSolve
    End Sub

    ''' <summary>
    ''' Draws no geometry of its own; the picked nodes or faces are marked through Activate.
    ''' </summary>
    Public Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double) Implements ISolutionObject.RenderGraphics
    End Sub

    ''' <summary>
    ''' Only an existing display unit is switched to the new unit system; a function without a field
    ''' variable has nothing to update.
    ''' </summary>
    Public Sub UpdateUnitSystem(system As UnitSystem) Implements ISolutionObject.UpdateUnitSystem
        If DisplayUnit IsNot Nothing Then
            DisplayUnit.UpdateUnitSystem(system)
        End If
    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISolutionObject.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function
    ''' <summary>
    ''' Set by Generate from the evaluation result; Nothing or empty means the last evaluation
    ''' raised no error.
    ''' </summary>
    Protected ErrorMessage As String = Nothing
    Public Overridable Function EditUI(configurations As ConfigurationCollection) As Boolean Implements ISolutionObject.EditUI
        ' The current value is taken from the active configuration's solution model so the dialog
        ' can show it beside the settings.
        Dim displayValue As Double? = configurations.ActiveConfiguration.SolutionModel.FieldVariableGroup.ActiveFieldVariables()(SingleValueId)

        Dim frm As New frmIntegral
        frm.SetupForm(functionId, DisplayName, FieldVariableId, ComponentNames, NamedSelectionNames, displayValue, DisplayUnit)
        ' GetSettings runs only when the dialog ends with OK. The Boolean result tells the caller
        ' whether the settings were confirmed.
        If CommonCode.UIState.ShowForm(frm, True, Nothing) = System.Windows.Forms.DialogResult.OK Then
            frm.GetSettings(FieldVariableId, ComponentNames, NamedSelectionNames, DisplayUnit)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A single value has no position, so a new empty list is returned.
    ''' </summary>
    Public Function BoundingPoints() As IEnumerable(Of VectorDouble) Implements ISolutionObject.BoundingPoints
        Return New List(Of VectorDouble)
    End Function

    ''' <summary>
    ''' Returns the union of elements whose ComponentId matches a named component and the elements
    ''' of each named selection. The Dictionary keys act as a set, so element 7 listed by both a
    ''' component and a selection appears once. Names that give a negative component id, or a
    ''' Nothing selection, are skipped without error.
    ''' </summary>
    Protected Shared Function Elements(model As ModelData, componentNames As IEnumerable(Of String), namedSelectionNames As IEnumerable(Of String)) As IEnumerable(Of Integer)
        Dim elems As New Dictionary(Of Integer, Integer)
        For Each componentName In componentNames
            Dim componentId = model.Components.GetIdByName(componentName)
            If componentId >= 0 Then
                ' Element ids run from 1 through NumElements, so each component name costs one
                ' full scan of the mesh.
                For IElem = 1 To model.NumElements
                    If model.Mesh.Element(IElem).ComponentId = componentId Then
                        elems(IElem) = 0
                    End If
                Next
            End If
        Next

        For Each namedSelectionName In namedSelectionNames
            Dim namedSelection = model.NamedSelections.GetByName(namedSelectionName)
            If namedSelection IsNot Nothing Then
                For Each IElem In namedSelection.ElementsOrdered()
                    elems(IElem) = 0
                Next
            End If
        Next

        Return elems.Keys
    End Function

    ''' <summary>
    ''' Collects the faces of the named selections into a set keyed by AFace; components are not
    ''' consulted. Unknown selection names are skipped.
    ''' </summary>
    Protected Shared Function Faces(model As ModelData, namedSelectionNames As IEnumerable(Of String)) As IEnumerable(Of AFace)
        Dim faceSet As New Dictionary(Of AFace, Integer)

        For Each namedSelectionName In namedSelectionNames
            Dim namedSelection = model.NamedSelections.GetByName(namedSelectionName)
            If namedSelection IsNot Nothing Then
                For Each face In namedSelection.FacesOrdered()
                    faceSet(face) = 0
                Next
            End If
        Next

        Return faceSet.Keys
    End Function

    ''' <summary>
    ''' Returns the union of the nodes of all elements in the named components and the nodes that
    ''' ToNodeSelection(model) yields for each named selection. A node shared by several elements,
    ''' or also listed by a selection, appears once.
    ''' </summary>
    Protected Shared Function Nodes(model As ModelData, componentNames As IEnumerable(Of String), namedSelectionNames As IEnumerable(Of String)) As IEnumerable(Of Integer)
        Dim nodeSet As New Dictionary(Of Integer, Integer)
        For Each componentName In componentNames
            Dim componentId = model.Components.GetIdByName(componentName)
            If componentId >= 0 Then
                For IElem = 1 To model.NumElements
                    Dim element = model.Mesh.Element(IElem)
                    If element.ComponentId = componentId Then
                        ' element.EType is used as the count of node slots, and element(i) gives
                        ' each node id for i from 1 upward.
                        For i = 1 To element.EType
                            nodeSet(element(i)) = 0
                        Next
                    End If
                Next
            End If
        Next

        For Each namedSelectionName In namedSelectionNames
            Dim namedSelection = model.NamedSelections.GetByName(namedSelectionName)
            If namedSelection IsNot Nothing Then
                For Each node As Integer In namedSelection.ToNodeSelection(model)
                    nodeSet(node) = 0
                Next
            End If
        Next

        Return nodeSet.Keys
    End Function

    ''' <summary>
    ''' Recomputes the value and stores it in fieldVariables under SingleValueId, records the error
    ''' text and flags the manager node for relabelling.
    ''' </summary>
    Public Sub Generate(model As ModelData, fieldVariables As SolutionVariableCollection)
        ' The old value is removed first, so no stale result for this id stays in the collection
        ' while EvaluateNative runs.
        fieldVariables.DeleteSingleValue(SingleValueId)
        Dim evaluationError As String = Nothing
        Dim val = EvaluateNative(model, fieldVariables, evaluationError)
        ' The check comes after evaluation, so evaluation still runs with None. Its result and
        ' message are then replaced by Nothing and "No variable specified.".
        If FieldVariableId = FieldVariableType.None Then
            val = Nothing
            evaluationError = "No variable specified."
        End If
        ErrorMessage = evaluationError
        fieldVariables(SingleValueId) = val
        ViewChanges.Manager = True
    End Sub

    Public ReadOnly Property OperandFieldVariableId As FieldVariableType
        Get
            Return FieldVariableId
        End Get
    End Property

    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure
End Class

''' <summary>
''' Adds the field variable's nodal values over the union of nodes from the named components and
''' named selections; the result keeps the variable's own quantity.
''' </summary>
Friend Class SolutionSum
    Inherits SolutionSingleValueFunction

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
    End Property
    Private _DisplayName As String = "Sum"

    Protected Overrides ReadOnly Property IconIndex As Integer
        Get
            Return _IconIndex
        End Get
    End Property
    Private _IconIndex As Integer = 81

    Protected Overrides ReadOnly Property functionId As frmIntegral.FunctionType
        Get
            Return _FunctionId
        End Get
    End Property
    Private _FunctionId As frmIntegral.FunctionType = frmIntegral.FunctionType.Sum

    ''' <summary>
    ''' Element name that WriteLimlFile uses for this type; each instance copies it into _TypeName.
    ''' </summary>
    Public Shared ReadOnly Property TypeNameShared As String
        Get
            Return _TypeNameShared
        End Get
    End Property
    Private Shared _TypeNameShared As String = "sum"

    Protected Overrides ReadOnly Property TypeName As String
        Get
            Return _TypeName
        End Get
    End Property
    Private _TypeName As String = TypeNameShared

    Public Sub New(singleValueId As Integer)
        MyBase.New(singleValueId)
    End Sub

    Public Sub New(xpiter As XPathNodeIterator, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), v33Strain As V33StrainConverter.Meaning)
        MyBase.New(xpiter, fieldVarInfo, AddressOf ConvertToResultQuantity, v33Strain)
    End Sub

    Protected Overrides Function DeepCopyDerived(newSingleValueId As Integer) As SolutionSingleValueFunction
        Return New SolutionSum(newSingleValueId)
    End Function

    ''' <summary>
    ''' Identity, because a sum of nodal values has the same quantity as the values.
    ''' </summary>
    Private Shared Function ConvertToResultQuantity(inputQuantityId As QuantityType) As QuantityType
        Return inputQuantityId
    End Function

    ''' <summary>
    ''' None gives Dimensionless without touching the project. Otherwise the quantity is looked up
    ''' in the project's PossibleFieldVariableInfo under fieldVariableId and passed through the
    ''' identity conversion.
    ''' </summary>
    Public Shared Function QuantityIdShared(fieldVariableId As FieldVariableType) As QuantityType
        If fieldVariableId = FieldVariableType.None Then
            Return QuantityType.Dimensionless
        Else
            Return ConvertToResultQuantity(CommonCode.Project.SolutionObjects.PossibleFieldVariableInfo()(fieldVariableId).Unit.Quantity)
        End If
    End Function

    Public Overrides Function QuantityId() As QuantityType
        Return QuantityIdShared(FieldVariableId)
    End Function

    ''' <summary>
    ''' Nodes with no value for this variable are skipped rather than counted as zero. For nodal
    ''' values 2, missing and 3, the sum is 5; an empty node set gives 0.
    ''' </summary>
    Public Shared Function EvaluateNativeShared(model As ModelData, fieldVariables As SolutionVariableCollection, fieldvariableId As FieldVariableType, componentNames As IEnumerable(Of String), namedSelectionNames As IEnumerable(Of String)) As Double
        Dim sum As Double = 0
        For Each Inode In SolutionSingleValueFunction.Nodes(model, componentNames, namedSelectionNames)
            Dim value = fieldVariables.NodeValueNullable(fieldvariableId, Inode)
            If value.HasValue Then
                sum += value.Value
            End If
        Next
        Return sum
    End Function

    ''' <summary>
    ''' errorMessage is never assigned on this path, so a sum reports an error only through
    ''' Generate's missing-variable check.
    ''' </summary>
    Public Overrides Function EvaluateNative(model As ModelData, fieldVariables As SolutionVariableCollection, ByRef errorMessage As String) As Double?
        Return EvaluateNativeShared(model, fieldVariables, FieldVariableId, ComponentNames, NamedSelectionNames)
    End Function

    ''' <summary>
    ''' Replaces the current selection with the function's nodes. Clearing first drops any earlier
    ''' picks, and the type is set to Nodes before node indices are marked.
    ''' </summary>
    Public Overrides Sub Activate(model As ModelData)
        model.NamedSelections.ClearCurrent()
        model.NamedSelections.CurrentType(model) = SelectionType.Nodes
        For Each Inode In SolutionSingleValueFunction.Nodes(model, ComponentNames, NamedSelectionNames)
            model.NamedSelections(Inode) = True
        Next
    End Sub
End Class

''' <summary>
''' Integrates the field variable over the faces of the named selections through
''' model.SurfaceIntegral; the result quantity is the variable's quantity times area.
''' </summary>
Friend Class SolutionSurfaceIntegral
    Inherits SolutionSingleValueFunction

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
    End Property
    Private _DisplayName As String = "Surface integral"

    Protected Overrides ReadOnly Property IconIndex As Integer
        Get
            Return _IconIndex
        End Get
    End Property
    Private _IconIndex As Integer = 79

    Protected Overrides ReadOnly Property functionId As frmIntegral.FunctionType
        Get
            Return _functionId
        End Get
    End Property
    Private _functionId As frmIntegral.FunctionType = frmIntegral.FunctionType.SurfaceIntegral

    Public Shared ReadOnly Property TypeNameShared As String
        Get
            Return _TypeNameShared
        End Get
    End Property
    Private Shared _TypeNameShared As String = "surfaceintegral"
    Protected Overrides ReadOnly Property TypeName As String
        Get
            Return _TypeName
        End Get
    End Property
    Private _TypeName As String = TypeNameShared

    Public Sub New(singleValueId As Integer)
        MyBase.New(singleValueId)
    End Sub

    Public Sub New(xpiter As XPathNodeIterator, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), v33Strain As V33StrainConverter.Meaning)
        MyBase.New(xpiter, fieldVarInfo, AddressOf ConvertToResultQuantity, v33Strain)
    End Sub

    Protected Overrides Function DeepCopyDerived(newSingleValueId As Integer) As SolutionSingleValueFunction
        Return New SolutionSurfaceIntegral(newSingleValueId)
    End Function
    ''' <summary>
    ''' Passed through UnitClass.MultiplyByArea because the integral accumulates value over face
    ''' area.
    ''' </summary>
    Private Shared Function ConvertToResultQuantity(inputQuantityId As QuantityType) As QuantityType
        Return UnitClass.MultiplyByArea(inputQuantityId)
    End Function

    Public Shared Function QuantityIdShared(fieldVariableId As FieldVariableType) As QuantityType
        If fieldVariableId = FieldVariableType.None Then
            Return QuantityType.Dimensionless
        Else
            Return ConvertToResultQuantity(CommonCode.Project.SolutionObjects.PossibleFieldVariableInfo()(fieldVariableId).Unit.Quantity)
        End If
    End Function

    Public Overrides Function QuantityId() As QuantityType
        Return QuantityIdShared(FieldVariableId)
    End Function

    ''' <summary>
    ''' Faces come only from the named selections. The False flag and errorMessage go straight to
    ''' model.SurfaceIntegral, which decides whether a value or Nothing comes back.
    ''' </summary>
    Public Shared Function EvaluateNativeShared(model As ModelData, fieldVariables As SolutionVariableCollection, fieldvariableId As FieldVariableType, namedSelectionNames As IEnumerable(Of String), ByRef errorMessage As String) As Double?
        Return model.SurfaceIntegral(SolutionSingleValueFunction.Faces(model, namedSelectionNames), fieldVariables, fieldvariableId, False, errorMessage)
    End Function

    Public Overrides Function EvaluateNative(model As ModelData, fieldVariables As SolutionVariableCollection, ByRef errorMessage As String) As Double?
        Return EvaluateNativeShared(model, fieldVariables, FieldVariableId, NamedSelectionNames, errorMessage)
    End Function

    ''' <summary>
    ''' Marks faces rather than nodes, matching the face set that EvaluateNative integrates over.
    ''' </summary>
    Public Overrides Sub Activate(model As ModelData)
        model.NamedSelections.ClearCurrent()
        model.NamedSelections.CurrentType(model) = SelectionType.Faces
        For Each face In SolutionSingleValueFunction.Faces(model, NamedSelectionNames)
            model.NamedSelections.CurrentSelectionHasFace(face) = True
        Next
    End Sub

End Class

''' <summary>
''' Divides the surface integral by the summed area of the same faces, giving an area-weighted mean
''' whose quantity equals the field variable's.
''' </summary>
Friend Class SolutionSurfaceMean
    Inherits SolutionSingleValueFunction

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
    End Property
    Private _DisplayName As String = "Surface mean"

    Protected Overrides ReadOnly Property IconIndex As Integer
        Get
            Return _IconIndex
        End Get
    End Property
    Private _IconIndex As Integer = 82

    Protected Overrides ReadOnly Property functionId As frmIntegral.FunctionType
        Get
            Return _functionId
        End Get
    End Property
    Private _functionId As frmIntegral.FunctionType = frmIntegral.FunctionType.SurfaceMean

    Public Shared ReadOnly Property TypeNameShared As String
        Get
            Return _TypeNameShared
        End Get
    End Property
    Private Shared _TypeNameShared As String = "surfacemean"
    Protected Overrides ReadOnly Property TypeName As String
        Get
            Return _TypeName
        End Get
    End Property
    Private _TypeName As String = TypeNameShared

    Public Sub New(singleValueId As Integer)
        MyBase.New(singleValueId)
    End Sub
    Public Sub New(xpiter As XPathNodeIterator, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), v33Strain As V33StrainConverter.Meaning)
        MyBase.New(xpiter, fieldVarInfo, AddressOf ConvertToResultQuantity, v33Strain)
    End Sub

    Protected Overrides Function DeepCopyDerived(newSingleValueId As Integer) As SolutionSingleValueFunction
        Return New SolutionSurfaceMean(newSingleValueId)
    End Function
    ''' <summary>
    ''' Identity: the integral's extra area factor is divided out again by the total area.
    ''' </summary>
    Private Shared Function ConvertToResultQuantity(inputQuantityId As QuantityType) As QuantityType
        Return inputQuantityId
    End Function

    Public Shared Function QuantityIdShared(fieldVariableId As FieldVariableType) As QuantityType
        If fieldVariableId = FieldVariableType.None Then
            Return QuantityType.Dimensionless
        Else
            Return ConvertToResultQuantity(CommonCode.Project.SolutionObjects.PossibleFieldVariableInfo()(fieldVariableId).Unit.Quantity)
        End If
    End Function

    Public Overrides Function QuantityId() As QuantityType
        Return QuantityIdShared(FieldVariableId)
    End Function

    Public Shared Function EvaluateNativeShared(model As ModelData, fieldVariables As SolutionVariableCollection, fieldvariableId As FieldVariableType, namedSelectionNames As IEnumerable(Of String), ByRef errorMessage As String) As Double?
        ' The same face collection feeds both the integral and the area sum, so numerator and
        ' denominator cover identical faces.
        Dim faces = SolutionSingleValueFunction.Faces(model, namedSelectionNames)
        ' Element poses are computed once for the whole model and indexed by ElemID for every face
        ' below.
        Dim elementPoses = model.ElementPoses(Nothing, Nothing)

        Dim surfaceIntegral = model.SurfaceIntegral(faces, fieldVariables, fieldvariableId, False, errorMessage)
        ' When the integral is Nothing, the area loop is skipped and Nothing is returned, leaving
        ' the message that SurfaceIntegral set in errorMessage.
        If surfaceIntegral.HasValue Then
            Dim totalArea As Double = 0
            ' Areas use non-deformed coordinates. For example, an integral of 12 over two faces of
            ' area 2 and 4 gives 12 / 6 = 2.
            For Each face In faces
                Dim currentElement = model.Element(face.ElemID)
                Dim coordinates = currentElement.GetAllCoordinatesNonDeformed(elementPoses(face.ElemID))
                totalArea += currentElement.AreaOfFace(face.FaceID, elementPoses(face.ElemID), coordinates)
            Next

            Return surfaceIntegral.Value / totalArea
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Highlights the same faces the mean is taken over, after clearing the current selection and
    ''' switching it to faces.
    ''' </summary>
    Public Overrides Sub Activate(model As ModelData)
        model.NamedSelections.ClearCurrent()
        model.NamedSelections.CurrentType(model) = SelectionType.Faces
        For Each face In SolutionSingleValueFunction.Faces(model, NamedSelectionNames)
            model.NamedSelections.CurrentSelectionHasFace(face) = True
        Next
    End Sub

    Public Overrides Function EvaluateNative(model As ModelData, fieldVariables As SolutionVariableCollection, ByRef errorMessage As String) As Double?
        Return EvaluateNativeShared(model, fieldVariables, FieldVariableId, NamedSelectionNames, errorMessage)
    End Function
End Class
