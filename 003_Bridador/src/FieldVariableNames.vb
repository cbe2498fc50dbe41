''' <summary>Singleton class which translates between field variable ids and short field variable names
''' </summary>
''' <remarks></remarks>
Friend Class FieldVariableNames
    'Size of the block of variable ids per sub-layer
    Public Const VariablesPerSubLayer As Integer = 400

    'Number of predefined variable slots per sub-layer
    Private Const PredefinedVariablesPerSubLayer As Integer = 200

    'Maximum number of laminate layers
    Public Const MaxCompositePlies As Integer = 40

    'Dictionary storing the user-defined names:
    Private _UserDefinedNames As Dictionary(Of FieldVariableType, String)

    'Store the last user id allocated
    Private LastUserVariableId As FieldVariableType

    'Dictionary storing the short names
    Private FieldVariableShortNames As Dictionary(Of FieldVariableType, String)

    'Dictionary storing variable ids, keyed by short names
    Private FieldVariablesFromShortNames As Dictionary(Of String, FieldVariableType)

    Private Shared Instance As FieldVariableNames

    ''' <summary>
    ''' Created on first call; every caller shares this one instance, so Clear resets the state for
    ''' all of them.
    ''' </summary>
    Public Shared Function GetInstance() As FieldVariableNames
        'Create the object the first time it is needed
        If Instance Is Nothing Then Instance = New FieldVariableNames
        Return Instance
    End Function

    ''' <summary>
    ''' All tables are built by Clear, so a new instance and a reset one start from the same state.
    ''' </summary>
    Private Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' For the specified field variable, return the equivalent for the first sub-layer block
    ''' Variable ids are grouped into blocks of VariablesPerSubLayer per sub-layer
    ''' </summary>
    ''' <param name="fieldVariableId"></param>
    ''' <returns>Base variable id</returns>
    ''' <remarks></remarks>
    Public Shared Function BaseVariableId(fieldVariableId As FieldVariableType) As FieldVariableType
        ' Maps any positive id into 1 to VariablesPerSubLayer. For example, 1605 gives (1604 Mod
        ' 400) + 1 = 5. A plain id up to 400 maps to itself.
        Return (fieldVariableId - 1) Mod VariablesPerSubLayer + 1
    End Function

    ''' <summary>
    ''' The layer number for a laminate variable
    ''' With 3 sub-layers of VariablesPerSubLayer variables per laminate layer this is
    ''' simply Int((FieldVariableId-1)/(3*VariablesPerSubLayer))
    ''' </summary>
    ''' <param name="fieldVariableId"></param>
    ''' <returns>Integer</returns>
    Public Shared Function LaminateLayerNumber(fieldVariableId As FieldVariableType) As Integer
        ' For example, 3200 + b with b from 1 to 400 gives 3199 + b in 3200..3599, and integer
        ' division by 1200 gives 2. Plain ids up to 1199 give 0.
        Return (fieldVariableId - 1) \ (3 * VariablesPerSubLayer)
    End Function

    ''' <summary>
    ''' Instead of getting top or bottom variable, get the sublayer variable e.g. in a composite -1 is bottom, 0 is middle, 1 is top
    ''' </summary>
    ''' <param name="fieldVariableId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LaminateLayerPosition(fieldVariableId As FieldVariableType) As Integer
        ' The block index Mod 3 gives 0, 1 or 2, which is shifted to -1, 0 or 1. For example, 1200
        ' + b lies in block 3, and 3 Mod 3 - 1 = -1, the bottom.
        Return ((fieldVariableId - 1) \ VariablesPerSubLayer) Mod 3 - 1
    End Function

    'Function to test if a variable is a user-defined value
    Public Shared Function IsUserDefined(fieldVariableId As FieldVariableType) As Boolean
        ' Only the position inside a 400-id block counts, so a ply id whose base is above 200 is
        ' also user-defined. An exact multiple of 400 is the last id of its block.
        Return (BaseVariableId(fieldVariableId) > PredefinedVariablesPerSubLayer) 'Value is user defined if we are above the block reserved for predefined variables
    End Function

    ''' <summary>
    ''' Initialize the variable names
    ''' </summary>
    Public Sub Clear()
        FieldVariableShortNames = New Dictionary(Of FieldVariableType, String)

        ' Add throws on a repeated key, so each FieldVariableType may be listed only once.
        FieldVariableShortNames.Add(FieldVariableType.StressXX, "stressxx")
        FieldVariableShortNames.Add(FieldVariableType.StressYY, "stressyy")
        FieldVariableShortNames.Add(FieldVariableType.StressZZ, "stresszz")
        FieldVariableShortNames.Add(FieldVariableType.StressXY, "stressxy")
        FieldVariableShortNames.Add(FieldVariableType.StressYZ, "stressyz")
        FieldVariableShortNames.Add(FieldVariableType.StressZX, "stresszx")
        FieldVariableShortNames.Add(FieldVariableType.StressVonMises, "vonmises")
        FieldVariableShortNames.Add(FieldVariableType.StressVonMisesTop, "vonmisesu") ' u = upper surface
        FieldVariableShortNames.Add(FieldVariableType.StressTresca, "tresca")
        FieldVariableShortNames.Add(FieldVariableType.StressPrincipal1, "principal1")
        FieldVariableShortNames.Add(FieldVariableType.StressPrincipal2, "principal2")
        FieldVariableShortNames.Add(FieldVariableType.StressPrincipal3, "principal3")
        FieldVariableShortNames.Add(FieldVariableType.DisplacementMag, "displmag")
        FieldVariableShortNames.Add(FieldVariableType.DisplacementX, "displx")
        FieldVariableShortNames.Add(FieldVariableType.DisplacementY, "disply")
        FieldVariableShortNames.Add(FieldVariableType.DisplacementZ, "displz")
        FieldVariableShortNames.Add(FieldVariableType.DisplacementMagImaginary, "displmagi")
        FieldVariableShortNames.Add(FieldVariableType.DisplacementXImaginary, "displxi")
        FieldVariableShortNames.Add(FieldVariableType.DisplacementYImaginary, "displyi")
        FieldVariableShortNames.Add(FieldVariableType.DisplacementZImaginary, "displzi")
        FieldVariableShortNames.Add(FieldVariableType.RotationX, "rotx")
        FieldVariableShortNames.Add(FieldVariableType.RotationY, "roty")
        FieldVariableShortNames.Add(FieldVariableType.RotationZ, "rotz")
        FieldVariableShortNames.Add(FieldVariableType.Temperature, "temperature")
        FieldVariableShortNames.Add(FieldVariableType.SectionForceU, "tensileforce")
        FieldVariableShortNames.Add(FieldVariableType.SectionForceV, "sheary")
        FieldVariableShortNames.Add(FieldVariableType.SectionForceW, "shearz")
        FieldVariableShortNames.Add(FieldVariableType.Torsion, "torsion")
        FieldVariableShortNames.Add(FieldVariableType.BendingMomentV, "bendingmomv")
        FieldVariableShortNames.Add(FieldVariableType.BendingMomentW, "bendingmomw")

        FieldVariableShortNames.Add(FieldVariableType.StressLongitudinalPoint1, "stresspt1")
        FieldVariableShortNames.Add(FieldVariableType.StressLongitudinalPoint2, "stresspt2")
        FieldVariableShortNames.Add(FieldVariableType.StressLongitudinalPoint3, "stresspt3")
        FieldVariableShortNames.Add(FieldVariableType.StressLongitudinalPoint4, "stresspt4")
        FieldVariableShortNames.Add(FieldVariableType.StressLongitudinalUserDefined, "stressptu")

        FieldVariableShortNames.Add(FieldVariableType.AccelerationMag, "accmag")
        FieldVariableShortNames.Add(FieldVariableType.AccelerationX, "accx")
        FieldVariableShortNames.Add(FieldVariableType.AccelerationY, "accy")
        FieldVariableShortNames.Add(FieldVariableType.AccelerationZ, "accz")
        FieldVariableShortNames.Add(FieldVariableType.VelocityMag, "velmag")
        FieldVariableShortNames.Add(FieldVariableType.VelocityX, "velx")
        FieldVariableShortNames.Add(FieldVariableType.VelocityY, "vely")
        FieldVariableShortNames.Add(FieldVariableType.VelocityZ, "velz")
        FieldVariableShortNames.Add(FieldVariableType.Pressure, "pressure")
        FieldVariableShortNames.Add(FieldVariableType.PressureImaginary, "pressurei")
        FieldVariableShortNames.Add(FieldVariableType.ElectricPotential, "electricpotential")
        FieldVariableShortNames.Add(FieldVariableType.ElectricCurrent, "current")

        FieldVariableShortNames.Add(FieldVariableType.dPdX, "dpdx")
        FieldVariableShortNames.Add(FieldVariableType.dPdY, "dpdy")
        FieldVariableShortNames.Add(FieldVariableType.HeatFluxMag, "heatfluxmag")
        FieldVariableShortNames.Add(FieldVariableType.HeatFluxX, "heatfluxx")
        FieldVariableShortNames.Add(FieldVariableType.HeatFluxY, "heatfluxy")
        FieldVariableShortNames.Add(FieldVariableType.HeatFluxZ, "heatfluxz")

        FieldVariableShortNames.Add(FieldVariableType.CurrentDensityMag, "currentdensitymag")
        FieldVariableShortNames.Add(FieldVariableType.CurrentDensityX, "currentdensityx")
        FieldVariableShortNames.Add(FieldVariableType.CurrentDensityY, "currentdensityy")
        FieldVariableShortNames.Add(FieldVariableType.CurrentDensityZ, "currentdensityz")
        FieldVariableShortNames.Add(FieldVariableType.ElectricFieldMag, "electricfieldmag")
        FieldVariableShortNames.Add(FieldVariableType.ElectricFieldX, "electricfieldx")
        FieldVariableShortNames.Add(FieldVariableType.ElectricFieldY, "electricfieldy")
        FieldVariableShortNames.Add(FieldVariableType.ElectricFieldZ, "electricfieldz")
        FieldVariableShortNames.Add(FieldVariableType.ElectricFluxDensityMag, "electricfluxdensitymag")
        FieldVariableShortNames.Add(FieldVariableType.ElectricFluxDensityX, "electricfluxdensityx")
        FieldVariableShortNames.Add(FieldVariableType.ElectricFluxDensityY, "electricfluxdensityy")
        FieldVariableShortNames.Add(FieldVariableType.ElectricFluxDensityZ, "electricfluxdensityz")

        FieldVariableShortNames.Add(FieldVariableType.ZienkiewiczZhuStressXX, "zzstressxx")
        FieldVariableShortNames.Add(FieldVariableType.ZienkiewiczZhuStressYY, "zzstressyy")
        FieldVariableShortNames.Add(FieldVariableType.ZienkiewiczZhuStressZZ, "zzstresszz")
        FieldVariableShortNames.Add(FieldVariableType.ZienkiewiczZhuStressXY, "zzstressxy")
        FieldVariableShortNames.Add(FieldVariableType.ZienkiewiczZhuStressYZ, "zzstressyz")
        FieldVariableShortNames.Add(FieldVariableType.ZienkiewiczZhuStressZX, "zzstresszx")

        FieldVariableShortNames.Add(FieldVariableType.ZZStressPrincipal1, "zzprincipal1")
        FieldVariableShortNames.Add(FieldVariableType.ZZStressPrincipal2, "zzprincipal2")
        FieldVariableShortNames.Add(FieldVariableType.ZZStressPrincipal3, "zzprincipal3")
        FieldVariableShortNames.Add(FieldVariableType.ZZStressVonMises, "zzvonmises")

        FieldVariableShortNames.Add(FieldVariableType.PowerDensity, "powerdensity")
        FieldVariableShortNames.Add(FieldVariableType.ElectricalEnergyDensity, "energydensity")
        FieldVariableShortNames.Add(FieldVariableType.TwistAngle, "twistangle")

        FieldVariableShortNames.Add(FieldVariableType.StressUU, "lamuu")
        FieldVariableShortNames.Add(FieldVariableType.StressVV, "lamvv")
        FieldVariableShortNames.Add(FieldVariableType.StressWW, "lamww")
        FieldVariableShortNames.Add(FieldVariableType.StressUV, "lamuv")
        FieldVariableShortNames.Add(FieldVariableType.StressVW, "lamvw")
        FieldVariableShortNames.Add(FieldVariableType.StressWU, "lamwu")

        FieldVariableShortNames.Add(FieldVariableType.MomentPerLengthU, "momentu")
        FieldVariableShortNames.Add(FieldVariableType.MomentPerLengthV, "momentv")
        FieldVariableShortNames.Add(FieldVariableType.MomentPerLengthUV, "momentuv")

        FieldVariableShortNames.Add(FieldVariableType.ForcePerLengthWU, "shearuw")
        FieldVariableShortNames.Add(FieldVariableType.ForcePerLengthVW, "shearvw")

        FieldVariableShortNames.Add(FieldVariableType.FactorOfSafety, "factorofsafety")
        FieldVariableShortNames.Add(FieldVariableType.FirstLayerToFail, "firstlayertofail")
        FieldVariableShortNames.Add(FieldVariableType.FailurePositionInLayer, "failureposition")

        FieldVariableShortNames.Add(FieldVariableType.ReactionForceMag, "reactionforcemag")
        FieldVariableShortNames.Add(FieldVariableType.ReactionForceX, "reactionforcex")
        FieldVariableShortNames.Add(FieldVariableType.ReactionForceY, "reactionforcey")
        FieldVariableShortNames.Add(FieldVariableType.ReactionForceZ, "reactionforcez")
        FieldVariableShortNames.Add(FieldVariableType.ReactionMomentMag, "reactionmommag")
        FieldVariableShortNames.Add(FieldVariableType.ReactionMomentX, "reactionmomx")
        FieldVariableShortNames.Add(FieldVariableType.ReactionMomentY, "reactionmomy")
        FieldVariableShortNames.Add(FieldVariableType.ReactionMomentZ, "reactionmomz")
        FieldVariableShortNames.Add(FieldVariableType.ExternalForceMag, "externalforcemag")
        FieldVariableShortNames.Add(FieldVariableType.ExternalForceX, "externalforcex")
        FieldVariableShortNames.Add(FieldVariableType.ExternalForceY, "externalforcey")
        FieldVariableShortNames.Add(FieldVariableType.ExternalForceZ, "externalforcez")

        FieldVariableShortNames.Add(FieldVariableType.StrainXX, "lstrainxx")
        FieldVariableShortNames.Add(FieldVariableType.StrainYY, "lstrainyy")
        FieldVariableShortNames.Add(FieldVariableType.StrainZZ, "lstrainzz")
        FieldVariableShortNames.Add(FieldVariableType.StrainXY, "lstrainxy")
        FieldVariableShortNames.Add(FieldVariableType.StrainYZ, "lstrainyz")
        FieldVariableShortNames.Add(FieldVariableType.StrainZX, "lstrainzx")
        FieldVariableShortNames.Add(FieldVariableType.StrainEnergyDensity, "strainenergydensity")

        FieldVariableShortNames.Add(FieldVariableType.AngularVelocityMag, "angularvelmag")
        FieldVariableShortNames.Add(FieldVariableType.AngularVelocityX, "angularvelx")
        FieldVariableShortNames.Add(FieldVariableType.AngularVelocityY, "angularvely")
        FieldVariableShortNames.Add(FieldVariableType.AngularVelocityZ, "angularvelz")

        FieldVariableShortNames.Add(FieldVariableType.PrincipalStrain1, "lprincipalstrain1")
        FieldVariableShortNames.Add(FieldVariableType.PrincipalStrain2, "lprincipalstrain2")
        FieldVariableShortNames.Add(FieldVariableType.PrincipalStrain3, "lprincipalstrain3")

        FieldVariableShortNames.Add(FieldVariableType.EquivalentPlasticStrain, "equivalentplasticstrain")

        FieldVariableShortNames.Add(FieldVariableType.ForcePerLengthU, "forceperlengthu")
        FieldVariableShortNames.Add(FieldVariableType.ForcePerLengthV, "forceperlengthv")
        FieldVariableShortNames.Add(FieldVariableType.ForcePerLengthUV, "forceperlengthuv")

        FieldVariableShortNames.Add(FieldVariableType.ContactDisplacementNormal, "contactdisplnormal")
        FieldVariableShortNames.Add(FieldVariableType.ContactDisplacementTangential1, "contactdispltangent1")
        FieldVariableShortNames.Add(FieldVariableType.ContactDisplacementTangential2, "contactdispltangent2")
        FieldVariableShortNames.Add(FieldVariableType.ContactPressure, "contactpressure")
        FieldVariableShortNames.Add(FieldVariableType.ContactStressShear1, "contactstressshear1")
        FieldVariableShortNames.Add(FieldVariableType.ContactStressShear2, "contactstressshear2")
        FieldVariableShortNames.Add(FieldVariableType.ContactState, "contactstate")

        FieldVariableShortNames.Add(FieldVariableType.KineticEnergy, "kineticenergy")
        FieldVariableShortNames.Add(FieldVariableType.InternalEnergy, "internalenergy")
        FieldVariableShortNames.Add(FieldVariableType.ElementTimeStep, "elementtimestep")
        FieldVariableShortNames.Add(FieldVariableType.TimeStep, "timestep")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassTx, "modaleffectivemasstx")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassTy, "modaleffectivemassty")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassTz, "modaleffectivemasstz")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassRx, "modaleffectivemassrx")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassRy, "modaleffectivemassry")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassRz, "modaleffectivemassrz")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassFractionTx, "modaleffectivemassfractiontx")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassFractionTy, "modaleffectivemassfractionty")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassFractionTz, "modaleffectivemassfractiontz")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassFractionRx, "modaleffectivemassfractionrx")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassFractionRy, "modaleffectivemassfractionry")
        FieldVariableShortNames.Add(FieldVariableType.ModalEffectiveMassFractionRz, "modaleffectivemassfractionrz")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangeStrainXX, "greenlagrangestrainxx")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangeStrainYY, "greenlagrangestrainyy")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangeStrainZZ, "greenlagrangestrainzz")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangeStrainXY, "greenlagrangestrainxy")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangeStrainYZ, "greenlagrangestrainyz")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangeStrainZX, "greenlagrangestrainzx")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangePrincipalStrain1, "greenlagrangeprincipalstrain1")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangePrincipalStrain2, "greenlagrangeprincipalstrain2")
        FieldVariableShortNames.Add(FieldVariableType.GreenLagrangePrincipalStrain3, "greenlagrangeprincipalstrain3")
        FieldVariableShortNames.Add(FieldVariableType.ForceNode1Mag, "forcenode1mag")
        FieldVariableShortNames.Add(FieldVariableType.ForceNode1U, "forcenode1u")
        FieldVariableShortNames.Add(FieldVariableType.ForceNode1V, "forcenode1v")
        FieldVariableShortNames.Add(FieldVariableType.ForceNode1W, "forcenode1w")
        FieldVariableShortNames.Add(FieldVariableType.MomentNode1Mag, "momentnode1mag")
        FieldVariableShortNames.Add(FieldVariableType.MomentNode1U, "momentnode1u")
        FieldVariableShortNames.Add(FieldVariableType.MomentNode1V, "momentnode1v")
        FieldVariableShortNames.Add(FieldVariableType.MomentNode1W, "momentnode1w")
        FieldVariableShortNames.Add(FieldVariableType.Stress11, "stress11")
        FieldVariableShortNames.Add(FieldVariableType.Stress22, "stress22")
        FieldVariableShortNames.Add(FieldVariableType.Stress12, "stress12")
        FieldVariableShortNames.Add(FieldVariableType.Strain11, "strain11")
        FieldVariableShortNames.Add(FieldVariableType.Strain22, "strain22")
        FieldVariableShortNames.Add(FieldVariableType.Strain12, "strain12")

        'Assign the predefined laminate variable short names
        'Based on the base variable names, for each layer and for bottom, middle and top positions.

        For layerNo As Integer = 1 To MaxCompositePlies
            Dim baseVariableId As FieldVariableType
            ' Bases stop at PredefinedVariablesPerSubLayer. The ply ids added inside this loop
            ' (1200 and above) are therefore never taken as bases, and user slots get no ply
            ' names. A For over ids with TryGetValue, rather than enumerating the dictionary, lets
            ' entries be added while looping.
            For baseVariableId = FieldVariableType.DisplacementMag To PredefinedVariablesPerSubLayer
                Dim bottomBaseVariableName As String
                If FieldVariableShortNames.TryGetValue(baseVariableId, bottomBaseVariableName) Then
                    Dim bottomTop As Integer
                    Dim nextLetter As String
                    For bottomTop = -1 To +1
                        ' The letters follow LaminateLayerPosition: -1 gives "b", 0 gives "m" and
                        ' 1 gives "u".
                        Select Case bottomTop
                            Case -1 : nextLetter = "b"
                            Case 0 : nextLetter = "m"
                            Case 1 : nextLetter = "u"
                        End Select

                        'Special names allowed in plies...
                        If baseVariableId = FieldVariableType.StressVonMises AndAlso layerNo = 1 AndAlso (bottomTop = -1 Or bottomTop = 0) Then
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), "vonmises" & nextLetter)
                        ElseIf baseVariableId >= FieldVariableType.ContactDisplacementNormal AndAlso baseVariableId <= FieldVariableType.ContactState AndAlso layerNo = 1 Then
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), bottomBaseVariableName & nextLetter)
                        ElseIf baseVariableId = FieldVariableType.StressUU AndAlso layerNo = 1 AndAlso bottomTop = 0 Then
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), "stressuu")
                        ElseIf baseVariableId = FieldVariableType.StressVV AndAlso layerNo = 1 AndAlso bottomTop = 0 Then
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), "stressvv")
                        ElseIf baseVariableId = FieldVariableType.StressWW AndAlso layerNo = 1 AndAlso bottomTop = 0 Then
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), "stressww")
                        ElseIf baseVariableId = FieldVariableType.StressUV AndAlso layerNo = 1 AndAlso bottomTop = 0 Then
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), "stressuv")
                        ElseIf baseVariableId = FieldVariableType.StressVW AndAlso layerNo = 1 AndAlso bottomTop = 0 Then
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), "stressvw")
                        ElseIf baseVariableId = FieldVariableType.StressWU AndAlso layerNo = 1 AndAlso bottomTop = 0 Then
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), "stresswu")
                        Else
                            ' The default ply name is the base name, the position letter and the
                            ' layer number. For example, a base name "displx" in layer 3 at the
                            ' top would give "displxu3".
                            FieldVariableShortNames.Add(PlyVariable(baseVariableId, layerNo, bottomTop), bottomBaseVariableName & nextLetter & CStr(layerNo))
                        End If
                    Next
                End If
            Next
        Next

        'Variables are also stored by their short names for reader access.

        FieldVariablesFromShortNames = New Dictionary(Of String, FieldVariableType)

        For Each key In FieldVariableShortNames.Keys
            ' Indexer assignment rather than Add: if two ids share a short name, nothing throws
            ' and only one of them survives in this reverse lookup, so every short name above must
            ' be unique.
            FieldVariablesFromShortNames(FieldVariableShortNames(key)) = key
        Next

        'No user defined variables allocated yet
        LastUserVariableId = FieldVariableType.None
        ' This discards every user id handed out so far. FieldVariableShortName then throws for
        ' those ids, and the reverse lookup no longer knows their names.
        _UserDefinedNames = New Dictionary(Of FieldVariableType, String)

    End Sub

    ''' <summary>
    ''' Return the short name for a specified Field Variable Id
    ''' </summary>
    ''' <param name="FieldVariableID">Field variable id</param>
    ''' <returns>String giving the short variable name</returns>
    ''' <remarks></remarks>
    Public Function FieldVariableShortName(FieldVariableID As FieldVariableType) As String
        ' User ids are looked up only in _UserDefinedNames, which holds first-block ids from 201
        ' upward. A ply id built on a user base counts as user-defined but is not registered
        ' there, so it throws E982535.
        If IsUserDefined(FieldVariableID) Then
            If _UserDefinedNames.ContainsKey(FieldVariableID) Then
                Return _UserDefinedNames(FieldVariableID)
            Else
                Throw New Exception("E982535")
            End If
        Else
            ' Indexer, not TryGetValue: an id with no predefined name raises KeyNotFoundException
            ' rather than returning Nothing.
            Return FieldVariableShortNames(FieldVariableID)
        End If
    End Function

    ''' <summary>
    ''' Get field variable id from the short name
    ''' </summary>
    ''' <param name="fieldVariableName">Short name of the variable</param>
    ''' <returns>Variable Id, or if not found, Field variable Id none</returns>
    ''' <remarks></remarks>
    ''' <history>Refactored out of the solver to allow common use in other interpreters.</history>
    Public Function FieldVariableFromShortName(fieldVariableName As String) As FieldVariableType
        Dim fieldvariableType As FieldVariableType
        ' The lookup is case-sensitive under the default string comparer, and a Nothing name
        ' raises ArgumentNullException.
        If Not FieldVariablesFromShortNames.TryGetValue(fieldVariableName, fieldvariableType) Then
            'Before giving up, add the user defined names to the lookup and try again
            For Each fieldVariableId In _UserDefinedNames.Keys
                ' User names reach the reverse lookup only here, on a miss, because
                ' AddUserDefinedVariable2 does not touch it. Indexer assignment means a user name
                ' equal to a predefined one would replace that mapping; both add functions keep
                ' such names out.
                If IsUserDefined(fieldVariableId) Then FieldVariablesFromShortNames(_UserDefinedNames(fieldVariableId)) = fieldVariableId
            Next
            If Not FieldVariablesFromShortNames.TryGetValue(fieldVariableName, fieldvariableType) Then fieldvariableType = FieldVariableType.None
        End If
        Return fieldvariableType
    End Function

    ''' <summary>
    ''' Adds a user defined variable, with a name made unique among the existing variable names
    ''' </summary>
    ''' <param name="proposedName">Proposed short name of the variable to be added</param>
    ''' <returns>Id of the added variable</returns>
    ''' <remarks></remarks>
    ''' <history>Refactored out of the solver to allow common use with the interpreter IMPORT command</history>
    Public Function AddUserDefinedVariable(ByVal proposedName As String) As FieldVariableType

        'Collect the existing names so that the new name does not clash with any of them

        Dim existingNames = New List(Of String)
        ' The list holds predefined and ply names as well as user names, so the new name cannot
        ' repeat any of them.
        existingNames.AddRange(FieldVariableShortNames.Values)
        existingNames.AddRange(_UserDefinedNames.Values)

        Dim name As String = CommonUtilities.UniqueName(proposedName, Function(testName) existingNames.Contains(testName), True)

        ' Unlike AddOrFindUserDefinedVariable, this always allocates a new id, even when
        ' proposedName is already a user name.
        Return AddUserDefinedVariable2(name)

    End Function


    ''' <summary>
    ''' Add a field variable if not already existing. Return the FieldVariableType
    ''' </summary>
    ''' <param name="name">Name of the variable</param>
    ''' <returns></returns>
    Public Function AddOrFindUserDefinedVariable(name As String) As FieldVariableType
        ' The predicate never reports a clash, so existing names do not change the name here; any
        ' change comes from UniqueName alone.
        name = CommonUtilities.UniqueName(name, Function(testName) False, True)

        'Might this conflict with any established variable name
        Dim notUserDefinedVariable = FieldVariableFromShortName(name)
        ' The lookup above also merges user names into the reverse dictionary. This test relies on
        ' None being below every real id. A hit on a user-defined id is not a conflict, and the
        ' loop below returns it.
        If notUserDefinedVariable > FieldVariableType.None And Not IsUserDefined(notUserDefinedVariable) Then
            'Conflict!
            Throw New Exception("Field variable name """ + name + """ conflicts with internal name.")
        End If

        Dim variableFound As FieldVariableType

        ' Linear search by value with an exact string match; the first id holding this name is
        ' returned.
        For Each entryVariableType In _UserDefinedNames.Keys

            If _UserDefinedNames(entryVariableType) = name Then
                variableFound = entryVariableType
                Return variableFound
            End If
        Next

        ' Only reached when no user variable has this name, so a fresh id is allocated.
        variableFound = AddUserDefinedVariable2(name)

        Return variableFound

    End Function

    ''' <summary>
    ''' Utility common between two AddUser Defined Variable functions
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Private Function AddUserDefinedVariable2(ByVal name As String) As FieldVariableType
        'User defined ids start after the block of predefined variables
        If LastUserVariableId = FieldVariableType.None Then LastUserVariableId = PredefinedVariablesPerSubLayer

        ' The first id handed out is 201. Ids only grow and no slot is reused until Clear. Once
        ' the counter reaches VariablesPerSubLayer, every further add throws E253463.
        If LastUserVariableId >= VariablesPerSubLayer Then Throw New Exception("E253463")

        LastUserVariableId += 1

        ' Only _UserDefinedNames is updated; FieldVariableFromShortName picks the name up on its
        ' next miss.
        _UserDefinedNames(LastUserVariableId) = name

        Return LastUserVariableId
    End Function


    ''' <summary>
    ''' Interpret field variable name and define it as a field variable if required
    ''' </summary>
    ''' <param name="fieldVariableName"></param>
    ''' <returns>Variable as a defined variable, adding one if necessary</returns>
    ''' <history>Refactored from solver</history>
    Public Function FieldVariableFromShortNameGenerate(fieldVariableName As String, v33Strain As V33StrainConverter.Meaning) As FieldVariableType
        'Translate variable names from input to the solver
        fieldVariableName = V33StrainConverter.ConvertV33StrainVars(fieldVariableName, v33Strain)

        ' The conversion runs first, so both the lookup and any new registration use the converted
        ' name.
        Dim fieldvariableType = FieldVariableFromShortName(fieldVariableName)

        ' Any name not found becomes a user variable, so a misspelled name is registered and takes
        ' one of the user slots rather than failing.
        If fieldvariableType = FieldVariableType.None Then
            fieldvariableType = AddOrFindUserDefinedVariable(fieldVariableName)
        End If
        Return fieldvariableType
    End Function

    ''' <summary>
    ''' Id of a laminate variable for a layer number and a position in the layer (-1 bottom, 0 middle, 1 top)
    ''' </summary>
    ''' <param name="baseVariableId"></param>
    ''' <param name="layerNo"></param>
    ''' <param name="bottomTop"></param>
    ''' <returns></returns>
    Public Shared Function PlyVariable(baseVariableId As FieldVariableType, layerNo As Integer, bottomTop As Integer) As FieldVariableType
        ' Each layer owns three blocks of VariablesPerSubLayer ids: bottom, middle and top. For
        ' example, base b in layer 2 at the top gives 2*1200 + 2*400 + b = 3200 + b.
        ' LaminateLayerNumber, LaminateLayerPosition and BaseVariableId recover 2, 1 and b while b
        ' is within 1 to 400. Layer 0 bottom would return b itself, which is why plies are
        ' numbered from 1.
        Return layerNo * 3 * VariablesPerSubLayer + (bottomTop + 1) * VariablesPerSubLayer + baseVariableId
    End Function

    ''' <summary>
    ''' Return the laminate variable id of the bottom surface.
    ''' </summary>
    ''' <param name="baseVariableId"></param>
    ''' <returns></returns>
    Public Shared Function Bottom(baseVariableId As FieldVariableType) As FieldVariableType
        ' Layer 1 at position -1 gives the id 1200 + baseVariableId.
        Return PlyVariable(baseVariableId, 1, -1)
    End Function


End Class
