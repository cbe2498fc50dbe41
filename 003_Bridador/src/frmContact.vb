''' <summary>
''' Edits a contact between a master and a slave face selection: the contact type (each offered
''' only where the analysis type and solver support it), the position tolerance, the stiffness,
''' friction and, for thermal analyses, the conductance.
''' </summary>
Partial Friend Class frmContact

    ''' <summary>
    ''' These editors are set by SetLoadComponents and stay Nothing until then, which UpdateEnabled
    ''' checks.
    ''' </summary>
    Private _ToleranceControl As LoadComponentEditorSimple
    Private _StiffnessFactorControl As LoadComponentEditorSimple
    Private _NormalStiffnessControl As LoadComponentEditorSimple
    Private _TangentialStiffnessControl As LoadComponentEditorSimple
    Private _FrictionCoefficientControl As LoadComponentEditorSimple
    Private _ConductanceControl As LoadComponentEditorSimple
    ''' <summary>
    ''' Decides whether conductance can be edited, whatever the contact type.
    ''' </summary>
    Private IsThermalAnalysis As Boolean

    Public Sub SetLoadComponents(tolerance As LoadComponentEditorSimple, stiffnessFactor As LoadComponentEditorSimple,
                                 normalStiffness As LoadComponentEditorSimple, tangentialStiffness As LoadComponentEditorSimple,
                                 frictionCoefficient As LoadComponentEditorSimple, conductance As LoadComponentEditorSimple,
                                 contactType As spContact.ContactTypeType, selfContact As Boolean, automaticStiffness As Boolean,
                                 toleranceType As spContact.ToleranceTypeType, analysisType As AnalysisTypeType, solver As SolverType)
        ' Coordinates are relative to the group box given, or to the form when there is none.
        _ToleranceControl = Place(tolerance, grpTolerance, 10, 44)
        _StiffnessFactorControl = Place(stiffnessFactor, grpStiffness, 10, 44)
        _NormalStiffnessControl = Place(normalStiffness, grpStiffness, 270, 44)
        ' The tangential editor sits 2 px below the normal one, so its top depends on the normal
        ' editor's height.
        _TangentialStiffnessControl = Place(tangentialStiffness, grpStiffness, 270, 44 + normalStiffness.Height + 2)
        _FrictionCoefficientControl = Place(frictionCoefficient, Nothing, 22, grpStiffness.Bottom + 8)
        _ConductanceControl = Place(conductance, Nothing, 282, grpStiffness.Bottom + 8)
        ' The group is sized to the lower of its two columns plus a 6 px margin.
        grpStiffness.Height = Math.Max(_StiffnessFactorControl.Bottom, _TangentialStiffnessControl.Bottom) + 6

        ' Each type is enabled only where spContact.ValidityContactType accepts it for this
        ' analysis and solver. The stored type is still checked below even if its option is
        ' disabled.
        OptBonded.Enabled = spContact.ValidityContactType(spContact.ContactTypeType.BondedNormal, analysisType, solver)
        OptTied.Enabled = spContact.ValidityContactType(spContact.ContactTypeType.BondedTie, analysisType, solver)
        OptElastic.Enabled = spContact.ValidityContactType(spContact.ContactTypeType.BondedElastic, analysisType, solver)
        OptUnilateral.Enabled = spContact.ValidityContactType(spContact.ContactTypeType.UnilateralElastic, analysisType, solver)
        ' Only the steady and transient 3D thermal analyses count as thermal.
        IsThermalAnalysis = analysisType = AnalysisTypeType.ThermalSteady3D OrElse analysisType = AnalysisTypeType.ThermalTransient3D

        ' Any other type, including BondedNormal, selects Bonded.
        Select Case contactType
            Case spContact.ContactTypeType.BondedTie : OptTied.Checked = True
            Case spContact.ContactTypeType.BondedElastic : OptElastic.Checked = True
            Case spContact.ContactTypeType.UnilateralElastic : OptUnilateral.Checked = True
            Case Else : OptBonded.Checked = True
        End Select
        ChkSelfContact.Checked = selfContact
        ' Both stiffness options are set so that one of them is always checked.
        OptAutomaticStiffness.Checked = automaticStiffness
        OptUserStiffness.Checked = Not automaticStiffness
        ' Any value other than Infinite or UserDefined selects the automatic tolerance.
        Select Case toleranceType
            Case spContact.ToleranceTypeType.Infinite : OptInfiniteTolerance.Checked = True
            Case spContact.ToleranceTypeType.UserDefined : OptUserTolerance.Checked = True
            Case Else : OptAutomaticTolerance.Checked = True
        End Select
        ' Called directly because setting an option that is already checked raises no
        ' CheckedChanged.
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Adds an editor to the form at a position inside a group box, or on the form itself.
    ''' </summary>
    Private Function Place(editor As LoadComponentEditorSimple, group As GroupBox, x As Integer, y As Integer) As LoadComponentEditorSimple
        If group Is Nothing Then
            Controls.Add(editor)
        Else
            group.Controls.Add(editor)
        End If
        editor.Location = New Point(x, y)
        Return editor
    End Function

    ''' <summary>
    ''' Checks run in this order, and Bonded is the answer when none of the other three options is
    ''' checked.
    ''' </summary>
    Public Function GetContactType() As spContact.ContactTypeType
        If OptTied.Checked Then Return spContact.ContactTypeType.BondedTie
        If OptElastic.Checked Then Return spContact.ContactTypeType.BondedElastic
        If OptUnilateral.Checked Then Return spContact.ContactTypeType.UnilateralElastic
        Return spContact.ContactTypeType.BondedNormal
    End Function

    ''' <summary>
    ''' The accessors return the editors passed to SetLoadComponents; the caller reads the edited
    ''' values from them.
    ''' </summary>
    Public Function ToleranceControl() As LoadComponentEditorSimple
        Return _ToleranceControl
    End Function

    Public Function StiffnessFactorControl() As LoadComponentEditorSimple
        Return _StiffnessFactorControl
    End Function

    Public Function NormalStiffnessControl() As LoadComponentEditorSimple
        Return _NormalStiffnessControl
    End Function

    Public Function TangentialStiffnessControl() As LoadComponentEditorSimple
        Return _TangentialStiffnessControl
    End Function

    Public Function FrictionCoefficientControl() As LoadComponentEditorSimple
        Return _FrictionCoefficientControl
    End Function

    Public Function ConductanceControl() As LoadComponentEditorSimple
        Return _ConductanceControl
    End Function

    ''' <summary>
    ''' Bonded and tied contacts use the position tolerance; the elastic types use the stiffness,
    ''' and only a separating contact has friction. Conductance applies to thermal analyses.
    ''' </summary>
    Private Sub UpdateEnabled()
        ' CheckedChanged can fire before SetLoadComponents has placed the editors.
        If _ToleranceControl Is Nothing Then Return
        Dim elastic = OptElastic.Checked OrElse OptUnilateral.Checked
        ' The tolerance group is off only for the unilateral type.
        grpTolerance.Enabled = Not OptUnilateral.Checked
        _ToleranceControl.Enabled = OptUserTolerance.Checked
        ' Disabling the group also disables the stiffness editors inside it, whatever their own
        ' states.
        grpStiffness.Enabled = elastic
        ' Automatic stiffness uses the factor; user stiffness uses the normal and tangential
        ' values.
        _StiffnessFactorControl.Enabled = OptAutomaticStiffness.Checked
        _NormalStiffnessControl.Enabled = Not OptAutomaticStiffness.Checked
        _TangentialStiffnessControl.Enabled = Not OptAutomaticStiffness.Checked
        _FrictionCoefficientControl.Enabled = OptUnilateral.Checked
        _ConductanceControl.Enabled = IsThermalAnalysis
    End Sub

    ''' <summary>
    ''' All nine option buttons share this handler, so any change updates the enabled states.
    ''' </summary>
    Private Sub Option_CheckedChanged(sender As Object, e As EventArgs) Handles OptBonded.CheckedChanged, OptTied.CheckedChanged,
            OptElastic.CheckedChanged, OptUnilateral.CheckedChanged, OptAutomaticTolerance.CheckedChanged, OptInfiniteTolerance.CheckedChanged,
            OptUserTolerance.CheckedChanged, OptAutomaticStiffness.CheckedChanged, OptUserStiffness.CheckedChanged
        UpdateEnabled()
    End Sub
End Class
