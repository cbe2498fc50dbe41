''' <summary>
''' Holds every object that belongs to a solution (field macros, tables, means, integrals, sums,
''' stress linearizations, solver messages, title block) in one ordered list, with at most one
''' active item that drives contour plots, rendering and the graphics unit chooser. Items come in
''' from the LIML reader, from solve-time macro creation, from merging another collection, or from
''' the user through AddMacro and AddObjectWithId, and leave through Delete and Clear, which also
''' strip the matching field variables or single values from every configuration's solution model.
''' Adding, deleting and renaming raise the ViewChanges.Manager flag, which
''' DoesItNeedToRefreshManager reports and ManagerTreeNodes clears once the manager tree is rebuilt.
''' Shared helpers map a field variable id onto the macro family that owns it, decide which
''' variables a solver must produce, and make names unique against built-in, existing and reserved
''' names.
''' </summary>
Friend Class SolutionObjectCollection
    Public Delegate Function DelegateFieldVariableShortName(ByVal fieldVariableId As FieldVariableType) As String
    ''' <summary>
    ''' Insertion order is kept, and it sets the order of the manager tree nodes, of file writing
    ''' and of rendering.
    ''' </summary>
    Private _Items As New List(Of ISolutionObject)
    ''' <summary>
    ''' The Manager flag tells the manager tree that its nodes are stale; every method here that
    ''' changes the item list sets it, and only ManagerTreeNodes clears it.
    ''' </summary>
    Public ViewChanges As ViewInvalidation
    Private _ActiveItem As ISolutionObject
    ''' <summary>
    ''' Tracks the single-value ids in use; AddObject records the ids of loaded single-value
    ''' functions here and AddObjectWithId draws fresh ids from it.
    ''' </summary>
    Private SingleValueIds As New UniqueIdGenerator

    ''' <summary>
    ''' Each item's copy is added through AddObject, so the clone registers its own single-value
    ''' ids; the clone starts with no active item.
    ''' </summary>
    Public Function DeepCopy() As SolutionObjectCollection
        Dim clone As New SolutionObjectCollection
        For Each item As ISolutionObject In _Items
            clone.AddObject(item.DeepCopy)
        Next
        Return clone
    End Function

    ''' <summary>
    ''' A single-value function's id is marked used before the item is added, so a later
    ''' AddObjectWithId in this collection cannot be handed an id that a loaded or merged item
    ''' already holds.
    ''' </summary>
    Public Sub AddObject(ByVal newObject As ISolutionObject)
        If TypeOf newObject Is SolutionSingleValueFunction Then
            Dim id As Integer = CType(newObject, SolutionSingleValueFunction).SingleValueId
            SingleValueIds.SetUsed(id)
        End If
        _Items.Add(newObject)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' The constructor receives a fresh id from SingleValueIds; the new object is appended directly
    ''' without the single-value check in AddObject, since its id already came from the same
    ''' generator.
    ''' </summary>
    Public Function AddObjectWithId(ByVal constructor As DelegateIntegerToISolutionObject) As ISolutionObject
        Dim newObject As ISolutionObject = constructor(SingleValueIds.GetNew)
        _Items.Add(newObject)
        ViewChanges.Manager = True
        Return newObject
    End Function

    ''' <summary>
    ''' Returns a new list in collection order, so callers such as Clear can delete items from the
    ''' collection while looping over the result without changing the collection they are
    ''' enumerating.
    ''' </summary>
    Public Function TypeItems(Of T As ISolutionObject)() As List(Of T)
        Dim results As New List(Of T)
        For Each Item As ISolutionObject In _Items
            If TypeOf Item Is T Then
                results.Add(Item)
            End If
        Next
        Return results
    End Function

    ''' <summary>
    ''' Same filter as TypeItems, but items whose Suppressed() reports true are left out.
    ''' </summary>
    Public Function TypeItemsUnsuppressed(Of T As ISolutionObject)() As List(Of T)
        Dim results As New List(Of T)
        For Each Item As ISolutionObject In _Items
            If TypeOf Item Is T AndAlso Not Item.Suppressed() Then
                results.Add(Item)
            End If
        Next
        Return results
    End Function

    ''' <summary>
    ''' Nothing when no item is active or when the active item is a table, mean or other non-macro
    ''' object.
    ''' </summary>
    Public ReadOnly Property ActiveFieldMacro() As ISolutionVariableMacro
        Get
            If TypeOf _ActiveItem Is ISolutionVariableMacro Then
                Return CType(_ActiveItem, ISolutionVariableMacro)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter silently ignores Nothing, items that cannot be active and items not in this
    ''' collection, so the active item can only be cleared by deleting it.
    ''' </summary>
    Public Property ActiveItem() As ISolutionObject
        Get
            Return _ActiveItem
        End Get
        Set(ByVal Value As ISolutionObject)
            If Value IsNot Nothing AndAlso Value.CanBeActive AndAlso _Items.Contains(Value) Then
                _ActiveItem = Value
                ' Contour textures depend on which macro is active, so they are invalidated
                ' whenever the selection changes.
                InvalidateContourPlotTextures()
            End If
        End Set
    End Property

    ''' <summary>
    ''' An empty list when nothing is active; otherwise only the active item's points are returned,
    ''' not those of the whole collection.
    ''' </summary>
    Public Function BoundingPoints() As IEnumerable(Of VectorDouble)
        Dim results As New List(Of VectorDouble)
        If _ActiveItem IsNot Nothing Then
            results.AddRange(_ActiveItem.BoundingPoints())
        End If
        Return results
    End Function

    ''' <summary>
    ''' True if any item asks for a refresh or if the collection's own Manager flag is set; the
    ''' items are asked first, and their flags are not reset here.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        For Each item As ISolutionObject In _Items
            If item.DoesItNeedToRefreshManager Then Return True
        Next
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Builds nodes only for global objects, and resetting Manager here marks the tree as up to
    ''' date; the field macro nodes come from ManagerTreeNodesFieldMacros, which leaves the flag
    ''' alone.
    ''' </summary>
    Public Function ManagerTreeNodes(ByVal solutionModel As ModelData) As List(Of TreeNode)
        Dim results As New List(Of TreeNode)
        For Each item As ISolutionObjectGlobal In TypeItems(Of ISolutionObjectGlobal)()
            Dim newNode As TreeNode = item.ManagerTreeNode(solutionModel)
            results.Add(newNode)
        Next
        ViewChanges.Manager = False
        Return results
    End Function

    Public Function ManagerTreeNodesFieldMacros(ByVal fieldVariables As SolutionVariableCollection, ByVal solutionModel As ModelData, ByVal modelerModel As ModelData, ByVal modelerStressStiffening As Boolean, ByVal modelerHasElasticSupport As Boolean) As List(Of TreeNode)
        Dim results As New List(Of TreeNode)
        ' HasSectionForces is evaluated again for each item, so each non-global node receives the
        ' same section-force answer for the modeler model.
        For Each item As ISolutionObjectNonGlobal In TypeItems(Of ISolutionObjectNonGlobal)()
            results.Add(item.ManagerTreeNode(fieldVariables, solutionModel, modelerModel, modelerStressStiffening, HasSectionForces(modelerModel), modelerHasElasticSupport))
        Next
        Return results
    End Function


    ''' <summary>
    ''' Each item writes its own XML in collection order; the reader below finds elements by name,
    ''' so the order of element groups in the file does not matter to it.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
        For Each Item As ISolutionObject In _Items
            Item.WriteLimlFile(Writer)
        Next
    End Sub

    ''' <summary>
    ''' Reads the formula macros first, then every fieldvariable element, mapping its stored name
    ''' onto a built-in macro family; formula macros are renamed before being added so that
    ''' ValidName does not count the new macro's own name as taken.
    ''' </summary>
    Public Sub ReadLimlFileFieldMacros(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal v33Strain As V33StrainConverter.Meaning)
        ' MoveToChild finds the first child with this name wherever it sits, MoveToNext walks the
        ' following siblings with the same name, and MoveToParent afterwards puts the navigator
        ' back on the parent so the next group search starts from there.
        If xpiter.Current.MoveToChild(FieldMacroFormula.DefaultDisplayNameStatic, "") Then
            Do
                Dim newMacro As New FieldMacroFormula
                ' Renaming before AddObject leaves the file's name unchanged unless it collides
                ' with a built-in, reserved or already loaded name, in which case UniqueName
                ' alters it.
                Rename(newMacro, xpiter.Current.GetAttribute("name", ""))
                AddObject(newMacro)
                newMacro.ReadLimlFile(xpiter, v33Strain)
            Loop Until Not xpiter.Current.MoveToNext(FieldMacroFormula.DefaultDisplayNameStatic, "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("fieldvariable", "") Then
            Do
                ' The name is matched against the file names of all four macro families in turn;
                ' when more than one matches, the later family overwrites macro, so a name shared
                ' by vector and common macros resolves to the common one.
                Dim name As String = xpiter.Current.GetAttribute("name", "")

                Dim macro As ISolutionVariableMacro = Nothing
                ' A legacy name with no family entry of its own is mapped onto the StressUU macro
                ' before the family loops run.
                If name = "longitudinal stress" Then macro = AddMacro(FieldVariableType.StressUU, False) ' case in which there are no layers and no UU, but there is SF and it is a beam (typically buckling of web of a hat).
                For Each fieldVariableId As FieldVariableType In FieldMacroShellLayers.MacroIds
                    ' For files whose strains are Green-Lagrange, the stored names for StrainXX
                    ' and PrincipalStrain1 are rewritten to the Green-Lagrange names; the rewrite
                    ' happens on the first pass of this loop, so later comparisons in this and the
                    ' following loops use the new name.
                    If v33Strain = V33StrainConverter.Meaning.GreenLagrange Then
                        If name = FieldMacroShellLayers.NameForFileStatic(FieldVariableType.StrainXX) Then
                            name = FieldMacroShellLayers.NameForFileStatic(FieldVariableType.GreenLagrangeStrainXX)
                        End If
                        If name = FieldMacroShellLayers.NameForFileStatic(FieldVariableType.PrincipalStrain1) Then
                            name = FieldMacroShellLayers.NameForFileStatic(FieldVariableType.GreenLagrangePrincipalStrain1)
                        End If
                    End If
                    If name = FieldMacroShellLayers.NameForFileStatic(fieldVariableId) Then
                        ' AddMacro reuses an existing macro with the same macro id, so a file
                        ' listing the same variable twice still yields one macro, which reads both
                        ' elements.
                        macro = AddMacro(fieldVariableId, False)
                    End If
                Next

                For Each fieldVariableId As FieldVariableType In FieldMacroVector.MacroIds
                    If name = FieldMacroVector.NameForFileStatic(fieldVariableId) Then
                        macro = AddMacro(fieldVariableId, False)
                    End If
                Next
                For Each fieldVariableId As FieldVariableType In FieldMacroCommon.MacroIds
                    If name = FieldMacroCommon.NameForFileStatic(fieldVariableId) Then
                        macro = AddMacro(fieldVariableId, False)
                    End If
                Next
                For Each fieldVariableId As FieldVariableType In GlobalMacro.MacroIds
                    If name = GlobalMacro.NameForFileStatic(fieldVariableId) Then
                        macro = AddMacro(fieldVariableId, False)
                    End If
                Next
                ' An unmatched name aborts through FileReadError unless it is the one disused 1D
                ' name, which is skipped without reading its content.
                If macro IsNot Nothing Then
                    macro.ReadLimlFile(xpiter)
                ElseIf name = "bending moment" Then
                    'Do nothing 'disused 1D fieldvariable name.
                Else
                    FileReadError("Invalid fieldvariable name """ + name + """")
                End If

            Loop Until Not xpiter.Current.MoveToNext("fieldvariable", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Second pass of loading: the field variable titles are taken once from the macros already in
    ''' the collection, so ReadLimlFileFieldMacros must have run before this for tables, means,
    ''' integrals and sums to resolve their variables.
    ''' </summary>
    Public Sub ReadLimlFile2ndThings(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection, ByVal v33Strain As V33StrainConverter.Meaning)
        Dim fieldVariableInfo As Dictionary(Of FieldVariableType, FieldVariableTitles) = PossibleFieldVariableInfo()
        If xpiter.Current.MoveToChild(StressLinearizationForModel.TypeNameShared, "") Then
            Do
                ' Linearizations are added before reading their content, so they already belong to
                ' the collection while ReadLimlFile runs.
                Dim newStressLinearization As New StressLinearizationForModel(configurations)
                AddObject(newStressLinearization)
                newStressLinearization.ReadLimlFile(xpiter)
            Loop Until Not xpiter.Current.MoveToNext(StressLinearizationForModel.TypeNameShared, "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild(Table.TypeNameShared, "") Then
            Do
                Dim newTable As New Table(configurations)
                Dim name As String = xpiter.Current.GetAttribute("name", "")
                ' A table with a missing or empty name attribute gets the base name Table, and
                ' Rename then makes it unique, for example Table followed by a suffix when a Table
                ' already exists.
                If String.IsNullOrEmpty(name) Then
                    name = "Table"
                End If
                Rename(newTable, name)
                AddObject(newTable)
                newTable.ReadLimlFile(xpiter, fieldVariableInfo, v33Strain)
            Loop Until Not xpiter.Current.MoveToNext(Table.TypeNameShared, "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild(SolutionMean.TypeNameShared, "") Then
            Do
                ' Means, integrals and sums read themselves in their constructors, so unlike
                ' tables they are added only after their content has been parsed.
                Dim newMean As New SolutionMean(xpiter, fieldVariableInfo, v33Strain)
                AddObject(newMean)
            Loop Until Not xpiter.Current.MoveToNext(SolutionMean.TypeNameShared, "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild(SolutionSurfaceMean.TypeNameShared, "") Then
            Do
                Dim newSurfaceMean As New SolutionSurfaceMean(xpiter, fieldVariableInfo, v33Strain)
                AddObject(newSurfaceMean)
            Loop Until Not xpiter.Current.MoveToNext(SolutionSurfaceMean.TypeNameShared, "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild(SolutionVolumeIntegral.TypeNameShared, "") Then
            Do
                Dim newIntegral As New SolutionVolumeIntegral(xpiter, fieldVariableInfo, v33Strain)
                AddObject(newIntegral)
            Loop Until Not xpiter.Current.MoveToNext(SolutionVolumeIntegral.TypeNameShared, "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild(SolutionSurfaceIntegral.TypeNameShared, "") Then
            Do
                Dim newSquare As New SolutionSurfaceIntegral(xpiter, fieldVariableInfo, v33Strain)
                AddObject(newSquare)
            Loop Until Not xpiter.Current.MoveToNext(SolutionSurfaceIntegral.TypeNameShared, "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild(SolutionSurfaceNormalIntegral.TypeNameShared, "") Then
            Do
                Dim newSquare As New SolutionSurfaceNormalIntegral(xpiter, fieldVariableInfo, v33Strain)
                AddObject(newSquare)
            Loop Until Not xpiter.Current.MoveToNext(SolutionSurfaceNormalIntegral.TypeNameShared, "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild(SolutionSum.TypeNameShared, "") Then
            Do
                Dim newSum As New SolutionSum(xpiter, fieldVariableInfo, v33Strain)
                AddObject(newSum)
            Loop Until Not xpiter.Current.MoveToNext(SolutionSum.TypeNameShared, "")
            xpiter.Current.MoveToParent()
        End If

        ' Solver messages and the title block are read without a loop, so only the first element
        ' of each kind is loaded and any further ones are ignored.
        If xpiter.Current.MoveToChild(SolverMessages.TypeNameShared, "") Then
            Dim newSolverMessages As New SolverMessages
            AddObject(newSolverMessages)
            newSolverMessages.ReadLimlFile(xpiter)
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild(TitleBlock.TypeNameShared, "") Then
            Dim newTitleBlock As New TitleBlock(configurations)
            AddObject(newTitleBlock)
            newTitleBlock.ReadLimlFile(xpiter)
            xpiter.Current.MoveToParent()
        End If

    End Sub

    ''' <summary>
    ''' The field variable titles are built once and shared by every item's SaveOnSolve, so all
    ''' items see the same names and units for this save.
    ''' </summary>
    Public Sub DoSaveOnSolve(ByVal userPathify As DelegateStringToString, ByVal model As ModelData, ByVal reportError As DelegateStringSub, ByVal configurationName As String)
        Dim fieldVariableInfo As Dictionary(Of FieldVariableType, FieldVariableTitles) = PossibleFieldVariableInfo()
        For Each solutionObject As ISolutionObject In _Items
            solutionObject.SaveOnSolve(userPathify, model, fieldVariableInfo, reportError, configurationName)
        Next
    End Sub

    ''' <summary>
    ''' Maps each field variable covered by any macro to its combined display name and display unit;
    ''' when two macros include the same variable, the one later in the collection wins because the
    ''' dictionary entry is overwritten.
    ''' </summary>
    Public Function PossibleFieldVariableInfo() As Dictionary(Of FieldVariableType, FieldVariableTitles)
        Dim results As New Dictionary(Of FieldVariableType, FieldVariableTitles)
        For Each expression As ISolutionVariableMacro In TypeItems(Of ISolutionVariableMacro)()
            For Each fieldVariableId As FieldVariableType In expression.IncludedFieldVariables
                Dim info As New FieldVariableTitles
                info.FieldVariableId = fieldVariableId
                info.DisplayName = expression.CombinedName(fieldVariableId, Nothing, Nothing)
                info.Unit = expression.DisplayUnit(fieldVariableId).DeepCopy()
                results(fieldVariableId) = info
            Next
        Next
        Return results
    End Function

    ''' <summary>
    ''' Only an active field macro can change the graphics unit; with any other active item, or
    ''' none, the unit chooser is removed from the main form instead.
    ''' </summary>
    Public Sub GraphicsUnitChanger(ByVal mouseX As Integer, ByVal mouseY As Integer)
        Dim active As ISolutionObject = ActiveItem
        If TypeOf active Is ISolutionVariableMacro Then
            CType(active, ISolutionVariableMacro).GraphicsUnitChanger(mouseX, mouseY)
        Else
            frmMain.RemoveGraphicsUnitChooser()
        End If
    End Sub

    ''' <summary>
    ''' Returns the macro that owns fieldVariableId, creating it only when none exists, so calling
    ''' it twice for the same variable adds one macro; with formula True the id is ignored and a new
    ''' formula macro is always added.
    ''' </summary>
    Public Function AddMacro(ByVal fieldVariableId As FieldVariableType, ByVal formula As Boolean) As ISolutionVariableMacro
        Dim item As ISolutionVariableMacro
        If formula Then
            item = New FieldMacroFormula
            Rename(item, FieldMacroFormula.DefaultDisplayNameStatic)
            AddObject(item)
        Else
            ' User-defined variables are matched against the macro's included variables; the
            ' built-in path first maps the variable to its owning macro id, for example a stress
            ' component onto the macro id whose included variables list it.
            If FieldMacroUserDefined.IncludesFieldVariable(fieldVariableId) Then
                item = ExistingMacro(fieldVariableId)
                If item Is Nothing Then
                    Dim macroName As String = ValidName(FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId))
                    item = New FieldMacroUserDefined(fieldVariableId, macroName)
                    AddObject(item)
                End If
            Else
                Dim macroId As FieldVariableType = FindFieldMacroId(fieldVariableId)
                item = ExistingMacro(macroId)
                If item Is Nothing Then
                    ' Families are tested in order and a later match replaces an earlier one, so
                    ' if an id appears in several MacroIds lists the global macro is created.
                    If FieldMacroShellLayers.MacroIds.Contains(macroId) Then
                        item = New FieldMacroShellLayers(macroId)
                    End If
                    If FieldMacroVector.MacroIds.Contains(macroId) Then
                        item = New FieldMacroVector(macroId)
                    End If
                    If FieldMacroCommon.MacroIds.Contains(macroId) Then
                        item = New FieldMacroCommon(macroId)
                    End If
                    If GlobalMacro.MacroIds.Contains(macroId) Then
                        item = New GlobalMacro(macroId)
                    End If
                    AddObject(item)
                End If
            End If
        End If
        ' Reaching this with Nothing means the id belongs to no family and no user-defined macro.
        If item Is Nothing Then Throw New Exception("E031433 " + fieldVariableId.ToString)
        Return item
    End Function

    ''' <summary>
    ''' Returns the macro id whose family includes the variable, or the variable itself when it is a
    ''' macro id; later matches overwrite earlier ones, so the search order shell layers, vector,
    ''' common, global decides ties, and None comes back when nothing matches.
    ''' </summary>
    Public Shared Function FindFieldMacroId(ByVal fieldVariableId As FieldVariableType) As FieldVariableType
        Dim macroId As FieldVariableType = FieldVariableType.None
        For Each id As FieldVariableType In FieldMacroShellLayers.MacroIds
            If FieldMacroShellLayers.IncludedFieldVariablesStatic(id).Contains(fieldVariableId) OrElse id = fieldVariableId Then macroId = id
        Next
        For Each id As FieldVariableType In FieldMacroVector.MacroIds
            If FieldMacroVector.IncludedFieldVariablesStatic(id).Contains(fieldVariableId) OrElse id = fieldVariableId Then macroId = id
        Next
        For Each id As FieldVariableType In FieldMacroCommon.MacroIds
            If FieldMacroCommon.IncludedFieldVariablesStatic(id).Contains(fieldVariableId) OrElse id = fieldVariableId Then macroId = id
        Next
        For Each id As FieldVariableType In GlobalMacro.MacroIds
            If GlobalMacro.IncludedFieldVariablesStatic(id).Contains(fieldVariableId) OrElse id = fieldVariableId Then macroId = id
        Next
        Return macroId
    End Function

    ''' <summary>
    ''' Unlike FindFieldMacroId, the first family that lists the id wins here, and an id listed by
    ''' no family raises an exception.
    ''' </summary>
    Public Shared Function MacroDisplayName(ByVal macroId As FieldVariableType) As String
        If FieldMacroShellLayers.MacroIds.Contains(macroId) Then
            Return FieldMacroShellLayers.DisplayNameStatic(macroId)
        ElseIf FieldMacroVector.MacroIds.Contains(macroId) Then
            Return FieldMacroVector.DisplayNameStatic(macroId)
        ElseIf FieldMacroCommon.MacroIds.Contains(macroId) Then
            Return FieldMacroCommon.DisplayNameStatic(macroId)
        ElseIf GlobalMacro.MacroIds.Contains(macroId) Then
            Return GlobalMacro.DisplayNameStatic(macroId)
        Else
            Throw New Exception("E233334")
        End If
    End Function

    ''' <summary>
    ''' Validity is decided by the first family that lists the macro id, in the same order as
    ''' MacroDisplayName; an unknown id raises an exception rather than returning False.
    ''' </summary>
    Public Shared Function MacroValidity(ByVal macroId As FieldVariableType, ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        If FieldMacroShellLayers.MacroIds.Contains(macroId) Then
            Return FieldMacroShellLayers.ValidityAnalysisTypeStatic(macroId, analysisType, solver)
        ElseIf FieldMacroVector.MacroIds.Contains(macroId) Then
            Return FieldMacroVector.ValidityAnalysisTypeStatic(macroId, analysisType, solver)
        ElseIf FieldMacroCommon.MacroIds.Contains(macroId) Then
            Return FieldMacroCommon.ValidityAnalysisTypeStatic(macroId, analysisType, solver)
        ElseIf GlobalMacro.MacroIds.Contains(macroId) Then
            Return GlobalMacro.ValidityAnalysisTypeStatic(macroId, analysisType, solver)
        Else
            Throw New Exception("E233335")
        End If
    End Function

    ''' <summary>
    ''' Optionally seeds a von Mises macro for a freshly solved model that has no macros yet, then
    ''' makes sure each given field variable has a macro unless a formula macro already includes it.
    ''' </summary>
    Public Sub CreateMacrosFromSolutionVariables(ByVal fieldVariableTypes As IEnumerable(Of FieldVariableType), Optional ByVal createDefaultMacros As Boolean = False, Optional ByVal solutionModel As ModelData = Nothing)
        'createDefaultMacros is used so that a stress macro for mechanical models just after solution.
        If createDefaultMacros And TypeItems(Of ISolutionVariableMacro).Count = 0 And solutionModel IsNot Nothing Then
            'At time this was written, VM did make sense for all analysis.
            Dim solidPresent As Boolean = False
            ' The macro is wanted only when the model has solid or shell mechanics: for CCX and
            ' Mystran that means every stress tensor component was produced, for the internal
            ' solver any flat or volume element with mechanics; other solvers never get the
            ' default macro.
            Dim solveTypeToUse As AnalysisTypeType = solutionModel.AnalysisType
            Select Case solutionModel.Solver
                Case SolverType.CCX, SolverType.Mystran
                    ' Starts True and is knocked down by any missing stress tensor component, so
                    ' one absent component is enough to skip the default macro.
                    solidPresent = True
                    For Each fieldVariableId As FieldVariableType In FieldMacroCommon.StressTensorComponents
                        If Not solutionModel.FieldVariableGroup.HasVariable(fieldVariableId) Then solidPresent = False
                    Next
                Case SolverType.Internal
                    For Each solidId As Integer In solutionModel.AllElementIds()
                        If (solutionModel.Element(solidId).IsFlat() Or solutionModel.Element(solidId).IsVolume()) AndAlso solutionModel.Element(solidId).HasMechanics Then
                            solidPresent = True
                        End If
                    Next
                    ' Even with mechanical elements present, the internal solver case is dropped
                    ' when von Mises is not valid for this analysis and solver or when stress
                    ' stiffening applies.
                    solidPresent = solidPresent And FieldMacroShellLayers.ValidityAnalysisTypeStatic(FieldVariableType.StressVonMises, solutionModel.AnalysisType, solutionModel.Solver)
                    solidPresent = solidPresent And Not solutionModel.StressStiffnessApply 'CCX doesn't solve thermal-excluded stress with such models at time of writing this.
            End Select
            If solidPresent Then
                ' The macro is added to the project's collection reached through
                ' CommonCode.Project, not necessarily this instance.
                CommonCode.Project.SolutionObjects.AddMacro(FieldVariableType.StressVonMises, False)
            End If
        End If
        For Each fieldVariableId As FieldVariableType In fieldVariableTypes
            Dim covered As Boolean = False
            ' A variable already included in any formula macro gets no built-in macro of its own;
            ' all others go through AddMacro, which reuses existing macros.
            For Each formula As FieldMacroFormula In TypeItems(Of FieldMacroFormula)()
                If formula.IncludedFieldVariables.Contains(fieldVariableId) Then covered = True
            Next
            If Not covered Then AddMacro(fieldVariableId, False)
        Next
    End Sub

    ''' <summary>
    ''' Returns the first macro in collection order that owns macroId: built-in macros match on
    ''' their MacroId, user-defined macros on their included variables, and formula macros never
    ''' match.
    ''' </summary>
    Public Function ExistingMacro(ByVal macroId As FieldVariableType) As ISolutionVariableMacro
        For Each item As ISolutionVariableMacro In TypeItems(Of ISolutionVariableMacro)()
            If TypeOf item Is FieldMacroCommon Then
                If item.MacroId = macroId Then Return item
            ElseIf TypeOf item Is FieldMacroVector Then
                If item.MacroId = macroId Then Return item
            ElseIf TypeOf item Is FieldMacroShellLayers Then
                If item.MacroId = macroId Then Return item
            ElseIf TypeOf item Is FieldMacroUserDefined Then
                If item.IncludedFieldVariables.Contains(macroId) Then Return item
            ElseIf TypeOf item Is GlobalMacro Then
                If item.MacroId = macroId Then Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Before the object is removed, the data it produced is stripped from every configuration's
    ''' solution model so that no result data is left without an owner.
    ''' </summary>
    Public Sub Delete(ByVal objectToDelete As ISolutionObject, ByVal configurations As ConfigurationCollection)
        If TypeOf objectToDelete Is ISolutionVariableMacro Then
            Dim macro As ISolutionVariableMacro = objectToDelete
            ' Each variable the macro includes is deleted from every configuration; afterwards the
            ' configurations regenerate changed variables against the collection without this
            ' macro.
            For Each fieldVariableId As FieldVariableType In macro.IncludedFieldVariables
                For Each configuration As ConfigurationClass In configurations.Configurations
                    configuration.SolutionModel.FieldVariableGroup.DeleteFieldVariable(fieldVariableId)
                Next
            Next
            Delete(macro)
            configurations.GenerateAllChangedFieldVariables(Me)
        ElseIf TypeOf objectToDelete Is SolutionSingleValueFunction Then
            For Each configuration As ConfigurationClass In configurations.Configurations
                ' A single-value function owns one id, and its value is deleted from every
                ' configuration by that id.
                configuration.SolutionModel.FieldVariableGroup.DeleteSingleValue(CType(objectToDelete, SolutionSingleValueFunction).SingleValueId)
            Next
            Delete(objectToDelete)
        ElseIf TypeOf objectToDelete Is SolverMessages Then
            For Each configuration As ConfigurationClass In configurations.Configurations
                configuration.SolutionModel.SolverMessages = Nothing
            Next
            Delete(objectToDelete)
        Else
            Delete(objectToDelete)
        End If
    End Sub

    ''' <summary>
    ''' Removes the item, clears the active selection if it was this item, flags the manager tree as
    ''' stale and invalidates contour textures, since what is drawn may depend on the removed item.
    ''' </summary>
    Private Sub Delete(ByVal objectToDelete As ISolutionObject)
        _Items.Remove(objectToDelete)
        If objectToDelete Is _ActiveItem Then
            _ActiveItem = Nothing
        End If
        ViewChanges.Manager = True
        InvalidateContourPlotTextures()
    End Sub

    ''' <summary>
    ''' Field macros go through the public Delete first so their field variables are removed from
    ''' every configuration; the remaining items are then copied to a separate list, because Delete
    ''' removes from _Items and the list cannot change while it is being enumerated.
    ''' </summary>
    Public Sub Clear(ByVal configurations As ConfigurationCollection)
        For Each formulaMacro As ISolutionVariableMacro In TypeItems(Of ISolutionVariableMacro)()
            Delete(formulaMacro, configurations)
        Next
        Dim solutionObjects As New List(Of ISolutionObject)
        For Each solutionObject As ISolutionObject In Items
            solutionObjects.Add(solutionObject)
        Next
        For Each solutionObject As ISolutionObject In solutionObjects
            Delete(solutionObject)
        Next
    End Sub

    ''' <summary>
    ''' Returns the live list itself, so callers that add or remove through it bypass the flagging
    ''' and id tracking done by AddObject and Delete.
    ''' </summary>
    Public ReadOnly Property Items() As List(Of ISolutionObject)
        Get
            Return _Items
        End Get
    End Property

    ''' <summary>
    ''' The range comes from the active macro for the model's active field variable summary; Nothing
    ''' when no field macro is active.
    ''' </summary>
    Public Function ActiveMaxAndMin(ByVal model As ModelData) As MaxAndMinClass
        If ActiveFieldMacro IsNot Nothing Then
            Return ActiveFieldMacro.ActiveMaxAndMin(model.FieldVariableGroup.ActiveFieldVariablesSummary)
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Deformation is forced on while the items draw and the model's own setting is put back
    ''' afterwards; suppressed items are skipped, and each drawing item is told whether it is the
    ''' active one.
    ''' </summary>
    Public Sub RenderGraphics(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal phase As Double)
        Dim ds As Boolean = model.DeformEnabled
        model.DeformEnabled = True
        For Each item As ISolutionObject In _Items
            If Not item.Suppressed Then
                item.RenderGraphics(model, displayInfo, slimDXDevice, model.FieldVariableGroup.ActiveFieldVariables, ActiveMaxAndMin(model), item Is _ActiveItem, phase)
            End If
        Next
        model.DeformEnabled = ds
    End Sub

    ''' <summary>
    ''' Collects the field variables a solver must output: every valid macro's id and its
    ''' dependencies, and when that yields nothing useful, a per-solver default set; the dictionary
    ''' serves as a set, so repeated ids collapse and the integer values are unused.
    ''' </summary>
    Public Function MacrosForSolverToGenerate(ByVal model As ModelData, Optional ByVal ignoreSectionProperties As Boolean = False) As IList(Of FieldVariableType)
        Dim analysisType As AnalysisTypeType = model.AnalysisType
        Dim solver As SolverType = model.Solver

        Dim fieldVariableTypes As New Dictionary(Of FieldVariableType, Integer)

        'Macros are generated to fill in values for all dependency variables.
        For Each macro As ISolutionVariableMacro In CommonCode.Project.SolutionObjects.TypeItems(Of ISolutionVariableMacro)()
            ' Macros not valid for this analysis type and solver contribute nothing, not even
            ' their dependencies.
            If macro.ValidityAnalysisType(analysisType, solver) Then
                fieldVariableTypes.Item(macro.MacroId) = 0
                For Each dependency As FieldVariableType In macro.Dependencies(solver)
                    fieldVariableTypes.Item(dependency) = 0
                Next
            End If
        Next

        ' And binds tighter than Or, so defaults are added when there are no ids at all, or when
        ' the model is mechanical and the only id is Temperature; for example, a mechanical model
        ' whose sole macro is temperature still gets displacement, stress and so on.
        If fieldVariableTypes.Count = 0 Or model.IsMechanical And fieldVariableTypes.Count = 1 And fieldVariableTypes.ContainsKey(FieldVariableType.Temperature) Then
            Dim hasRigidSupports As Boolean = False
            Dim hasContacts As Boolean = False
            ' With ignoreSectionProperties True, contacts are not looked at, so hasContacts and
            ' hasRigidSupports stay False and no contact variables are added.
            If Not ignoreSectionProperties Then
                For Each contact As spContact In model.SelectionProperties.UnsuppressedItems(Of spContact)()
                    hasContacts = True
                    ' Only bonded elastic and unilateral elastic contacts set hasRigidSupports,
                    ' which adds contact displacement and pressure for the CCX nonlinear analyses.
                    If contact.GetContactType = spContact.ContactTypeType.BondedElastic Or contact.GetContactType = spContact.ContactTypeType.UnilateralElastic Then hasRigidSupports = True
                Next
            End If
            Dim hasBending As Boolean = False
            Dim hasSectionalArea As Boolean = False
            Dim hasTorsion As Boolean = False
            Dim hasSpringSection As Boolean = False
            ' Material flags come only from materials that actually have elements; plate bending
            ' counts only in 3D models, while beam sections, springs or dampers and six-DOF
            ' springs count in any model.
            For Each material As MaterialProperties In New MaterialToElement(model).MaterialsHavingElements(False).Keys
                If model.Is3D AndAlso material.GeometricType = MaterialTypeType.Plate Then hasBending = True
                If material.GeometricType = MaterialTypeType.CSection Or
                      material.GeometricType = MaterialTypeType.TSection Or
                      material.GeometricType = MaterialTypeType.LSection Or
                      material.GeometricType = MaterialTypeType.LSectionAxisAligned Or
                      material.GeometricType = MaterialTypeType.ISection Or
                      material.GeometricType = MaterialTypeType.RectangularBar Or
                      material.GeometricType = MaterialTypeType.RectangularTube Or
                      material.GeometricType = MaterialTypeType.CircularBar Or
                      material.GeometricType = MaterialTypeType.CircularTube Or
                      material.GeometricType = MaterialTypeType.UniformGeneralSection Then
                    hasTorsion = True
                End If
                If material.MechanicalType = MaterialTypeType.Spring Or material.MechanicalType = MaterialTypeType.Damper Then
                    hasSpringSection = True
                End If
                If material.MechanicalType = MaterialTypeType.SixDofSpring Then hasSectionalArea = True
            Next

            Select Case solver
                Case SolverType.Internal
                    ' The internal solver adds contact state only when contacts exist and the
                    ' analysis is one of the listed 3D types; the remaining entries are added for
                    ' every analysis type.
                    If hasContacts AndAlso (analysisType = AnalysisTypeType.Static3D Or
                                            analysisType = AnalysisTypeType.Nonlinear3D Or
                                            analysisType = AnalysisTypeType.Eigen3D Or
                                            analysisType = AnalysisTypeType.DynResp3D Or
                                            analysisType = AnalysisTypeType.NonlinearDynResp3D Or
                                            analysisType = AnalysisTypeType.Buckling3D Or
                                            analysisType = AnalysisTypeType.ThermalSteady3D Or
                                            analysisType = AnalysisTypeType.ThermalTransient3D) Then
                        fieldVariableTypes.Item(FieldVariableType.ContactState) = 0
                    End If
                    fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                    fieldVariableTypes.Item(FieldVariableType.VelocityMag) = 0
                    If ModelData.IsThermal(analysisType) Then
                        fieldVariableTypes.Item(FieldVariableType.Temperature) = 0
                    End If
                    fieldVariableTypes.Item(FieldVariableType.ReactionForceMag) = 0
                    fieldVariableTypes.Item(FieldVariableType.ReactionMomentMag) = 0
                    fieldVariableTypes.Item(FieldVariableType.RotationX) = 0
                    fieldVariableTypes.Item(FieldVariableType.AccelerationMag) = 0
                    fieldVariableTypes.Item(FieldVariableType.AngularVelocityMag) = 0
                    fieldVariableTypes.Item(FieldVariableType.Pressure) = 0
                    fieldVariableTypes.Item(FieldVariableType.ElectricPotential) = 0
                Case SolverType.CCX
                    ' CCX gets a fixed set per analysis type; analysis types not listed here add
                    ' nothing, so the result may stay empty or temperature-only.
                    Select Case analysisType
                        Case AnalysisTypeType.MinCode, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.StrainXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.StrainEnergyDensity) = 0
                            fieldVariableTypes.Item(FieldVariableType.ExternalForceMag) = 0
                        Case AnalysisTypeType.Eigen3D,
                             AnalysisTypeType.Buckling3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                        Case AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.VelocityMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.StrainXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.StrainEnergyDensity) = 0
                        Case AnalysisTypeType.NonlinearDynResp3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.VelocityMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressXX) = 0
                            ' Nonlinear analyses ask for the Green-Lagrange strain instead of
                            ' StrainXX.
                            fieldVariableTypes.Item(FieldVariableType.GreenLagrangeStrainXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.EquivalentPlasticStrain) = 0
                            fieldVariableTypes.Item(FieldVariableType.StrainEnergyDensity) = 0
                            If hasRigidSupports Then
                                fieldVariableTypes.Item(FieldVariableType.ContactDisplacementNormal) = 0
                                fieldVariableTypes.Item(FieldVariableType.ContactPressure) = 0
                            End If
                        Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                            fieldVariableTypes.Item(FieldVariableType.Temperature) = 0
                            fieldVariableTypes.Item(FieldVariableType.HeatFluxMag) = 0
                        Case AnalysisTypeType.Nonlinear3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.GreenLagrangeStrainXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.EquivalentPlasticStrain) = 0
                            fieldVariableTypes.Item(FieldVariableType.StrainEnergyDensity) = 0
                            fieldVariableTypes.Item(FieldVariableType.ExternalForceMag) = 0
                            If hasRigidSupports Then
                                fieldVariableTypes.Item(FieldVariableType.ContactDisplacementNormal) = 0
                                fieldVariableTypes.Item(FieldVariableType.ContactPressure) = 0
                            End If
                    End Select
                ' Radioss defaults exist only for nonlinear dynamic response; its beam and spring
                ' outputs depend on the section flags gathered above.
                Case SolverType.Radioss
                    Select Case analysisType
                        Case AnalysisTypeType.NonlinearDynResp3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.VelocityMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressUU) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressVonMises) = 0
                            fieldVariableTypes.Item(FieldVariableType.StrainXX) = 0

                            fieldVariableTypes.Item(FieldVariableType.ElementTimeStep) = 0
                            fieldVariableTypes.Item(FieldVariableType.ReactionForceMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.ReactionMomentMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.InternalEnergy) = 0
                            fieldVariableTypes.Item(FieldVariableType.KineticEnergy) = 0
                            fieldVariableTypes.Item(FieldVariableType.TimeStep) = 0
                            If hasTorsion Then
                                fieldVariableTypes.Item(FieldVariableType.SectionForceU) = 0
                                fieldVariableTypes.Item(FieldVariableType.SectionForceV) = 0
                                fieldVariableTypes.Item(FieldVariableType.Torsion) = 0
                                fieldVariableTypes.Item(FieldVariableType.BendingMomentV) = 0
                            End If
                            If hasSpringSection Then
                                fieldVariableTypes.Item(FieldVariableType.SectionForceU) = 0
                            End If
                            If hasSectionalArea Then
                                fieldVariableTypes.Item(FieldVariableType.ForceNode1Mag) = 0
                                fieldVariableTypes.Item(FieldVariableType.MomentNode1Mag) = 0
                            End If
                    End Select
                Case SolverType.Mystran
                    ' Mystran adds contact state only for static, eigen and buckling runs with
                    ' contacts, and plate or six-DOF spring outputs only for static runs.
                    If hasContacts AndAlso (analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D) Then
                        fieldVariableTypes.Item(FieldVariableType.ContactState) = 0
                    End If
                    Select Case analysisType
                        Case AnalysisTypeType.Static3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.RotationX) = 0
                            fieldVariableTypes.Item(FieldVariableType.ReactionForceMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.ReactionMomentMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressXX) = 0
                            fieldVariableTypes.Item(FieldVariableType.StrainXX) = 0
                            If hasBending Then
                                fieldVariableTypes.Item(FieldVariableType.ForcePerLengthU) = 0
                                fieldVariableTypes.Item(FieldVariableType.MomentPerLengthU) = 0
                                fieldVariableTypes.Item(FieldVariableType.StressUU) = 0
                            End If
                            If hasSectionalArea Then
                                fieldVariableTypes.Item(FieldVariableType.ForceNode1Mag) = 0
                                fieldVariableTypes.Item(FieldVariableType.MomentNode1Mag) = 0
                            End If
                        Case AnalysisTypeType.Eigen3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.RotationX) = 0
                        Case AnalysisTypeType.Buckling3D
                            fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                            fieldVariableTypes.Item(FieldVariableType.RotationX) = 0
                    End Select
                ' Code_Aster defaults exist only for nonlinear 3D analyses; every other analysis
                ' type adds nothing.
                Case SolverType.CodeAster
                    If analysisType = AnalysisTypeType.Nonlinear3D Then
                        fieldVariableTypes.Item(FieldVariableType.DisplacementMag) = 0
                        fieldVariableTypes.Item(FieldVariableType.RotationX) = 0
                        fieldVariableTypes.Item(FieldVariableType.ReactionForceMag) = 0
                        fieldVariableTypes.Item(FieldVariableType.ReactionMomentMag) = 0
                        If hasTorsion Then
                            fieldVariableTypes.Item(FieldVariableType.SectionForceU) = 0
                            fieldVariableTypes.Item(FieldVariableType.SectionForceV) = 0
                            fieldVariableTypes.Item(FieldVariableType.Torsion) = 0
                            fieldVariableTypes.Item(FieldVariableType.BendingMomentV) = 0
                        End If
                        If hasSpringSection Then
                            fieldVariableTypes.Item(FieldVariableType.SectionForceU) = 0
                        End If
                        If hasSectionalArea Then
                            fieldVariableTypes.Item(FieldVariableType.ForceNode1Mag) = 0
                            fieldVariableTypes.Item(FieldVariableType.MomentNode1Mag) = 0
                        End If
                        If hasBending Then
                            fieldVariableTypes.Item(FieldVariableType.ForcePerLengthU) = 0
                            fieldVariableTypes.Item(FieldVariableType.MomentPerLengthU) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressUU) = 0
                            fieldVariableTypes.Item(FieldVariableType.StressVonMises) = 0
                        End If
                    End If
            End Select
        End If
        ' The keys come back in dictionary enumeration order, not in any fixed solver order.
        Return New List(Of FieldVariableType)(fieldVariableTypes.Keys)
    End Function

    ''' <summary>
    ''' True when any id the solver would be asked for is a section force id; contacts are ignored
    ''' here, since they cannot add section forces.
    ''' </summary>
    Public Function HasSectionForces(ByVal model As ModelData) As Boolean
        Dim results As Boolean = False
        Dim sectionForcesTypes As IList(Of FieldVariableType) = SectionForcesMacroIds()
        For Each macroId As FieldVariableType In MacrosForSolverToGenerate(model, True)
            If sectionForcesTypes.Contains(macroId) Then results = True
        Next
        Return results
    End Function

    ''' <summary>
    ''' A new array is built on each call, so callers can hold the result without sharing it.
    ''' </summary>
    Public Shared Function SectionForcesMacroIds() As IList(Of FieldVariableType)
        Return {FieldVariableType.SectionForceU, FieldVariableType.SectionForceV, FieldVariableType.BendingMomentV, FieldVariableType.Torsion}
    End Function

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        For Each item As ISolutionObject In Items
            item.UpdateUnitSystem(system)
        Next
    End Sub

    ''' <summary>
    ''' Only tables and formula macros can be renamed; the proposed name passes through ValidName
    ''' first, and any other item type raises an exception.
    ''' </summary>
    Public Sub Rename(ByVal item As ISolutionObject, ByVal proposedName As String)
        If TypeOf item Is Table Then
            CType(item, Table).Name = ValidName(proposedName)
            ViewChanges.Manager = True
        ElseIf TypeOf item Is FieldMacroFormula Then
            CType(item, FieldMacroFormula).Name = ValidName(proposedName)
            ViewChanges.Manager = True
        Else
            Throw New Exception("E247121")
        End If
    End Sub

    ''' <summary>
    ''' Gathers the display names of three built-in macro families, of every macro and table in the
    ''' collection and the reserved formula variable names, then makes the proposal unique against
    ''' them.
    ''' </summary>
    Public Function ValidName(ByVal proposedName As String) As String
        Dim uniqueNames As New Dictionary(Of String, Integer)
        For Each fieldVariableId As FieldVariableType In FieldMacroShellLayers.MacroIds
            uniqueNames(FieldMacroShellLayers.DisplayNameStatic(fieldVariableId)) = 0
        Next
        For Each fieldVariableId As FieldVariableType In FieldMacroVector.MacroIds
            uniqueNames(FieldMacroVector.DisplayNameStatic(fieldVariableId)) = 0
        Next
        For Each fieldVariableId As FieldVariableType In FieldMacroCommon.MacroIds
            uniqueNames(FieldMacroCommon.DisplayNameStatic(fieldVariableId)) = 0
        Next
        For Each expression As ISolutionVariableMacro In TypeItems(Of ISolutionVariableMacro)()
            uniqueNames(expression.MacroDisplayName) = 0
        Next
        For Each existingTable As Table In TypeItems(Of Table)()
            uniqueNames(existingTable.Name) = 0
        Next
        For Each item As String In FieldMacroFormula.ReservedVariableNames()
            uniqueNames(item) = 0
        Next

        ' Operator symbols other than parentheses are replaced with underscores, so a name like
        ' a+b becomes a_b when + is one of the reserved symbols, keeping names usable inside
        ' formulas.
        For Each op As String In MathExpression.ReservedOperatorSymbols()
            If op <> "(" And op <> ")" Then proposedName = proposedName.Replace(op, "_")
        Next
        ' The check compares exact strings, so names differing only in case are treated as
        ' distinct.
        Return CommonUtilities.UniqueName(proposedName, Function(testName As String) uniqueNames.ContainsKey(testName), True)
    End Function


    ''' <summary>
    ''' Copies what can be merged from another collection and returns flags naming the kinds that
    ''' were left out, so the caller can report them.
    ''' </summary>
    Public Function MergeFrom(ByVal incomingSolutionObjects As SolutionObjectCollection, ByVal configurations As ConfigurationCollection) As ProjectClass.MergeExcluded
        Dim results As ProjectClass.MergeExcluded = ProjectClass.MergeExcluded.None
        For Each solutionObject As ISolutionObject In incomingSolutionObjects.Items
            ' A built-in macro is copied only when this collection has no macro with the same id,
            ' which keeps one macro per id.
            If TypeOf solutionObject Is FieldMacroCommon OrElse TypeOf solutionObject Is FieldMacroShellLayers OrElse TypeOf solutionObject Is FieldMacroVector Then
                Dim macroId As FieldVariableType = CType(solutionObject, FieldMacroBase).MacroId
                If ExistingMacro(macroId) Is Nothing Then AddObject(solutionObject.DeepCopy)
            ElseIf TypeOf solutionObject Is FieldMacroFormula Then
                ' Formula macros are always copied; their variable names and ids are reassigned
                ' before adding, and the configurations then generate the new macro's variables.
                Dim newObject As FieldMacroFormula = CType(solutionObject.DeepCopy, FieldMacroFormula)
                newObject.ReassignFieldVariableNamesAndIds()
                AddObject(newObject)
                configurations.GenerateFieldVariables(newObject)
            ElseIf TypeOf solutionObject Is FieldMacroUserDefined Then
                'Do nothing
            ElseIf TypeOf solutionObject Is Table Then
                ' Non-empty tables are not merged and are flagged; empty tables are dropped
                ' without a flag.
                If Not CType(solutionObject, Table).IsEmpty() Then
                    results = results Or ProjectClass.MergeExcluded.Table
                End If
            ElseIf TypeOf solutionObject Is SolutionSingleValueFunction Then
                ' Single-value functions are never merged and are always flagged.
                results = results Or ProjectClass.MergeExcluded.SingleValue
            ElseIf TypeOf solutionObject Is StressLinearizationForModel Then
                AddObject(solutionObject.DeepCopy)
            ElseIf TypeOf solutionObject Is TitleBlock Then
                ' Title block and solver messages are copied only when this collection has none,
                ' keeping at most one of each.
                If Not (GetFirst(Of TitleBlock)(TypeItems(Of TitleBlock)()) Is Nothing) Then
                    'Do nothing
                Else
                    AddObject(solutionObject.DeepCopy)
                End If
            ElseIf TypeOf solutionObject Is SolverMessages Then
                If Not (GetFirst(Of SolverMessages)(TypeItems(Of SolverMessages)()) Is Nothing) Then
                    'Do nothing
                Else
                    AddObject(solutionObject.DeepCopy)
                End If
            End If
        Next
        ' The flag is set even when nothing was merged, so the manager tree is rebuilt after every
        ' merge.
        ViewChanges.Manager = True
        Return results
    End Function

End Class
