' Turns solved field variables into named, displayable solution variables for one model, grouping
' field-variable ids under component names. Derived classes supply the included ids, names,
' dependencies, valid element types and analysis compatibility. The base combines these into
' display names, builds the manager tree (macro, component, field variable, node or element
' values), and explains missing data with errors on the tree node. Each instance also holds UI
' state: expansion flags, active component, requested and resolved active field variable, and
' active thing. DeepCopy carries that state over, and the active-state setters invalidate contour
' plot textures. Unit quantities come from a fixed table of built-in field variables unless
' UnitQuantity is overridden.
Partial Friend MustInherit Class FieldMacroBase
    Implements ISolutionVariableMacro

    'Macros are in MacroCollection and generate field variables for the solution, for one model.

    '*** Attributes ***
    Protected _DisplayUnit As UnitClass
    ''' <summary>
    ''' Expansion of the macro's own manager node. ReadLimlFile loads it from the "expanded"
    ''' attribute, and ManagerTreeNodeShared applies it after all child nodes exist.
    ''' </summary>
    Private _ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' Holds only the component names whose nodes are expanded. Collapsing removes the key rather
    ''' than storing False, so ContainsKey is the only test the tree builder needs.
    ''' </summary>
    Private _ComponentNodesExpanded As New Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Same scheme as the component set, keyed by field-variable id. An id is present only while
    ''' its node is expanded.
    ''' </summary>
    Private _FieldVarNodesExpanded As New Dictionary(Of FieldVariableType, Boolean)
    ''' <summary>
    ''' Public rectangle that DeepCopy carries over to the copy.
    ''' </summary>
    Public UnitMouseOverArea As Rectangle
    ''' <summary>
    ''' Component name returned by ActiveComponent and passed to CombinedName when building the
    ''' active display name.
    ''' </summary>
    Protected _ActiveComponent As String
    ''' <summary>
    ''' The active id that actually exists in the last collection checked.
    ''' TryToSetActiveFieldVariable recomputes it each time ActiveFieldVariableId is read or
    ''' written.
    ''' </summary>
    Protected _ExistingActiveFieldVariableId As FieldVariableType = FieldVariableType.None 'if False since _SetActiveFieldVariableId doesn't exist, this is set to FacVarIdNone
    ''' <summary>
    ''' The id the user asked for. It is kept even when the current collection lacks it, so it
    ''' becomes active again as soon as a collection that has it is passed in.
    ''' </summary>
    Protected _SetActiveFieldVariableId As FieldVariableType = FieldVariableType.None
    ''' <summary>
    ''' Selects node values or element values for ActiveMaxAndMin. The default is node values.
    ''' </summary>
    Private _ActiveThing As SolutionVariableCollection.FieldVariableThingType = SolutionVariableCollection.FieldVariableThingType.NodeValues
    '--------------------

    Public MustOverride Function DeepCopyDerived() As FieldMacroBase
    ''' <summary>
    ''' Feeds the default Components, which makes one single-id component per entry. ErrorMessage
    ''' also reads it on other macros to test whether a dependency is present.
    ''' </summary>
    Public MustOverride Function IncludedFieldVariables() As IList(Of FieldVariableType) Implements ISolutionVariableMacro.IncludedFieldVariables
    ''' <summary>
    ''' Base name that MacroDisplayName returns unless a derived class overrides it.
    ''' </summary>
    Public MustOverride Function MacroNameForFile() As String
    ''' <summary>
    ''' UnitQuantity uses this id to pick the unit quantity, and ManagerTreeNodeShared compares it
    ''' against specific ids to decide which warnings and errors apply.
    ''' </summary>
    Public MustOverride ReadOnly Property MacroId As FieldVariableType Implements ISolutionVariableMacro.MacroId
    ''' <summary>
    ''' ErrorMessage matches each returned id against the MacroId of every macro in the project to
    ''' find dependencies that have no data.
    ''' </summary>
    Public MustOverride Function Dependencies(solver As SolverType) As IList(Of FieldVariableType) Implements ISolutionVariableMacro.Dependencies
    ''' <summary>
    ''' Returns bit flags. ErrorMessage tests them with And, both to filter the model's elements and
    ''' to list the compatible types by name.
    ''' </summary>
    Public MustOverride Function ValidElementTypes(solver As SolverType) As ElementType
    ''' <summary>
    ''' ErrorMessage calls this twice: once with the solved model's settings and once with the
    ''' modeler's current settings, to choose the wording of the incompatibility message.
    ''' </summary>
    Public MustOverride Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean Implements ISolutionVariableMacro.ValidityAnalysisType

    ''' <summary>
    ''' FieldVariableSubNameForDisplay suppresses this sub name when only one field variable of the
    ''' component is present.
    ''' </summary>
    Public Shared SolidsSubName As String = "solids"
    ''' <summary>
    ''' Shared sub-name string kept alongside SolidsSubName; this class compares only SolidsSubName.
    ''' </summary>
    Public Shared RealSubName As String = "real"
    ''' <summary>
    ''' Shared sub-name string kept alongside SolidsSubName; this class compares only SolidsSubName.
    ''' </summary>
    Public Shared ImaginarySubName As String = "imaginary"

    '*** Shared shortcut methods ***
    Public Function ActiveCombinedNameSubNameForDisplay(fieldVariables As SolutionVariableCollection) As String Implements ISolutionVariableMacro.ActiveCombinedNameSubNameForDisplay
        ' Uses the requested id rather than the resolved one, so the name follows the user's
        ' choice even when the collection lacks that variable. Passing the collection selects the
        ' display form of the sub name.
        Return CombinedName(_SetActiveFieldVariableId, _ActiveComponent, fieldVariables)
    End Function
    ''' <summary>
    ''' Builds the name from MacroNameForCombining, then adds the component name if there are
    ''' several components, then the sub name. Example: Components {"X":[DisplacementX],
    ''' "Y":[DisplacementY]} with DisplacementY and no component given. The search finds "Y", the
    ''' count of 2 appends " Y", and a non-empty sub name is appended after that.
    ''' </summary>
    Public Overloads Function CombinedName(fieldVariableId As FieldVariableType, Optional componentName As String = vbNullString, Optional fieldVariables As SolutionVariableCollection = Nothing) As String Implements ISolutionVariableMacro.CombinedName
        'from the full macro name, the field variable name, and the component names, generate a name with the component names and field variables added as appropriate
        Dim macroName As String = MacroNameForCombining()
        ' vbNullString is Nothing, so the default argument takes this branch. Every component is
        ' scanned, and if the id appears under several names the last match wins.
        If String.IsNullOrEmpty(componentName) Then
            For Each name As String In Components.Keys
                For Each fieldVarId As FieldVariableType In Components(name)
                    If fieldVarId = fieldVariableId Then
                        componentName = name
                    End If
                Next
            Next
        End If
        ' Still Nothing means the id belongs to no component, and only the bare macro name is
        ' returned.
        If componentName IsNot Nothing Then
            ' With a single component the component name would add nothing, so it is appended only
            ' when there are two or more.
            If Components.Count > 1 Then macroName += " " + componentName
            ' None means no particular field variable, so no sub name is added.
            If fieldVariableId <> FieldVariableType.None Then
                Dim subName As String
                If fieldVariables IsNot Nothing Then
                    ' The display form can return "" for "solids" when that component has only one
                    ' present variable.
                    subName = FieldVariableSubNameForDisplay(fieldVariableId, fieldVariables, componentName)
                Else
                    'used in XFieldMacro
                    subName = FieldVariableSubName(fieldVariableId)
                End If
                ' An empty sub name is skipped, so the result never ends with a stray space.
                If subName <> "" Then macroName += " " + subName
            End If
        End If
        Return macroName
    End Function
    ''' <summary>
    ''' Delegates to the shared builder with Me, so the same tree logic serves any
    ''' ISolutionVariableMacro.
    ''' </summary>
    Public Function ManagerTreeNode(fieldVariables As SolutionVariableCollection, solutionModel As ModelData, modelerModel As ModelData, modelerStressStiffening As Boolean, hasSectionForces As Boolean, modelerHasElasticSupport As Boolean) As Windows.Forms.TreeNode Implements ISolutionObjectNonGlobal.ManagerTreeNode
        Return ManagerTreeNodeShared(fieldVariables, solutionModel, modelerModel, modelerStressStiffening, hasSectionForces, modelerHasElasticSupport, Me)
    End Function

    ''' <summary>
    ''' Builds macro, component, field-variable and thing nodes, each with its own
    ''' SolutionVariableMacroOperations narrowed by SetLevel calls. A level with exactly one child
    ''' that has data is folded into its parent. The parent's node and operations object are then
    ''' reused, so the deeper SetLevel call narrows the parent's operations further. Errors are then
    ''' reported on the macro node, and a generic explanation is added when no data was found.
    ''' </summary>
    Public Shared Function ManagerTreeNodeShared(fieldVariables As SolutionVariableCollection, solutionModel As ModelData, modelerModel As ModelData, modelerStressStiffening As Boolean, hasSectionForces As Boolean, modelerHasElasticSupport As Boolean, macro As ISolutionVariableMacro) As Windows.Forms.TreeNode
        'rewrite for solution macros 180901
        Dim numIncludedComponents As Integer = 0
        ' Counts components with at least one present variable, stopping at the first hit so each
        ' component counts once. Example: {X:[a], Y:[b], Z:[c]} with a and c present gives 2, so
        ' separate component nodes are created.
        For Each componentName As String In macro.Components.Keys
            For Each fieldVarId As FieldVariableType In macro.Components(componentName)
                If fieldVariables.HasVariable(fieldVarId) Then
                    numIncludedComponents += 1
                    Exit For
                End If
            Next
        Next

        ' Operations object for the macro node. Later levels reuse it whenever they collapse into
        ' the macro node.
        Dim macroOperations As New SolutionVariableMacroOperations(CommonCode.Project, macro, fieldVariables)
        Dim imageIndex As Integer = macro.IconIndex(False)
        ' Compares the macro's no-data icon with the base class's no-data index. The result is
        ' True only for macros whose override returns a different icon, and that icon is then
        ' preserved on the macro node below.
        Dim haveDataFlag As Boolean = imageIndex <> 33
        Dim name As String = macro.MacroDisplayName()
        ' Or evaluates both sides, which is harmless here. For the two nonlinear 3D analysis
        ' types, strain and principal strain macros get " (logarithmic)" appended to their display
        ' name.
        If (macro.MacroId = FieldVariableType.StrainXX Or macro.MacroId = FieldVariableType.PrincipalStrain1) AndAlso
                (solutionModel.AnalysisType = AnalysisTypeType.Nonlinear3D Or solutionModel.AnalysisType = AnalysisTypeType.NonlinearDynResp3D) Then
            name += " (logarithmic)"
        End If
        Dim macroTreeNode As New ManagerCustomTreeNode(name, macroOperations, imageIndex, "")
        Dim anyComponentHasData As Boolean = False 'if any component has data we won't display that it lacks data on this macro level, since the error will be on a higher level
        ' For global macros, presence of any variable already counts as data. Otherwise the flag
        ' is set only later, when node or element values exist.
        If TypeOf macro Is GlobalMacro Then
            For Each componentName As String In macro.Components.Keys
                For Each fieldVarId As FieldVariableType In macro.Components(componentName)
                    If fieldVariables.HasVariable(fieldVarId) Then
                        anyComponentHasData = True
                        ' Exit For leaves only the inner loop. The outer loop keeps running, but
                        ' the flag is already True.
                        Exit For
                    End If
                Next
            Next
        End If

        ' Set before any children are built, so the macro node's operations start at macro level
        ' and are narrowed only if a lower level collapses into it.
        macroOperations.SetLevelMacro()
        For Each componentName As String In macro.Components.Keys
            'field variables for each component
            Dim fieldVarIds As List(Of FieldVariableType) = macro.Components(componentName)
            ' Counts this component's present variables. A component with zero present variables
            ' gets no node and is skipped entirely.
            Dim numIncludedFieldVars = 0
            For Each fieldVarId As FieldVariableType In fieldVarIds
                If fieldVariables.HasVariable(fieldVarId) Then numIncludedFieldVars += 1
            Next

            If numIncludedFieldVars > 0 Then
                ' Any component with data switches the macro icon to its has-data form.
                macroTreeNode.IconIndex = macro.IconIndex(True)
                Dim macroOperations_ As SolutionVariableMacroOperations
                Dim managerCustomTreeNode_ As ManagerCustomTreeNode
                ' With only one component carrying data, the macro node stands in for it. If the
                ' macro defines several components, the node text becomes the combining name plus
                ' that component's name, e.g. "Name Y".
                If numIncludedComponents = 1 Then
                    macroOperations_ = macroOperations
                    managerCustomTreeNode_ = macroTreeNode
                    If macro.Components.Count > 1 Then macroTreeNode.Text = macro.MacroNameForCombining & " " & componentName
                Else
                    ' Several components carry data, so each gets its own child node with icon 3
                    ' and its own operations object.
                    macroOperations_ = New SolutionVariableMacroOperations(CommonCode.Project, macro, fieldVariables)
                    managerCustomTreeNode_ = New ManagerCustomTreeNode(componentName, macroOperations_, 3, "")
                    ' Restores the expansion the user left, using the stored set of expanded
                    ' component names.
                    If macro.ComponentNodesExpanded.ContainsKey(componentName) Then managerCustomTreeNode_.Expand()
                    macroTreeNode.Nodes.Add(managerCustomTreeNode_)
                End If
                ' A global macro whose component has one variable shows that value beside the
                ' name. And evaluates both sides here.
                If TypeOf macro Is GlobalMacro And fieldVarIds.Count = 1 Then 'If there is one field variable in the macro put the global value next to the macro name in the manager
                    'GlobalMoments adds "original" or units to the name, so we can't have options when adding values here
                    Dim additionalText As String = ""
                    Dim globalValue As Double? = fieldVariables.GlobalValue(fieldVarIds(0))
                    Dim displayUnit As UnitClass = macro.DisplayUnit(fieldVarIds(0))
                    ' The value is appended only if one exists, a display unit exists, and the
                    ' solution has no time steps. It is converted to user units and formatted by
                    ' PrettyString with 3 as the second argument, e.g. " <value unit>".
                    If globalValue.HasValue And displayUnit IsNot Nothing And solutionModel.TimeSteps.Count = 0 Then
                        additionalText = " <" & displayUnit.PrettyString(displayUnit.ConvertToUser(globalValue.Value), 3) & ">"
                    End If
                    ' Appended to the component node, which is the macro node itself when
                    ' components were collapsed.
                    managerCustomTreeNode_.Text &= additionalText
                End If
                ' When the component node was collapsed into the macro node, this narrows the
                ' shared macro-level operations object to the component.
                macroOperations_.SetLevelComponent(componentName)
                For Each fieldVarId As FieldVariableType In fieldVarIds
                    If fieldVariables.HasVariable(fieldVarId) Then
                        Dim macroOperations__ As SolutionVariableMacroOperations
                        Dim managerCustomTreeNode__ As ManagerCustomTreeNode
                        ' With a single present variable, the field-variable level folds into the
                        ' component node, and its display sub name is appended to that node's
                        ' text.
                        If numIncludedFieldVars = 1 Then
                            macroOperations__ = macroOperations_
                            managerCustomTreeNode__ = managerCustomTreeNode_
                            Dim subName As String = macro.FieldVariableSubNameForDisplay(fieldVarId, fieldVariables, componentName)
                            If subName <> "" Then managerCustomTreeNode_.Text &= " " & subName
                        Else
                            macroOperations__ = New SolutionVariableMacroOperations(CommonCode.Project, macro, fieldVariables)
                            ' Several variables are present, so each gets a child node titled by
                            ' its display sub name, with expansion restored from the stored id
                            ' set.
                            managerCustomTreeNode__ = New ManagerCustomTreeNode(macro.FieldVariableSubNameForDisplay(fieldVarId, fieldVariables, componentName), macroOperations__, "")
                            If macro.FieldVarNodesExpanded.ContainsKey(fieldVarId) Then managerCustomTreeNode__.Expand()
                            managerCustomTreeNode_.Nodes.Add(managerCustomTreeNode__)
                        End If
                        ' Narrows either a new operations object or, when collapsed, the reused
                        ' component or macro one.
                        macroOperations__.SetLevelFieldVar(fieldVarId)
                        ' Gives the field-variable node icon 3 unless it is the macro node itself
                        ' and the macro has its own has-data icon, which is then kept.
                        If Not (managerCustomTreeNode__ Is macroTreeNode And haveDataFlag) Then managerCustomTreeNode__.IconIndex = 3
                        ' Visits node values first, then element values. Either kind may be
                        ' missing for a given variable.
                        For Each thingType As SolutionVariableCollection.FieldVariableThingType In {SolutionVariableCollection.FieldVariableThingType.NodeValues, SolutionVariableCollection.FieldVariableThingType.ElementValues}
                            If fieldVariables.Item(fieldVarId, thingType) IsNot Nothing Then
                                Dim macroOperations___ As SolutionVariableMacroOperations
                                Dim managerCustomTreeNode___ As ManagerCustomTreeNode
                                ' When the variable has only one kind of values, the thing level
                                ' folds into the field-variable node instead of creating a child.
                                If fieldVariables.OnlyThingId(fieldVarId) IsNot Nothing Then
                                    macroOperations___ = macroOperations__
                                    managerCustomTreeNode___ = managerCustomTreeNode__
                                Else
                                    ' Both kinds exist, so each gets a child node titled "Node
                                    ' values" or "Element values".
                                    macroOperations___ = New SolutionVariableMacroOperations(CommonCode.Project, macro, fieldVariables)
                                    Dim name_ As String
                                    Select Case thingType
                                        Case SolutionVariableCollection.FieldVariableThingType.NodeValues
                                            name_ = "Node values"
                                        Case SolutionVariableCollection.FieldVariableThingType.ElementValues
                                            name_ = "Element values"
                                    End Select
                                    managerCustomTreeNode___ = New ManagerCustomTreeNode(name_, macroOperations___, "")
                                    managerCustomTreeNode__.Nodes.Add(managerCustomTreeNode___)
                                End If
                                ' The deepest level is the values object itself, retrieved from
                                ' the collection for this id and thing.
                                macroOperations___.SetLevelThing(fieldVariables.Item(fieldVarId, thingType))
                                ' Icon 31 marks node values and 32 marks element values. The macro
                                ' node keeps its own icon under the same condition as the
                                ' field-variable level.
                                If Not (managerCustomTreeNode___ Is macroTreeNode And haveDataFlag) Then
                                    Select Case thingType
                                        Case SolutionVariableCollection.FieldVariableThingType.NodeValues
                                            managerCustomTreeNode___.IconIndex = 31
                                        Case SolutionVariableCollection.FieldVariableThingType.ElementValues
                                            managerCustomTreeNode___.IconIndex = 32
                                    End Select
                                End If
                                ' Any node or element values found count as data, which suppresses
                                ' the generic ErrorMessage at the end.
                                anyComponentHasData = True
                            End If
                        Next
                    End If
                Next
            End If
        Next
        Dim reportedError As Boolean = False 'Don't report the not-used error if any other error, etc,  is reported at a higher level
        ' Stress macros are flagged fatal when the modeler applies stress stiffening. And
        ' evaluates all operands here.
        If modelerStressStiffening And macro.IsStress Then
            macroTreeNode.ReportError("Stress is not generated when stress stiffening is applied.", ErrorSeverity.Fatal)
            reportedError = True
        End If
        ' For CCX without Femaster, section force macros in the model block stress. The message
        ' lists their display names, e.g. "A, B, C".
        If modelerModel.Solver = SolverType.CCX And Not modelerModel.Femaster And hasSectionForces And macro.IsStress Then
            Dim joinedString As String = ""
            Dim first As Boolean = True
            For Each sectionMacroId As FieldVariableType In SolutionObjectCollection.SectionForcesMacroIds()
                ' The first flag stops a separator from appearing before the first name.
                joinedString += If(first, "", ", ") + FieldMacroCommon.DisplayNameStatic(sectionMacroId)
                first = False
            Next
            macroTreeNode.ReportError("Stress is not available with the CCX solver when any of these are present: " + joinedString + ".", ErrorSeverity.Fatal)
            reportedError = True
        End If
        ' Only a warning: reportedError stays unchanged, so the generic missing-data message can
        ' still follow.
        If modelerModel.Solver = SolverType.CCX And macro.MacroId = FieldVariableType.ExternalForceMag And modelerHasElasticSupport Then
            macroTreeNode.ReportError(macro.MacroDisplayName + " on elastic supports may not be included.", ErrorSeverity.Warning)
        End If
        ' A warning about external force magnitude that depends on the solved model's flags, not
        ' the modeler's.
        If macro.MacroId = FieldVariableType.ExternalForceMag And solutionModel.HasRotationBoundaryConditionsOnCcxShells And solutionModel.HasCCXElasticContact Then
            macroTreeNode.ReportError(CommonUtilities.Capitalize(macro.MacroDisplayName) & " may be incorrect on shell nodes with rotational DOF constraints because there is elastic contact in the same model.", ErrorSeverity.Warning)
        End If
        ' Fatal, and it suppresses the generic message. Contact state for elastic contacts with
        ' CCX is rejected when the model has time steps.
        If macro.MacroId = FieldVariableType.ContactState And solutionModel.Solver = SolverType.CCX And solutionModel.HasTime() And solutionModel.HasCCXElasticContact Then
            macroTreeNode.ReportError(CommonUtilities.Capitalize(macro.MacroDisplayName) & " for elastic contacts is not available with the " & ModelData.SolverName(SolverType.CCX) & " solver and time steps.", ErrorSeverity.Fatal)
            reportedError = True
        End If
        If (solutionModel.NumNodes > 0 AndAlso CommonCode.HasAcousticDisplacement AndAlso macro.MacroId = FieldVariableType.DisplacementMag) And (solutionModel.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Or solutionModel.AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D) Then
            'Mark displacement on acoustic elements as an error when there is no density in the material.  We don't want to 
            'use PowMacro because that would change the name in the manager, so we manually check the materials here.
            Dim nonzeroDensity As Boolean = False
            ' Any component whose material has a nonzero first density clears the error.
            ' Components without a material are skipped.
            For Each componentItem As Component In solutionModel.Components.Items
                If componentItem.Material IsNot Nothing AndAlso CommonUtilities.NonZero(componentItem.Material.Prop(MaterialProp.FirstDensity)) Then
                    nonzeroDensity = True
                End If
            Next
            If Not nonzeroDensity Then
                macroTreeNode.ReportError(CommonUtilities.Capitalize(macro.MacroDisplayName) & " requires a nonzero material density.", ErrorSeverity.Fatal)
                reportedError = True
            End If
        End If
        ' Only a warning: the macro still builds normally.
        If macro.MacroId = FieldVariableType.TwistAngle Then
            macroTreeNode.ReportError(CommonUtilities.Capitalize(macro.MacroDisplayName) & " is deprecated.", ErrorSeverity.Warning)
        End If
        ' The generic explanation is added only when no data was found, the model has nodes, and
        ' no fatal error was already reported above.
        If Not anyComponentHasData And solutionModel.NumNodes > 0 And Not reportedError Then
            macro.ErrorMessage(fieldVariables, solutionModel, modelerModel.AnalysisType, modelerModel.Solver, macroTreeNode)
        End If
        ' Expansion is applied last, after every child node has been added.
        If macro.ManagerNodeExpanded Then macroTreeNode.Expand()
        Return macroTreeNode
    End Function

    ''' <summary>
    ''' Explains missing data in fixed order: incompatible analysis or solver, then no elements of a
    ''' valid type, then missing dependencies. If none of these applies, it reports "Unknown
    ''' reason." Only the first matching cause is reported.
    ''' </summary>
    Public Overridable Sub ErrorMessage(fieldVariables As SolutionVariableCollection, model As ModelData, modelerAnalysisType As AnalysisTypeType, modelerSolver As SolverType, macroNode As ManagerCustomTreeNode) Implements ISolutionVariableMacro.ErrorMessage
        'add an error to the manager tree or sub-node depending on where we are.  If here, we know that there are no field variables of this macro type included. 
        'validityAnalysisType is now always called from nonlinearEndRun, so I am changing all calls so the error is displayed the same for all macros.
        If Not Me.ValidityAnalysisType(model.AnalysisType, model.Solver) Then
            'This macro is not valid for the analysis type of the analysis, and we should hide it?
            Dim returnString As String = "Not compatible with the " + ModelData.AnalysisTypeName(model.AnalysisType) + " analysis type and " + ModelData.SolverName(model.Solver) + " solver"
            ' The modeler's current settings are compatible, so the message tells the user to
            ' solve again. Otherwise only the incompatibility is reported.
            If ValidityAnalysisType(modelerAnalysisType, modelerSolver) Then
                macroNode.ReportError(returnString + " used for this solution. Solve again to generate values.", ErrorSeverity.Fatal)
                Exit Sub
            Else
                macroNode.ReportError(returnString + ".", ErrorSeverity.Fatal)
                Exit Sub
            End If
        End If
        'Nothing was included from the macro.  Is it because there are no elements to generate data for, or because of something else?
        Dim validTypes As ElementType = Me.ValidElementTypes(model.Solver)
        ' Filters all dimensions of the model's elements by the valid type flags. An empty result
        ' means nothing could have produced values.
        If Not New FilteredElements(model, Dimension.All, validTypes).Any Then
            'no elements of a valid element 
            Dim returnString As String = ""
            ' Each flag bit adds one tab-indented line. Example: Beam Or Truss yields a "Beam"
            ' line followed by a "Truss" line.
            If (validTypes And ElementType.Beam) <> 0 Then returnString += vbTab + "Beam" + vbNewLine
            If (validTypes And ElementType.Truss) <> 0 Then returnString += vbTab + "Truss" + vbNewLine
            If (validTypes And ElementType.SpringDamperGap) <> 0 Then returnString += vbTab + "Spring, damper, or gap" + vbNewLine
            If (validTypes And ElementType.Shell) <> 0 Then returnString += vbTab + "Shell" + vbNewLine
            If (validTypes And ElementType.Continuum) <> 0 Then returnString += vbTab + "Continuum" + vbNewLine
            If (validTypes And ElementType.Resistor) <> 0 Then returnString += vbTab + "Resistor defined by resistance" + vbNewLine
            If (validTypes And ElementType.DCBeam) <> 0 Then returnString += vbTab + "Resistor defined by conductivity" + vbNewLine
            If (validTypes And ElementType.SixDofSpring) <> 0 Then returnString += vbTab + "6 DOF spring" + vbNewLine
            If (validTypes And ElementType.Other) <> 0 Then returnString += vbTab + "Unknown" + vbNewLine
            macroNode.ReportError("No compatible element types are present in the solution. Compatible element types are:" & vbNewLine & returnString, ErrorSeverity.Fatal)
        Else
            ' Collects display names of dependencies that have no data in this collection.
            Dim missingDependents As New List(Of String)
            For Each dependentId As FieldVariableType In Dependencies(model.Solver)
                Dim present As Boolean = False
                ' Searches every ISolutionVariableMacro in the project. A dependency counts as
                ' present if any macro with that MacroId has any included variable in the
                ' collection.
                For Each fieldMacro As ISolutionVariableMacro In CommonCode.Project.SolutionObjects().TypeItems(Of ISolutionVariableMacro)
                    If fieldMacro.MacroId = dependentId Then
                        For Each fieldVarId As FieldVariableType In fieldMacro.IncludedFieldVariables
                            If fieldVariables.HasVariable(fieldVarId) Then present = True
                        Next
                    End If
                Next
                ' A dependency also counts as missing when no macro with its id exists in the
                ' project at all.
                If Not present Then
                    missingDependents.Add(SolutionObjectCollection.MacroDisplayName(dependentId))
                End If
            Next
            If missingDependents.Count > 0 Then
                Dim returnString As String = ""
                For Each dependentName As String In missingDependents
                    returnString += vbTab + dependentName + vbNewLine
                Next
                ' Lists every missing dependency, one tab-indented line each, under a single fatal
                ' error.
                macroNode.ReportError("Solution variables this depends on are not present in the solution. They are some or all of: " + vbNewLine + returnString, ErrorSeverity.Fatal)
            Else
                ' Elements exist and all dependencies have data, yet nothing was produced, so no
                ' specific cause is given.
                macroNode.ReportError("Unknown reason.", ErrorSeverity.Fatal)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The default empty sub name makes CombinedName and the tree add nothing after the component
    ''' name.
    ''' </summary>
    Public Overridable Function FieldVariableSubName(fieldVariableId As FieldVariableType) As String
        Return ""
    End Function
    ''' <summary>
    ''' Precondition: componentName must be a key of Components, or the dictionary lookup throws.
    ''' Example: a component holds two ids whose sub name is "solids". If only one of them is
    ''' present the result is "", otherwise "solids".
    ''' </summary>
    Public Overridable Function FieldVariableSubNameForDisplay(fieldVariableId As FieldVariableType, fieldVariables As SolutionVariableCollection, componentName As String) As String Implements ISolutionVariableMacro.FieldVariableSubNameForDisplay
        'if FieldVariableSubName is "solids" and only one field variable in this component is being solved, return "", otherwise look to next higher level and warn about missing results.
        Dim subName As String = FieldVariableSubName(fieldVariableId)
        If subName = SolidsSubName Then
            Dim numPresentFieldVars As Integer = 0
            For Each varId As FieldVariableType In Components(componentName)
                If fieldVariables.HasVariable(varId) Then numPresentFieldVars += 1
            Next
            If numPresentFieldVars = 1 Then Return ""
        End If
        Return subName
    End Function
    Public Overridable ReadOnly Property IconIndex(hasData As Boolean) As Integer Implements ISolutionVariableMacro.IconIndex
        Get
            ' Returns 3 when there is data and 33 when there is not. ManagerTreeNodeShared
            ' compares overrides against this 33 to decide whether the macro keeps its own icon.
            Return If(hasData, 3, 33)
        End Get
    End Property
    ''' <summary>
    ''' Stores the macro node's state, which is applied when the tree is rebuilt.
    ''' </summary>
    Public Sub StoreExpandedState(isExpanded As Boolean) Implements ISolutionVariableMacro.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
    ''' <summary>
    ''' Expanding adds the name and collapsing removes it, so the set holds only expanded component
    ''' names.
    ''' </summary>
    Public Sub StoreComponentExpandedState(componentName As String, isExpanded As Boolean) Implements ISolutionVariableMacro.StoreComponentExpandedState
        If isExpanded Then
            ComponentNodesExpanded(componentName) = True
        Else
            ComponentNodesExpanded.Remove(componentName)
        End If
    End Sub
    ''' <summary>
    ''' Same add-or-remove scheme as StoreComponentExpandedState, keyed by field-variable id.
    ''' </summary>
    Public Sub StoreFieldVarExpandedState(fieldVariableId As FieldVariableType, isExpanded As Boolean) Implements ISolutionVariableMacro.StoreFieldVarExpandedState
        If isExpanded Then
            FieldVarNodesExpanded(fieldVariableId) = True
        Else
            FieldVarNodesExpanded.Remove(fieldVariableId)
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty list, so field macros add no points to any bounding computation.
    ''' </summary>
    Public Function BoundingPoints() As IEnumerable(Of VectorDouble) Implements ISolutionObject.BoundingPoints
        Return New List(Of VectorDouble)
    End Function
    ''' <summary>
    ''' The derived class builds the instance, then the base state is copied. Both dictionaries are
    ''' rebuilt as new instances, so expanding a node on the copy does not affect the original.
    ''' </summary>
    Public Function DeepCopy() As ISolutionObject Implements ISolutionObject.DeepCopy
        Dim item As FieldMacroBase = DeepCopyDerived()
        With item
            'have every class duplicate its variables but not new and old things
            ._DisplayUnit = If(_DisplayUnit Is Nothing, Nothing, _DisplayUnit.DeepCopy())
            .ManagerNodeExpanded = ManagerNodeExpanded
            .ComponentNodesExpanded = New Dictionary(Of String, Boolean)(ComponentNodesExpanded)
            .FieldVarNodesExpanded = New Dictionary(Of FieldVariableType, Boolean)(FieldVarNodesExpanded)
            ._ExistingActiveFieldVariableId = _ExistingActiveFieldVariableId
            ._SetActiveFieldVariableId = _SetActiveFieldVariableId
            ._ActiveThing = _ActiveThing
            .UnitMouseOverArea = UnitMouseOverArea
        End With
        Return item
    End Function
    ''' <summary>
    ''' Makes one component per included id, keyed by its short name. Example: ids DisplacementX and
    ''' DisplacementY give two single-id components. Two ids with the same short name leave only the
    ''' later one.
    ''' </summary>
    Public Overridable Function Components() As Dictionary(Of String, List(Of FieldVariableType)) Implements ISolutionVariableMacro.Components
        Dim output As New Dictionary(Of String, List(Of FieldVariableType))
        For Each fieldVarId As FieldVariableType In IncludedFieldVariables()
            output(FieldVariableNames.GetInstance().FieldVariableShortName(fieldVarId)) = New List(Of FieldVariableType) From {fieldVarId}
        Next
        Return output
    End Function
    ''' <summary>
    ''' Empty in this class.
    ''' </summary>
    Public Sub SaveOnSolve(userPathify As DelegateStringToString, model As ModelData, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), reportError As DelegateStringSub, configurationName As String) Implements ISolutionObject.SaveOnSolve
        'do nothing - included in all classes but only used in Commandmacro
    End Sub
    ''' <summary>
    ''' Reads only the base attributes. A missing or empty "displayunit" keeps the current unit, and
    ''' "expanded" is converted with WordToBool.
    ''' </summary>
    Public Overridable Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator) Implements ISolutionObject.ReadLimlFile
        Dim displayUnitString As String = xpiter.Current.GetAttribute("displayunit", "")
        If Not String.IsNullOrEmpty(displayUnitString) Then
            ' The unit is created for this macro's quantity first, so the file string is
            ' interpreted within that quantity.
            _DisplayUnit = New UnitClass(UnitQuantity)
            _DisplayUnit.SetFromFileString(displayUnitString)
        End If
        ManagerNodeExpanded = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("expanded", ""))
    End Sub
    ''' <summary>
    ''' Overridable so macros that may legitimately repeat can return False.
    ''' </summary>
    Public Overridable Function IsUnique() As Boolean Implements ISolutionVariableMacro.IsUnique
        Return True 'Most macros are unique.  PowMacros with the same internal field variables can be duplicated by editing a field variable.
    End Function
    '-----------------------

    '*** Get and set methods ***
    Public Property ManagerNodeExpanded As Boolean Implements ISolutionVariableMacro.ManagerNodeExpanded
        Get
            Return _ManagerNodeExpanded
        End Get
        Set(value As Boolean)
            _ManagerNodeExpanded = value
        End Set
    End Property
    Public Property ComponentNodesExpanded As Dictionary(Of String, Boolean) Implements ISolutionVariableMacro.ComponentNodesExpanded
        Get
            Return _ComponentNodesExpanded
        End Get
        Set(value As Dictionary(Of String, Boolean))
            _ComponentNodesExpanded = value
        End Set
    End Property
    Public Property FieldVarNodesExpanded As Dictionary(Of FieldVariableType, Boolean) Implements ISolutionVariableMacro.FieldVarNodesExpanded
        Get
            Return _FieldVarNodesExpanded
        End Get
        Set(value As Dictionary(Of FieldVariableType, Boolean))
            _FieldVarNodesExpanded = value
        End Set
    End Property
    ''' <summary>
    ''' Creates the unit lazily from UnitQuantity and returns the same unit for every id, ignoring
    ''' the argument. Though Private, it is reachable through the interface's DisplayUnit, as
    ''' ManagerTreeNodeShared uses it.
    ''' </summary>
    Private ReadOnly Property DisplayUnitOnlyOne(fieldVariableId As FieldVariableType) As UnitClass Implements ISolutionVariableMacro.DisplayUnit
        Get
            If _DisplayUnit Is Nothing Then
                _DisplayUnit = New UnitClass(UnitQuantity())
            End If
            Return _DisplayUnit
        End Get
    End Property
    ''' <summary>
    ''' The getter re-resolves against the given collection, returning None when the requested id is
    ''' absent. The setter records the request, resolves it, and invalidates contour textures so
    ''' plots redraw.
    ''' </summary>
    Public Property ActiveFieldVariableId(fieldVariables As SolutionVariableCollection) As FieldVariableType Implements ISolutionVariableMacro.ActiveFieldVariableId
        Get
            TryToSetActiveFieldVariable(fieldVariables)
            Return _ExistingActiveFieldVariableId
        End Get
        Set(value As FieldVariableType)
            _SetActiveFieldVariableId = value
            TryToSetActiveFieldVariable(fieldVariables)
            SlimDXCommon.InvalidateContourPlotTextures()
        End Set
    End Property
    ''' <summary>
    ''' Copies the requested id when the collection has it, otherwise falls back to None. The
    ''' request itself is never cleared here.
    ''' </summary>
    Private Sub TryToSetActiveFieldVariable(fieldVariables As SolutionVariableCollection)
        If fieldVariables.HasVariable(_SetActiveFieldVariableId) Then
            _ExistingActiveFieldVariableId = _SetActiveFieldVariableId
        Else
            _ExistingActiveFieldVariableId = FieldVariableType.None
        End If
    End Sub
    ''' <summary>
    ''' The setter invalidates contour textures because the plotted values change between node and
    ''' element values.
    ''' </summary>
    Public Property ActiveThing As SolutionVariableCollection.FieldVariableThingType Implements ISolutionVariableMacro.ActiveThing
        'I lack a better place to store this for each field variable so I store here
        Get
            Return _ActiveThing
        End Get
        Set(value As SolutionVariableCollection.FieldVariableThingType)
            _ActiveThing = value
            SlimDXCommon.InvalidateContourPlotTextures()
        End Set
    End Property
    ''' <summary>
    ''' Replaces the display unit with the new system's unit for this macro's quantity instead of
    ''' converting the old unit object.
    ''' </summary>
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements ISolutionVariableMacro.ChangeUnits
        'Change the unit to the unit system used in the new model
        'Mesh must be updated first since groups change
        _DisplayUnit = newSystem.UnitOf(UnitQuantity)
    End Sub
    ''' <summary>
    ''' The default display name is the file name. Derived classes can add text.
    ''' </summary>
    Public Overridable Function MacroDisplayName() As String Implements ISolutionVariableMacro.MacroDisplayName
        'Add text in derived classes
        Return MacroNameForFile()
    End Function
    ''' <summary>
    ''' Used by CombinedName and by the collapsed macro node's text. The default is the display
    ''' name.
    ''' </summary>
    Public Overridable Function MacroNameForCombining() As String Implements ISolutionVariableMacro.MacroNameForCombining
        Return MacroDisplayName()
    End Function
    ''' <summary>
    ''' Returns Nothing when no requested variable is present. Otherwise the collection is expected
    ''' to hold values for the active id and ActiveThing, since MaxAndMin is read from that item
    ''' directly.
    ''' </summary>
    Public Overridable Function ActiveMaxAndMin(fieldVariables As SolutionVariableCollection) As MaxAndMinClass Implements ISolutionVariableMacro.ActiveMaxAndMin
        'return the max and min for the active variable/variable of the active thing
        'we now specify which component each time like FEMLAB rather than setting it 
        Dim activeId = ActiveFieldVariableId(fieldVariables)
        Return If(activeId <> FieldVariableType.None, fieldVariables.Item(activeId, ActiveThing).MaxAndMin, Nothing)
    End Function
    ''' <summary>
    ''' The setter invalidates contour textures because the plotted component changes.
    ''' </summary>
    Public Property ActiveComponent As String Implements ISolutionVariableMacro.ActiveComponent
        'Which component is active in this macro?  Could be vector component (including imaginary component), solid component, "".
        'If "", applies to all components.
        'In 2D the full vectors are dealt with by TensorGrid or VectorGrid in SolutionViewer3D
        'When a new macro is added, _ActiveComponent is set to what is active in the previous macro
        Get
            Return _ActiveComponent
        End Get
        Set(value As String)
            _ActiveComponent = value
            SlimDXCommon.InvalidateContourPlotTextures()
        End Set
    End Property
    ''' <summary>
    ''' Produces nothing in this class. Derived macros fill fieldVariables here.
    ''' </summary>
    Public Overridable Sub Generate(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, temperatures As GlobalVector, globalTemperatureDiffs As Double(), poses As List(Of ElementPose), modeFrequency As Double?) Implements ISolutionVariableMacro.Generate
        'ModeFrequency is only used by the acoustic pressure macro.
    End Sub
    ''' <summary>
    ''' The null-conditional call does nothing until a display unit has been created or read.
    ''' </summary>
    Public Overridable Sub UpdateUnitSystem(system As UnitSystem) Implements ISolutionObject.UpdateUnitSystem
        _DisplayUnit?.UpdateUnitSystem(system)
    End Sub
    ''' <summary>
    ''' Always throws in this class, so editing through the UI requires an override.
    ''' </summary>
    Public Overridable Function EditUI(configurations As ConfigurationCollection) As Boolean Implements ISolutionObject.EditUI
        Throw New Exception("E172335")
    End Function
    ''' <summary>
    ''' None tells callers that this macro has no magnitude variable.
    ''' </summary>
    Public Overridable Function VectorMagnitude() As FieldVariableType Implements ISolutionVariableMacro.VectorMagnitude
        Return FieldVariableType.None 'derived class changes for vector macros that can be magnitude
    End Function
    ''' <summary>
    ''' Throws for user-defined or unlisted ids, so macros with such ids must override this before
    ''' any display unit is created.
    ''' </summary>
    Public Overridable Function UnitQuantity() As QuantityType
        Return BuiltInFieldVariableQuantity(MacroId)
    End Function
    ''' <summary>
    ''' Maps the id to its base id first, so variants sharing a base share its quantity.
    ''' User-defined ids throw. Otherwise each built-in id maps to exactly one quantity.
    ''' </summary>
    Public Shared Function BuiltInFieldVariableQuantity(fieldVariableId As FieldVariableType) As QuantityType
        'return the quantity of the given field variable name, if it is built-in
        fieldVariableId = FieldVariableNames.BaseVariableId(fieldVariableId)
        ' User-defined variables have no fixed quantity in this table, so they are rejected before
        ' the lookup.
        If FieldVariableNames.IsUserDefined(fieldVariableId) Then Throw New Exception("E299834")
        Select Case fieldVariableId
            ' All stress tensor components and stress measures map to Pressure.
            Case FieldVariableType.StressXX : Return QuantityType.Pressure
            Case FieldVariableType.StressYY : Return QuantityType.Pressure
            Case FieldVariableType.StressZZ : Return QuantityType.Pressure
            Case FieldVariableType.StressXY : Return QuantityType.Pressure
            Case FieldVariableType.StressYZ : Return QuantityType.Pressure
            Case FieldVariableType.StressZX : Return QuantityType.Pressure
            Case FieldVariableType.StressVonMises : Return QuantityType.Pressure
            Case FieldVariableType.StressVonMisesTop : Return QuantityType.Pressure
            Case FieldVariableType.StressTresca : Return QuantityType.Pressure
            Case FieldVariableType.StressPrincipal1 : Return QuantityType.Pressure
            Case FieldVariableType.StressPrincipal2 : Return QuantityType.Pressure
            Case FieldVariableType.StressPrincipal3 : Return QuantityType.Pressure
            ' Displacements, including imaginary parts, use the First quantity.
            Case FieldVariableType.DisplacementMag : Return QuantityType.First
            Case FieldVariableType.DisplacementX : Return QuantityType.First
            Case FieldVariableType.DisplacementY : Return QuantityType.First
            Case FieldVariableType.DisplacementZ : Return QuantityType.First
            Case FieldVariableType.DisplacementMagImaginary : Return QuantityType.First
            Case FieldVariableType.DisplacementXImaginary : Return QuantityType.First
            Case FieldVariableType.DisplacementYImaginary : Return QuantityType.First
            Case FieldVariableType.DisplacementZImaginary : Return QuantityType.First
            Case FieldVariableType.RotationX : Return QuantityType.Angle
            Case FieldVariableType.RotationY : Return QuantityType.Angle
            Case FieldVariableType.RotationZ : Return QuantityType.Angle
            Case FieldVariableType.Temperature : Return QuantityType.Temperature
            Case FieldVariableType.SectionForceU : Return QuantityType.Force
            Case FieldVariableType.SectionForceV : Return QuantityType.Force
            Case FieldVariableType.SectionForceW : Return QuantityType.Force
            Case FieldVariableType.Torsion : Return QuantityType.Moment
            Case FieldVariableType.BendingMomentV : Return QuantityType.Moment
            Case FieldVariableType.BendingMomentW : Return QuantityType.Moment
            Case FieldVariableType.StressLongitudinalPoint1 : Return QuantityType.Pressure
            Case FieldVariableType.StressLongitudinalPoint2 : Return QuantityType.Pressure
            Case FieldVariableType.StressLongitudinalPoint3 : Return QuantityType.Pressure
            Case FieldVariableType.StressLongitudinalPoint4 : Return QuantityType.Pressure
            Case FieldVariableType.StressLongitudinalUserDefined : Return QuantityType.Pressure
            Case FieldVariableType.AccelerationMag : Return QuantityType.Acceleration
            Case FieldVariableType.AccelerationX : Return QuantityType.Acceleration
            Case FieldVariableType.AccelerationY : Return QuantityType.Acceleration
            Case FieldVariableType.AccelerationZ : Return QuantityType.Acceleration
            Case FieldVariableType.VelocityMag : Return QuantityType.Velocity
            Case FieldVariableType.VelocityX : Return QuantityType.Velocity
            Case FieldVariableType.VelocityY : Return QuantityType.Velocity
            Case FieldVariableType.VelocityZ : Return QuantityType.Velocity
            Case FieldVariableType.Pressure : Return QuantityType.Pressure
            Case FieldVariableType.PressureImaginary : Return QuantityType.Pressure
            Case FieldVariableType.ElectricPotential : Return QuantityType.Voltage
            Case FieldVariableType.ElectricCurrent : Return QuantityType.Current
            ' Pressure gradients are pressure per length, i.e. force per length cubed.
            Case FieldVariableType.dPdX : Return QuantityType.ForcePerLengthCubed
            Case FieldVariableType.dPdY : Return QuantityType.ForcePerLengthCubed
            Case FieldVariableType.HeatFluxMag : Return QuantityType.PowerPerUnitArea
            Case FieldVariableType.HeatFluxX : Return QuantityType.PowerPerUnitArea
            Case FieldVariableType.HeatFluxY : Return QuantityType.PowerPerUnitArea
            Case FieldVariableType.HeatFluxZ : Return QuantityType.PowerPerUnitArea
            Case FieldVariableType.CurrentDensityMag : Return QuantityType.CurrentPerUnitArea
            Case FieldVariableType.CurrentDensityX : Return QuantityType.CurrentPerUnitArea
            Case FieldVariableType.CurrentDensityY : Return QuantityType.CurrentPerUnitArea
            Case FieldVariableType.CurrentDensityZ : Return QuantityType.CurrentPerUnitArea
            Case FieldVariableType.ElectricFieldMag : Return QuantityType.ElectricField
            Case FieldVariableType.ElectricFieldX : Return QuantityType.ElectricField
            Case FieldVariableType.ElectricFieldY : Return QuantityType.ElectricField
            Case FieldVariableType.ElectricFieldZ : Return QuantityType.ElectricField
            Case FieldVariableType.ElectricFluxDensityMag : Return QuantityType.ElectricFluxDensity
            Case FieldVariableType.ElectricFluxDensityX : Return QuantityType.ElectricFluxDensity
            Case FieldVariableType.ElectricFluxDensityY : Return QuantityType.ElectricFluxDensity
            Case FieldVariableType.ElectricFluxDensityZ : Return QuantityType.ElectricFluxDensity
            Case FieldVariableType.ZienkiewiczZhuStressXX : Return QuantityType.Pressure
            Case FieldVariableType.ZienkiewiczZhuStressYY : Return QuantityType.Pressure
            Case FieldVariableType.ZienkiewiczZhuStressZZ : Return QuantityType.Pressure
            Case FieldVariableType.ZienkiewiczZhuStressXY : Return QuantityType.Pressure
            Case FieldVariableType.ZienkiewiczZhuStressYZ : Return QuantityType.Pressure
            Case FieldVariableType.ZienkiewiczZhuStressZX : Return QuantityType.Pressure
            Case FieldVariableType.ZZStressPrincipal1 : Return QuantityType.Pressure
            Case FieldVariableType.ZZStressPrincipal2 : Return QuantityType.Pressure
            Case FieldVariableType.ZZStressPrincipal3 : Return QuantityType.Pressure
            Case FieldVariableType.ZZStressVonMises : Return QuantityType.Pressure
            Case FieldVariableType.PowerDensity : Return QuantityType.PowerPerUnitVolume
            ' Energy per volume has the same dimensions as pressure.
            Case FieldVariableType.ElectricalEnergyDensity : Return QuantityType.Pressure
            Case FieldVariableType.TwistAngle : Return QuantityType.Angle
            Case FieldVariableType.StressUU : Return QuantityType.Pressure
            Case FieldVariableType.StressVV : Return QuantityType.Pressure
            Case FieldVariableType.StressWW : Return QuantityType.Pressure
            Case FieldVariableType.StressUV : Return QuantityType.Pressure
            Case FieldVariableType.StressVW : Return QuantityType.Pressure
            Case FieldVariableType.StressWU : Return QuantityType.Pressure
            ' Moment per length has the dimensions of force.
            Case FieldVariableType.MomentPerLengthU : Return QuantityType.Force
            Case FieldVariableType.MomentPerLengthV : Return QuantityType.Force
            Case FieldVariableType.MomentPerLengthUV : Return QuantityType.Force
            Case FieldVariableType.ForcePerLengthWU : Return QuantityType.ForcePerUnitLength
            Case FieldVariableType.ForcePerLengthVW : Return QuantityType.ForcePerUnitLength
            Case FieldVariableType.FactorOfSafety : Return QuantityType.Dimensionless
            Case FieldVariableType.FirstLayerToFail : Return QuantityType.Dimensionless
            Case FieldVariableType.FailurePositionInLayer : Return QuantityType.Dimensionless
            Case FieldVariableType.ReactionForceMag : Return QuantityType.Force
            Case FieldVariableType.ReactionForceX : Return QuantityType.Force
            Case FieldVariableType.ReactionForceY : Return QuantityType.Force
            Case FieldVariableType.ReactionForceZ : Return QuantityType.Force
            Case FieldVariableType.ReactionMomentMag : Return QuantityType.Moment
            Case FieldVariableType.ReactionMomentX : Return QuantityType.Moment
            Case FieldVariableType.ReactionMomentY : Return QuantityType.Moment
            Case FieldVariableType.ReactionMomentZ : Return QuantityType.Moment
            Case FieldVariableType.ExternalForceMag : Return QuantityType.Force
            Case FieldVariableType.ExternalForceX : Return QuantityType.Force
            Case FieldVariableType.ExternalForceY : Return QuantityType.Force
            Case FieldVariableType.ExternalForceZ : Return QuantityType.Force
            Case FieldVariableType.StrainXX : Return QuantityType.Dimensionless
            Case FieldVariableType.StrainYY : Return QuantityType.Dimensionless
            Case FieldVariableType.StrainZZ : Return QuantityType.Dimensionless
            Case FieldVariableType.StrainXY : Return QuantityType.Dimensionless
            Case FieldVariableType.StrainYZ : Return QuantityType.Dimensionless
            Case FieldVariableType.StrainZX : Return QuantityType.Dimensionless
            ' Energy per volume has the same dimensions as pressure.
            Case FieldVariableType.StrainEnergyDensity : Return QuantityType.Pressure
            Case FieldVariableType.AngularVelocityMag : Return QuantityType.AngularVelocity
            Case FieldVariableType.AngularVelocityX : Return QuantityType.AngularVelocity
            Case FieldVariableType.AngularVelocityY : Return QuantityType.AngularVelocity
            Case FieldVariableType.AngularVelocityZ : Return QuantityType.AngularVelocity
            Case FieldVariableType.PrincipalStrain1 : Return QuantityType.Dimensionless
            Case FieldVariableType.PrincipalStrain2 : Return QuantityType.Dimensionless
            Case FieldVariableType.PrincipalStrain3 : Return QuantityType.Dimensionless
            Case FieldVariableType.EquivalentPlasticStrain : Return QuantityType.Dimensionless
            Case FieldVariableType.ForcePerLengthU : Return QuantityType.ForcePerUnitLength
            Case FieldVariableType.ForcePerLengthV : Return QuantityType.ForcePerUnitLength
            Case FieldVariableType.ForcePerLengthUV : Return QuantityType.ForcePerUnitLength
            Case FieldVariableType.ContactDisplacementNormal : Return QuantityType.First
            Case FieldVariableType.ContactDisplacementTangential1 : Return QuantityType.First
            Case FieldVariableType.ContactDisplacementTangential2 : Return QuantityType.First
            Case FieldVariableType.ContactPressure : Return QuantityType.Pressure
            Case FieldVariableType.ContactStressShear1 : Return QuantityType.Pressure
            Case FieldVariableType.ContactStressShear2 : Return QuantityType.Pressure
            Case FieldVariableType.ContactState : Return QuantityType.Dimensionless
            ' Energy has the same dimensions as moment (force times length).
            Case FieldVariableType.InternalEnergy : Return QuantityType.Moment
            Case FieldVariableType.KineticEnergy : Return QuantityType.Moment
            Case FieldVariableType.ElementTimeStep : Return QuantityType.Time
            Case FieldVariableType.TimeStep : Return QuantityType.Time
            Case FieldVariableType.ModalEffectiveMassTx : Return QuantityType.Mass
            Case FieldVariableType.ModalEffectiveMassTy : Return QuantityType.Mass
            Case FieldVariableType.ModalEffectiveMassTz : Return QuantityType.Mass
            Case FieldVariableType.ModalEffectiveMassRx : Return QuantityType.RotationalInertia
            Case FieldVariableType.ModalEffectiveMassRy : Return QuantityType.RotationalInertia
            Case FieldVariableType.ModalEffectiveMassRz : Return QuantityType.RotationalInertia
            Case FieldVariableType.ModalEffectiveMassFractionTx : Return QuantityType.Dimensionless
            Case FieldVariableType.ModalEffectiveMassFractionTy : Return QuantityType.Dimensionless
            Case FieldVariableType.ModalEffectiveMassFractionTz : Return QuantityType.Dimensionless
            Case FieldVariableType.ModalEffectiveMassFractionRx : Return QuantityType.Dimensionless
            Case FieldVariableType.ModalEffectiveMassFractionRy : Return QuantityType.Dimensionless
            Case FieldVariableType.ModalEffectiveMassFractionRz : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangeStrainXX : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangeStrainYY : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangeStrainZZ : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangeStrainXY : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangeStrainYZ : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangeStrainZX : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangePrincipalStrain1 : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangePrincipalStrain2 : Return QuantityType.Dimensionless
            Case FieldVariableType.GreenLagrangePrincipalStrain3 : Return QuantityType.Dimensionless
            Case FieldVariableType.ForceNode1Mag : Return QuantityType.Force
            Case FieldVariableType.ForceNode1U : Return QuantityType.Force
            Case FieldVariableType.ForceNode1V : Return QuantityType.Force
            Case FieldVariableType.ForceNode1W : Return QuantityType.Force
            Case FieldVariableType.MomentNode1Mag : Return QuantityType.Moment
            Case FieldVariableType.MomentNode1U : Return QuantityType.Moment
            Case FieldVariableType.MomentNode1V : Return QuantityType.Moment
            Case FieldVariableType.MomentNode1W : Return QuantityType.Moment
            Case FieldVariableType.Stress11 : Return QuantityType.Pressure
            Case FieldVariableType.Stress22 : Return QuantityType.Pressure
            Case FieldVariableType.Stress12 : Return QuantityType.Pressure
            Case FieldVariableType.Strain11 : Return QuantityType.Dimensionless
            Case FieldVariableType.Strain22 : Return QuantityType.Dimensionless
            Case FieldVariableType.Strain12 : Return QuantityType.Dimensionless
            ' Any built-in id not listed above throws, so a new built-in id must be added here.
            Case Else : Throw New Exception("E135473")
        End Select
    End Function
    ''' <summary>
    ''' Read by ManagerTreeNodeShared to raise the stress-stiffening and CCX section-force errors.
    ''' Overridable so stress macros can return True.
    ''' </summary>
    Public Overridable ReadOnly Property IsStress As Boolean Implements ISolutionVariableMacro.IsStress
        'True for StressMacro and ZienkiewiczZhu macro
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The getter throws for allConfigurations and returns False otherwise. The setter always
    ''' throws, so these macros cannot be suppressed.
    ''' </summary>
    Public Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean Implements ISolutionObject.Suppressed
        Get
            If allConfigurations Then
                Throw New Exception("E175678") 'means that we need to retrieve the state of all configurations, not sure which one to choose
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            Throw New Exception("E195678") 'should never be suppressed
        End Set
    End Property
    ''' <summary>
    ''' Always False in this class, so the manager offers no suppression for these macros.
    ''' </summary>
    Public ReadOnly Property Suppressable As Boolean Implements ISolutionObject.Suppressable
        'can this macro be suppressed by the user in the Manager (changes in time and between configurations will be handled automatically
        'There is almost no place in the code that pays attention to if a macro is suppressed. And it is not active in free modes. This value is only used to determine if the macro can be suppressed.
        Get
            Return False 'false for most, overridden in LastSavedFieldvar and XFieldMacro
        End Get
    End Property
    ''' <summary>
    ''' With the Suppressed getter above, this evaluates to True.
    ''' </summary>
    Public ReadOnly Property CanBeActive As Boolean Implements ISolutionObject.CanBeActive
        'can this macro be set as the active field variable
        Get
            Return Not Suppressed() 'suppressed macros don't show up in the manager
        End Get
    End Property
    ''' <summary>
    ''' False here, so these macros do not force a manager refresh.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISolutionObject.DoesItNeedToRefreshManager
        'Placed here for convenience.  Must be override in classes that always need to refresh the manager (currently GlobalMacro and ShearFlowMacro)
        Return False
    End Function
    '-----------------

    '*** Other methods ***
    Protected Sub NodeAveraging(model As ModelData, fieldVariables As SolutionVariableCollection)
        'Call this after generating data in fieldVariables in case a macro wants to do node averaging that is incompatible with the general evaluation method
        For Each fieldVarList As List(Of FieldVariableType) In Components.Values
            ' Averages every id of every component at the mesh nodes, as listed by Components.
            For Each fieldVarId As FieldVariableType In fieldVarList
                'Generate nodal averaged points for MacroId.
                Select Case fieldVarId
                    ' These three ids are matched by an empty Case, so they get no nodal
                    ' averaging.
                    Case FieldVariableType.FailurePositionInLayer, FieldVariableType.FirstLayerToFail, FieldVariableType.ElementTimeStep
                    ' Every other id is averaged on the model's mesh into fieldVariables, so this
                    ' must run after the element values have been generated.
                    Case Else : fieldVariables.GenerateNodalAveragedFieldVariable(model.Mesh, fieldVarId)
                End Select
            Next
        Next
    End Sub
    '------------------------
End Class
