Imports System.CodeDom
Imports CodersLab.Windows.Controls
Imports Bridador.Windows.Forms.Internal
Imports SlimDX
Imports spPYTHONAPI

Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' These strings are both the visible caption and the Tag of their entries. Changing the text
    ''' also changes the Tag value the click handler receives.
    ''' </summary>
    Private Const TransferTemperaturesMenuName As String = "Transfer temperatures from solution"
    ''' <summary>
    ''' Neither transfer constant goes through CommonUtilities.Capitalize, unlike the captions built
    ''' from DefaultNameShared. The menu therefore shows their case exactly as typed here. A click
    ''' handler that compares Tag against them must compare against these same constants.
    ''' </summary>
    Private Const TransferHeatGenerationMenuName As String = "Transfer internal heat generation from solution"

    ''' <summary>
    ''' Builds the loads and constraints entries for the current selection, a named selection, a
    ''' group or geometry faces. An entry is added only when ShowLoadsAndConstraintsItem accepts its
    ''' validity check, and DisableLoadsMenuItem then sets whether it can be clicked. Entries appear
    ''' in the order they are added here, with two separators splitting them into three blocks.
    ''' </summary>
    Public Function LoadsAndConstraintsMenu(EnableAll As Boolean, Optional namedSelection As INamedSelection = Nothing, Optional fromGeometry As Boolean = False, Optional groupName As String = Nothing) As ToolStripItem()
        ' The list collects entries and separators in display order. Its length depends on how
        ' many validity checks pass. When every check passes it ends with 49 items: 37 entries, a
        ' separator, 9 entries, a second separator and the group entry. When every check fails it
        ' ends with just the two separators.
        Dim items As New List(Of ToolStripItem)

        ' One variable is reused by every block, and each block reassigns it before use. The node
        ' temperature and group blocks read it again after DisableLoadsMenuItem. Those follow-up
        ' lines act on the entry that block just built, so they must stay inside their own If
        ' block.
        Dim item As ToolStripMenuItem

        ' The order matters: fromGeometry wins over namedSelection and always means faces. A named
        ' selection of any type not tested below leaves selType at the enum's default value.
        Dim selType As SelectionType
        ' Example: with fromGeometry True and a NodeSelection passed, this first branch sets Faces
        ' and the NodeSelection is never examined. With fromGeometry False and the same
        ' NodeSelection, control reaches the TypeOf tests and selType becomes Nodes.
        If fromGeometry Then
            selType = SelectionType.Faces
        ElseIf namedSelection Is Nothing Then
            ' With no named selection, the type comes from NamedSelections.CurrentType. It is read
            ' once while the menu is built and stored in a value-type variable, so later changes
            ' to the current type do not reach the entries created here.
            selType = NamedSelections.CurrentType
        ElseIf TypeOf namedSelection Is NodeSelection Then
            ' TypeOf matches the runtime type and any subclass of it. The tests run in the order
            ' node, face, element, and the first one that matches sets selType.
            selType = SelectionType.Nodes
        ElseIf TypeOf namedSelection Is FaceSelection Then
            selType = SelectionType.Faces
        ElseIf TypeOf namedSelection Is ElementSelection Then
            selType = SelectionType.Elements
        End If

        ' Every entry shares this one handler, so the sender is all that tells the entries apart.
        ' Each entry's Tag is set to its name for that reason.
        Dim clickhandler As EventHandler
        ' The handler is chosen once, before any entry exists. Every entry below receives this
        ' same delegate, so the three branches differ only in the selection and group arguments
        ' they forward.
        If fromGeometry Then
            ' The geometry path passes Nothing for groupName, so groupName is ignored when
            ' fromGeometry is True.
            clickhandler = Sub(sender, e) NewSelectionPropertyHelper(sender, Nothing, Nothing)
        ElseIf namedSelection IsNot Nothing Then
            ' The lambda captures namedSelection and groupName, so a click uses the values given
            ' when the menu was built.
            clickhandler = Sub(sender, e) NewSelectionPropertyHelper(sender, namedSelection, groupName)
        Else
            ' With neither geometry nor a named selection, only groupName is forwarded. If the
            ' caller also left groupName out, the helper gets Nothing for both the selection and
            ' the group.
            clickhandler = Sub(sender, e)
                               NewSelectionPropertyHelper(sender, Nothing, groupName)
                           End Sub
        End If

        ' The same check is passed both to decide visibility and to DisableLoadsMenuItem, so it is
        ' reassigned before each entry.
        Dim validfunc As DelegateAnTypeSolverToBoolean

        ' Each block repeats the same steps. It sets validfunc, asks ShowLoadsAndConstraintsItem
        ' whether to show the entry, builds it with a capitalized caption, icon and the shared
        ' handler, adds it, and stores the uncapitalized name in Tag. It then passes the same
        ' check, the type's allowed selections, selType and EnableAll to DisableLoadsMenuItem. To
        ' add a load type, copy one block to the position where the entry should appear.
        validfunc = AddressOf spFixedSupport.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            ' The user sees the capitalized caption, but Tag on the line after Add keeps
            ' DefaultNameShared unchanged. The click handler therefore works with the raw name,
            ' not the displayed text.
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spFixedSupport.DefaultNameShared), My.Resources.fixed_support, clickhandler)
            items.Add(item)
            item.Tag = spFixedSupport.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spFixedSupport.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' The supports run in a fixed order: fixed, frictionless, pinned, elastic, then
        ' compression only. Each has its own check and icon resource.
        validfunc = AddressOf spFrictionlessSupport.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spFrictionlessSupport.DefaultNameShared), My.Resources.frictionless_support, clickhandler)
            items.Add(item)
            item.Tag = spFrictionlessSupport.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spFrictionlessSupport.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spPinnedSupport.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spPinnedSupport.DefaultNameShared), My.Resources.pinned_support, clickhandler)
            items.Add(item)
            item.Tag = spPinnedSupport.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spPinnedSupport.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spElasticSupport.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spElasticSupport.DefaultNameShared), My.Resources.elastic_support, clickhandler)
            items.Add(item)
            item.Tag = spElasticSupport.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spElasticSupport.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spCompressionOnlySupport.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spCompressionOnlySupport.DefaultNameShared), My.Resources.compression_only_support, clickhandler)
            items.Add(item)
            item.Tag = spCompressionOnlySupport.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spCompressionOnlySupport.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' spDisplacement's check takes a third argument. This lambda adapts it to the two-argument
        ' DelegateAnTypeSolverToBoolean form by fixing that argument to False. Velocity,
        ' temperature and node temperature use the same adaptation.
        validfunc = Function(analysisType, solver) spDisplacement.ValidityAnalysisType(analysisType, solver, False)
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spDisplacement.DefaultNameShared), My.Resources.displacement, clickhandler)
            items.Add(item)
            item.Tag = spDisplacement.DefaultNameShared

            DisableLoadsMenuItem(item, validfunc, spDisplacement.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' Node rotation uses a direct AddressOf, so its check must already match the delegate's
        ' two-argument signature.
        validfunc = AddressOf spNodeRotation.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spNodeRotation.DefaultNameShared), My.Resources.node_rotation, clickhandler)
            items.Add(item)
            item.Tag = spNodeRotation.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spNodeRotation.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' This is the same lambda adaptation as displacement. Visibility and enabling both see the
        ' check with its extra argument set to False.
        validfunc = Function(analysisType, solver) spVelocity.ValidityAnalysisType(analysisType, solver, False)
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spVelocity.DefaultNameShared), My.Resources.velocity, clickhandler)
            items.Add(item)
            item.Tag = spVelocity.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spVelocity.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' The caption and Tag come from spContact, while the icon is the bonded contact resource.
        validfunc = AddressOf spContact.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spContact.DefaultNameShared), My.Resources.bonded_contact, clickhandler)
            items.Add(item)
            item.Tag = spContact.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spContact.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' Node surface coupling, pretension section and flexible joint follow contact, each in the
        ' plain pattern with its own AllowedSelectionTypes.
        validfunc = AddressOf spNodeSurfaceCoupling.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spNodeSurfaceCoupling.DefaultNameShared), My.Resources.nodesurfacecoupling, clickhandler)
            items.Add(item)
            item.Tag = spNodeSurfaceCoupling.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spNodeSurfaceCoupling.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spPretensionSection.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spPretensionSection.DefaultNameShared), My.Resources.pretension_section, clickhandler)
            items.Add(item)
            item.Tag = spPretensionSection.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spPretensionSection.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spFlexibleJoint.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spFlexibleJoint.DefaultNameShared), My.Resources.flexible_joint_on_beam, clickhandler)
            items.Add(item)
            item.Tag = spFlexibleJoint.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spFlexibleJoint.AllowedSelectionTypes, selType, EnableAll)
        End If


        ' No separator is added between the constraint entries above and the load entries that
        ' start here. Entries are grouped only by their position in the list.
        validfunc = AddressOf spForce.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spForce.DefaultNameShared), My.Resources.force, clickhandler)
            items.Add(item)
            item.Tag = spForce.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spForce.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' Pressure, traction, line pressure and hydrostatic pressure sit next to each other, so
        ' hiding one does not reorder the rest.
        validfunc = AddressOf spPressure.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spPressure.DefaultNameShared), My.Resources.pressure, clickhandler)
            items.Add(item)
            item.Tag = spPressure.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spPressure.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spTraction.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spTraction.DefaultNameShared), My.Resources.Traction, clickhandler)
            items.Add(item)
            item.Tag = spTraction.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spTraction.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spLinePressure.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spLinePressure.DefaultNameShared), My.Resources.line_pressure, clickhandler)
            items.Add(item)
            item.Tag = spLinePressure.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spLinePressure.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spHydrostaticPressure.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spHydrostaticPressure.DefaultNameShared), My.Resources.hydrostatic_pressure, clickhandler)
            items.Add(item)
            item.Tag = spHydrostaticPressure.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spHydrostaticPressure.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' Moment, mass and rotational inertia each pass their own type's AllowedSelectionTypes,
        ' together with the selType computed at the top.
        validfunc = AddressOf spMoment.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spMoment.DefaultNameShared), My.Resources.moment, clickhandler)
            items.Add(item)
            item.Tag = spMoment.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spMoment.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spMass.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spMass.DefaultNameShared), My.Resources.mass, clickhandler)
            items.Add(item)
            item.Tag = spMass.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spMass.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spRotationalInertia.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spRotationalInertia.DefaultNameShared), My.Resources.rotational_inertia, clickhandler)
            items.Add(item)
            item.Tag = spRotationalInertia.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spRotationalInertia.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' Temperature uses the lambda form because its check takes a third argument, fixed here to
        ' False.
        validfunc = Function(analysisType, solver) spTemperature.ValidityAnalysisType(analysisType, solver, False)
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spTemperature.DefaultNameShared), My.Resources.thermometer, clickhandler)
            items.Add(item)
            item.Tag = spTemperature.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spTemperature.AllowedSelectionTypes, selType, EnableAll)

        End If

        ' The node temperature check is written a second time, word for word, for the transfer
        ' temperatures entry. If only one copy is edited, the two entries can appear under
        ' different conditions.
        validfunc = Function(analysisType, solver) spNodeTemperature.ValidityAnalysisType(analysisType, solver, False)
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spNodeTemperature.DefaultNameShared), My.Resources.node_temperature, clickhandler)
            items.Add(item)
            item.Tag = spNodeTemperature.DefaultNameShared
            ' The entry's Enabled state is set by this call first, and the If that follows can
            ' only turn it off.
            DisableLoadsMenuItem(item, validfunc, spNodeTemperature.AllowedSelectionTypes, selType, EnableAll)
            ' This must stay after DisableLoadsMenuItem, or that call could enable the entry
            ' again. When a named selection is given, node temperature is always disabled,
            ' whatever EnableAll or the selection type says.
            If namedSelection IsNot Nothing Then
                item.Enabled = False
            End If
        End If

        ' From heat flow through element orientation, every block uses the plain pattern. Each
        ' passes its own AllowedSelectionTypes, and nothing runs after DisableLoadsMenuItem.
        validfunc = AddressOf spHeatFlow.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spHeatFlow.DefaultNameShared), My.Resources.heat_flow, clickhandler)
            items.Add(item)
            item.Tag = spHeatFlow.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spHeatFlow.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spHeatFlux.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spHeatFlux.DefaultNameShared), My.Resources.heat_flux, clickhandler)
            items.Add(item)
            item.Tag = spHeatFlux.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spHeatFlux.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spHeatGeneration.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spHeatGeneration.DefaultNameShared), My.Resources.heat_generation, clickhandler)
            items.Add(item)
            item.Tag = spHeatGeneration.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spHeatGeneration.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' Fluid pressure is followed by impedance and then the three electrical entries:
        ' potential, charge and current.
        validfunc = AddressOf spFluidPressure.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spFluidPressure.DefaultNameShared), My.Resources.fluid_pressure, clickhandler)
            items.Add(item)
            item.Tag = spFluidPressure.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spFluidPressure.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spImpedance.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            ' Impedance is created without an icon.
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spImpedance.DefaultNameShared), Nothing, clickhandler)
            ' A Nothing image gives a text-only entry. It is still tagged and passed to
            ' DisableLoadsMenuItem like the entries that have icons.
            items.Add(item)
            item.Tag = spImpedance.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spImpedance.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' The electrical entries take their icons from resources named electric_potential,
        ' electric_charge and electric_current. Their Tags still come from each type's
        ' DefaultNameShared.
        validfunc = AddressOf spElectricPotential.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spElectricPotential.DefaultNameShared), My.Resources.electric_potential, clickhandler)
            items.Add(item)
            item.Tag = spElectricPotential.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spElectricPotential.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spCharge.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spCharge.DefaultNameShared), My.Resources.electric_charge, clickhandler)
            items.Add(item)
            item.Tag = spCharge.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spCharge.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spCurrent.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spCurrent.DefaultNameShared), My.Resources.electric_current, clickhandler)
            items.Add(item)
            item.Tag = spCurrent.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spCurrent.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' Convection, forced convection, radiation and Robin follow one another, each with its own
        ' check.
        validfunc = AddressOf spConvection.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spConvection.DefaultNameShared), My.Resources.convection, clickhandler)
            items.Add(item)
            item.Tag = spConvection.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spConvection.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spForcedConvection.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spForcedConvection.DefaultNameShared), My.Resources.forced_convection, clickhandler)
            items.Add(item)
            item.Tag = spForcedConvection.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spForcedConvection.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spRadiation.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spRadiation.DefaultNameShared), My.Resources.radiation, clickhandler)
            items.Add(item)
            item.Tag = spRadiation.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spRadiation.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spRobin.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spRobin.DefaultNameShared), My.Resources.robin, clickhandler)
            items.Add(item)
            item.Tag = spRobin.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spRobin.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' The mass flow rate entry uses the mdot icon resource. Its caption and Tag come from
        ' spMassFlowRate.
        validfunc = AddressOf spMassFlowRate.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spMassFlowRate.DefaultNameShared), My.Resources.mdot, clickhandler)
            items.Add(item)
            item.Tag = spMassFlowRate.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spMassFlowRate.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spElementOffset.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spElementOffset.DefaultNameShared), My.Resources.element_offset, clickhandler)
            items.Add(item)
            item.Tag = spElementOffset.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spElementOffset.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' Element orientation is the last entry before the first separator. An entry added after
        ' this block lands in the second block.
        validfunc = AddressOf spElementOrientation.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spElementOrientation.DefaultNameShared), My.Resources.element_axes, clickhandler)
            items.Add(item)
            item.Tag = spElementOrientation.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spElementOrientation.AllowedSelectionTypes, selType, EnableAll)
        End If

        ' This separator is added whether or not any entry above or below it is shown.
        items.Add(New ToolStripSeparator())

        ' This reuses the node temperature validity check, so the entry shows exactly when node
        ' temperature is allowed. Its caption and Tag are the literal constant, not a capitalized
        ' DefaultNameShared.
        validfunc = Function(analysisType, solver) spNodeTemperature.ValidityAnalysisType(analysisType, solver, False)
        ' Because this check repeats the node temperature check, the transfer temperatures entry
        ' is shown exactly when the node temperature entry above is shown. It is not disabled for
        ' named selections, unlike node temperature.
        If ShowLoadsAndConstraintsItem(validfunc) Then
            ' Caption and Tag are the same constant, so the handler receives exactly the text the
            ' user sees.
            item = New ToolStripMenuItem(TransferTemperaturesMenuName, My.Resources.transfer_temperatures, clickhandler)
            items.Add(item)
            item.Tag = TransferTemperaturesMenuName
            DisableLoadsMenuItem(item, validfunc, SelectionType.None, selType, EnableAll)
        End If

        ' The visibility check comes from spNodeHeatGeneration, which has no entry of its own in
        ' this menu.
        validfunc = AddressOf spNodeHeatGeneration.ValidityAnalysisType
        ' The two transfer entries use different checks, so either one can appear without the
        ' other.
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(TransferHeatGenerationMenuName, My.Resources.transfer_heat_generation, clickhandler)
            items.Add(item)
            item.Tag = TransferHeatGenerationMenuName
            ' Both transfer entries pass SelectionType.None for the allowed selections. The
            ' current selType and EnableAll still reach DisableLoadsMenuItem.
            DisableLoadsMenuItem(item, validfunc, SelectionType.None, selType, EnableAll)
        End If

        validfunc = AddressOf spThermalStress.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spThermalStress.DefaultNameShared), My.Resources.thermal_stress, clickhandler)
            items.Add(item)
            item.Tag = spThermalStress.DefaultNameShared
            ' Thermal stress passes SelectionType.None instead of its own AllowedSelectionTypes,
            ' like the transfer entries, constraint equation, gravity, centrifugal and group.
            DisableLoadsMenuItem(item, validfunc, SelectionType.None, selType, EnableAll)
        End If

        ' Symmetry and cyclic symmetry go back to their own AllowedSelectionTypes. They sit
        ' between thermal stress and constraint equation, which both pass SelectionType.None.
        validfunc = AddressOf spSymmetry.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spSymmetry.DefaultNameShared), My.Resources.symmetry, clickhandler)
            items.Add(item)
            item.Tag = spSymmetry.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spSymmetry.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spCyclicSymmetry.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spCyclicSymmetry.DefaultNameShared), My.Resources.cyclic_symmetry, clickhandler)
            items.Add(item)
            item.Tag = spCyclicSymmetry.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, spCyclicSymmetry.AllowedSelectionTypes, selType, EnableAll)
        End If

        validfunc = AddressOf spConstraintEquation.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spConstraintEquation.DefaultNameShared), My.Resources.ce, clickhandler)
            items.Add(item)
            item.Tag = spConstraintEquation.DefaultNameShared
            ' SelectionType.None is passed here, so this entry does not use a per-type list of
            ' allowed selections.
            DisableLoadsMenuItem(item, validfunc, SelectionType.None, selType, EnableAll)
        End If


        ' For Rayleigh damping, AllowedSelectionTypes is called with two arguments. Every other
        ' type reads it with no arguments.
        validfunc = AddressOf spRayleighDamping.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spRayleighDamping.DefaultNameShared), My.Resources.rayleigh_damping, clickhandler)
            items.Add(item)
            item.Tag = spRayleighDamping.DefaultNameShared
            ' The allowed selection types are asked for with fixed arguments, False and
            ' SolverType.Internal, not the solver currently in use.
            DisableLoadsMenuItem(item, validfunc, spRayleighDamping.AllowedSelectionTypes(False, SolverType.Internal), selType, EnableAll)
        End If


        ' Gravity and centrifugal are the last two entries of the second block, placed just before
        ' the final separator.
        validfunc = AddressOf spGravity.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spGravity.DefaultNameShared), My.Resources.gravity, clickhandler)
            items.Add(item)
            item.Tag = spGravity.DefaultNameShared
            ' Gravity passes SelectionType.None rather than a per-type list of allowed selections.
            DisableLoadsMenuItem(item, validfunc, SelectionType.None, selType, EnableAll)
        End If

        validfunc = AddressOf spCentrifugal.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            ' Nothing for the image makes this a text-only entry, as with impedance.
            item = New ToolStripMenuItem(CommonUtilities.Capitalize(spCentrifugal.DefaultNameShared), Nothing, clickhandler)
            items.Add(item)
            item.Tag = spCentrifugal.DefaultNameShared
            ' Centrifugal also passes SelectionType.None, and it has no icon.
            DisableLoadsMenuItem(item, validfunc, SelectionType.None, selType, EnableAll)
        End If

        ' This separator is also added unconditionally, so it always comes right before the group
        ' entry's position.
        items.Add(New ToolStripSeparator())

        ' The group entry is the only one in the third block. When it is hidden, the array ends
        ' with the second separator.
        validfunc = AddressOf spGroup.ValidityAnalysisType
        If ShowLoadsAndConstraintsItem(validfunc) Then
            ' Unlike the other entries, the caption is "New " plus the raw name with no Capitalize
            ' call. The Tag still holds the plain DefaultNameShared.
            item = New ToolStripMenuItem("New " & spGroup.DefaultNameShared, My.Resources.FolderLoads, clickhandler)
            ' The entry is added before the groupName test, so a disabled group entry still
            ' appears in the menu rather than being left out.
            items.Add(item)
            ' Tag keeps the plain name, not the "New " caption, so the click handler matches it
            ' the same way as the other entries.
            item.Tag = spGroup.DefaultNameShared
            DisableLoadsMenuItem(item, validfunc, SelectionType.None, selType, EnableAll)

            ' This runs after DisableLoadsMenuItem so it overrides whatever that call decided,
            ' EnableAll included. Any non-Nothing groupName disables the entry, even an empty
            ' string, which keeps groups from nesting.
            If groupName IsNot Nothing Then
                item.Enabled = False
                ' The tooltip is set only together with disabling. Group entries left enabled get
                ' no tooltip here, and the user sees this reason only when the entry cannot be
                ' clicked.
                item.ToolTipText = "Cannot add a group to another group"
            End If
        End If

        ' The array keeps the insertion order, separators included, and that is the order the
        ' entries appear in the menu.
        Return items.ToArray
    End Function

End Class
