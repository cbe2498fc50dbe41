''' <summary>
''' Wraps one of the five scalar field variable ids in MacroIds as a solution-variable macro. From
''' that id it derives the component field variables, a display and file name, the solver and
''' analysis combinations it is valid for, and display units built lazily from the field variable's
''' built-in quantity. ReadLimlFile can replace those units from the "displayunit" and
''' "displayunit2" attributes, and WriteLimlFile writes them back; the second unit applies only to
''' modal effective mass, whose rotational components use their own quantity. The graphics, saving
''' and generation members do nothing, and the members for active component or field variable throw
''' coded exceptions.
''' </summary>
Friend Class GlobalMacro

    Implements ISolutionVariableMacro

    ''' <summary>
    ''' The upper bound 4 gives a five-element array. NameForFileStatic, ComponentsStatic and
    ''' ValidityAnalysisTypeStatic accept exactly these ids and throw for any other.
    ''' </summary>
    Public Shared ReadOnly MacroIds As IList(Of FieldVariableType) = New FieldVariableType(4) {FieldVariableType.InternalEnergy,
                                                                                                FieldVariableType.KineticEnergy,
                                                                                                FieldVariableType.TimeStep,
                                                                                                FieldVariableType.ModalEffectiveMassTx,
                                                                                                FieldVariableType.ModalEffectiveMassFractionTx}


    ''' <summary>
    ''' These three flags are fixed at False for every global macro and cannot be changed after
    ''' construction.
    ''' </summary>
    Public ReadOnly Property Suppressable As Boolean = False Implements ISolutionVariableMacro.Suppressable
    Public ReadOnly Property CanBeActive As Boolean = False Implements ISolutionVariableMacro.CanBeActive
    Public ReadOnly Property IsStress As Boolean = False Implements ISolutionVariableMacro.IsStress
#Region "Duplicated values from ModalMacro"
    'Private because they need to be referred to differently if GlobalMacro is not being used
    Private _DisplayUnit1 As UnitClass


    ''' <summary>
    ''' Built on first read from the macro's own quantity, UnitQuantity(1). A unit already set by
    ''' ReadLimlFile or ChangeUnits is kept, because the Nothing test only fills an empty field.
    ''' </summary>
    Private ReadOnly Property DisplayUnit1 As UnitClass
        Get
            If _DisplayUnit1 Is Nothing Then
                _DisplayUnit1 = New UnitClass(UnitQuantity(1))
            End If
            Return _DisplayUnit1
        End Get
    End Property

    Private _DisplayUnit2 As UnitClass
    ''' <summary>
    ''' On first read this calls UnitQuantity(2), which throws E715172 unless MacroId is
    ''' ModalEffectiveMassTx. Any other macro must never reach this getter.
    ''' </summary>
    Private ReadOnly Property DisplayUnit2 As UnitClass
        Get
            If _DisplayUnit2 Is Nothing Then
                _DisplayUnit2 = New UnitClass(UnitQuantity(2))
            End If
            Return _DisplayUnit2
        End Get
    End Property


    ''' <summary>
    ''' units used to display the results when there is only one possibility
    ''' </summary>
    Public ReadOnly Property DisplayUnitOnlyOne As UnitClass Implements ISolutionVariableMacro.DisplayUnitOnlyOne
        Get
            ' The choice depends on the macro, not on a component. A modal effective mass macro
            ' has two units, so no single unit can be returned.
            Select Case MacroId
                Case FieldVariableType.ModalEffectiveMassTx
                    'Modal effective mass is a special case where the translational and rotational
                    'components use different units, so there is no single unit.
                    Return Nothing
                Case Else
                    'This is the most common case
                    Return DisplayUnit1
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Units used to display the results for the given field variable
    ''' </summary>
    ''' <paramref name="fieldVariableId">ID for the field variable</paramref>
    ''' <returns>units used to display the results for the given field variable.</returns>
    Public ReadOnly Property DisplayUnit(fieldVariableId As FieldVariableType) As UnitClass Implements ISolutionVariableMacro.DisplayUnit
        Get
            Select Case fieldVariableId
                ' Case A To B matches by numeric enum value, so every id declared from Rx through
                ' Rz takes the rotational unit. For example, ModalEffectiveMassRy returns
                ' DisplayUnit2. On any macro other than ModalEffectiveMassTx, that same branch
                ' throws through UnitQuantity(2).
                Case FieldVariableType.ModalEffectiveMassRx To FieldVariableType.ModalEffectiveMassRz
                    'This matters for modal effective mass quantity
                    'Should not use DisplayUnit2 for stress quantities
                    Return DisplayUnit2
                Case Else
                    'This is the most common case
                    Return DisplayUnit1
            End Select
        End Get
    End Property
