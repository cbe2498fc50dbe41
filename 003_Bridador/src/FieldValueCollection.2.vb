' Tracks which field value in the collection is active and draws it through SlimDX Direct3D9,
' either as contour-plot textures or as vector arrows. Any change of the active value sets the
' LightGraphics flag in ViewChanges. DoesItNeedToRenderGraphics reads that flag, and
' RenderGraphicsFake clears it at the end of every RenderGraphics call, so textures are rebuilt
' only on the first draw after a change. Shared helpers map a member of a vector family to its Y,
' Z or magnitude member, and move shell stress values between surfaces. Other routines copy the
' active selection and display units to another collection, and build a text report comparing this
' solution with a trial one.
Imports SlimDX.Direct3D9

Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup
    ''' <summary>
    ''' Holds the selected field value. The enum's zero value means nothing is selected yet, so a
    ''' member whose value is zero can never stay selected.
    ''' </summary>
    Private _ActiveFieldValue As FieldValueType
    ''' <summary>
    ''' Redraw flag: set whenever the active value changes, read by DoesItNeedToRenderGraphics and
    ''' cleared by RenderGraphicsFake.
    ''' </summary>
    Private ViewChanges As ViewInvalidation

    ''' <summary>
    ''' Maps any member of a vector family (magnitude, X, Y or Z) to that family's Y member. For
    ''' example, HeatFluxMag gives HeatFluxY. Input that matches no case reaches End Select without
    ''' a Return, so it gets the enum's zero value.
    ''' </summary>
    Private Shared Function VectorYComponent(ByVal FieldValue As FieldValueType) As FieldValueType

        Select Case FieldValue
            Case FieldValueType.AccelerationMag, FieldValueType.AccelerationX, FieldValueType.AccelerationY, FieldValueType.AccelerationZ
                Return FieldValueType.AccelerationY

            Case FieldValueType.CurrentDensityMag, FieldValueType.CurrentDensityX, FieldValueType.CurrentDensityY, FieldValueType.CurrentDensityZ
                Return FieldValueType.CurrentDensityY

            Case FieldValueType.DisplacementMag, FieldValueType.DisplacementX, FieldValueType.DisplacementY, FieldValueType.DisplacementZ
                Return FieldValueType.DisplacementY

            Case FieldValueType.ElectricFieldMag, FieldValueType.ElectricFieldX, FieldValueType.ElectricFieldY, FieldValueType.ElectricFieldZ
                Return FieldValueType.ElectricFieldY

            Case FieldValueType.ElectricFluxDensityMag, FieldValueType.ElectricFluxDensityX, FieldValueType.ElectricFluxDensityY, FieldValueType.ElectricFluxDensityZ
                Return FieldValueType.ElectricFluxDensityY

            Case FieldValueType.HeatFluxMag, FieldValueType.HeatFluxX, FieldValueType.HeatFluxY, FieldValueType.HeatFluxZ
                Return FieldValueType.HeatFluxY

            Case FieldValueType.MagneticFluxDensityMag, FieldValueType.MagneticFluxDensityX, FieldValueType.MagneticFluxDensityY
                Return FieldValueType.MagneticFluxDensityY

            Case FieldValueType.MagneticFieldIntensityMag, FieldValueType.MagneticFieldIntensityX, FieldValueType.MagneticFieldIntensityY
                Return FieldValueType.MagneticFieldIntensityY

            Case FieldValueType.VelocityMag, FieldValueType.VelocityX, FieldValueType.VelocityY, FieldValueType.VelocityZ
                Return FieldValueType.VelocityY

            Case FieldValueType.VorticityMag, FieldValueType.VorticityX, FieldValueType.VorticityY, FieldValueType.VorticityZ
                Return FieldValueType.VorticityY

            Case FieldValueType.ReactionForceMag, FieldValueType.ReactionForceX, FieldValueType.ReactionForceY, FieldValueType.ReactionForceZ
                Return FieldValueType.ReactionForceY

            Case FieldValueType.ReactionMomentMag, FieldValueType.ReactionMomentX, FieldValueType.ReactionMomentY, FieldValueType.ReactionMomentZ
                Return FieldValueType.ReactionMomentY

        End Select

    End Function


    ''' <summary>
    ''' Like VectorYComponent but returns the Z member. The two magnetic families have a case with
    ''' no Return, so they fall through to the enum's zero value, just like unmatched input.
    ''' </summary>
    Private Shared Function VectorZComponent(ByVal FieldValue As FieldValueType) As FieldValueType

        Select Case FieldValue
            Case FieldValueType.AccelerationMag, FieldValueType.AccelerationX, FieldValueType.AccelerationY, FieldValueType.AccelerationZ
                Return FieldValueType.AccelerationZ

            Case FieldValueType.CurrentDensityMag, FieldValueType.CurrentDensityX, FieldValueType.CurrentDensityY, FieldValueType.CurrentDensityZ
                Return FieldValueType.CurrentDensityZ

            Case FieldValueType.DisplacementMag, FieldValueType.DisplacementX, FieldValueType.DisplacementY, FieldValueType.DisplacementZ
                Return FieldValueType.DisplacementZ

            Case FieldValueType.ElectricFieldMag, FieldValueType.ElectricFieldX, FieldValueType.ElectricFieldY, FieldValueType.ElectricFieldZ
                Return FieldValueType.ElectricFieldZ

            Case FieldValueType.ElectricFluxDensityMag, FieldValueType.ElectricFluxDensityX, FieldValueType.ElectricFluxDensityY, FieldValueType.ElectricFluxDensityZ
                Return FieldValueType.ElectricFluxDensityZ

            Case FieldValueType.HeatFluxMag, FieldValueType.HeatFluxX, FieldValueType.HeatFluxY, FieldValueType.HeatFluxZ
                Return FieldValueType.HeatFluxZ

            ' Empty case: execution leaves the Select and the function returns the default zero
            ' value.
            Case FieldValueType.MagneticFluxDensityMag, FieldValueType.MagneticFluxDensityX, FieldValueType.MagneticFluxDensityY
            Case FieldValueType.MagneticFieldIntensityMag, FieldValueType.MagneticFieldIntensityX, FieldValueType.MagneticFieldIntensityY

            Case FieldValueType.VelocityMag, FieldValueType.VelocityX, FieldValueType.VelocityY, FieldValueType.VelocityZ
                Return FieldValueType.VelocityZ

            Case FieldValueType.VorticityMag, FieldValueType.VorticityX, FieldValueType.VorticityY, FieldValueType.VorticityZ
                Return FieldValueType.VorticityZ

            Case FieldValueType.ReactionForceMag, FieldValueType.ReactionForceX, FieldValueType.ReactionForceY, FieldValueType.ReactionForceZ
                Return FieldValueType.ReactionForceZ

            Case FieldValueType.ReactionMomentMag, FieldValueType.ReactionMomentX, FieldValueType.ReactionMomentY, FieldValueType.ReactionMomentZ
                Return FieldValueType.ReactionMomentZ

        End Select

    End Function


    ''' <summary>
    ''' Maps any member of a vector family to that family's magnitude member, or to zero for
    ''' anything else. CompareSolution uses a positive result as its test for whether a field value
    ''' belongs to a vector family.
    ''' </summary>
    Private Shared Function VectorMag(ByVal FieldValue As FieldValueType) As FieldValueType

        Select Case FieldValue
            Case FieldValueType.AccelerationMag, FieldValueType.AccelerationX, FieldValueType.AccelerationY, FieldValueType.AccelerationZ
                Return FieldValueType.AccelerationMag

            Case FieldValueType.CurrentDensityMag, FieldValueType.CurrentDensityX, FieldValueType.CurrentDensityY, FieldValueType.CurrentDensityZ
                Return FieldValueType.CurrentDensityMag

            Case FieldValueType.DisplacementMag, FieldValueType.DisplacementX, FieldValueType.DisplacementY, FieldValueType.DisplacementZ
                Return FieldValueType.DisplacementMag

            Case FieldValueType.ElectricFieldMag, FieldValueType.ElectricFieldX, FieldValueType.ElectricFieldY, FieldValueType.ElectricFieldZ
                Return FieldValueType.ElectricFieldMag

            Case FieldValueType.ElectricFluxDensityMag, FieldValueType.ElectricFluxDensityX, FieldValueType.ElectricFluxDensityY, FieldValueType.ElectricFluxDensityZ
                Return FieldValueType.ElectricFluxDensityMag

            Case FieldValueType.HeatFluxMag, FieldValueType.HeatFluxX, FieldValueType.HeatFluxY, FieldValueType.HeatFluxZ
                Return FieldValueType.HeatFluxMag

            Case FieldValueType.MagneticFluxDensityMag, FieldValueType.MagneticFluxDensityX, FieldValueType.MagneticFluxDensityY
                Return FieldValueType.MagneticFluxDensityMag

            Case FieldValueType.MagneticFieldIntensityMag, FieldValueType.MagneticFieldIntensityX, FieldValueType.MagneticFieldIntensityY
                Return FieldValueType.MagneticFieldIntensityMag

            Case FieldValueType.VelocityMag, FieldValueType.VelocityX, FieldValueType.VelocityY, FieldValueType.VelocityZ
                Return FieldValueType.VelocityMag

            Case FieldValueType.VorticityMag, FieldValueType.VorticityX, FieldValueType.VorticityY, FieldValueType.VorticityZ
                Return FieldValueType.VorticityMag

            Case FieldValueType.ReactionForceMag, FieldValueType.ReactionForceX, FieldValueType.ReactionForceY, FieldValueType.ReactionForceZ
                Return FieldValueType.ReactionForceMag

            Case FieldValueType.ReactionMomentMag, FieldValueType.ReactionMomentX, FieldValueType.ReactionMomentY, FieldValueType.ReactionMomentZ
                Return FieldValueType.ReactionMomentMag

        End Select

    End Function

    ''' <summary>
    ''' Moves the three shell stress kinds (first principal, second principal, von Mises) to their
    ''' front-surface member: the US member or StressVonMisesUpper. For example,
    ''' StressPrincipal2Membrane gives StressPrincipal2US. Every other value passes through
    ''' unchanged.
    ''' </summary>
    Private Shared Function ShellFrontFieldValue(ByVal FieldValue As FieldValueType) As FieldValueType

        Select Case FieldValue
            Case FieldValueType.StressPrincipal1BS, FieldValueType.StressPrincipal1Membrane
                Return FieldValueType.StressPrincipal1US
            Case FieldValueType.StressPrincipal2BS, FieldValueType.StressPrincipal2Membrane
                Return FieldValueType.StressPrincipal2US
            Case FieldValueType.StressVonMisesBottom, FieldValueType.StressVonMisesMembrane
                Return FieldValueType.StressVonMisesUpper
            Case Else
                Return FieldValue
        End Select

    End Function

    ''' <summary>
    ''' Same mapping as ShellFrontFieldValue, but targets the Membrane members. For example,
    ''' StressVonMisesBottom gives StressVonMisesMembrane.
    ''' </summary>
    Private Shared Function ShellMiddleFieldValue(ByVal FieldValue As FieldValueType) As FieldValueType

        Select Case FieldValue
            Case FieldValueType.StressPrincipal1US, FieldValueType.StressPrincipal1BS
                Return FieldValueType.StressPrincipal1Membrane
            Case FieldValueType.StressPrincipal2US, FieldValueType.StressPrincipal2BS
                Return FieldValueType.StressPrincipal2Membrane
            Case FieldValueType.StressVonMisesUpper, FieldValueType.StressVonMisesBottom
                Return FieldValueType.StressVonMisesMembrane
            Case Else
                Return FieldValue
        End Select

    End Function

    ''' <summary>
    ''' Same mapping as ShellFrontFieldValue, but targets the back-surface members: BS, or
    ''' StressVonMisesBottom for von Mises.
    ''' </summary>
    Private Shared Function ShellBackFieldValue(ByVal FieldValue As FieldValueType) As FieldValueType

        Select Case FieldValue
            Case FieldValueType.StressPrincipal1US, FieldValueType.StressPrincipal1Membrane
                Return FieldValueType.StressPrincipal1BS
            Case FieldValueType.StressPrincipal2US, FieldValueType.StressPrincipal2Membrane
                Return FieldValueType.StressPrincipal2BS
            Case FieldValueType.StressVonMisesUpper, FieldValueType.StressVonMisesMembrane
                Return FieldValueType.StressVonMisesBottom
            Case Else
                Return FieldValue
        End Select

    End Function

    Public Property ActiveFieldValue() As FieldValueType
        Get
            ' Lazy default on first read: DisplacementMag if present, else Temperature, else the
            ' first key the dictionary enumerates. If Items is empty, the field stays zero and
            ' this branch runs again on every read. Each branch sets the redraw flag, so merely
            ' reading the property can make DoesItNeedToRenderGraphics return True.
            If _ActiveFieldValue = Nothing Then
                If Items.ContainsKey(FieldValueType.DisplacementMag) Then
                    ViewChanges.LightGraphics = True
                    _ActiveFieldValue = FieldValueType.DisplacementMag
                ElseIf Items.ContainsKey(FieldValueType.Temperature) Then
                    ViewChanges.LightGraphics = True
                    _ActiveFieldValue = FieldValueType.Temperature
                Else
                    ViewChanges.LightGraphics = True
                    ' The loop only takes the first key and then exits at once.
                    For Each FieldValue As FieldValueType In Items.Keys()
                        _ActiveFieldValue = FieldValue
                        Exit For
                    Next
                End If
            End If
            Return _ActiveFieldValue
        End Get
        Set(ByVal value As FieldValueType)
            ' The redraw flag is raised only on a real change, so setting the same value again
            ' does not force a texture rebuild.
            If _ActiveFieldValue <> value Then
                ViewChanges.LightGraphics = True
                _ActiveFieldValue = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the source's active field value (reading it may run the source's own lazy default),
    ''' then copies the per-item ActiveThing. Going through the property setter raises the redraw
    ''' flag when the selection changes.
    ''' </summary>
    Public Sub CopyActiveSettingsFrom(ByVal sourceFieldValues As FieldValueCollection)

        ActiveFieldValue = sourceFieldValues.ActiveFieldValue

        ' The item is copied only when this collection also holds the field value; otherwise just
        ' the selection is copied.
        If Items.ContainsKey(ActiveFieldValue) Then

            Items(ActiveFieldValue).ActiveThing = sourceFieldValues.Items(ActiveFieldValue).ActiveThing
            Debug.Assert(Items(ActiveFieldValue).ActiveThing = sourceFieldValues.Items(ActiveFieldValue).ActiveThing)
        End If

    End Sub

    ''' <summary>
    ''' Lets every item listed by FieldValueTypes() update its contribution to the given summary
    ''' collection.
    ''' </summary>
    Public Sub UpdateSummary(ByVal fieldValuesSummary As FieldValueCollection)
        For Each fieldValue As FieldValueType In FieldValueTypes()
            Items(fieldValue).UpdateSummary(fieldValuesSummary)
        Next
    End Sub

    ''' <summary>
    ''' For each field value both collections hold, builds a fresh UnitSystem whose
    ''' CustomMixedOutput quantity is a copy of this item's display unit, then applies it to the
    ''' matching item in the destination. Field values missing from the destination are skipped.
    ''' </summary>
    Public Sub CopyUnits(ByVal destinationFieldValues As FieldValueCollection)
        For Each fieldValue As FieldValueType In FieldValueTypes()
            If destinationFieldValues.Items.ContainsKey(fieldValue) Then
                Dim userUnits As New UnitSystem
                userUnits.Change(QuantityConstants.CustomMixedOutput, Items(fieldValue).CopyOfDisplayUnit)
                destinationFieldValues.Items(fieldValue).ChangeUnits(userUnits, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a report comparing each field value with the same one in trialFieldValues. The first
    ''' pass finds the largest MaxAbsoluteValue over all items; it starts at zero, so the result is
    ''' never negative. Each item's comparison text, or an "Absent" line, is appended with no
    ''' separator added here. If nothing is appended, result is still Nothing and Nothing is
    ''' returned.
    ''' </summary>
    Public Function CompareSolution(ByVal trialFieldValues As FieldValueCollection, ByVal leadingText As String, ByVal isModeShape As Boolean) As String

        Dim solutionMaxValue As Double
        For Each fieldValue As FieldValueType In Items.Keys
            solutionMaxValue = Math.Max(solutionMaxValue, Items(fieldValue).MaxAbsoluteValue)
        Next

        Dim result As String
        For Each fieldValue As FieldValueType In Items.Keys

            ' Angle, ShearUW and ShearVW are left out of the report entirely.
            If fieldValue <> FieldValueType.Angle And fieldValue <> FieldValueType.ShearUW And fieldValue <> FieldValueType.ShearVW Then

                ' Pads the label to 50 characters so the compared values line up in columns,
                ' whatever the length of the field name.
                Dim leadingTextHere As String = (leadingText & FieldValueName(fieldValue) & " ").PadRight(50)

                Dim tenthMaxValue As Double
                ' For a vector family, the reference scale is the largest absolute value among the
                ' family's X, Y and Z items that are present. Example: displacement components
                ' peaking at 0.002, 0.0005 and 0 give 0.002. If all of them fall below 1e-6, the
                ' scale falls back to the whole-solution maximum. Non-vector fields always use the
                ' whole-solution maximum.
                If CInt(VectorMag(fieldValue)) > 0 Then
                    tenthMaxValue = 0
                    If Items.ContainsKey(VectorXComponent(fieldValue)) Then tenthMaxValue = Math.Max(tenthMaxValue, Items(VectorXComponent(fieldValue)).MaxAbsoluteValue)
                    If Items.ContainsKey(VectorYComponent(fieldValue)) Then tenthMaxValue = Math.Max(tenthMaxValue, Items(VectorYComponent(fieldValue)).MaxAbsoluteValue)
                    If Items.ContainsKey(VectorZComponent(fieldValue)) Then tenthMaxValue = Math.Max(tenthMaxValue, Items(VectorZComponent(fieldValue)).MaxAbsoluteValue)
                    If tenthMaxValue < 0.000001 Then tenthMaxValue = solutionMaxValue
                Else
                    tenthMaxValue = solutionMaxValue
                End If

                ' Only the three rotation components are flagged. The flag goes to the per-item
                ' comparison and also decides whether a missing field may be skipped.
                Dim isRotation As Boolean = (fieldValue = FieldValueType.RotationX Or fieldValue = FieldValueType.RotationY Or fieldValue = FieldValueType.RotationZ)
                If trialFieldValues.Items.ContainsKey(fieldValue) Then
                    result &= Me.Items(fieldValue).CompareSolution(trialFieldValues.Items(fieldValue), leadingTextHere, tenthMaxValue, isModeShape, isRotation)
                Else
                    ' A rotation or reaction field that the trial lacks, and whose own maximum and
                    ' minimum are both exactly zero, is skipped silently instead of being reported
                    ' as Absent.
                    If (isRotation Or Items(fieldValue).IsReaction) And Items(fieldValue).Maximum = 0 And Items(fieldValue).Minimum = 0 Then Continue For
                    result &= leadingTextHere & "Absent"
                End If

            End If
        Next fieldValue

        Return result

    End Function

    ''' <summary>
    ''' True when the active item wants a redraw or the collection's flag is set. Reading
    ''' ActiveFieldValue here can itself set the flag when no value was selected yet.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        If Items.ContainsKey(ActiveFieldValue) AndAlso Items(ActiveFieldValue).DoesItNeedToRenderGraphics Then Return True
        Return ViewChanges.LightGraphics
    End Function

    ''' <summary>
    ''' Runs the active item's fake render and clears the collection's redraw flag, without drawing
    ''' anything itself.
    ''' </summary>
    Public Sub RenderGraphicsFake()
        If Items.ContainsKey(ActiveFieldValue) Then
            Items(ActiveFieldValue).RenderGraphicsFake()
        End If
        ViewChanges.LightGraphics = False
    End Sub
    ''' <summary>
    ''' Interface entry point: passes Nothing, so the min and max come from this collection.
    ''' </summary>
    Public Sub RenderGraphics(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As Device, ByVal forceTextureRebuild As Boolean) Implements IFieldValueGroup.RenderGraphics
        RenderGraphics(model, displayInfo, slimDXDevice, forceTextureRebuild, Nothing)
    End Sub
    ''' <summary>
    ''' Draws the active field value. Reaction fields get arrows only. Other fields get a contour
    ''' plot, plus arrows when displayInfo.VectorField is set. If the active value is not in Items,
    ''' the shared contour textures are disposed so nothing stale is left. In every case the method
    ''' ends with RenderGraphicsFake, which clears the flag that DoesItNeedToRenderGraphics has just
    ''' read.
    ''' </summary>
    Public Sub RenderGraphics(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As Device, ByVal forceTextureRebuild As Boolean, Optional ByVal sourceOfMinAndMax As FieldValueCollection = Nothing)

        ' This arugment is used to determine the min and max before substituting more meaningful (specific) field values for general ones
        If sourceOfMinAndMax Is Nothing Then
            sourceOfMinAndMax = Me
        End If

        Dim FieldValues As FieldValueClass
        If Items.TryGetValue(ActiveFieldValue, FieldValues) Then


            ' Reaction fields skip the texture path and rebuild their arrows on every call.
            If FieldValues.IsReaction Then

                CreateVectorFieldArrows(displayInfo, model, slimDXDevice, sourceOfMinAndMax).Render(True)

            Else

                ' Textures are rebuilt only when forced or when a redraw is pending; otherwise the
                ' textures cached in SlimDXResources are drawn again.
                If forceTextureRebuild OrElse DoesItNeedToRenderGraphics() Then

                    Dim MaxValue As Double
                    Dim MinValue As Double

                    ' Takes the range from sourceOfMinAndMax, not from this collection, so the
                    ' colour scale can come from the general field values.
                    sourceOfMinAndMax.RangeOfFieldValues(displayInfo, MinValue, MaxValue)

                    ' Disposes the old textures before the shared SlimDXResources slot is given
                    ' the new ones.
                    SlimDXCommon.DisposeContourPlotTextures()
                    ' The four StressLongitudinalPoint field values pass True to CreateTextures;
                    ' every other field value passes False.
                    If ActiveFieldValue = FieldValueType.StressLongitudinalPoint1 Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint2 Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint3 Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint4 Then
                        SlimDXResources.GetInstance.ContourPlotTextures = CreateTextures(model, displayInfo, slimDXDevice, FieldValues, True, MinValue, MaxValue)
                    Else
                        SlimDXResources.GetInstance.ContourPlotTextures = CreateTextures(model, displayInfo, slimDXDevice, FieldValues, False, MinValue, MaxValue)
                    End If
                End If
                ' The contour plot is drawn on every call, whether or not the textures were just
                ' rebuilt.
                RenderContourPlot(displayInfo, slimDXDevice)

                If displayInfo.VectorField Then
                    CreateVectorFieldArrows(displayInfo, model, slimDXDevice, sourceOfMinAndMax).Render(True)
                End If
            End If
        Else
            SlimDXCommon.DisposeContourPlotTextures()
        End If
        ' Clearing the flag last means the next frame reuses these textures unless something
        ' changes in the meantime.
        RenderGraphicsFake()

    End Sub


End Class
