' Defines a field macro for three-component vector results such as acceleration, displacement,
' heat flux, reaction force and spring force, with one instance per magnitude id passed to the
' constructor. Shared lookup tables map each magnitude id to its X, Y and Z component ids, file
' name, icon, valid element types and the analysis types and solvers where it applies; the
' instance overrides pass MacroId to these tables. Generate first derives missing per-element
' component values for the current solver, then builds magnitudes from the components, then
' node-averages some macros. Components and IncludedFieldVariables share one ordering: magnitude,
' X, Y, Z, with displacement adding its imaginary counterparts.
Partial Friend Class FieldMacroVector
    Inherits FieldMacroBase
    ''' <summary>
    ''' Set only in the constructor. Every instance member routes through it, so one object always
    ''' stands for a single vector family for its whole life.
    ''' </summary>
    Private ReadOnly _MacroId As FieldVariableType
    ''' <summary>
    ''' The thirteen magnitude ids this class handles. NameForFileStatic and
    ''' ValidityAnalysisTypeStatic each have a case for every one of them and throw for any id
    ''' outside this list.
    ''' </summary>
    Public Shared ReadOnly MacroIds As IList(Of FieldVariableType) = New FieldVariableType() {FieldVariableType.AccelerationMag, FieldVariableType.DisplacementMag, FieldVariableType.VelocityMag, FieldVariableType.HeatFluxMag, FieldVariableType.CurrentDensityMag, FieldVariableType.ElectricFieldMag, FieldVariableType.ElectricFluxDensityMag, FieldVariableType.AngularVelocityMag, FieldVariableType.ReactionForceMag, FieldVariableType.ReactionMomentMag, FieldVariableType.ExternalForceMag, FieldVariableType.ForceNode1Mag, FieldVariableType.MomentNode1Mag}
    Public Overrides ReadOnly Property MacroId() As FieldVariableType
        Get
            Return _MacroId
        End Get
    End Property
    ''' <summary>
    ''' The result is always ordered magnitude first, then X, Y, Z. Components reads positions 0 to
    ''' 3 by index, so reordering this array would mislabel the components.
    ''' </summary>
    Public Shared Function IncludedFieldVariablesStatic(ByVal macroId As FieldVariableType) As IList(Of FieldVariableType)
        If macroId = FieldVariableType.DisplacementMag Then
            ' Displacement yields eight ids: the four real ones in the usual order, followed by
            ' the imaginary magnitude and its imaginary X, Y, Z. Components and GenerateMagnitude
            ' assume this layout.
            Return New FieldVariableType() {macroId, VectorXComponent(macroId), VectorYComponent(macroId), VectorZComponent(macroId), FieldVariableType.DisplacementMagImaginary, FieldVariableType.DisplacementXImaginary, FieldVariableType.DisplacementYImaginary, FieldVariableType.DisplacementZImaginary}
        ElseIf macroId = FieldVariableType.ForceNode1Mag Then
            ' The spring force and moment families are listed explicitly because VectorXComponent,
            ' VectorYComponent and VectorZComponent have no case for them and would return None
            ' for each axis.
            Return New FieldVariableType() {macroId, FieldVariableType.ForceNode1U, FieldVariableType.ForceNode1V, FieldVariableType.ForceNode1W}
        ElseIf macroId = FieldVariableType.MomentNode1Mag Then
            Return New FieldVariableType() {macroId, FieldVariableType.MomentNode1U, FieldVariableType.MomentNode1V, FieldVariableType.MomentNode1W}
        Else
            ' For a magnitude id that the component tables do not know, positions 1 to 3 come back
            ' as FieldVariableType.None rather than raising an error.
            Return New FieldVariableType() {macroId, VectorXComponent(macroId), VectorYComponent(macroId), VectorZComponent(macroId)}
        End If

    End Function

    ''' <summary>
    ''' The on-screen name is the same text as the file name, so it throws for the same unknown ids.
    ''' </summary>
    Public Shared Function DisplayNameStatic(ByVal macroId As FieldVariableType) As String
        Return NameForFileStatic(macroId)
    End Function
    ''' <summary>
    ''' Maps each of the thirteen magnitude ids to a lower-case label. Any other id, including a
    ''' component id such as DisplacementX, reaches Case Else and throws.
    ''' </summary>
    Public Shared Function NameForFileStatic(ByVal macroId As FieldVariableType) As String
        Select Case macroId
            Case FieldVariableType.AccelerationMag
                Return "acceleration"
            Case FieldVariableType.DisplacementMag
                Return "displacement"
            Case FieldVariableType.VelocityMag
                Return "velocity"
            Case FieldVariableType.HeatFluxMag
                Return "heat flux"
            Case FieldVariableType.CurrentDensityMag
                Return "current density"
            Case FieldVariableType.ElectricFieldMag
                Return "electric field"
            Case FieldVariableType.ElectricFluxDensityMag
                Return "flux density"
            Case FieldVariableType.AngularVelocityMag
                Return "angular velocity"
            Case FieldVariableType.ReactionForceMag
                Return "reaction force"
            Case FieldVariableType.ReactionMomentMag
                Return "reaction moment"
            Case FieldVariableType.ExternalForceMag
                Return "external force"
            Case FieldVariableType.ForceNode1Mag
                Return "force node 1"
            Case FieldVariableType.MomentNode1Mag
                Return "moment node 1"
            Case Else
                Throw New Exception("E303437")
        End Select
    End Function

    ''' <summary>
    ''' Builds a lookup from the component labels "magnitude", "X", "Y" and "Z" to the field
    ''' variables shown under each one. The labels are also the keys that
    ''' FieldVariableSubNameForDisplay looks up. For ForceNode1Mag, the map sends "X" to
    ''' ForceNode1U, because IncludedFieldVariables puts that id at index 1.
    ''' </summary>
    Public Overrides Function Components() As Dictionary(Of String, List(Of FieldVariableType))
        Dim result As New Dictionary(Of String, List(Of FieldVariableType))
        result("magnitude") = New List(Of FieldVariableType)(New FieldVariableType() {Me.IncludedFieldVariables(0)})

        result("X") = New List(Of FieldVariableType)(New FieldVariableType() {Me.IncludedFieldVariables(1)})
        result("Y") = New List(Of FieldVariableType)(New FieldVariableType() {Me.IncludedFieldVariables(2)})
        result("Z") = New List(Of FieldVariableType)(New FieldVariableType() {Me.IncludedFieldVariables(3)})
        ' For displacement, each label holds two ids, real then imaginary. A harmonic result can
        ' then show both parts under one component.
        If Me.MacroId = FieldVariableType.DisplacementMag Then
            result("magnitude").Add(FieldVariableType.DisplacementMagImaginary)
            result("X").Add(FieldVariableType.DisplacementXImaginary)
            result("Y").Add(FieldVariableType.DisplacementYImaginary)
            result("Z").Add(FieldVariableType.DisplacementZImaginary)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Starts from the plain sub name, which is non-empty only for the imaginary displacement ids.
    ''' For the four real displacement ids it appends the real marker, but only when the solution
    ''' holds more than one variable of the chosen component.
    ''' </summary>
    Public Overrides Function FieldVariableSubNameForDisplay(ByVal fieldVariableId As FieldVariableType, ByVal fieldVariables As SolutionVariableCollection, ByVal componentName As String) As String
        Dim s2 As String = FieldVariableSubName(fieldVariableId)
        Select Case fieldVariableId
            Case FieldVariableType.DisplacementMag, FieldVariableType.DisplacementX, FieldVariableType.DisplacementY, FieldVariableType.DisplacementZ
                Dim countHas As Integer = 0
                ' componentName must be one of the four keys built by Components, or the
                ' dictionary indexer throws KeyNotFoundException. This lookup happens only for the
                ' four real displacement ids.
                For Each fv As FieldVariableType In Me.Components()(componentName)
                    If fieldVariables.HasVariable(fv) Then
                        countHas += 1
                    End If
                Next
                ' Example: with DisplacementX and DisplacementXImaginary both present, countHas is
                ' 2, so DisplacementX is labelled with the real marker. With only DisplacementX
                ' present, countHas is 1 and the label stays empty.
                If countHas > 1 Then
                    If s2 = "" Then
                        s2 = FieldMacroBase.RealSubName
                    Else
                        s2 += " " + FieldMacroBase.RealSubName
                    End If
                End If
        End Select
        Return s2
    End Function
    ''' <summary>
    ''' Returns the imaginary marker for the four imaginary displacement ids and an empty string for
    ''' every other id, including all real components.
    ''' </summary>
    Public Overrides Function FieldVariableSubName(ByVal fieldVariableId As FieldVariableType) As String
        Dim subName As String = ""
        Select Case fieldVariableId
            Case FieldVariableType.DisplacementMagImaginary, FieldVariableType.DisplacementXImaginary, FieldVariableType.DisplacementYImaginary, FieldVariableType.DisplacementZImaginary
                subName = FieldMacroBase.ImaginarySubName
        End Select
        Return subName
    End Function


    ''' <summary>
    ''' Reaction sums get their own bitmap, and every other macro, including ids outside MacroIds,
    ''' gets the generic arrow bitmap.
    ''' </summary>
    Public Shared Function IconShared(ByVal macroId As FieldVariableType) As Bitmap
        Select Case macroId
            Case FieldVariableType.ReactionForceMag, FieldVariableType.ReactionMomentMag
                Return My.Resources.SumReactions
            Case Else
                Return My.Resources.vector_arrows
        End Select
    End Function

    ''' <summary>
    ''' hasData is not consulted. The index depends only on whether the macro is a reaction force or
    ''' moment, and it matches the split made in IconShared.
    ''' </summary>
    Public Overrides ReadOnly Property IconIndex(ByVal hasData As Boolean) As Integer
        Get
            Select Case Me.MacroId
                Case FieldVariableType.ReactionForceMag, FieldVariableType.ReactionMomentMag
                    Return 4
                Case Else
                    Return 35
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Displacement is the only macro whose manager node starts expanded.
    ''' </summary>
    Public Sub New(ByVal macroId As FieldVariableType)
        _MacroId = macroId
        If _MacroId = FieldVariableType.DisplacementMag Then
            Me.ManagerNodeExpanded = True
        End If
    End Sub

    ''' <summary>
    ''' The copy receives only the macro id. Running the constructor again means ManagerNodeExpanded
    ''' comes back as True for displacement and at its default for the others, whatever the source
    ''' object held.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As FieldMacroBase
        Return New FieldMacroVector(Me.MacroId)
    End Function
    Public Overrides Function MacroNameForFile() As String
        Return NameForFileStatic(MacroId)
    End Function
    Public Overrides Function IncludedFieldVariables() As IList(Of FieldVariableType)
        Return IncludedFieldVariablesStatic(MacroId)
    End Function

    ''' <summary>
    ''' Builds an on-screen text of the form "Σ &lt;combined name&gt; &lt;total&gt;" for a node
    ''' field and returns it as a triangle-list vertex buffer.
    ''' </summary>
    Private Function MakeReactionSumText(ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal displayUnit As UnitClass, ByVal fieldVariable As NodeFieldVariable) As VertexBufferWrapper
        Dim sum As Double = 0
        For n As Integer = 1 To fieldVariable.Count
            ' Nodes holding the NoValue sentinel are skipped, so missing entries add nothing to
            ' the total. If every entry is missing, the total shown is zero.
            If fieldVariable(n) <> NoValue Then
                sum += fieldVariable(n)
            End If
        Next
        ' The conversion to display units is applied once, to the finished total, after summing in
        ' internal units.
        sum = displayUnit.ConvertToUser(sum)
        Dim s As String = "Σ " & Me.CombinedName(_SetActiveFieldVariableId, _ActiveComponent, Nothing) & " " & sum.ToString(CommonCode.MediumNumberFormat)

        ' The vertex array is sized to one text slot, TextSlotVertices entries indexed from 0.
        Dim screenTextVertexArray1() As SlimDXCommon.VertexPositionNormalColorTexture2 = New SlimDXCommon.VertexPositionNormalColorTexture2(SlimDXCommon.TextSlotVertices - 1) {}
        ' The origin is the screen centre, so these offsets place the text 50 units in from the
        ' left edge and 40 units in from the negative-y edge.
        SlimDXCommon.MakeScreenText(s, -CommonCode.GraphicsWidth / 2 + 50, -CommonCode.GraphicsHeight / 2 + 40, screenTextVertexArray1, 0)
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, screenTextVertexArray1, True)
    End Function
    ''' <summary>
    ''' Falls back to the macro's own node-value range, which is the magnitude field. This happens
    ''' only when the base class finds no range and no component is active; in every other case the
    ''' base result is returned unchanged.
    ''' </summary>
    Public Overrides Function ActiveMaxAndMin(ByVal fieldVariables As SolutionVariableCollection) As MaxAndMinClass
        Dim ret As MaxAndMinClass = MyBase.ActiveMaxAndMin(fieldVariables)
        If ret Is Nothing AndAlso Me.ActiveComponent Is Nothing Then
            Dim maxAndMin As IFieldVariableClass = fieldVariables.Item(Me.MacroId, SolutionVariableCollection.FieldVariableThingType.NodeValues)
            If maxAndMin IsNot Nothing Then
                Return maxAndMin.MaxAndMin
            End If
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Runs only when the current density components do not exist yet and a DC current 3D analysis
    ''' has produced electric potential at the nodes. Because of this guard, repeated Generate calls
    ''' do not recompute or overwrite the values.
    ''' </summary>
    Private Sub GenerateCurrentDensity(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal temperatures As GlobalVector, ByVal temperatureDiffs() As Double, ByVal poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.CurrentDensityX) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.DCCurrent3D And fieldVariables.NodeItem(FieldVariableType.ElectricPotential) IsNot Nothing) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Continuum Or ElementType.Shell)
                ' The conductivity tensor is evaluated with the nodal temperatures and the element
                ' pose, so temperature-dependent or oriented materials enter the flux computation.
                Dim mat3 As LittleMatrix = element.ElectricConductivityTensor(temperatures, poses(element.ElemId))

                Dim electricFlux() As VectorDouble = fieldVariables.FluxGlobalAtNodes(element, mat3, FieldVariableType.ElectricPotential, poses(element.ElemId))
                ' element.Etype is used as the element's node count. One global X, Y and Z value
                ' is stored per element node.
                For n As Integer = 1 To element.Etype
                    fieldVariables.ElementValue(FieldVariableType.CurrentDensityX, element.ElemId, n) = electricFlux(n).X
                    fieldVariables.ElementValue(FieldVariableType.CurrentDensityY, element.ElemId, n) = electricFlux(n).Y
                    fieldVariables.ElementValue(FieldVariableType.CurrentDensityZ, element.ElemId, n) = electricFlux(n).Z
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Derives the electric field components for 2D and 3D continuum and shell elements. It runs
    ''' only when ElectricFieldX is absent, the analysis type is MinCode, Static3D or DCCurrent3D,
    ''' and nodal electric potential exists.
    ''' </summary>
    Private Sub GenerateElectricField(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.ElectricFieldX) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.MinCode Or model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DCCurrent3D) AndAlso fieldVariables.NodeItem(FieldVariableType.ElectricPotential) IsNot Nothing Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._2D Or Dimension._3D, ElementType.Continuum Or ElementType.Shell)
                ' Elements without an electric potential degree of freedom are skipped and keep no
                ' value. The identity tensor passed below makes the flux routine return the
                ' potential-derived vector unscaled.
                If element.Dofs().Contains(PointLoad.PointLoadType.ElectricPotential) Then
                    Dim electricFlux() As VectorDouble = fieldVariables.FluxGlobalAtNodes(element, LittleMatrix.Identity(3), FieldVariableType.ElectricPotential, poses(element.ElemId))
                    For n As Integer = 1 To element.Etype
                        fieldVariables.ElementValue(FieldVariableType.ElectricFieldX, element.ElemId, n) = electricFlux(n).X
                        fieldVariables.ElementValue(FieldVariableType.ElectricFieldY, element.ElemId, n) = electricFlux(n).Y
                        fieldVariables.ElementValue(FieldVariableType.ElectricFieldZ, element.ElemId, n) = electricFlux(n).Z
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Computes electric flux density for 3D continuum elements in Static3D only. It combines
    ''' permittivity times the negated potential gradient with a piezoelectric term whenever
    ''' displacements are available.
    ''' </summary>
    Private Sub GenerateElectricFluxDensity(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.ElectricFluxDensityX) Is Nothing AndAlso model.AnalysisType = AnalysisTypeType.Static3D AndAlso fieldVariables.NodeItem(FieldVariableType.ElectricPotential) IsNot Nothing Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Continuum)
                If element.Dofs().Contains(PointLoad.PointLoadType.ElectricPotential) Then
                    Dim electricField() As VectorDouble = fieldVariables.GradOfFieldVariable(element, FieldVariableType.ElectricPotential)
                    Dim piezoElectricStrains() As Vector6 = Nothing
                    ' The strain term is added only for piezoelectric elements whose nodal
                    ' displacements exist. Otherwise piezoElectricStrains stays Nothing and only
                    ' the dielectric part is stored.
                    If element.IsPiezoElectric() Then
                        Dim uvw() As VectorDouble = fieldVariables.NodeDisplacements(element, 3)
                        If uvw IsNot Nothing Then
                            piezoElectricStrains = SolutionVariableCollection.TotalStrainContinuum(element, uvw, poses(element.ElemId), model.IncompatibleModeHex8)
                        End If
                    End If
                    Dim permittivity As LittleMatrix = element.PermittivityTensor(poses(element.ElemId))
                    Dim piezoElectricEMat As LittleMatrix = element.PiezoelectricEMatrix(poses(element.ElemId))
                    For n As Integer = 1 To element.Etype
                        ' The gradient is negated first, then multiplied by the permittivity
                        ' tensor. Example: a gradient of (0, 0, 100) with a diagonal permittivity
                        ' of 2 gives (0, 0, -200).
                        Dim fieldValue As VectorDouble = permittivity.Times(electricField(n).Times(-1))
                        If piezoElectricStrains IsNot Nothing Then
                            ' The six-component strain times the piezoelectric matrix yields a
                            ' vector whose first three entries, read with 1-based indices, are
                            ' added to X, Y and Z.
                            Dim stress() As Double = piezoElectricEMat.TimesVector(piezoElectricStrains(n).ToArray())
                            fieldValue.X += stress(1)
                            fieldValue.Y += stress(2)
                            fieldValue.Z += stress(3)
                        End If
                        fieldVariables.ElementValue(FieldVariableType.ElectricFluxDensityX, element.ElemId, n) = fieldValue.X
                        fieldVariables.ElementValue(FieldVariableType.ElectricFluxDensityY, element.ElemId, n) = fieldValue.Y
                        fieldVariables.ElementValue(FieldVariableType.ElectricFluxDensityZ, element.ElemId, n) = fieldValue.Z
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Turns acoustic pressure into displacement as the pressure gradient divided by density times
    ''' angular frequency squared. It needs a mode frequency, a Helmholtz 2D or 3D analysis, nodal
    ''' pressure, and no existing DisplacementX.
    ''' </summary>
    Private Sub GenerateDisplacementAcoustic(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal modeFrequency As Double?)
        If fieldVariables.ElementItem(FieldVariableType.DisplacementX) Is Nothing AndAlso modeFrequency IsNot Nothing AndAlso ((model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Or model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D) And fieldVariables.NodeItem(FieldVariableType.Pressure) IsNot Nothing) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._2D Or Dimension._3D, ElementType.Continuum)
                Dim density As Double = element.MaterialNeverNone().Prop(MaterialProp.FirstDensity)
                ' Elements whose material density is zero are skipped, which keeps the division
                ' below from using a zero denominator.
                If CommonUtilities.NonZero(density) Then
                    Dim pressureGrad() As VectorDouble = fieldVariables.GradOfFieldVariable(element, FieldVariableType.Pressure)
                    For n As Integer = 1 To element.Etype
                        Dim angularFreq As Double = 2.0# * Math.PI * modeFrequency.Value
                        ' Example: f = 1 Hz gives ω = 2π ≈ 6.283 and ω² ≈ 39.48. With density 1000
                        ' the divisor is about 39478, so a gradient of (394.78, 0, 0) yields a
                        ' displacement of about (0.01, 0, 0).
                        Dim disp As VectorDouble = pressureGrad(n).Times(1.0# / (density * angularFreq ^ 2))
                        fieldVariables.ElementValue(FieldVariableType.DisplacementX, element.ElemId, n) = disp.X
                        fieldVariables.ElementValue(FieldVariableType.DisplacementY, element.ElemId, n) = disp.Y
                        fieldVariables.ElementValue(FieldVariableType.DisplacementZ, element.ElemId, n) = disp.Z
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Derives heat flux for 3D continuum and shell elements whenever nodal temperature exists and
    ''' HeatFluxX is absent. The analysis type is not checked here.
    ''' </summary>
    Private Sub GenerateHeatFlux(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.HeatFluxX) Is Nothing AndAlso fieldVariables.NodeItem(FieldVariableType.Temperature) IsNot Nothing Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Continuum Or ElementType.Shell)
                Dim aveTemp As Double = 0
                ' The element's average nodal temperature is computed only for
                ' temperature-dependent materials, and otherwise stays 0. Example: four nodes at
                ' 10, 20, 30 and 40 give an average of 25, which is then passed to the
                ' conductivity functions.
                If element.MaterialNeverNone().ThermalType = MaterialTypeType.TempDependentThermal Then
                    For i As Integer = 1 To element.Etype
                        aveTemp += fieldVariables.NodeValue(FieldVariableType.Temperature, element(i))
                    Next
                    aveTemp /= element.Etype
                End If
                Dim mat3 As LittleMatrix
                ' Flat elements get a diagonal tensor with only the U and V conductivities; its
                ' third row and column stay zero. Other elements get all three conductivities
                ' rotated into global axes by the element pose.
                If element.IsFlat() Then
                    mat3 = New LittleMatrix(3, 3)
                    mat3(1, 1) = element.MaterialNeverNone().CalcThermalConductivityU(aveTemp)
                    mat3(2, 2) = element.MaterialNeverNone().CalcThermalConductivityV(aveTemp)
                Else
                    Dim k1 As Double = element.MaterialNeverNone().CalcThermalConductivityU(aveTemp)
                    Dim k2 As Double = element.MaterialNeverNone().CalcThermalConductivityV(aveTemp)
                    Dim k3 As Double = element.MaterialNeverNone().CalcThermalConductivityW(aveTemp)
                    mat3 = ElementMatrices.Rotated3x3Tensor(k1, k2, k3, poses(element.ElemId))
                End If

                ' The tensor built above, which reflects the temperature and orientation, scales
                ' the temperature gradient. One flux vector comes back per element node.
                Dim heatFlux() As VectorDouble = fieldVariables.FluxGlobalAtNodes(element, mat3, FieldVariableType.Temperature, poses(element.ElemId))
                For n As Integer = 1 To element.Etype
                    fieldVariables.ElementValue(FieldVariableType.HeatFluxX, element.ElemId, n) = heatFlux(n).X
                    fieldVariables.ElementValue(FieldVariableType.HeatFluxY, element.ElemId, n) = heatFlux(n).Y
                    fieldVariables.ElementValue(FieldVariableType.HeatFluxZ, element.ElemId, n) = heatFlux(n).Z
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Computes spring force as stiffness times the relative displacement of node 2 over node 1,
    ''' per axis. It runs once, when ForceNode1U is absent and the macro is valid for the analysis
    ''' and solver.
    ''' </summary>
    Private Sub GenerateSixDofSpringForce(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal temperatures As GlobalVector, ByVal temperatureDiffs() As Double, ByVal poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.ForceNode1U) Is Nothing AndAlso ValidityAnalysisType(model.AnalysisType, model.Solver) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.SixDofSpring)
                Dim displace() As VectorDouble = fieldVariables.NodeDisplacements(element, 3)
                ' Springs without nodal displacements are skipped and keep no force values.
                If displace IsNot Nothing Then
                    Dim ku As Double = element.MaterialNeverNone().Prop(MaterialProp.KU)
                    Dim kv As Double = element.MaterialNeverNone().Prop(MaterialProp.KV)
                    Dim kw As Double = element.MaterialNeverNone().Prop(MaterialProp.KW)
                    ' Example: node 1 moves by (0, 0, 0) and node 2 by (0.002, 0, 0), so diff.X is
                    ' 0.002. With KU = 1000, the U force is 2.
                    Dim diff As VectorDouble = displace(2).Minus(displace(1))
                    ' Every node of the spring receives the same force values, because the force
                    ' is a single per-element quantity.
                    For n As Integer = 1 To element.Etype
                        fieldVariables.ElementValue(FieldVariableType.ForceNode1U, element.ElemId, n) = ku * diff.X
                        fieldVariables.ElementValue(FieldVariableType.ForceNode1V, element.ElemId, n) = kv * diff.Y
                        fieldVariables.ElementValue(FieldVariableType.ForceNode1W, element.ElemId, n) = kw * diff.Z
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Computes spring moment in the same way as the force, using rotations and the rotational
    ''' stiffnesses KRU, KRV and KRW.
    ''' </summary>
    Private Sub GenerateSixDofSpringMoment(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal temperatures As GlobalVector, ByVal temperatureDiffs() As Double, ByVal poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.MomentNode1U) Is Nothing AndAlso ValidityAnalysisType(model.AnalysisType, model.Solver) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.SixDofSpring)
                ' Springs without rotational freedom get explicit zeros rather than no value.
                ' GenerateMagnitude2 then yields a magnitude of 0 for them.
                If Not element.IsSixDofSpringWithRotations() Then
                    For n As Integer = 1 To element.Etype
                        fieldVariables.ElementValue(FieldVariableType.MomentNode1U, element.ElemId, n) = 0
                        fieldVariables.ElementValue(FieldVariableType.MomentNode1V, element.ElemId, n) = 0
                        fieldVariables.ElementValue(FieldVariableType.MomentNode1W, element.ElemId, n) = 0
                    Next
                Else
                    Dim rotations() As VectorDouble = fieldVariables.NodeRotations(element, 3)
                    ' If the rotations are missing, a spring that has rotations gets no moment
                    ' values at all.
                    If rotations IsNot Nothing Then
                        Dim kru As Double = element.MaterialNeverNone().Prop(MaterialProp.KRU)
                        Dim krv As Double = element.MaterialNeverNone().Prop(MaterialProp.KRV)
                        Dim krw As Double = element.MaterialNeverNone().Prop(MaterialProp.KRW)
                        Dim diff As VectorDouble = rotations(2).Minus(rotations(1))
                        For n As Integer = 1 To element.Etype
                            fieldVariables.ElementValue(FieldVariableType.MomentNode1U, element.ElemId, n) = kru * diff.X
                            fieldVariables.ElementValue(FieldVariableType.MomentNode1V, element.ElemId, n) = krv * diff.Y
                            fieldVariables.ElementValue(FieldVariableType.MomentNode1W, element.ElemId, n) = krw * diff.Z
                        Next
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Order matters here: component values come first, then the magnitude is built from them, then
    ''' node averaging runs. Each derivation routine checks whether its component already exists, so
    ''' calling Generate again leaves earlier results untouched.
    ''' </summary>
    Public Overrides Sub Generate(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal time As Double?, ByVal temperatures As GlobalVector, ByVal temperatureDiffs() As Double, ByVal poses As List(Of ElementPose), ByVal modeFrequency As Double?)
        Select Case model.Solver
            Case SolverType.Internal
                Select Case Me.MacroId
                    Case FieldVariableType.CurrentDensityMag
                        GenerateCurrentDensity(model, fieldVariables, temperatures, temperatureDiffs, poses)
                    Case FieldVariableType.ElectricFieldMag
                        GenerateElectricField(model, fieldVariables, poses)
                    Case FieldVariableType.ElectricFluxDensityMag
                        GenerateElectricFluxDensity(model, fieldVariables, poses)
                    Case FieldVariableType.HeatFluxMag
                        GenerateHeatFlux(model, fieldVariables, poses)
                    Case FieldVariableType.DisplacementMag
                        ' Acoustic displacement is derived only when the shared
                        ' HasAcousticDisplacement switch is on. ValidityAnalysisTypeStatic uses
                        ' the same switch for the Helmholtz analyses.
                        If CommonCode.HasAcousticDisplacement Then
                            GenerateDisplacementAcoustic(model, fieldVariables, modeFrequency)
                        End If
                    Case FieldVariableType.ForceNode1Mag
                        GenerateSixDofSpringForce(model, fieldVariables, temperatures, temperatureDiffs, poses)
                    Case FieldVariableType.MomentNode1Mag
                        GenerateSixDofSpringMoment(model, fieldVariables, temperatures, temperatureDiffs, poses)
                End Select
            ' For CCX only spring forces are derived here, and for CodeAster both spring forces
            ' and moments are derived. Any other solver, and any other macro, gets no component
            ' derivation.
            Case SolverType.CCX
                Select Case Me.MacroId
                    Case FieldVariableType.ForceNode1Mag
                        GenerateSixDofSpringForce(model, fieldVariables, temperatures, temperatureDiffs, poses)
                End Select
            Case SolverType.CodeAster
                Select Case Me.MacroId
                    Case FieldVariableType.ForceNode1Mag
                        GenerateSixDofSpringForce(model, fieldVariables, temperatures, temperatureDiffs, poses)
                    Case FieldVariableType.MomentNode1Mag
                        GenerateSixDofSpringMoment(model, fieldVariables, temperatures, temperatureDiffs, poses)
                End Select


        End Select


        ' Magnitudes are generated only when the solver provided them neither per element nor per
        ' node. Solver-supplied magnitudes are therefore never overwritten.
        If fieldVariables.ElementItem(FieldMacroVector.VectorMag(MacroId)) Is Nothing And fieldVariables.NodeItem(FieldMacroVector.VectorMag(MacroId)) Is Nothing Then
            Me.GenerateMagnitude(fieldVariables, model.Mesh)
        End If
        ' Node averaging is applied to these five macros, and only for the internal solver or when
        ' model.Femaster is set.
        If model.Solver = SolverType.Internal Or model.Femaster Then
            Select Case Me.MacroId
                Case FieldVariableType.DisplacementMag, FieldVariableType.HeatFluxMag, FieldVariableType.ElectricFieldMag, FieldVariableType.ElectricFluxDensityMag, FieldVariableType.CurrentDensityMag
                    Me.NodeAveraging(model, fieldVariables)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Maps a magnitude id to its X component id. The spring force and moment ids, and every id
    ''' outside these eleven cases, return None. VectorYComponent and VectorZComponent follow the
    ''' same pattern for Y and Z.
    ''' </summary>
    Public Shared Function VectorXComponent(ByVal fieldVarMagnitudeId As FieldVariableType) As FieldVariableType
        Select Case fieldVarMagnitudeId
            Case FieldVariableType.AccelerationMag
                Return FieldVariableType.AccelerationX
            Case FieldVariableType.CurrentDensityMag
                Return FieldVariableType.CurrentDensityX
            Case FieldVariableType.DisplacementMag
                Return FieldVariableType.DisplacementX
            Case FieldVariableType.ElectricFieldMag
                Return FieldVariableType.ElectricFieldX
            Case FieldVariableType.ElectricFluxDensityMag
                Return FieldVariableType.ElectricFluxDensityX
            Case FieldVariableType.HeatFluxMag
                Return FieldVariableType.HeatFluxX
            Case FieldVariableType.VelocityMag
                Return FieldVariableType.VelocityX
            Case FieldVariableType.AngularVelocityMag
                Return FieldVariableType.AngularVelocityX
            Case FieldVariableType.ReactionForceMag
                Return FieldVariableType.ReactionForceX
            Case FieldVariableType.ReactionMomentMag
                Return FieldVariableType.ReactionMomentX
            Case FieldVariableType.ExternalForceMag
                Return FieldVariableType.ExternalForceX
        End Select
        Return FieldVariableType.None
    End Function
    Public Shared Function VectorYComponent(ByVal fieldVarMagnitudeId As FieldVariableType) As FieldVariableType
        Select Case fieldVarMagnitudeId
            Case FieldVariableType.AccelerationMag
                Return FieldVariableType.AccelerationY
            Case FieldVariableType.CurrentDensityMag
                Return FieldVariableType.CurrentDensityY
            Case FieldVariableType.DisplacementMag
                Return FieldVariableType.DisplacementY
            Case FieldVariableType.ElectricFieldMag
                Return FieldVariableType.ElectricFieldY
            Case FieldVariableType.ElectricFluxDensityMag
                Return FieldVariableType.ElectricFluxDensityY
            Case FieldVariableType.HeatFluxMag
                Return FieldVariableType.HeatFluxY
            Case FieldVariableType.VelocityMag
                Return FieldVariableType.VelocityY
            Case FieldVariableType.AngularVelocityMag
                Return FieldVariableType.AngularVelocityY
            Case FieldVariableType.ReactionForceMag
                Return FieldVariableType.ReactionForceY
            Case FieldVariableType.ReactionMomentMag
                Return FieldVariableType.ReactionMomentY
            Case FieldVariableType.ExternalForceMag
                Return FieldVariableType.ExternalForceY
        End Select
        Return FieldVariableType.None
    End Function
    Public Shared Function VectorZComponent(ByVal fieldVarMagnitudeId As FieldVariableType) As FieldVariableType
        Select Case fieldVarMagnitudeId
            Case FieldVariableType.AccelerationMag
                Return FieldVariableType.AccelerationZ
            Case FieldVariableType.CurrentDensityMag
                Return FieldVariableType.CurrentDensityZ
            Case FieldVariableType.DisplacementMag
                Return FieldVariableType.DisplacementZ
            Case FieldVariableType.ElectricFieldMag
                Return FieldVariableType.ElectricFieldZ
            Case FieldVariableType.ElectricFluxDensityMag
                Return FieldVariableType.ElectricFluxDensityZ
            Case FieldVariableType.HeatFluxMag
                Return FieldVariableType.HeatFluxZ
            Case FieldVariableType.VelocityMag
                Return FieldVariableType.VelocityZ
            Case FieldVariableType.AngularVelocityMag
                Return FieldVariableType.AngularVelocityZ
            Case FieldVariableType.ReactionForceMag
                Return FieldVariableType.ReactionForceZ
            Case FieldVariableType.ReactionMomentMag
                Return FieldVariableType.ReactionMomentZ
            Case FieldVariableType.ExternalForceMag
                Return FieldVariableType.ExternalForceZ
        End Select
        Return FieldVariableType.None
    End Function

    ''' <summary>
    ''' Maps any id in a vector family, whether the magnitude or one of its components, back to the
    ''' family's magnitude id. Unlike the component tables, it covers the spring force and moment
    ''' families. Other ids return None.
    ''' </summary>
    Public Shared Function VectorMag(ByVal FieldVariable As FieldVariableType) As FieldVariableType
        Select Case FieldVariable
            Case FieldVariableType.AccelerationMag, FieldVariableType.AccelerationX, FieldVariableType.AccelerationY, FieldVariableType.AccelerationZ
                Return FieldVariableType.AccelerationMag
            Case FieldVariableType.CurrentDensityMag, FieldVariableType.CurrentDensityX, FieldVariableType.CurrentDensityY, FieldVariableType.CurrentDensityZ
                Return FieldVariableType.CurrentDensityMag
            Case FieldVariableType.DisplacementMag, FieldVariableType.DisplacementX, FieldVariableType.DisplacementY, FieldVariableType.DisplacementZ
                Return FieldVariableType.DisplacementMag
            Case FieldVariableType.ElectricFieldMag, FieldVariableType.ElectricFieldX, FieldVariableType.ElectricFieldY, FieldVariableType.ElectricFieldZ
                Return FieldVariableType.ElectricFieldMag
            Case FieldVariableType.ElectricFluxDensityMag, FieldVariableType.ElectricFluxDensityX, FieldVariableType.ElectricFluxDensityY, FieldVariableType.ElectricFluxDensityZ
                Return FieldVariableType.ElectricFluxDensityMag
            Case FieldVariableType.HeatFluxMag, FieldVariableType.HeatFluxX, FieldVariableType.HeatFluxY, FieldVariableType.HeatFluxZ
                Return FieldVariableType.HeatFluxMag
            Case FieldVariableType.VelocityMag, FieldVariableType.VelocityX, FieldVariableType.VelocityY, FieldVariableType.VelocityZ
                Return FieldVariableType.VelocityMag
            Case FieldVariableType.AngularVelocityMag, FieldVariableType.AngularVelocityX, FieldVariableType.AngularVelocityY, FieldVariableType.AngularVelocityZ
                Return FieldVariableType.AngularVelocityMag
            Case FieldVariableType.ReactionForceMag, FieldVariableType.ReactionForceX, FieldVariableType.ReactionForceY, FieldVariableType.ReactionForceZ
                Return FieldVariableType.ReactionForceMag
            Case FieldVariableType.ReactionMomentMag, FieldVariableType.ReactionMomentX, FieldVariableType.ReactionMomentY, FieldVariableType.ReactionMomentZ
                Return FieldVariableType.ReactionMomentMag
            Case FieldVariableType.ExternalForceMag, FieldVariableType.ExternalForceX, FieldVariableType.ExternalForceY, FieldVariableType.ExternalForceZ
                Return FieldVariableType.ExternalForceMag
            Case FieldVariableType.ForceNode1Mag, FieldVariableType.ForceNode1U, FieldVariableType.ForceNode1V, FieldVariableType.ForceNode1W
                Return FieldVariableType.ForceNode1Mag
            Case FieldVariableType.MomentNode1Mag, FieldVariableType.MomentNode1U, FieldVariableType.MomentNode1V, FieldVariableType.MomentNode1W
                Return FieldVariableType.MomentNode1Mag
        End Select
        Return FieldVariableType.None
    End Function
    ''' <summary>
    ''' Reports which axis a component id belongs to by comparing it with its family's X, Y and Z
    ''' ids. Example: ElectricFieldY maps to ElectricFieldMag, whose Y id matches, so the result is
    ''' AxisType.Y.
    ''' </summary>
    Public Shared Function VectorAxis(ByVal fieldVariableId As FieldVariableType) As AxisType
        Dim vectorMagnitudeId As FieldVariableType = VectorMag(fieldVariableId)
        Select Case fieldVariableId
            ' These Case expressions are evaluated in order at run time. For ForceNode1U the X, Y
            ' and Z lookups all give None, which does not match, so spring components report
            ' AxisType.None. A magnitude id also falls through to None.
            Case VectorXComponent(vectorMagnitudeId)
                Return AxisType.X
            Case VectorYComponent(vectorMagnitudeId)
                Return AxisType.Y
            Case VectorZComponent(vectorMagnitudeId)
                Return AxisType.Z
            Case Else
                Return AxisType.None
        End Select

    End Function
    ''' <summary>
    ''' Chooses the component ids to combine. The spring families are named explicitly because the
    ''' X/Y/Z lookup tables lack them. Displacement also gets a second pass that builds the
    ''' imaginary magnitude from the imaginary components.
    ''' </summary>
    Private Sub GenerateMagnitude(ByVal fieldVariables As SolutionVariableCollection, ByVal mesh As MeshClass)
        If MacroId = FieldVariableType.ForceNode1Mag Then
            Me.GenerateMagnitude2(fieldVariables, mesh, FieldVariableType.ForceNode1U, FieldVariableType.ForceNode1V, FieldVariableType.ForceNode1W, VectorMag(MacroId))
        ElseIf MacroId = FieldVariableType.MomentNode1Mag Then
            Me.GenerateMagnitude2(fieldVariables, mesh, FieldVariableType.MomentNode1U, FieldVariableType.MomentNode1V, FieldVariableType.MomentNode1W, VectorMag(MacroId))
        Else
            Me.GenerateMagnitude2(fieldVariables, mesh, VectorXComponent(MacroId), VectorYComponent(MacroId), VectorZComponent(MacroId), VectorMag(MacroId))
            If MacroId = FieldVariableType.DisplacementMag Then
                Me.GenerateMagnitude2(fieldVariables, mesh, FieldVariableType.DisplacementXImaginary, FieldVariableType.DisplacementYImaginary, FieldVariableType.DisplacementZImaginary, FieldVariableType.DisplacementMagImaginary)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the Euclidean length of the three components into magLocation, first for every node
    ''' and then for every element-node slot. Slots run from 1 to the collection's maximum element
    ''' node count.
    ''' </summary>
    Private Sub GenerateMagnitude2(ByVal fieldVariables As SolutionVariableCollection, ByVal mesh As MeshClass, ByVal XLocation As FieldVariableType, ByVal YLocation As FieldVariableType, ByVal ZLocation As FieldVariableType, ByVal magLocation As FieldVariableType)
        For n As Integer = 1 To mesh.NumberOfNodes
            Dim u As Double = fieldVariables.NodeValue(XLocation, n)
            Dim v As Double = fieldVariables.NodeValue(YLocation, n)
            Dim w As Double = fieldVariables.NodeValue(ZLocation, n)
            ' A point is processed when at least one component is present, and missing ones count
            ' as zero. Example: u = 3, v = NoValue, w = 4 gives √(9 + 0 + 16) = 5. If all three
            ' are NoValue, the magnitude is left untouched and stays absent.
            If u <> NoValue Or v <> NoValue Or w <> NoValue Then
                If u = NoValue Then
                    u = 0
                End If
                If v = NoValue Then
                    v = 0
                End If
                If w = NoValue Then
                    w = 0
                End If
                fieldVariables.NodeValue(magLocation, n) = Math.Sqrt(u ^ 2 + v ^ 2 + w ^ 2)
            End If
        Next
        For n As Integer = 1 To mesh.NumberOfElements
            For n2 As Integer = 1 To fieldVariables.GetMaxElementNodes(True)
                Dim u As Double = fieldVariables.ElementValue(XLocation, n, n2)
                Dim v As Double = fieldVariables.ElementValue(YLocation, n, n2)
                Dim w As Double = fieldVariables.ElementValue(ZLocation, n, n2)
                If u <> NoValue Or v <> NoValue Or w <> NoValue Then
                    If u = NoValue Then
                        u = 0
                    End If
                    If v = NoValue Then
                        v = 0
                    End If
                    If w = NoValue Then
                        w = 0
                    End If
                    fieldVariables.ElementValue(magLocation, n, n2) = Math.Sqrt(u ^ 2 + v ^ 2 + w ^ 2)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Lists the field variables that must already be loaded or computed before Generate can
    ''' produce this macro, for each solver.
    ''' </summary>
    Public Overrides Function Dependencies(ByVal solver As SolverType) As IList(Of FieldVariableType)
        Select Case solver
            Case SolverType.Internal
                Select Case Me.MacroId
                    Case FieldVariableType.HeatFluxMag
                        Return New FieldVariableType() {FieldVariableType.Temperature}
                    Case FieldVariableType.CurrentDensityMag
                        Return New FieldVariableType() {FieldVariableType.ElectricPotential}
                    Case FieldVariableType.ElectricFieldMag
                        Return New FieldVariableType() {FieldVariableType.ElectricPotential}
                    Case FieldVariableType.ElectricFluxDensityMag
                        ' Flux density depends on displacement as well as potential because
                        ' GenerateElectricFluxDensity adds a piezoelectric strain term computed
                        ' from nodal displacements.
                        Return New FieldVariableType() {FieldVariableType.ElectricPotential, FieldVariableType.DisplacementMag}
                    Case FieldVariableType.ForceNode1Mag
                        Return New FieldVariableType() {FieldVariableType.DisplacementMag}
                    Case FieldVariableType.MomentNode1Mag
                        ' The spring moment depends on RotationX, which stands in for the rotation
                        ' data that GenerateSixDofSpringMoment reads.
                        Return New FieldVariableType() {FieldVariableType.RotationX}

                End Select
            Case SolverType.CodeAster
                Select Case Me.MacroId
                    Case FieldVariableType.ForceNode1Mag
                        Return New FieldVariableType() {FieldVariableType.DisplacementMag}
                    Case FieldVariableType.MomentNode1Mag
                        Return New FieldVariableType() {FieldVariableType.RotationX}

                End Select
        End Select
        ' Every unlisted solver and macro, including CCX, returns an empty list, meaning no
        ' prerequisites.
        Return New List(Of FieldVariableType)
    End Function
    ''' <summary>
    ''' Returns the element kinds for which the macro is meaningful. The spring families are limited
    ''' to SixDofSpring elements, and flux density to continuum elements.
    ''' </summary>
    Public Overrides Function ValidElementTypes(ByVal solver As SolverType) As ElementType
        Select Case Me.MacroId
            Case FieldVariableType.AccelerationMag
                Return ElementType.All
            Case FieldVariableType.DisplacementMag
                Return ElementType.All
            Case FieldVariableType.VelocityMag
                Return ElementType.All
            Case FieldVariableType.HeatFluxMag
                Return ElementType.Continuum Or ElementType.Shell
            Case FieldVariableType.CurrentDensityMag
                Return ElementType.Continuum Or ElementType.Shell
            Case FieldVariableType.ElectricFieldMag
                Return ElementType.Continuum Or ElementType.Shell
            Case FieldVariableType.ElectricFluxDensityMag
                Return ElementType.Continuum
            Case FieldVariableType.AngularVelocityMag
                ' For a solver other than Internal this inner Select matches nothing, so control
                ' falls through to the final Return and the result is ElementType.All. The same
                ' fall-through applies to ReactionMomentMag with an unlisted solver.
                Select Case solver
                    Case SolverType.Internal
                        Return ElementType.Beam Or ElementType.Shell Or ElementType.Continuum
                End Select
            Case FieldVariableType.ReactionForceMag
                Return ElementType.All
            Case FieldVariableType.ReactionMomentMag
                Select Case solver
                    Case SolverType.Internal
                        Return ElementType.Beam Or ElementType.Shell Or ElementType.Continuum
                    Case SolverType.Radioss, SolverType.Mystran, SolverType.CodeAster
                        Return ElementType.All
                End Select
            Case FieldVariableType.ExternalForceMag
                Return ElementType.All
            Case FieldVariableType.ForceNode1Mag
                Return ElementType.SixDofSpring
            Case FieldVariableType.MomentNode1Mag
                Return ElementType.SixDofSpring

        End Select
        Return ElementType.All
    End Function

    ''' <summary>
    ''' Decides whether a macro can be produced for a given analysis type and solver. Most cases
    ''' switch on the solver first, and unlisted solvers return False.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeStatic(ByVal macroId As FieldVariableType, ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case macroId
            Case FieldVariableType.AccelerationMag
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.DisplacementMag
                Select Case solver
                    Case SolverType.CCX, SolverType.Internal
                        ' For CCX and the internal solver, displacement covers the static,
                        ' nonlinear, eigen, dynamic and buckling analyses. The Helmholtz acoustic
                        ' analyses count only while HasAcousticDisplacement is on.
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.Eigen3D Or (analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Buckling3D Or (analysisType = AnalysisTypeType.HelmholtzAcoustic2D And CommonCode.HasAcousticDisplacement) Or (analysisType = AnalysisTypeType.HelmholtzAcoustic3D And CommonCode.HasAcousticDisplacement))
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.VelocityMag
                Select Case solver
                    Case SolverType.Internal, SolverType.CCX
                        Return analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.HeatFluxMag
                ' Heat flux and current density ignore the solver argument. Only the analysis type
                ' decides.
                Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case FieldVariableType.CurrentDensityMag
                Return analysisType = AnalysisTypeType.DCCurrent3D
            Case FieldVariableType.ElectricFieldMag
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DCCurrent3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.ElectricFluxDensityMag
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.AngularVelocityMag
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.ReactionForceMag
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.ReactionMomentMag
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.ExternalForceMag
                Select Case solver
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.ForceNode1Mag
                Select Case solver
                    Case SolverType.Internal
                        ' The spring force and moment cases have no Case Else. For an unlisted
                        ' solver, control leaves the function without a Return, so it yields
                        ' False, the default value of Boolean.
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                End Select
            Case FieldVariableType.MomentNode1Mag
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.CCX
                        ' The CCX solver never offers spring moments, whatever the analysis type.
                        Return False
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                End Select
            Case Else
                ' Any id outside the thirteen macro ids throws instead of returning False.
                Throw New Exception("E083331")
        End Select
    End Function
    ''' <summary>
    ''' Binds the shared validity table to this instance's macro id. GenerateSixDofSpringForce and
    ''' GenerateSixDofSpringMoment call it as a guard.
    ''' </summary>
    Public Overrides Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return ValidityAnalysisTypeStatic(Me.MacroId, analysisType, solver)
    End Function


    ''' <summary>
    ''' For this class the magnitude id and the macro id are the same value.
    ''' </summary>
    Public Overrides Function VectorMagnitude() As FieldVariableType
        Return Me.MacroId
    End Function

    ''' <summary>
    ''' True for the magnitude and component ids of the reaction force, reaction moment, external
    ''' force, spring force and spring moment families; false for every other id.
    ''' </summary>
    Public Shared Function IsDiscrete(ByVal fieldVariableId As FieldVariableType) As Boolean
        Return fieldVariableId = FieldVariableType.ReactionForceMag Or fieldVariableId = FieldVariableType.ReactionForceX Or fieldVariableId = FieldVariableType.ReactionForceY Or fieldVariableId = FieldVariableType.ReactionForceZ Or fieldVariableId = FieldVariableType.ReactionMomentMag Or fieldVariableId = FieldVariableType.ReactionMomentX Or fieldVariableId = FieldVariableType.ReactionMomentY Or fieldVariableId = FieldVariableType.ReactionMomentZ Or fieldVariableId = FieldVariableType.ExternalForceMag Or fieldVariableId = FieldVariableType.ExternalForceX Or fieldVariableId = FieldVariableType.ExternalForceY Or fieldVariableId = FieldVariableType.ExternalForceZ Or fieldVariableId = FieldVariableType.ForceNode1Mag Or fieldVariableId = FieldVariableType.ForceNode1U Or fieldVariableId = FieldVariableType.ForceNode1V Or fieldVariableId = FieldVariableType.ForceNode1W Or fieldVariableId = FieldVariableType.MomentNode1Mag Or fieldVariableId = FieldVariableType.MomentNode1U Or fieldVariableId = FieldVariableType.MomentNode1V Or fieldVariableId = FieldVariableType.MomentNode1W
    End Function
End Class