#End Region


#Region "New Declarations"
    ''' <summary>
    ''' Saved by WriteLimlFile as "expanded" only when True, restored by ReadLimlFile, and copied by
    ''' DeepCopy.
    ''' </summary>
    Public Property ManagerNodeExpanded As Boolean Implements ISolutionVariableMacro.ManagerNodeExpanded
    ''' <summary>
    ''' Both dictionaries start empty. WriteLimlFile does not write them, and DeepCopy does not copy
    ''' them.
    ''' </summary>
    Public Property ComponentNodesExpanded As New Dictionary(Of String, Boolean) Implements ISolutionVariableMacro.ComponentNodesExpanded
    Public Property FieldVarNodesExpanded As New Dictionary(Of FieldVariableType, Boolean) Implements ISolutionVariableMacro.FieldVarNodesExpanded
#End Region

    Private ReadOnly _MacroId As FieldVariableType
    ''' <summary>
    ''' The id is not checked here. An id outside MacroIds is accepted, but the first call that
    ''' needs its name, components or validity throws.
    ''' </summary>
    Public Sub New(macroId As FieldVariableType)
        MyBase.New()
        _MacroId = macroId
    End Sub
    ''' <summary>
    ''' Always True for a global macro.
    ''' </summary>
    Public Function IsUnique() As Boolean Implements ISolutionVariableMacro.IsUnique
        Return True
    End Function


    ''' <summary>
    ''' Unit 1 maps to the macro's own id. Unit 2 maps to the rotational modal effective mass id,
    ''' and is allowed only when the macro is ModalEffectiveMassTx. Any other unit number throws
    ''' E715171. The quantity is then looked up from the chosen id.
    ''' </summary>
    Private Function UnitQuantity(unitNumber As Integer) As QuantityType
        'Identifies name of unit quantity for the macro
        Dim fieldVariableId As FieldVariableType
        Select Case unitNumber
            Case 1
                fieldVariableId = MacroId
            Case 2
                If MacroId <> FieldVariableType.ModalEffectiveMassTx Then
                    Throw New Exception("E715172")
                End If
                fieldVariableId = FieldVariableType.ModalEffectiveMassRx
            Case Else
                Throw New Exception("E715171")
        End Select
        Return FieldMacroBase.BuiltInFieldVariableQuantity(fieldVariableId)
    End Function

    ''' <summary>
    ''' The display name is the same text as the name written to file.
    ''' </summary>
    Public Function MacroDisplayName() As String Implements ISolutionVariableMacro.MacroDisplayName
        Return DisplayNameStatic(_MacroId)
    End Function
    Public Overloads Shared Function DisplayNameStatic(macroId As FieldVariableType) As String
        Return NameForFileStatic(macroId)
    End Function

    ''' <summary>
    ''' Used by WriteLimlFile as the element's "name" attribute.
    ''' </summary>
    Private Overloads Function MacroNameForFile() As String
        Return NameForFileStatic(MacroId)
    End Function

    ''' <summary>
    ''' Maps each of the five MacroIds to fixed lowercase text. Any other id throws E553439.
    ''' </summary>
    Public Overloads Shared Function NameForFileStatic(macroId As FieldVariableType) As String
        Select Case macroId
            Case FieldVariableType.InternalEnergy
                Return "internal energy"
            Case FieldVariableType.KineticEnergy
                Return "kinetic energy"
            Case FieldVariableType.TimeStep
                Return "time step"
            Case FieldVariableType.ModalEffectiveMassTx
                Return "modal effective mass"
            Case FieldVariableType.ModalEffectiveMassFractionTx
                Return "modal effective mass fraction"
            Case Else
                Throw New Exception("E553439")
        End Select
    End Function

    ''' <summary>
    ''' The combining name is the same text as the display name.
    ''' </summary>
    Public Function MacroNameForCombining() As String Implements ISolutionVariableMacro.MacroNameForCombining
        Return MacroDisplayName()
    End Function
    ''' <summary>
    ''' Name in the form macro + subname
    ''' </summary>
    ''' <param name="fieldVariables">The fieldVariables object being used.</param>
    Public Function CombinedName(fieldVariableId As FieldVariableType, Optional componentName As String = Nothing, Optional fieldVariables As SolutionVariableCollection = Nothing) As String Implements ISolutionVariableMacro.CombinedName

        ' When no component name is given, the loop searches every component's field variable list
        ' for fieldVariableId, and the last match found wins. For example, macro
        ' ModalEffectiveMassTx with ModalEffectiveMassRy resolves to "RY", giving "modal effective
        ' mass RY".
        Dim nameResult = MacroNameForCombining()
        If String.IsNullOrEmpty(componentName) Then
            For Each compName In Components.Keys
                For Each macroFieldId As FieldVariableType In Components(compName)

                    If macroFieldId = fieldVariableId Then
                        componentName = compName
                    End If
                Next
            Next
        End If


        ' The suffix is added only for macros with several components. A scalar macro such as
        ' InternalEnergy has one component keyed by "", so it stays "internal energy".
        If (componentName IsNot Nothing) AndAlso (Components.Count > 1) Then
            nameResult += " " + componentName
        End If

        Return nameResult
    End Function
    ''' <summary>
    ''' Energy and time step are valid only with the Radioss solver in a NonlinearDynResp3D
    ''' analysis. Both modal effective mass macros are valid only with the Default solver in an
    ''' Eigen3D analysis. Any other macro id throws E553335.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeStatic(macroId As FieldVariableType, analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Select Case macroId
            Case FieldVariableType.KineticEnergy, FieldVariableType.InternalEnergy, FieldVariableType.TimeStep
                'Only by Radioss solver
                'Timestep only pertains to nonlinear transient 
                Select Case solver
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.ModalEffectiveMassTx
                'Radioss does not work with Bridador modal analysis
                Select Case solver
                    Case SolverType.Default
                        Return analysisType = AnalysisTypeType.Eigen3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.ModalEffectiveMassFractionTx
                'Radioss does not work with Bridador modal analysis
                Select Case solver
                    Case SolverType.Default
                        Return analysisType = AnalysisTypeType.Eigen3D
                    Case Else
                        Return False
                End Select
            Case Else
                Throw New Exception("E553335")
        End Select
    End Function
    ''' <summary>
    ''' Evaluates the static rules for this instance's MacroId.
    ''' </summary>
    Public Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean Implements ISolutionVariableMacro.ValidityAnalysisType
        Return ValidityAnalysisTypeStatic(MacroId, analysisType, solver)
    End Function

    ''' <summary>
    ''' Reading always gives False for the current configuration. Asking for all configurations
    ''' throws, and so does any attempt to set the value.
    ''' </summary>
    Public Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean Implements ISolutionObject.Suppressed
        Get
            If allConfigurations Then Throw New Exception("E199678") 'Operation not defined
            Return False
        End Get
        Set(value As Boolean)
            Throw New Exception("E196225") 'Operation not defined
        End Set
    End Property

    ''' <summary>
    ''' Reads attributes from the iterator's current node. A missing or empty unit attribute leaves
    ''' that field empty, so the lazy default is built later. A "displayunit2" attribute on any
    ''' macro other than modal effective mass throws through UnitQuantity(2).
    ''' </summary>
    Public Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator) Implements ISolutionVariableMacro.ReadLimlFile

        Dim displayUnitNameString As String = xpiter.Current.GetAttribute("displayunit", "")
        If Not String.IsNullOrEmpty(displayUnitNameString) Then
            _DisplayUnit1 = New UnitClass(UnitQuantity(1))
            _DisplayUnit1.SetFromFileString(displayUnitNameString)
        End If

        Dim displayUnitNameString2 As String = xpiter.Current.GetAttribute("displayunit2", "")
        If Not String.IsNullOrEmpty(displayUnitNameString2) Then
            _DisplayUnit2 = New UnitClass(UnitQuantity(2))
            _DisplayUnit2.SetFromFileString(displayUnitNameString2)
        End If

        ManagerNodeExpanded = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("expanded", ""))

    End Sub
    ''' <summary>
    ''' Reading DisplayUnit1 here creates the default unit if none was set. "displayunit2" is
    ''' written only for ModalEffectiveMassTx, which matches the only case that UnitQuantity(2) and
    ''' ReadLimlFile accept.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements ISolutionVariableMacro.WriteLimlFile
        Writer.WriteStartElement("fieldvariable")
        Writer.WriteAttributeString("name", MacroNameForFile)

        Writer.WriteAttributeString("displayunit", DisplayUnit1.ToString())
        If MacroId = FieldVariableType.ModalEffectiveMassTx Then
            Writer.WriteAttributeString("displayunit2", DisplayUnit2.ToString)
        End If

        If ManagerNodeExpanded Then
            Writer.WriteAttributeString("expanded", CommonUtilities.BoolToWord(True))
        End If
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Save any results to the fileName.limh file.
    ''' </summary>
    Public Sub SaveOnSolve(userPathify As DelegateStringToString, model As ModelData, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), reportError As DelegateStringSub, configurationName As String) Implements ISolutionVariableMacro.SaveOnSolve
        'Nothing to save
    End Sub

    Public Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double) Implements ISolutionVariableMacro.RenderGraphics
        'Nothing to do
    End Sub

    ''' <summary>
    ''' Only units already created are updated. Units not yet created are built later from their
    ''' quantity.
    ''' </summary>
    Public Sub UpdateUnitSystem(system As UnitSystem) Implements ISolutionObject.UpdateUnitSystem
        _DisplayUnit1?.UpdateUnitSystem(system)
        _DisplayUnit2?.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Flattens the component lists into one list, in dictionary enumeration order. For example,
    ''' ModalEffectiveMassTx yields six ids, one per component TX to RZ, and a scalar macro yields
    ''' just its own id.
    ''' </summary>
    Public Shared Function IncludedFieldVariablesStatic(macroId As FieldVariableType) As IList(Of FieldVariableType)
        Dim returnVal As New List(Of FieldVariableType)
        Dim components = ComponentsStatic(macroId)
        For Each componentName As String In components.Keys
            For Each fieldVariableId As FieldVariableType In components(componentName)
                returnVal.Add(fieldVariableId)
            Next
        Next
        Return returnVal
    End Function
    Public Function IncludedFieldVariables() As IList(Of FieldVariableType) Implements ISolutionVariableMacro.IncludedFieldVariables
        Return IncludedFieldVariablesStatic(MacroId)
    End Function

    ''' <summary>
    ''' Dictionary containing the field variables that make up each of the components of the macro.
    ''' </summary>
    Public Shared Function ComponentsStatic(macroId As FieldVariableType) As Dictionary(Of String, List(Of FieldVariableType))
        ' A new dictionary is built on each call. Scalar macros get a single component keyed by
        ' the empty string. The two modal macros each get six one-item components, TX, TY, TZ, RX,
        ' RY and RZ.
        Dim components As New Dictionary(Of String, List(Of FieldVariableType))
        Select Case macroId
            Case FieldVariableType.InternalEnergy
                components("") = New List(Of FieldVariableType) From {FieldVariableType.InternalEnergy}
            Case FieldVariableType.KineticEnergy
                components("") = New List(Of FieldVariableType) From {FieldVariableType.KineticEnergy}
            Case FieldVariableType.TimeStep
                components("") = New List(Of FieldVariableType) From {FieldVariableType.TimeStep}
            Case FieldVariableType.ModalEffectiveMassTx
                components("TX") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassTx}
                components("TY") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassTy}
                components("TZ") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassTz}

                components("RX") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassRx}
                components("RY") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassRy}
                components("RZ") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassRz}

            Case FieldVariableType.ModalEffectiveMassFractionTx
                components("TX") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassFractionTx}
                components("TY") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassFractionTy}
                components("TZ") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassFractionTz}

                components("RX") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassFractionRx}
                components("RY") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassFractionRy}
                components("RZ") = New List(Of FieldVariableType) From {FieldVariableType.ModalEffectiveMassFractionRz}

            Case Else
                Throw New Exception("E573434")
        End Select
        Return components
    End Function

    ''' <summary>
    ''' Returns a new dictionary each time, so changes a caller makes do not affect later calls.
    ''' CombinedName relies on the keys to count components.
    ''' </summary>
    Public Function Components() As Dictionary(Of String, List(Of FieldVariableType)) Implements ISolutionVariableMacro.Components
        Return ComponentsStatic(MacroId)
    End Function

    ''' <summary>
    ''' The magnitude of the set of fields making up the macro. Preferably in displayUnit1.
    ''' </summary>
    ''' <remarks> 
    ''' within the gui, units are taken to be the displayUnit1 quantity. 
    ''' If a stress is determined to only have one component, then the magnitude is taken to be the unit1 quantity
    ''' </remarks> 
    Public Function VectorMagnitude() As FieldVariableType Implements ISolutionVariableMacro.VectorMagnitude
        ' Global macros report no magnitude field variable.
        Return FieldVariableType.None
    End Function

    ''' <summary>
    ''' Creates a properly formatted and updated tree of the respective macro
    ''' </summary>
    Public Function ManagerTreeNode(fieldVariables As SolutionVariableCollection, solutionModel As ModelData, modelerModel As ModelData, modelerStressStiffening As Boolean, hasSectionForces As Boolean, modelerHasElasticSupport As Boolean) As Windows.Forms.TreeNode Implements ISolutionVariableMacro.ManagerTreeNode
        ' Tree building is delegated to the shared helper, with this macro passed as the owner.
        Return FieldMacroBase.ManagerTreeNodeShared(fieldVariables, solutionModel, modelerModel, modelerStressStiffening, hasSectionForces, modelerHasElasticSupport, Me)
    End Function

    Public Overridable Sub ErrorMessage(fieldVariables As SolutionVariableCollection, model As ModelData, modelerAnalysisType As AnalysisTypeType, modelerSolver As SolverType, macroNode As ManagerCustomTreeNode) Implements ISolutionVariableMacro.ErrorMessage
        ' The analysis type and solver of the solved model are checked first. If that combination
        ' is invalid but the modeler's current one is valid, the message tells the user to solve
        ' again. For example, a KineticEnergy macro solved as Eigen3D but now set up for Radioss
        ' NonlinearDynResp3D gets that advice. Every report is Fatal.
        If Not ValidityAnalysisType(model.AnalysisType, model.Solver) Then
            Dim errorMessage As String = "Not compatible with the " + ModelData.AnalysisTypeName(model.AnalysisType) + " analysis type and " + ModelData.SolverName(model.Solver) + " solver"
            If ValidityAnalysisType(modelerAnalysisType, modelerSolver) Then
                macroNode.ReportError(errorMessage + " used for this solution. Solve again to generate values.", ErrorSeverity.Fatal)
            Else
                macroNode.ReportError(errorMessage + ".", ErrorSeverity.Fatal)
            End If
        Else
            'Shouldn't really happen.
            macroNode.ReportError("Unknown reason.", ErrorSeverity.Fatal)
        End If
    End Sub

    Public Function FieldVariableSubNameForDisplay(fieldVariableId As FieldVariableType, fieldVariables As SolutionVariableCollection, componentName As String) As String Implements ISolutionVariableMacro.FieldVariableSubNameForDisplay
        Return ""
    End Function

    Public ReadOnly Property IconIndex(hasData As Boolean) As Integer Implements ISolutionVariableMacro.IconIndex
        Get
            If hasData Then
                Return 92
            Else
                Return 93
            End If
        End Get
    End Property

    Public ReadOnly Property MacroId As FieldVariableType Implements ISolutionVariableMacro.MacroId
        Get
            Return _MacroId
        End Get
    End Property

    ''' <summary>
    ''' Units that were never created stay Nothing in the copy, so they are built lazily there as
    ''' well. Only the manager expanded flag of the three expanded-state members is carried over.
    ''' </summary>
    Public Function DeepCopy() As ISolutionObject Implements ISolutionObject.DeepCopy
        Dim returnVal As New GlobalMacro(MacroId)
        With returnVal
            ._DisplayUnit1 = _DisplayUnit1?.DeepCopy
            ._DisplayUnit2 = _DisplayUnit2?.DeepCopy
            .ManagerNodeExpanded = ManagerNodeExpanded
        End With
        Return returnVal
    End Function


    ''' <summary>
    ''' A global quantity has no geometry, so there are no points to bound.
    ''' </summary>
    Public Function BoundingPoints() As IEnumerable(Of VectorDouble) Implements ISolutionVariableMacro.BoundingPoints
        Return New List(Of VectorDouble)
    End Function

    ''' <summary>
    ''' Reports success without showing any editor.
    ''' </summary>
    Public Function EditUI(configurations As ConfigurationCollection) As Boolean Implements ISolutionVariableMacro.EditUI
        Return True
    End Function
    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISolutionObject.DoesItNeedToRefreshManager
        Return False
    End Function

    ''' <summary>
    ''' The active-selection members below all throw coded exceptions, so callers must not treat a
    ''' global macro as having an active component, field variable or item.
    ''' </summary>
    Public Function ActiveCombinedNameSubNameForDisplay(fieldVariables As SolutionVariableCollection) As String Implements ISolutionVariableMacro.ActiveCombinedNameSubNameForDisplay
        Throw New Exception("E572234")
    End Function

    Public Function ActiveMaxAndMin(fieldVariables As SolutionVariableCollection) As MaxAndMinClass Implements ISolutionVariableMacro.ActiveMaxAndMin
        Throw New Exception("E572235")
    End Function
    Public Property ActiveComponent As String Implements ISolutionVariableMacro.ActiveComponent
        Get
            Throw New Exception("E572236")
        End Get
        Set(value As String)
            Throw New Exception("E572237")
        End Set
    End Property
    Public Property ActiveFieldVariableId(fieldVariables As SolutionVariableCollection) As FieldVariableType Implements ISolutionVariableMacro.ActiveFieldVariableId
        Get
            Throw New Exception("E572238")
        End Get
        Set(value As FieldVariableType)
            Throw New Exception("E572239")
        End Set
    End Property
    Public Property ActiveThing As SolutionVariableCollection.FieldVariableThingType Implements ISolutionVariableMacro.ActiveThing
        Get
            Throw New Exception("E572240")
        End Get
        Set(value As SolutionVariableCollection.FieldVariableThingType)
            Throw New Exception("E572241")
        End Set
    End Property

    ''' <summary>
    ''' determines if additional items are required
    ''' </summary>
    ''' <param name="solver"></param>
    Public Function Dependencies(solver As SolverType) As IList(Of FieldVariableType) Implements ISolutionVariableMacro.Dependencies
        ' No extra field variables are required, for any solver.
        Return New List(Of FieldVariableType)
    End Function

    ''' <summary>
    ''' Only units already created are replaced, each with the new system's unit for the same
    ''' quantity. The second unit is created only for modal effective mass, so UnitQuantity(2) does
    ''' not throw here for other macros.
    ''' </summary>
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements ISolutionVariableMacro.ChangeUnits
        'A General Macro has a unit one which one can change by changing the unit system in the project manager.
        If _DisplayUnit1 IsNot Nothing Then
            _DisplayUnit1 = newSystem(UnitQuantity(1))
        End If
        If _DisplayUnit2 IsNot Nothing Then
            _DisplayUnit2 = newSystem(UnitQuantity(2))
        End If
    End Sub


    Public Sub Generate(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, temperatures As GlobalVector, globalTemperatureDiffs() As Double, poses As List(Of ElementPose), modeFrequency As Double?) Implements ISolutionVariableMacro.Generate
    End Sub
    Public Sub GraphicsUnitChanger(mouseX As Integer, mouseY As Integer) Implements ISolutionVariableMacro.GraphicsUnitChanger
        'No unit changer for a general macro
    End Sub
#Region "New Declarations"

    Public Sub StoreComponentExpandedState(componentName As String, isExpanded As Boolean) Implements ISolutionVariableMacro.StoreComponentExpandedState
        'ComponentNodesExpanded exists for configurations (multi-unit implementation) 
        'Should be expanded one symbol at a time as per component name

    End Sub

    ''' <summary>
    ''' The stored state reaches the file through WriteLimlFile and is restored by ReadLimlFile.
    ''' </summary>
    Public Sub StoreExpandedState(isExpanded As Boolean) Implements ISolutionVariableMacro.StoreExpandedState
        'Stores the expanded state of the top most field variable within a multi-unit field variable
        ManagerNodeExpanded = isExpanded
    End Sub

    Public Sub StoreFieldVarExpandedState(fieldVariableId As FieldVariableType, isExpanded As Boolean) Implements ISolutionVariableMacro.StoreFieldVarExpandedState
        'FieldVarNodesExpanded are for modal analysis effective mass, which uses multiple units stays in manager toplevel and uses context menus
    End Sub
#End Region
End Class
