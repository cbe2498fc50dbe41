' Computes and describes stress and strain result macros for continuum, layered shell and beam
' elements; each instance is fixed to one id from MacroIds. Shared static tables hold the names,
' component dictionaries, dependencies, valid element types and valid analysis types, and the
' instance overrides forward to them with the stored id. Generate is the entry point that fills a
' SolutionVariableCollection: it branches on the solver, calls one private generator for the
' macro, and in most branches then averages the values to nodes. ActiveMaxAndMin later reads the
' same collection to build color ranges for the chosen component, caching them per component until
' a different collection object is passed.
Partial Friend Class FieldMacroShellLayers
    Inherits FieldMacroBase

    ''' <summary>
    ''' Set once in the constructor; every table lookup and generator branch in this class keys on
    ''' it through the MacroId property.
    ''' </summary>
    Private ReadOnly _MacroId As FieldVariableType
    ''' <summary>
    ''' The eleven macro ids this class is meant to be built with. Each has a case in
    ''' NameForFileStatic, so naming one of them does not reach the throwing branch. An id outside
    ''' this list makes NameForFileStatic and ValidityAnalysisTypeStatic throw, and makes
    ''' ComponentsStatic return an empty dictionary.
    ''' </summary>
    Public Shared ReadOnly MacroIds As IList(Of FieldVariableType) = New FieldVariableType() {FieldVariableType.StressUU, FieldVariableType.StressVonMises, FieldVariableType.StrainXX, FieldVariableType.StressPrincipal1, FieldVariableType.StressXX, FieldVariableType.PrincipalStrain1, FieldVariableType.StressTresca, FieldVariableType.GreenLagrangeStrainXX, FieldVariableType.GreenLagrangePrincipalStrain1, FieldVariableType.Stress11, FieldVariableType.Strain11}
    ''' <summary>
    ''' Stores the id and, only for StressUU, switches the inherited ActiveThing to element values;
    ''' the other macros keep the base class default. ActiveThing is later passed to
    ''' MaxAndMinClass.CombineMaxAndMin in ActiveMaxAndMin, so this setting decides which kind of
    ''' value the StressUU ranges are combined from.
    ''' </summary>
    Public Sub New(ByVal macroId As FieldVariableType)
        _MacroId = macroId
        If macroId = FieldVariableType.StressUU Then
            ActiveThing = SolutionVariableCollection.FieldVariableThingType.ElementValues
        End If
    End Sub
    Public Overrides ReadOnly Property MacroId As FieldVariableType
        Get
            Return _MacroId
        End Get
    End Property
    ''' <summary>
    ''' Builds a fresh instance from the id alone. The constructor's ActiveThing rule is applied
    ''' again, and the per-instance max/min cache starts empty rather than being shared with the
    ''' source object.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As FieldMacroBase
        Return New FieldMacroShellLayers(MacroId)
    End Function
    ''' <summary>
    ''' Display names equal the file names except for StressTresca, whose display text describes the
    ''' value as twice the maximum shear while its file name stays "Tresca stress". Ids without a
    ''' case fall through to NameForFileStatic and throw there.
    ''' </summary>
    Public Shared Function DisplayNameStatic(ByVal macroId As FieldVariableType) As String
        Select Case macroId
            Case FieldVariableType.StressTresca
                Return "maximum shear stress × 2"
            Case Else
                Return NameForFileStatic(macroId)
        End Select
    End Function
    ''' <summary>
    ''' Maps each of the eleven MacroIds to a fixed label. Any other id throws an exception carrying
    ''' an error code instead of returning an empty string, so callers must pass only ids from
    ''' MacroIds.
    ''' </summary>
    Public Shared Function NameForFileStatic(ByVal macroId As FieldVariableType) As String
        Select Case macroId
            Case FieldVariableType.StressUU : Return "stress in element coordinates"
            Case FieldVariableType.StressVonMises : Return "von Mises stress"
            Case FieldVariableType.StrainXX : Return "strain"
            Case FieldVariableType.StressPrincipal1 : Return "principal stress"
            Case FieldVariableType.StressXX : Return "stress"
            Case FieldVariableType.PrincipalStrain1 : Return "principal strain"
            Case FieldVariableType.StressTresca : Return "Tresca stress"
            Case FieldVariableType.GreenLagrangeStrainXX : Return "Green-Lagrange strain"
            Case FieldVariableType.GreenLagrangePrincipalStrain1 : Return "Green-Lagrange principal strain"
            Case FieldVariableType.Stress11 : Return "stress in ply coordinates"
            Case FieldVariableType.Strain11 : Return "strain in ply coordinates"
            Case Else
                Throw New Exception("E033437")
        End Select
    End Function
    Public Overrides Function MacroNameForFile() As String
        Return NameForFileStatic(MacroId)
    End Function
    Public Overrides Function MacroDisplayName() As String
        Return DisplayNameStatic(MacroId)
    End Function
    ''' <summary>
    ''' Gives the label used to group this macro with others. StressUU and Stress11 return "stress",
    ''' the same text StressXX gets from its display name. Strain11 returns "strain", matching
    ''' StrainXX. Every other macro uses its display name, so StressTresca groups under "maximum
    ''' shear stress × 2" rather than under its file name.
    ''' </summary>
    Public Overrides Function MacroNameForCombining() As String
        Select Case MacroId
            Case FieldVariableType.StressUU, FieldVariableType.Stress11
                Return "stress"
            Case FieldVariableType.Strain11
                Return "strain"
            Case Else
                Return MacroDisplayName()
        End Select
    End Function
    ''' <summary>
    ''' Builds the suffix that tells apart the variables of one macro. The beam point ids and the
    ''' separate top von Mises id get fixed labels first. Any other id is reduced to its base id,
    ''' and only the stress and strain base ids in the list below are accepted; the rest throw.
    ''' </summary>
    Public Overrides Function FieldVariableSubName(ByVal fieldVariableId As FieldVariableType) As String
        Select Case fieldVariableId
            Case FieldVariableType.StressLongitudinalPoint1 : Return "point 1"
            Case FieldVariableType.StressLongitudinalPoint2 : Return "point 2"
            Case FieldVariableType.StressLongitudinalPoint3 : Return "point 3"
            Case FieldVariableType.StressLongitudinalPoint4 : Return "point 4"
            Case FieldVariableType.StressLongitudinalUserDefined : Return "user defined point"
            Case FieldVariableType.StressVonMisesTop : Return "top"
            Case Else
                ' Ply variants must map back to one of these base ids here, otherwise the whole
                ' call throws. The list covers every base id that ComponentsStatic can place in a
                ' component list.
                Select Case FieldVariableNames.BaseVariableId(fieldVariableId)
                    Case FieldVariableType.StressXX, FieldVariableType.StressYY, FieldVariableType.StressZZ, FieldVariableType.StressXY, FieldVariableType.StressYZ, FieldVariableType.StressZX, FieldVariableType.StressUU, FieldVariableType.StressVV, FieldVariableType.StressWW, FieldVariableType.StressUV, FieldVariableType.StressVW, FieldVariableType.StressWU, FieldVariableType.StressVonMises, FieldVariableType.StressTresca, FieldVariableType.StressPrincipal1, FieldVariableType.StressPrincipal2, FieldVariableType.StressPrincipal3, FieldVariableType.StrainXX, FieldVariableType.StrainYY, FieldVariableType.StrainZZ, FieldVariableType.StrainXY, FieldVariableType.StrainYZ, FieldVariableType.StrainZX, FieldVariableType.PrincipalStrain1, FieldVariableType.PrincipalStrain2, FieldVariableType.PrincipalStrain3, FieldVariableType.GreenLagrangeStrainXX, FieldVariableType.GreenLagrangeStrainYY, FieldVariableType.GreenLagrangeStrainZZ, FieldVariableType.GreenLagrangeStrainXY, FieldVariableType.GreenLagrangeStrainYZ, FieldVariableType.GreenLagrangeStrainZX, FieldVariableType.GreenLagrangePrincipalStrain1, FieldVariableType.GreenLagrangePrincipalStrain2, FieldVariableType.GreenLagrangePrincipalStrain3, FieldVariableType.Stress11, FieldVariableType.Stress22, FieldVariableType.Stress12, FieldVariableType.Strain11, FieldVariableType.Strain22, FieldVariableType.Strain12
                        ' A layer number above zero produces a "ply n" label. Zero or below means
                        ' an element-level variable, which gets the shared SolidsSubName label
                        ' instead.
                        Dim pn = FieldVariableNames.LaminateLayerNumber(fieldVariableId)
                        If pn > 0 Then
                            Dim pp = FieldVariableNames.LaminateLayerPosition(fieldVariableId)
                            Dim r = "ply " & pn
                            ' Positions -1, 0 and 1 append " bottom", " midplane" and " top". Any
                            ' other position leaves just "ply n". For example, layer 3 with
                            ' position 1 yields "ply 3 top", and layer 3 with position 0 yields
                            ' "ply 3 midplane".
                            Select Case pp
                                Case -1 : r &= " bottom"
                                Case 0 : r &= " midplane"
                                Case 1 : r &= " top"
                            End Select
                            Return r
                        Else
                            Return SolidsSubName
                        End If
                    Case Else
                        Throw New Exception("E302352")
                End Select
        End Select
    End Function
    ''' <summary>
    ''' Flattens ComponentsStatic into one list by appending each component's ids in turn;
    ''' duplicates are not removed. For StressVonMises the result is the base id, the top id and
    ''' three ids per ply. For an id that has no case in ComponentsStatic, the result is empty.
    ''' </summary>
    Public Shared Function IncludedFieldVariablesStatic(ByVal macroId As FieldVariableType) As IList(Of FieldVariableType)
        Dim r As New List(Of FieldVariableType)
        Dim a = ComponentsStatic(macroId)
        ' The key loop only chooses the order in which component lists are concatenated; the ids
        ' within each list keep the order ComponentsStatic gave them.
        For Each k In a.Keys
            For Each fv As FieldVariableType In a(k)
                r.Add(fv)
            Next
        Next
        Return r
    End Function
    Public Overrides Function IncludedFieldVariables() As IList(Of FieldVariableType)
        Return IncludedFieldVariablesStatic(MacroId)
    End Function
    ''' <summary>
    ''' A new dictionary is built on every call, so callers can change the result freely. Repeated
    ''' calls, such as the one in ShowBeamPoints, rebuild all the lists each time.
    ''' </summary>
    Public Overrides Function Components() As Dictionary(Of String, List(Of FieldVariableType))
        Return ComponentsStatic(MacroId)
    End Function
    ''' <summary>
    ''' Returns, for each component key, the list of variables that component covers. The list
    ''' starts with the element-level base id. For each ply 1..MaxCompositePlies it then adds the
    ''' bottom, midplane and top variants (sp = -1, 0, 1) in that order. If MaxCompositePlies were
    ''' 2, the "XX" list of StressXX would be StressXX followed by six ply ids. The keys are the
    ''' strings held in ActiveComponent and matched in FieldVariableIdCommon and
    ''' MultiVariableBaseId, so renaming a key here means renaming it there too.
    ''' </summary>
    Public Shared Function ComponentsStatic(ByVal macroId As FieldVariableType) As Dictionary(Of String, List(Of FieldVariableType))
        Dim r As New Dictionary(Of String, List(Of FieldVariableType))
        Select Case macroId
            ' Element-coordinate stresses use the keys UU..WU. All lists are created before any
            ' Add, so every key exists even when the ply loop adds nothing.
            Case FieldVariableType.StressUU
                r("UU") = New List(Of FieldVariableType)
                r("VV") = New List(Of FieldVariableType)
                r("WW") = New List(Of FieldVariableType)
                r("UV") = New List(Of FieldVariableType)
                r("VW") = New List(Of FieldVariableType)
                r("WU") = New List(Of FieldVariableType)
                r("UU").Add(FieldVariableType.StressUU)
                r("VV").Add(FieldVariableType.StressVV)
                r("WW").Add(FieldVariableType.StressWW)
                r("UV").Add(FieldVariableType.StressUV)
                r("VW").Add(FieldVariableType.StressVW)
                r("WU").Add(FieldVariableType.StressWU)
                ' The outer loop counts plies from 1 and the inner loop runs over positions -1, 0
                ' and 1. That gives 3 × MaxCompositePlies ply ids per component, the same
                ' numbering the generators use when they write PlyVariable values.
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("UU").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressUU, pn, sp))
                        r("VV").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressVV, pn, sp))
                        r("WW").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressWW, pn, sp))
                        r("UV").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressUV, pn, sp))
                        r("VW").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressVW, pn, sp))
                        r("WU").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressWU, pn, sp))
                    Next
                Next
                ' Only the UU component carries the four beam section points and the user-defined
                ' point, placed after the ply ids. ShowBeamPoints looks for
                ' StressLongitudinalPoint1 in this list to decide whether beam points join the
                ' range.
                r("UU").Add(FieldVariableType.StressLongitudinalPoint1)
                r("UU").Add(FieldVariableType.StressLongitudinalPoint2)
                r("UU").Add(FieldVariableType.StressLongitudinalPoint3)
                r("UU").Add(FieldVariableType.StressLongitudinalPoint4)
                r("UU").Add(FieldVariableType.StressLongitudinalUserDefined)
            ' Scalar macros use the empty string as their single key, and MultiVariableBaseId
            ' matches von Mises and Tresca only when ActiveComponent is "". Von Mises also lists
            ' its separate top id before the ply ids.
            Case FieldVariableType.StressVonMises
                r("") = New List(Of FieldVariableType)
                r("").Add(FieldVariableType.StressVonMises)
                r("").Add(FieldVariableType.StressVonMisesTop)
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressVonMises, pn, sp))
                    Next
                Next
            ' Strain keys use ε for the normal components and γ for the shear components. The same
            ' key strings are reused for the Green-Lagrange strains, so FieldVariableIdCommon
            ' separates the two families by MacroId, not by key.
            Case FieldVariableType.StrainXX
                r("εXX") = New List(Of FieldVariableType)
                r("εYY") = New List(Of FieldVariableType)
                r("εZZ") = New List(Of FieldVariableType)
                r("γXY") = New List(Of FieldVariableType)
                r("γYZ") = New List(Of FieldVariableType)
                r("γZX") = New List(Of FieldVariableType)
                r("εXX").Add(FieldVariableType.StrainXX)
                r("εYY").Add(FieldVariableType.StrainYY)
                r("εZZ").Add(FieldVariableType.StrainZZ)
                r("γXY").Add(FieldVariableType.StrainXY)
                r("γYZ").Add(FieldVariableType.StrainYZ)
                r("γZX").Add(FieldVariableType.StrainZX)
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("εXX").Add(FieldVariableNames.PlyVariable(FieldVariableType.StrainXX, pn, sp))
                        r("εYY").Add(FieldVariableNames.PlyVariable(FieldVariableType.StrainYY, pn, sp))
                        r("εZZ").Add(FieldVariableNames.PlyVariable(FieldVariableType.StrainZZ, pn, sp))
                        r("γXY").Add(FieldVariableNames.PlyVariable(FieldVariableType.StrainXY, pn, sp))
                        r("γYZ").Add(FieldVariableNames.PlyVariable(FieldVariableType.StrainYZ, pn, sp))
                        r("γZX").Add(FieldVariableNames.PlyVariable(FieldVariableType.StrainZX, pn, sp))
                    Next
                Next
            ' The keys "1", "2" and "3" are shared by principal stress, principal strain and
            ' Green-Lagrange principal strain. Each list holds the element-level principal value
            ' followed by its ply variants.
            Case FieldVariableType.StressPrincipal1
                r("1") = New List(Of FieldVariableType)
                r("2") = New List(Of FieldVariableType)
                r("3") = New List(Of FieldVariableType)
                r("1").Add(FieldVariableType.StressPrincipal1)
                r("2").Add(FieldVariableType.StressPrincipal2)
                r("3").Add(FieldVariableType.StressPrincipal3)
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("1").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal1, pn, sp))
                        r("2").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal2, pn, sp))
                        r("3").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal3, pn, sp))
                    Next
                Next
            Case FieldVariableType.StressXX
                r("XX") = New List(Of FieldVariableType)
                r("YY") = New List(Of FieldVariableType)
                r("ZZ") = New List(Of FieldVariableType)
                r("XY") = New List(Of FieldVariableType)
                r("YZ") = New List(Of FieldVariableType)
                r("ZX") = New List(Of FieldVariableType)
                r("XX").Add(FieldVariableType.StressXX)
                r("YY").Add(FieldVariableType.StressYY)
                r("ZZ").Add(FieldVariableType.StressZZ)
                r("XY").Add(FieldVariableType.StressXY)
                r("YZ").Add(FieldVariableType.StressYZ)
                r("ZX").Add(FieldVariableType.StressZX)
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("XX").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressXX, pn, sp))
                        r("YY").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressYY, pn, sp))
                        r("ZZ").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressZZ, pn, sp))
                        r("XY").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressXY, pn, sp))
                        r("YZ").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressYZ, pn, sp))
                        r("ZX").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressZX, pn, sp))
                    Next
                Next
            Case FieldVariableType.PrincipalStrain1
                r("1") = New List(Of FieldVariableType)
                r("2") = New List(Of FieldVariableType)
                r("3") = New List(Of FieldVariableType)
                r("1").Add(FieldVariableType.PrincipalStrain1)
                r("2").Add(FieldVariableType.PrincipalStrain2)
                r("3").Add(FieldVariableType.PrincipalStrain3)
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("1").Add(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain1, pn, sp))
                        r("2").Add(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain2, pn, sp))
                        r("3").Add(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain3, pn, sp))
                    Next
                Next
            Case FieldVariableType.StressTresca
                r("") = New List(Of FieldVariableType)
                r("").Add(FieldVariableType.StressTresca)
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("").Add(FieldVariableNames.PlyVariable(FieldVariableType.StressTresca, pn, sp))
                    Next
                Next
            ' The Green-Lagrange component lists hold only the element-level id and have no ply
            ' variants, so each list has length one.
            Case FieldVariableType.GreenLagrangeStrainXX
                r("εXX") = New List(Of FieldVariableType)
                r("εYY") = New List(Of FieldVariableType)
                r("εZZ") = New List(Of FieldVariableType)
                r("γXY") = New List(Of FieldVariableType)
                r("γYZ") = New List(Of FieldVariableType)
                r("γZX") = New List(Of FieldVariableType)
                r("εXX").Add(FieldVariableType.GreenLagrangeStrainXX)
                r("εYY").Add(FieldVariableType.GreenLagrangeStrainYY)
                r("εZZ").Add(FieldVariableType.GreenLagrangeStrainZZ)
                r("γXY").Add(FieldVariableType.GreenLagrangeStrainXY)
                r("γYZ").Add(FieldVariableType.GreenLagrangeStrainYZ)
                r("γZX").Add(FieldVariableType.GreenLagrangeStrainZX)
            ' Green-Lagrange principal lists likewise hold one id each, with no ply loop.
            Case FieldVariableType.GreenLagrangePrincipalStrain1
                r("1") = New List(Of FieldVariableType)
                r("2") = New List(Of FieldVariableType)
                r("3") = New List(Of FieldVariableType)
                r("1").Add(FieldVariableType.GreenLagrangePrincipalStrain1)
                r("2").Add(FieldVariableType.GreenLagrangePrincipalStrain2)
                r("3").Add(FieldVariableType.GreenLagrangePrincipalStrain3)
            ' Ply-coordinate stress lists hold only the in-plane components 11, 22 and 12. The
            ' loop adds all three positions per ply, while GenerateStressInPlyCoordinates writes
            ' position 0 only.
            Case FieldVariableType.Stress11
                r("11") = New List(Of FieldVariableType)
                r("22") = New List(Of FieldVariableType)
                r("12") = New List(Of FieldVariableType)
                r("11").Add(FieldVariableType.Stress11)
                r("22").Add(FieldVariableType.Stress22)
                r("12").Add(FieldVariableType.Stress12)
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("11").Add(FieldVariableNames.PlyVariable(FieldVariableType.Stress11, pn, sp))
                        r("22").Add(FieldVariableNames.PlyVariable(FieldVariableType.Stress22, pn, sp))
                        r("12").Add(FieldVariableNames.PlyVariable(FieldVariableType.Stress12, pn, sp))
                    Next
                Next
            ' Same layout as Stress11, for the ply-coordinate strains;
            ' GenerateStrainInPlyCoordinates likewise fills position 0 only.
            Case FieldVariableType.Strain11
                r("11") = New List(Of FieldVariableType)
                r("22") = New List(Of FieldVariableType)
                r("12") = New List(Of FieldVariableType)
                r("11").Add(FieldVariableType.Strain11)
                r("22").Add(FieldVariableType.Strain22)
                r("12").Add(FieldVariableType.Strain12)
                For pn = 1 To FieldVariableNames.MaxCompositePlies
                    For sp = -1 To 1 Step 1
                        r("11").Add(FieldVariableNames.PlyVariable(FieldVariableType.Strain11, pn, sp))
                        r("22").Add(FieldVariableNames.PlyVariable(FieldVariableType.Strain22, pn, sp))
                        r("12").Add(FieldVariableNames.PlyVariable(FieldVariableType.Strain12, pn, sp))
                    Next
                Next
        End Select
        Return r
    End Function
    ''' <summary>
    ''' True only for the StressUU macro when the active component's list contains the beam point
    ''' ids, which ComponentsStatic gives only to "UU". VB's And evaluates both sides, so the lookup
    ''' Components()(ActiveComponent) runs for every macro. ActiveComponent must therefore be one of
    ''' this macro's keys whenever this is called.
    ''' </summary>
    Private Function ShowBeamPoints() As Boolean
        Return MacroId = FieldVariableType.StressUU And Components()(ActiveComponent).Contains(FieldVariableType.StressLongitudinalPoint1)
    End Function
    ''' <summary>
    ''' Combined ranges keyed by component name. Entries are valid only for the collection held in
    ''' FieldVariablesForMultiMaxAndMin.
    ''' </summary>
    Private MultiMaxAndMin As New Dictionary(Of String, MaxAndMinClass)
    ''' <summary>
    ''' The collection the cached ranges were built from. It is compared by object identity, not by
    ''' content.
    ''' </summary>
    Private FieldVariablesForMultiMaxAndMin As SolutionVariableCollection
    ''' <summary>
    ''' Returns the color range for the current selection. When a single variable is active, the
    ''' base class handles it. Otherwise the range is combined over a row of variables for the
    ''' active component: the element-level id, the beam points when shown, and every ply variant of
    ''' the component's base id. Without an active component the result is Nothing.
    ''' </summary>
    Public Overrides Function ActiveMaxAndMin(ByVal fieldVariables As SolutionVariableCollection) As MaxAndMinClass
        If ActiveFieldVariableId(fieldVariables) <> FieldVariableType.None Then
            'Inherited version can handle FieldVariableGroup.Scalar, FieldVariableGroup.Vector, and FieldVariableGroup.MultiScalar
            Return MyBase.ActiveMaxAndMin(fieldVariables)
        ElseIf ActiveComponent IsNot Nothing Then
            ' The test uses IsNot, a reference comparison. Passing any other collection object,
            ' even one holding the same data, clears the ranges cached for every component.
            If fieldVariables IsNot FieldVariablesForMultiMaxAndMin Then
                'Do not reuse combined max and min values if field variables are changed, the possible difference between deformation displacement and no deformation displacement in the model tree will generate wrong field variables reuse since the dictionary can't maintain changes in deformation displacement
                MultiMaxAndMin.Clear()
            End If
            ' Each component is combined at most once per collection. Switching components adds
            ' more entries; earlier ones are kept.
            If Not MultiMaxAndMin.ContainsKey(ActiveComponent) Then
                ' FieldVariableIdCommon returns None when the collection lacks the element-level
                ' variable, so the row can start with None. CombineMaxAndMin receives the row as
                ' built.
                Dim row As New List(Of FieldVariableType) From {FieldVariableIdCommon(fieldVariables)}
                'Add beam line intermediate points
                If ShowBeamPoints() Then
                    ' Only the four section points are added here. The user-defined point is left
                    ' out, even though ComponentsStatic lists it under "UU".
                    row.AddRange({FieldVariableType.StressLongitudinalPoint1, FieldVariableType.StressLongitudinalPoint2, FieldVariableType.StressLongitudinalPoint3, FieldVariableType.StressLongitudinalPoint4})
                End If

                ' MultiVariableBaseId gives the element-level id for the component, or None. For
                ' None the ply loop is skipped. Otherwise every ply and position variant is
                ' appended: with MaxCompositePlies of 2 that is six ids, ply 1 bottom, midplane
                ' and top, then ply 2 in the same order.
                Dim multivariableFv = MultiVariableBaseId(fieldVariables)
                If multivariableFv <> FieldVariableType.None Then
                    For pn = 1 To FieldVariableNames.MaxCompositePlies
                        ' This loop uses the same -1..1 position order as ComponentsStatic and the
                        ' generators, so each appended id is one a generator may have written.
                        For sp = -1 To 1
                            row.Add(FieldVariableNames.PlyVariable(multivariableFv, pn, sp))
                        Next
                    Next
                End If

                ' The row is combined with the current ActiveThing, but the cache key is only the
                ' component name. Changing ActiveThing later does not refresh an entry already
                ' cached for this component.
                MultiMaxAndMin(ActiveComponent) = MaxAndMinClass.CombineMaxAndMin(fieldVariables, ActiveThing, row)
                ' Recorded after the entry is stored, so the next call with the same collection
                ' object reuses the cache.
                FieldVariablesForMultiMaxAndMin = fieldVariables
            End If
            Return MultiMaxAndMin(ActiveComponent)
        Else
            ' Reached when no single variable and no component is active; callers must handle a
            ' Nothing range.
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Maps the active component to its element-level id, but only when no single variable is
    ''' active. Von Mises and Tresca map regardless of the component. A component with no matching
    ''' case leaves None. For example, the StressXX macro with component "YY" gives StressYY, but
    ''' None if the collection has no StressYY.
    ''' </summary>
    Private Function FieldVariableIdCommon(ByVal fieldVariables As SolutionVariableCollection) As FieldVariableType
        Dim r = FieldVariableType.None
        If ActiveFieldVariableId(fieldVariables) = FieldVariableType.None Then
            Select Case MacroId
                Case FieldVariableType.StressUU
                    Select Case ActiveComponent
                        Case "UU" : r = FieldVariableType.StressUU
                        Case "VV" : r = FieldVariableType.StressVV
                        Case "WW" : r = FieldVariableType.StressWW
                        Case "UV" : r = FieldVariableType.StressUV
                        Case "VW" : r = FieldVariableType.StressVW
                        Case "WU" : r = FieldVariableType.StressWU
                    End Select
                Case FieldVariableType.StressXX
                    Select Case ActiveComponent
                        Case "XX" : r = FieldVariableType.StressXX
                        Case "YY" : r = FieldVariableType.StressYY
                        Case "ZZ" : r = FieldVariableType.StressZZ
                        Case "XY" : r = FieldVariableType.StressXY
                        Case "YZ" : r = FieldVariableType.StressYZ
                        Case "ZX" : r = FieldVariableType.StressZX
                    End Select
                Case FieldVariableType.StrainXX
                    Select Case ActiveComponent
                        Case "εXX" : r = FieldVariableType.StrainXX
                        Case "εYY" : r = FieldVariableType.StrainYY
                        Case "εZZ" : r = FieldVariableType.StrainZZ
                        Case "γXY" : r = FieldVariableType.StrainXY
                        Case "γYZ" : r = FieldVariableType.StrainYZ
                        Case "γZX" : r = FieldVariableType.StrainZX
                    End Select
                Case FieldVariableType.StressVonMises
                    r = FieldVariableType.StressVonMises
                Case FieldVariableType.StressTresca
                    r = FieldVariableType.StressTresca
                Case FieldVariableType.StressPrincipal1
                    Select Case ActiveComponent
                        Case "1" : r = FieldVariableType.StressPrincipal1
                        Case "2" : r = FieldVariableType.StressPrincipal2
                        Case "3" : r = FieldVariableType.StressPrincipal3
                    End Select
                Case FieldVariableType.PrincipalStrain1
                    Select Case ActiveComponent
                        Case "1" : r = FieldVariableType.PrincipalStrain1
                        Case "2" : r = FieldVariableType.PrincipalStrain2
                        Case "3" : r = FieldVariableType.PrincipalStrain3
                    End Select
                Case FieldVariableType.GreenLagrangeStrainXX
                    Select Case ActiveComponent
                        Case "εXX" : r = FieldVariableType.GreenLagrangeStrainXX
                        Case "εYY" : r = FieldVariableType.GreenLagrangeStrainYY
                        Case "εZZ" : r = FieldVariableType.GreenLagrangeStrainZZ
                        Case "γXY" : r = FieldVariableType.GreenLagrangeStrainXY
                        Case "γYZ" : r = FieldVariableType.GreenLagrangeStrainYZ
                        Case "γZX" : r = FieldVariableType.GreenLagrangeStrainZX
                    End Select
                Case FieldVariableType.GreenLagrangePrincipalStrain1
                    Select Case ActiveComponent
                        Case "1" : r = FieldVariableType.GreenLagrangePrincipalStrain1
                        Case "2" : r = FieldVariableType.GreenLagrangePrincipalStrain2
                        Case "3" : r = FieldVariableType.GreenLagrangePrincipalStrain3
                    End Select
                Case FieldVariableType.Stress11
                    Select Case ActiveComponent
                        Case "11" : r = FieldVariableType.Stress11
                        Case "22" : r = FieldVariableType.Stress22
                        Case "12" : r = FieldVariableType.Stress12
                    End Select
                Case FieldVariableType.Strain11
                    Select Case ActiveComponent
                        Case "11" : r = FieldVariableType.Strain11
                        Case "22" : r = FieldVariableType.Strain22
                        Case "12" : r = FieldVariableType.Strain12
                    End Select
            End Select
            ' This presence check is what sets this method apart from MultiVariableBaseId. That
            ' method returns the same ids without consulting the collection, and for von Mises and
            ' Tresca only when the component is "".
            If Not fieldVariables.HasVariable(r) Then r = FieldVariableType.None
        End If
        Return r
    End Function
    ''' <summary>
    ''' Returns the base id whose ply variants ActiveMaxAndMin appends. The mapping matches
    ''' FieldVariableIdCommon, except that the collection is not consulted and the scalar macros
    ''' require the "" component. An unmatched component gives None, which makes ActiveMaxAndMin
    ''' skip the ply loop.
    ''' </summary>
    Private Function MultiVariableBaseId(ByVal fieldVariables As SolutionVariableCollection) As FieldVariableType
        Dim r = FieldVariableType.None
        ' As in FieldVariableIdCommon, an active single variable makes the result None, although
        ' ActiveMaxAndMin only calls this when no single variable is active.
        If ActiveFieldVariableId(fieldVariables) = FieldVariableType.None Then
            Select Case MacroId
                Case FieldVariableType.StressUU
                    Select Case ActiveComponent
                        Case "UU" : r = FieldVariableType.StressUU
                        Case "VV" : r = FieldVariableType.StressVV
                        Case "WW" : r = FieldVariableType.StressWW
                        Case "UV" : r = FieldVariableType.StressUV
                        Case "VW" : r = FieldVariableType.StressVW
                        Case "WU" : r = FieldVariableType.StressWU
                    End Select
                Case FieldVariableType.StressXX
                    Select Case ActiveComponent
                        Case "XX" : r = FieldVariableType.StressXX
                        Case "YY" : r = FieldVariableType.StressYY
                        Case "ZZ" : r = FieldVariableType.StressZZ
                        Case "XY" : r = FieldVariableType.StressXY
                        Case "YZ" : r = FieldVariableType.StressYZ
                        Case "ZX" : r = FieldVariableType.StressZX
                    End Select
                Case FieldVariableType.StrainXX
                    Select Case ActiveComponent
                        Case "εXX" : r = FieldVariableType.StrainXX
                        Case "εYY" : r = FieldVariableType.StrainYY
                        Case "εZZ" : r = FieldVariableType.StrainZZ
                        Case "γXY" : r = FieldVariableType.StrainXY
                        Case "γYZ" : r = FieldVariableType.StrainYZ
                        Case "γZX" : r = FieldVariableType.StrainZX
                    End Select
                Case FieldVariableType.StressVonMises
                    If ActiveComponent = "" Then r = FieldVariableType.StressVonMises
                Case FieldVariableType.StressTresca
                    If ActiveComponent = "" Then r = FieldVariableType.StressTresca
                Case FieldVariableType.StressPrincipal1
                    Select Case ActiveComponent
                        Case "1" : r = FieldVariableType.StressPrincipal1
                        Case "2" : r = FieldVariableType.StressPrincipal2
                        Case "3" : r = FieldVariableType.StressPrincipal3
                    End Select
                Case FieldVariableType.PrincipalStrain1
                    Select Case ActiveComponent
                        Case "1" : r = FieldVariableType.PrincipalStrain1
                        Case "2" : r = FieldVariableType.PrincipalStrain2
                        Case "3" : r = FieldVariableType.PrincipalStrain3
                    End Select
                Case FieldVariableType.GreenLagrangeStrainXX
                    Select Case ActiveComponent
                        Case "εXX" : r = FieldVariableType.GreenLagrangeStrainXX
                        Case "εYY" : r = FieldVariableType.GreenLagrangeStrainYY
                        Case "εZZ" : r = FieldVariableType.GreenLagrangeStrainZZ
                        Case "γXY" : r = FieldVariableType.GreenLagrangeStrainXY
                        Case "γYZ" : r = FieldVariableType.GreenLagrangeStrainYZ
                        Case "γZX" : r = FieldVariableType.GreenLagrangeStrainZX
                    End Select
                Case FieldVariableType.GreenLagrangePrincipalStrain1
                    Select Case ActiveComponent
                        Case "1" : r = FieldVariableType.GreenLagrangePrincipalStrain1
                        Case "2" : r = FieldVariableType.GreenLagrangePrincipalStrain2
                        Case "3" : r = FieldVariableType.GreenLagrangePrincipalStrain3
                    End Select
                Case FieldVariableType.Stress11
                    Select Case ActiveComponent
                        Case "11" : r = FieldVariableType.Stress11
                        Case "22" : r = FieldVariableType.Stress22
                        Case "12" : r = FieldVariableType.Stress12
                    End Select
                Case FieldVariableType.Strain11
                    Select Case ActiveComponent
                        Case "11" : r = FieldVariableType.Strain11
                        Case "22" : r = FieldVariableType.Strain22
                        Case "12" : r = FieldVariableType.Strain12
                    End Select
            End Select

        End If
        Return r
    End Function
    ''' <summary>
    ''' True when every listed variable has a value at the node. The first NoValue returns False,
    ''' and an empty list returns True. The CCX derivations use it to skip nodes where any tensor
    ''' component is missing.
    ''' </summary>
    Public Shared Function HasAllNodeVariables(ByVal fieldVariables As SolutionVariableCollection, ByVal fieldVariableIds As IEnumerable(Of FieldVariableType), ByVal nodeId As Integer) As Boolean
        For Each fv As FieldVariableType In fieldVariableIds
            ' NoValue is compared with =, so the check relies on the collection returning exactly
            ' that value for unset entries.
            If fieldVariables.NodeValue(fv, nodeId) = NoValue Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Element counterpart of HasAllNodeVariables. Only point 1 of the element is tested, so an
    ''' element whose first point has every component counts as complete for all of its points.
    ''' </summary>
    Public Shared Function HasAllElementVariables(ByVal fieldVariables As SolutionVariableCollection, ByVal fieldVariableIds As IEnumerable(Of FieldVariableType), ByVal elemId As Integer) As Boolean
        For Each fv As FieldVariableType In fieldVariableIds
            ' Point 1 is the only point read here; later points are read by the callers without a
            ' separate check.
            If fieldVariables.ElementValue(fv, elemId, 1) = NoValue Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Derives node-level invariants from node-level components already present in CCX results.
    ''' Each case exits at once if the target variable already exists, so repeat calls change
    ''' nothing. It also exits if the first source component is missing. Otherwise it loops over
    ''' node numbers 1..Count of that source and skips nodes lacking any component. Macros without a
    ''' case here produce nothing.
    ''' </summary>
    Private Sub GenerateForCcx(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection)
        Select Case MacroId
            Case FieldVariableType.StressVonMises
                If fieldVariables.NodeItem(FieldVariableType.StressVonMises) IsNot Nothing Then Exit Sub
                ' The node count for the loop comes from the StressXX node item. The check on all
                ' six components guards each node individually.
                Dim sx = fieldVariables.NodeItem(FieldVariableType.StressXX)
                If sx Is Nothing Then Exit Sub

                For nd = 1 To sx.Count
                    If HasAllNodeVariables(fieldVariables, FieldMacroCommon.StressTensorComponents, nd) Then
                        Dim s As Vector6
                        s.XX = fieldVariables.NodeValue(FieldVariableType.StressXX, nd)
                        s.YY = fieldVariables.NodeValue(FieldVariableType.StressYY, nd)
                        s.ZZ = fieldVariables.NodeValue(FieldVariableType.StressZZ, nd)
                        s.XY = fieldVariables.NodeValue(FieldVariableType.StressXY, nd)
                        s.YZ = fieldVariables.NodeValue(FieldVariableType.StressYZ, nd)
                        s.ZX = fieldVariables.NodeValue(FieldVariableType.StressZX, nd)
                        ' Only nodes that pass the component check get a von Mises value.
                        fieldVariables.NodeValue(FieldVariableType.StressVonMises, nd) = SolutionVariableCollection.VonMisesEquivalentStress(s)
                    End If
                Next
            Case FieldVariableType.StressPrincipal1
                If fieldVariables.NodeItem(FieldVariableType.StressPrincipal1) IsNot Nothing Then Exit Sub
                ' The assignments below read sc(0)..sc(5) as XX, YY, ZZ, XY, YZ, ZX, so they rely
                ' on StressTensorComponents keeping that order.
                Dim sc = FieldMacroCommon.StressTensorComponents
                Dim sx = fieldVariables.NodeItem(sc(0))
                If sx Is Nothing Then Exit Sub

                For nd = 1 To sx.Count
                    If HasAllNodeVariables(fieldVariables, sc, nd) Then
                        Dim s As Vector6
                        s.XX = fieldVariables.NodeValue(sc(0), nd)
                        s.YY = fieldVariables.NodeValue(sc(1), nd)
                        s.ZZ = fieldVariables.NodeValue(sc(2), nd)
                        s.XY = fieldVariables.NodeValue(sc(3), nd)
                        s.YZ = fieldVariables.NodeValue(sc(4), nd)
                        s.ZX = fieldVariables.NodeValue(sc(5), nd)
                        Dim p1, p2, p3 As Double
                        ' The three values are stored as principal 1, 2 and 3 in the order
                        ' PrincipalStress3D returns them; no sorting is done here.
                        SolutionVariableCollection.PrincipalStress3D(s, p1, p2, p3)
                        fieldVariables.NodeValue(FieldVariableType.StressPrincipal1, nd) = p1
                        fieldVariables.NodeValue(FieldVariableType.StressPrincipal2, nd) = p2
                        fieldVariables.NodeValue(FieldVariableType.StressPrincipal3, nd) = p3
                    End If
                Next
            Case FieldVariableType.PrincipalStrain1
                If fieldVariables.NodeItem(FieldVariableType.PrincipalStrain1) IsNot Nothing Then Exit Sub
                ' For the two nonlinear analysis types, principal strain is derived from
                ' Green-Lagrange strain; otherwise it comes from the small-strain components. Both
                ' paths halve the shear terms before the eigenvalue step.
                If model.AnalysisType = AnalysisTypeType.Nonlinear3D Or model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D Then
                    Dim sc As FieldVariableType() = {FieldVariableType.GreenLagrangeStrainXX, FieldVariableType.GreenLagrangeStrainYY, FieldVariableType.GreenLagrangeStrainZZ, FieldVariableType.GreenLagrangeStrainXY, FieldVariableType.GreenLagrangeStrainYZ, FieldVariableType.GreenLagrangeStrainZX}
                    ' Each branch exits early if its own first source component is missing, so a
                    ' nonlinear model without Green-Lagrange results produces no principal strain
                    ' even when small-strain values exist.
                    Dim sx = fieldVariables.NodeItem(sc(0))
                    If sx Is Nothing Then Exit Sub

                    For nd = 1 To sx.Count
                        If HasAllNodeVariables(fieldVariables, sc, nd) Then
                            Dim s As Vector6
                            ' The loop relies on Vector6's 1..6 indexer following the same XX, YY,
                            ' ZZ, XY, YZ, ZX order as sc.
                            For comp = 1 To 6
                                s(comp) = fieldVariables.NodeValue(sc(comp - 1), nd)
                            Next
                            ' The stored shear values are treated as engineering shears, twice the
                            ' tensor value, and halving gives a symmetric tensor whose eigenvalues
                            ' are principal strains. For εXX = εYY = 0 and γXY = 0.002, the halved
                            ' 0.001 gives principal values of +0.001 and -0.001.
                            s.XY /= 2
                            s.YZ /= 2
                            s.ZX /= 2
                            Dim a1, a2, a3 As Double
                            SolutionVariableCollection.PrincipalStress3D(s, a1, a2, a3)
                            ' Each Green-Lagrange principal value E is turned into a logarithmic
                            ' strain. The principal stretch λ satisfies λ² = 1 + 2E, so 0.5·ln(1 +
                            ' 2E) = ln λ. For E = 0.105: 1 + 0.21 = 1.21, ln 1.21 ≈ 0.1906, and
                            ' half of that is 0.0953 = ln 1.1. At E = -0.5, System.Math.Log
                            ' returns negative infinity, and below it NaN.
                            fieldVariables.NodeValue(FieldVariableType.PrincipalStrain1, nd) = 0.5 * System.Math.Log(1 + 2 * a1)
                            fieldVariables.NodeValue(FieldVariableType.PrincipalStrain2, nd) = 0.5 * System.Math.Log(1 + 2 * a2)
                            fieldVariables.NodeValue(FieldVariableType.PrincipalStrain3, nd) = 0.5 * System.Math.Log(1 + 2 * a3)
                        End If
                    Next
                Else
                    ' Small-strain branch. The StrainVectorComponents entries are read in the XX,
                    ' YY, ZZ, XY, YZ, ZX order the assignments assume.
                    Dim sc = FieldMacroCommon.StrainVectorComponents
                    Dim sx = fieldVariables.NodeItem(sc(0))
                    If sx Is Nothing Then Exit Sub

                    For nd = 1 To sx.Count
                        If HasAllNodeVariables(fieldVariables, sc, nd) Then
                            Dim s As Vector6
                            s.XX = fieldVariables.NodeValue(sc(0), nd)
                            s.YY = fieldVariables.NodeValue(sc(1), nd)
                            s.ZZ = fieldVariables.NodeValue(sc(2), nd)
                            s.XY = fieldVariables.NodeValue(sc(3), nd)
                            s.YZ = fieldVariables.NodeValue(sc(4), nd)
                            s.ZX = fieldVariables.NodeValue(sc(5), nd)
                            'Engineering strains
                            'Nothing done to normal strains (tens vs eng)
                            s.XY /= 2
                            s.YZ /= 2
                            s.ZX /= 2
                            ' Stored directly, with no logarithmic conversion, unlike the
                            ' nonlinear branch.
                            Dim e1, e2, e3 As Double
                            SolutionVariableCollection.PrincipalStress3D(s, e1, e2, e3)
                            fieldVariables.NodeValue(FieldVariableType.PrincipalStrain1, nd) = e1
                            fieldVariables.NodeValue(FieldVariableType.PrincipalStrain2, nd) = e2
                            fieldVariables.NodeValue(FieldVariableType.PrincipalStrain3, nd) = e3
                        End If
                    Next
                End If
            Case FieldVariableType.StressTresca
                ' Reads the same components as the principal-stress case, then applies
                ' TrescaStress to the three principal values; the display name calls the result
                ' twice the maximum shear.
                If fieldVariables.NodeItem(FieldVariableType.StressTresca) IsNot Nothing Then Exit Sub
                Dim sc = FieldMacroCommon.StressTensorComponents
                Dim sx = fieldVariables.NodeItem(sc(0))
                If sx Is Nothing Then Exit Sub

                ' Node numbering and the per-node completeness check follow the von Mises case.
                For nd = 1 To sx.Count
                    If HasAllNodeVariables(fieldVariables, sc, nd) Then
                        Dim s As Vector6
                        s.XX = fieldVariables.NodeValue(sc(0), nd)
                        s.YY = fieldVariables.NodeValue(sc(1), nd)
                        s.ZZ = fieldVariables.NodeValue(sc(2), nd)
                        s.XY = fieldVariables.NodeValue(sc(3), nd)
                        s.YZ = fieldVariables.NodeValue(sc(4), nd)
                        s.ZX = fieldVariables.NodeValue(sc(5), nd)
                        Dim p1, p2, p3 As Double
                        SolutionVariableCollection.PrincipalStress3D(s, p1, p2, p3)
                        Select Case MacroId
                            Case FieldVariableType.StressTresca
                                fieldVariables.NodeValue(FieldVariableType.StressTresca, nd) = SolutionVariableCollection.TrescaStress(p1, p2, p3)
                        End Select
                    End If
                Next
            Case FieldVariableType.GreenLagrangePrincipalStrain1
                ' Green-Lagrange principal strains. The shear values are halved on read, as in the
                ' nonlinear principal-strain path, but the eigenvalues are stored as they are,
                ' with no logarithmic conversion.
                If fieldVariables.NodeItem(FieldVariableType.GreenLagrangePrincipalStrain1) IsNot Nothing Then Exit Sub

                Dim sc As FieldVariableType() = {FieldVariableType.GreenLagrangeStrainXX, FieldVariableType.GreenLagrangeStrainYY, FieldVariableType.GreenLagrangeStrainZZ, FieldVariableType.GreenLagrangeStrainXY, FieldVariableType.GreenLagrangeStrainYZ, FieldVariableType.GreenLagrangeStrainZX}
                Dim sx = fieldVariables.NodeItem(sc(0))
                If sx Is Nothing Then Exit Sub

                For nd = 1 To sx.Count
                    If HasAllNodeVariables(fieldVariables, sc, nd) Then
                        Dim s As Vector6
                        s.XX = fieldVariables.NodeValue(sc(0), nd)
                        s.YY = fieldVariables.NodeValue(sc(1), nd)
                        s.ZZ = fieldVariables.NodeValue(sc(2), nd)
                        ' The halving is applied while reading here, not in a later step, so the
                        ' vector holds tensor shears from the start.
                        s.XY = fieldVariables.NodeValue(sc(3), nd) / 2
                        s.YZ = fieldVariables.NodeValue(sc(4), nd) / 2
                        s.ZX = fieldVariables.NodeValue(sc(5), nd) / 2
                        Dim p1, p2, p3 As Double
                        SolutionVariableCollection.PrincipalStress3D(s, p1, p2, p3)
                        fieldVariables.NodeValue(FieldVariableType.GreenLagrangePrincipalStrain1, nd) = p1
                        fieldVariables.NodeValue(FieldVariableType.GreenLagrangePrincipalStrain2, nd) = p2
                        fieldVariables.NodeValue(FieldVariableType.GreenLagrangePrincipalStrain3, nd) = p3
                    End If
                Next
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Fills element-coordinate stresses for the Internal solver. Continuum elements get UU..WU at
    ''' each element point, and 3D shells get ply UU..WU at bottom, midplane and top. 2D and 3D
    ''' beams get normal stresses at four section points and at a user-defined point, at both ends.
    ''' Nothing is done when the marker items already exist, or for analysis types outside the seven
    ''' listed, a list that excludes Nonlinear3D.
    ''' </summary>
    Private Sub GenerateStressInElementCoordinates(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal time As Double?, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' If either marker item is present the whole method is skipped, so the continuum, shell
        ' and beam parts are computed together or not at all.
        If fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressUU)) IsNot Nothing Or fieldVariables.ElementItem(FieldVariableType.StressLongitudinalUserDefined) IsNot Nothing Then
            'Do not repeat computation of stresses
        ElseIf model.AnalysisType <> AnalysisTypeType.MinCode And model.AnalysisType <> AnalysisTypeType.Static3D And model.AnalysisType <> AnalysisTypeType.StaticAxi And model.AnalysisType <> AnalysisTypeType.DynResp2D And model.AnalysisType <> AnalysisTypeType.DynResp3D And model.AnalysisType <> AnalysisTypeType.DynRespAxi And model.AnalysisType <> AnalysisTypeType.Eigen3D Then
            'stresses useless until computed in analysis
        Else
            If model.AnalysisType <> AnalysisTypeType.Nonlinear3D Then
                ' Continuum elements of any dimension that have mechanics. The stress call passes
                ' False as its sixth argument and the results are read as UU..WU, whereas
                ' GenerateStress passes True and reads XX..ZX.
                For Each el In (New FilteredElements(model, Dimension.All, ElementType.Continuum))
                    If el.HasMechanics Then
                        Dim s = ElementStressFunctions.StressContinuumOneElement(model.AnalysisType, el, globalTemperatureDiffs, fieldVariables, poses(el.ElemId), False, model.IncompatibleModeHex8)
                        If s IsNot Nothing Then
                            ' Element points are indexed 1..el.Etype, the bound every generator in
                            ' this class uses.
                            For pt = 1 To el.Etype
                                ' Each component is written per element point, which is why the
                                ' constructor makes element values the active thing for this
                                ' macro.
                                fieldVariables.ElementValue(FieldVariableType.StressUU, el.ElemId, pt) = s(pt).UU
                                fieldVariables.ElementValue(FieldVariableType.StressVV, el.ElemId, pt) = s(pt).VV
                                fieldVariables.ElementValue(FieldVariableType.StressWW, el.ElemId, pt) = s(pt).WW
                                fieldVariables.ElementValue(FieldVariableType.StressUV, el.ElemId, pt) = s(pt).UV
                                fieldVariables.ElementValue(FieldVariableType.StressVW, el.ElemId, pt) = s(pt).VW
                                fieldVariables.ElementValue(FieldVariableType.StressWU, el.ElemId, pt) = s(pt).WU
                            Next
                        End If
                    End If
                Next
            End If

            'linear shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                Dim m = el.MaterialNeverNone
                Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                ' Shell ply stresses need both node displacements and rotations. An element
                ' missing either is skipped; And evaluates both lookups.
                Dim ndr = fieldVariables.NodeRotations(el, 3)
                If ndu IsNot Nothing And ndr IsNot Nothing Then
                    ' One ShellStresses object per element, indexed below by ply, position (-1, 0,
                    ' 1) and point. Here it is built with False, the same flag the continuum call
                    ' above uses for element coordinates.
                    Dim st As New ShellStresses(ndu, ndr, globalTemperatureDiffs, el, poses(el.ElemId), False)
                    For lay = 1 To m.NumberOfPliesCompositeOrNot
                        For sp = -1 To 1 Step 1
                            For pt = 1 To el.Etype
                                Dim stss = st(lay, sp, pt)
                                ' Values go to PlyVariable(base, lay, sp) ids, the same ids that
                                ' ComponentsStatic and ActiveMaxAndMin enumerate, so the ply and
                                ' position numbering must stay identical in all three places.
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressUU, lay, sp), el.ElemId, pt) = stss.UU
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressVV, lay, sp), el.ElemId, pt) = stss.VV
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressWW, lay, sp), el.ElemId, pt) = stss.WW
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressUV, lay, sp), el.ElemId, pt) = stss.UV
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressVW, lay, sp), el.ElemId, pt) = stss.VW
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressWU, lay, sp), el.ElemId, pt) = stss.WU
                            Next
                        Next
                    Next
                End If
            Next

            'Timoshenko beams being 2D
            spPretensionSection.LineDisplacements(model)
            For Each el In (New FilteredElements(model, Dimension._2D, ElementType.Beam))
                If el.HasMechanics Then
                    ' igDt is 1-based: slot 0 is a placeholder zero, and slots 1 and 2 hold the
                    ' temperature differences of the element's nodes el(1) and el(2).
                    Dim igDt = New Double() {0, globalTemperatureDiffs(el(1)), globalTemperatureDiffs(el(2))}
                    Dim beamForces2D = fieldVariables.BeamForcesInElementCoordinates2D(el, fieldVariables, igDt, poses(el.ElemId))
                    If beamForces2D IsNot Nothing Then
                        ' values has slots 0..10, and slot 0 stays unused. For end pt, section
                        ' point sp goes to slot 5·pt - 5 + sp and the user-defined point to slot
                        ' 5·pt. End 1 therefore uses slots 1..4 and 5, and end 2 uses 6..9 and 10;
                        ' they are stored as element points 1 and 2.
                        Dim values(10) As Double
                        For pt = 1 To 2
                            Dim axial As Double
                            ' Force entry 3 is used at end 1 and entry 6 at end 2. For CSection
                            ' geometry it is negated and passed as the first of NormalStress's two
                            ' force arguments; for other geometry it goes in as the second. Entry
                            ' 4 is passed as the last argument.
                            If pt = 1 Then axial = beamForces2D(3) Else axial = beamForces2D(6)
                            Dim sect As New Bridador.BeamSection(el.MaterialNeverNone)
                            Dim tp = el.MaterialNeverNone.GeometricType
                            Dim xs, ys As Double
                            If tp = MaterialTypeType.CSection Then
                                xs = -axial : ys = 0
                            Else
                                xs = 0 : ys = axial
                            End If
                            If el.MaterialNeverNone.GeometricType <> MaterialTypeType.UniformGeneralSection Then
                                For sp = 1 To 4
                                    Dim zeta, eta As Double
                                    sect.PointCoords(sp, zeta, eta)
                                    ' Worked slot example: end 2, section point 3 lands in slot
                                    ' 5·2 - 5 + 3 = 8, which is later written as
                                    ' StressLongitudinalPoint3 at element point 2.
                                    values(5 * pt - 5 + sp) = sect.NormalStress(zeta, eta, xs, ys, beamForces2D(4))
                                Next
                            End If
                            ' The user-defined point sits at the material's StressRecoveryY
                            ' coordinate, with the second coordinate 0 in 2D; the 3D branch also
                            ' uses StressRecoveryZ.
                            values(5 * pt) = sect.NormalStress(el.MaterialNeverNone.Prop(MaterialProp.StressRecoveryY), 0, xs, ys, beamForces2D(4))
                        Next
                        If el.MaterialNeverNone.GeometricType <> MaterialTypeType.UniformGeneralSection Then
                            ' For UniformGeneralSection the four section points are skipped, so
                            ' only slots 5 and 10 hold values and only the user-defined variable
                            ' is written for such beams.
                            fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint1, el.ElemId, 1) = values(1)
                            fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint2, el.ElemId, 1) = values(2)
                            fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint3, el.ElemId, 1) = values(3)
                            fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint4, el.ElemId, 1) = values(4)
                            fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint1, el.ElemId, 2) = values(6)
                            fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint2, el.ElemId, 2) = values(7)
                            fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint3, el.ElemId, 2) = values(8)
                            fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint4, el.ElemId, 2) = values(9)
                        End If
                        ' Written for every beam that has forces, whatever its section type.
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, el.ElemId, 1) = values(5)
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, el.ElemId, 2) = values(10)
                    End If
                End If
            Next

            ' Beam load corrections for the given time are computed once for all elements and
            ' passed to every 3D force evaluation.
            Dim beamCorrections = model.SelectionProperties.BeamLoadCorrections(model, time, poses)
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Beam))
                Dim igDt = New Double() {0, globalTemperatureDiffs(el(1)), globalTemperatureDiffs(el(2))}
                ' No temperature or force result means no stress values for this beam; the element
                ' is left without beam point entries.
                Dim beamForces3D = fieldVariables.BeamForcesInElementCoordinates3D(el, igDt, poses(el.ElemId), False, beamCorrections)
                If beamForces3D IsNot Nothing Then
                    Dim values(10) As Double
                    For pt = 1 To 2
                        Dim axial, ys, zs As Double
                        If pt = 1 Then
                            ' End 1 uses force entries 1, 5 and 6, and end 2 uses 7, 11 and 12.
                            ' NormalStress receives the latter two of each as its force pair and
                            ' the first as its last argument.
                            axial = beamForces3D(1) : ys = beamForces3D(5) : zs = beamForces3D(6)
                        Else
                            axial = beamForces3D(7) : ys = beamForces3D(11) : zs = beamForces3D(12)
                        End If
                        Dim sect As New Bridador.BeamSection(el.MaterialNeverNone)
                        If el.MaterialNeverNone.GeometricType <> MaterialTypeType.UniformGeneralSection Then
                            For sp = 1 To 4
                                Dim zeta, eta As Double
                                sect.PointCoords(sp, zeta, eta)
                                values(5 * pt - 5 + sp) = sect.NormalStress(zeta, eta, ys, zs, axial)
                            Next
                        End If
                        ' Same slot layout as the 2D case: slots 5 and 10 hold the user-defined
                        ' point at (StressRecoveryY, StressRecoveryZ).
                        values(5 * pt) = sect.NormalStress(el.MaterialNeverNone.Prop(MaterialProp.StressRecoveryY), el.MaterialNeverNone.Prop(MaterialProp.StressRecoveryZ), ys, zs, axial)
                    Next
                    If el.MaterialNeverNone.GeometricType <> MaterialTypeType.UniformGeneralSection Then
                        ' The slot-to-variable mapping matches the 2D block above, so a change to
                        ' the slot formula must be made in both blocks.
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint1, el.ElemId, 1) = values(1)
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint2, el.ElemId, 1) = values(2)
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint3, el.ElemId, 1) = values(3)
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint4, el.ElemId, 1) = values(4)
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint1, el.ElemId, 2) = values(6)
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint2, el.ElemId, 2) = values(7)
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint3, el.ElemId, 2) = values(8)
                        fieldVariables.ElementValue(FieldVariableType.StressLongitudinalPoint4, el.ElemId, 2) = values(9)
                    End If
                    fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, el.ElemId, 1) = values(5)
                    fieldVariables.ElementValue(FieldVariableType.StressLongitudinalUserDefined, el.ElemId, 2) = values(10)

                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Rotates each shell ply's midplane stress about the local Z axis by the ply angle and stores
    ''' the 11, 22 and 12 values; only position 0 is written. The method skips when ply 1's midplane
    ''' Stress11 already exists. It also skips when ValidityAnalysisType rejects the analysis type,
    ''' which for the Internal solver leaves Static3D, DynResp3D and Eigen3D.
    ''' </summary>
    Private Sub GenerateStressInPlyCoordinates(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' The marker is ply 1 at position 0 because that is the first id this method writes.
        If fieldVariables.ElementItem(FieldVariableNames.PlyVariable(FieldVariableType.Stress11, 1, 0)) IsNot Nothing Then
            'Do not repeat computation of stresses
        ElseIf Not ValidityAnalysisType(model.AnalysisType, model.Solver) Then
            'Stress useless until computed in analysis
        Else
            'linear shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                Dim m = el.MaterialNeverNone
                Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                Dim ndr = fieldVariables.NodeRotations(el, 3)
                If ndu IsNot Nothing And ndr IsNot Nothing Then
                    Dim st As New ShellStresses(ndu, ndr, globalTemperatureDiffs, el, poses(el.ElemId), False)
                    For lay = 1 To m.NumberOfPliesCompositeOrNot
                        ' Only the midplane is evaluated, so the bottom and top ids listed in
                        ' ComponentsStatic for this macro stay without values.
                        Dim sp = 0
                        ' The rotation depends only on the ply's angle, so it is built once per
                        ' ply and reused for every point.
                        Dim trans = LittleMatrix.RotationMatrixAxisAngle(VectorDouble.UnitAxis(AxisType.Z), m.PlyAnglePlyOrNot(lay))
                        For pt = 1 To el.Etype
                            ' Transform's second argument is 1 here and 2 in the strain version.
                            ' The transformed components are read as UU, VV and UV and stored as
                            ' 11, 22 and 12.
                            Dim stss = st(lay, sp, pt).Transform(trans, 1, True)
                            fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.Stress11, lay, sp), el.ElemId, pt) = stss.UU
                            fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.Stress22, lay, sp), el.ElemId, pt) = stss.VV
                            fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.Stress12, lay, sp), el.ElemId, pt) = stss.UV
                        Next
                    Next
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Strain counterpart of GenerateStressInPlyCoordinates. For each ply it finds the midplane
    ''' through-thickness coordinate, takes local strains at the nodes from a CurvedShell, rotates
    ''' them by the ply angle and stores XX, YY and XY as 11, 22 and 12.
    ''' </summary>
    Private Sub GenerateStrainInPlyCoordinates(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' Uses the same marker and validity skip as the stress version, keyed on ply 1 midplane
        ' Strain11.
        If fieldVariables.ElementItem(FieldVariableNames.PlyVariable(FieldVariableType.Strain11, 1, 0)) IsNot Nothing Then
            'Do not repeat computation of stresses
        ElseIf Not ValidityAnalysisType(model.AnalysisType, model.Solver) Then
            'Strain useless until computed in analysis
        Else
            'linear shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                Dim m = el.MaterialNeverNone
                Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                Dim ndr = fieldVariables.NodeRotations(el, 3)
                If ndu IsNot Nothing And ndr IsNot Nothing Then
                    ' Using disposes the shell object once every ply of this element is done; the
                    ' object is created only when displacements and rotations exist.
                    Using st As CurvedShell = CurvedShell.Create(el, poses(el.ElemId), Nothing)
                        For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                            Dim sp = 0
                            ' The through-thickness coordinate of ply lay at position 0 is where
                            ' the local strains are evaluated.
                            Dim zeta = st.TCoordinate(lay, sp)
                            Dim trans = LittleMatrix.RotationMatrixAxisAngle(VectorDouble.UnitAxis(AxisType.Z), m.PlyAnglePlyOrNot(lay))
                            Dim st6 = st.StrainLocalAtNodes(ndu, ndr, zeta)
                            For pt = 1 To el.Etype
                                ' All points of the ply share the same rotation and depth, so only
                                ' the point index changes inside this loop.
                                Dim stss = st6(pt).Transform(trans, 2, True)
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.Strain11, lay, sp), el.ElemId, pt) = stss.XX
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.Strain22, lay, sp), el.ElemId, pt) = stss.YY
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.Strain12, lay, sp), el.ElemId, pt) = stss.XY
                            Next
                        Next
                    End Using
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Fills global-coordinate stresses. Continuum elements get XX..ZX from
    ''' StressContinuumOneElement with the flag True, and shells get ply XX..ZX at all three
    ''' positions from ShellStresses built with True. The method skips when the element item or the
    ''' ply-bottom item already exists. It also skips for analysis types outside the listed set,
    ''' which here includes Nonlinear3D.
    ''' </summary>
    Private Sub GenerateStress(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.StressXX) IsNot Nothing Or fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressXX)) IsNot Nothing Then
            'Do nothing
        ElseIf model.AnalysisType <> AnalysisTypeType.MinCode And model.AnalysisType <> AnalysisTypeType.Static3D And model.AnalysisType <> AnalysisTypeType.StaticAxi And model.AnalysisType <> AnalysisTypeType.DynResp2D And model.AnalysisType <> AnalysisTypeType.DynResp3D And model.AnalysisType <> AnalysisTypeType.DynRespAxi And model.AnalysisType <> AnalysisTypeType.Eigen3D And model.AnalysisType <> AnalysisTypeType.Nonlinear3D Then
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension.All, ElementType.Continuum))
                If el.HasMechanics Then
                    ' The sixth argument True is what makes the returned components readable as
                    ' XX..ZX; GenerateStressInElementCoordinates passes False and reads UU..WU.
                    Dim s = ElementStressFunctions.StressContinuumOneElement(model.AnalysisType, el, globalTemperatureDiffs, fieldVariables, poses(el.ElemId), True, model.IncompatibleModeHex8)
                    If s IsNot Nothing Then
                        For pt = 1 To el.Etype
                            fieldVariables.ElementValue(FieldVariableType.StressXX, el.ElemId, pt) = s(pt).XX
                            fieldVariables.ElementValue(FieldVariableType.StressYY, el.ElemId, pt) = s(pt).YY
                            fieldVariables.ElementValue(FieldVariableType.StressZZ, el.ElemId, pt) = s(pt).ZZ
                            fieldVariables.ElementValue(FieldVariableType.StressXY, el.ElemId, pt) = s(pt).XY
                            fieldVariables.ElementValue(FieldVariableType.StressYZ, el.ElemId, pt) = s(pt).YZ
                            fieldVariables.ElementValue(FieldVariableType.StressZX, el.ElemId, pt) = s(pt).ZX
                        Next
                    End If
                End If
            Next

            'shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                Dim ndr = fieldVariables.NodeRotations(el, 3)
                If ndu IsNot Nothing And ndr IsNot Nothing Then
                    ' Built with True so that the ply values can be read as global XX..ZX
                    ' components, matching the continuum part.
                    Dim st As New ShellStresses(ndu, ndr, globalTemperatureDiffs, el, poses(el.ElemId), True)
                    For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                        For sp = -1 To 1 Step 1
                            For pt = 1 To el.Etype
                                Dim stss = st(lay, sp, pt)
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressXX, lay, sp), el.ElemId, pt) = stss.XX
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressYY, lay, sp), el.ElemId, pt) = stss.YY
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressZZ, lay, sp), el.ElemId, pt) = stss.ZZ
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressXY, lay, sp), el.ElemId, pt) = stss.XY
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressYZ, lay, sp), el.ElemId, pt) = stss.YZ
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressZX, lay, sp), el.ElemId, pt) = stss.ZX
                            Next
                        Next
                    Next
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Computes von Mises stress from full stress tensors. Continuum elements use global stresses
    ''' (flag True), and shells use ShellStresses with flag False for each ply and position. Von
    ''' Mises stress is unchanged by rotating the frame, so the flag does not change the stored
    ''' value.
    ''' </summary>
    Private Sub GenerateStressVonMises(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' Same skip rule as GenerateStress, keyed on the von Mises element item or its ply-bottom
        ' variant.
        If fieldVariables.ElementItem(FieldVariableType.StressVonMises) IsNot Nothing Or fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressVonMises)) IsNot Nothing Then
            'Do nothing
        ElseIf model.AnalysisType <> AnalysisTypeType.MinCode And model.AnalysisType <> AnalysisTypeType.Static3D And model.AnalysisType <> AnalysisTypeType.StaticAxi And model.AnalysisType <> AnalysisTypeType.DynResp2D And model.AnalysisType <> AnalysisTypeType.DynResp3D And model.AnalysisType <> AnalysisTypeType.DynRespAxi And model.AnalysisType <> AnalysisTypeType.Eigen3D And model.AnalysisType <> AnalysisTypeType.Nonlinear3D Then
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension.All, ElementType.Continuum))
                If el.HasMechanics Then
                    ' The full tensor at each point is reduced to one scalar, so only the
                    ' StressVonMises element id is written for continuum elements.
                    Dim s = ElementStressFunctions.StressContinuumOneElement(model.AnalysisType, el, globalTemperatureDiffs, fieldVariables, poses(el.ElemId), True, model.IncompatibleModeHex8)
                    If s IsNot Nothing Then
                        For pt = 1 To el.Etype
                            fieldVariables.ElementValue(FieldVariableType.StressVonMises, el.ElemId, pt) = SolutionVariableCollection.VonMisesEquivalentStress(s(pt))
                        Next
                    End If
                End If
            Next

            'shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                Dim ndr = fieldVariables.NodeRotations(el, 3)
                If ndu IsNot Nothing And ndr IsNot Nothing Then
                    Dim st As New ShellStresses(ndu, ndr, globalTemperatureDiffs, el, poses(el.ElemId), False)
                    For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                        For sp = -1 To 1 Step 1
                            For pt = 1 To el.Etype
                                ' Each ply, position and point gets its own value, filling exactly
                                ' the ply ids that ComponentsStatic lists after the base and top
                                ' ids.
                                Dim vm = SolutionVariableCollection.VonMisesEquivalentStress(st(lay, sp, pt))
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressVonMises, lay, sp), el.ElemId, pt) = vm
                            Next
                        Next
                    Next
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Recomputes ply von Mises from stored ply UU..WU values for every shell, ply and position. A
    ''' ply position is skipped when HasAllElementVariables finds a missing component at point 1.
    ''' This method has no marker check and overwrites any existing ply von Mises values, so its
    ''' callers test the ply-bottom item first.
    ''' </summary>
    Private Sub GenerateShellStressVonMises(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection)
        'Elements must have ply stresses before calling this method
        For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
            For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                For sp = -1 To 1 Step 1
                    Dim sc(5) As FieldVariableType
                    sc(0) = FieldVariableNames.PlyVariable(FieldVariableType.StressUU, lay, sp)
                    sc(1) = FieldVariableNames.PlyVariable(FieldVariableType.StressVV, lay, sp)
                    sc(2) = FieldVariableNames.PlyVariable(FieldVariableType.StressWW, lay, sp)
                    sc(3) = FieldVariableNames.PlyVariable(FieldVariableType.StressUV, lay, sp)
                    sc(4) = FieldVariableNames.PlyVariable(FieldVariableType.StressVW, lay, sp)
                    sc(5) = FieldVariableNames.PlyVariable(FieldVariableType.StressWU, lay, sp)
                    ' The six ply ids for this layer and position are checked together, so one
                    ' missing component skips all points of that position.
                    If HasAllElementVariables(fieldVariables, sc, el.ElemId) Then
                        For pt = 1 To el.Etype
                            Dim stss As Vector6
                            stss.UU = fieldVariables.ElementValue(sc(0), el.ElemId, pt)
                            stss.VV = fieldVariables.ElementValue(sc(1), el.ElemId, pt)
                            stss.WW = fieldVariables.ElementValue(sc(2), el.ElemId, pt)
                            stss.UV = fieldVariables.ElementValue(sc(3), el.ElemId, pt)
                            stss.VW = fieldVariables.ElementValue(sc(4), el.ElemId, pt)
                            stss.WU = fieldVariables.ElementValue(sc(5), el.ElemId, pt)
                            Dim vm = SolutionVariableCollection.VonMisesEquivalentStress(stss)
                            fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressVonMises, lay, sp), el.ElemId, pt) = vm
                        Next
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Mystran path. Continuum von Mises comes from stored XX..ZX element values and shell von
    ''' Mises from GenerateShellStressVonMises. It runs only for Static3D and Eigen3D, and only when
    ''' neither the element-level nor the ply-bottom von Mises item exists yet.
    ''' </summary>
    Private Sub GenerateStressVonMisesMystran(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection)
        If fieldVariables.ElementItem(FieldVariableType.StressVonMises) IsNot Nothing Or fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressVonMises)) IsNot Nothing Then
            'Do nothing
        ElseIf model.AnalysisType <> AnalysisTypeType.Static3D And model.AnalysisType <> AnalysisTypeType.Eigen3D Then
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension.All, ElementType.Continuum))
                ' ss stays Nothing when any component is missing at point 1, which skips the
                ' element. Otherwise ReDim sizes it 0..Etype, leaving slot 0 unused.
                Dim ss() As Vector6 = Nothing
                If HasAllElementVariables(fieldVariables, FieldMacroCommon.StressTensorComponents, el.ElemId) Then
                    ReDim ss(el.Etype)
                    For pt = 1 To el.Etype
                        ss(pt).XX = fieldVariables.ElementValue(FieldVariableType.StressXX, el.ElemId, pt)
                        ss(pt).YY = fieldVariables.ElementValue(FieldVariableType.StressYY, el.ElemId, pt)
                        ss(pt).ZZ = fieldVariables.ElementValue(FieldVariableType.StressZZ, el.ElemId, pt)
                        ss(pt).XY = fieldVariables.ElementValue(FieldVariableType.StressXY, el.ElemId, pt)
                        ss(pt).YZ = fieldVariables.ElementValue(FieldVariableType.StressYZ, el.ElemId, pt)
                        ss(pt).ZX = fieldVariables.ElementValue(FieldVariableType.StressZX, el.ElemId, pt)
                    Next
                End If

                ' Separating the read from the write means an element is written only after all
                ' its points were loaded.
                If ss IsNot Nothing Then
                    For pt = 1 To el.Etype
                        fieldVariables.ElementValue(FieldVariableType.StressVonMises, el.ElemId, pt) = SolutionVariableCollection.VonMisesEquivalentStress(ss(pt))
                    Next
                End If
            Next

            'shells
            GenerateShellStressVonMises(model, fieldVariables)
        End If
    End Sub
    ''' <summary>
    ''' Like GenerateStressVonMises, but each point's principal stresses go through TrescaStress.
    ''' Continuum elements use global stresses (flag True) and shells ShellStresses with False. The
    ''' Tresca value depends only on principal stresses, so the frame does not change it.
    ''' </summary>
    Private Sub GenerateTrescaStress(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' Same skip rule as the von Mises generator, keyed on the Tresca element item or its
        ' ply-bottom variant.
        If fieldVariables.ElementItem(FieldVariableType.StressTresca) IsNot Nothing Or fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressTresca)) IsNot Nothing Then
            'Do nothing
        ElseIf model.AnalysisType <> AnalysisTypeType.MinCode And model.AnalysisType <> AnalysisTypeType.Static3D And model.AnalysisType <> AnalysisTypeType.StaticAxi And model.AnalysisType <> AnalysisTypeType.DynResp2D And model.AnalysisType <> AnalysisTypeType.DynResp3D And model.AnalysisType <> AnalysisTypeType.DynRespAxi And model.AnalysisType <> AnalysisTypeType.Eigen3D And model.AnalysisType <> AnalysisTypeType.Nonlinear3D Then
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension.All, ElementType.Continuum))
                If el.HasMechanics Then
                    Dim s = ElementStressFunctions.StressContinuumOneElement(model.AnalysisType, el, globalTemperatureDiffs, fieldVariables, poses(el.ElemId), True, model.IncompatibleModeHex8)
                    If s IsNot Nothing Then
                        For pt = 1 To el.Etype
                            Dim p1, p2, p3 As Double
                            ' Principal values are computed per point from that point's own
                            ' tensor; nothing is averaged across points before this step.
                            SolutionVariableCollection.PrincipalStress3D(s(pt), p1, p2, p3)
                            Dim st = SolutionVariableCollection.TrescaStress(p1, p2, p3)
                            fieldVariables.ElementValue(FieldVariableType.StressTresca, el.ElemId, pt) = st
                        Next
                    End If
                End If
            Next

            'shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                Dim ndr = fieldVariables.NodeRotations(el, 3)
                If ndu IsNot Nothing And ndr IsNot Nothing Then
                    ' Flag False as in the von Mises shells; the principal stresses, and so
                    ' Tresca, are the same in either frame.
                    Dim st As New ShellStresses(ndu, ndr, globalTemperatureDiffs, el, poses(el.ElemId), False)
                    For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                        For sp = -1 To 1 Step 1
                            For pt = 1 To el.Etype
                                Dim p1, p2, p3 As Double
                                SolutionVariableCollection.PrincipalStress3D(st(lay, sp, pt), p1, p2, p3)
                                Dim tresca = SolutionVariableCollection.TrescaStress(p1, p2, p3)
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressTresca, lay, sp), el.ElemId, pt) = tresca
                            Next
                        Next
                    Next
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Principal strains from total strains, for 3D continuum elements only and for 3D shells with
    ''' ply strains in local axes. Shear terms are halved in place before the eigenvalue step, the
    ''' same engineering-to-tensor step used in GenerateForCcx. The method skips when the
    ''' element-level item exists, and for analysis types outside the listed set, which excludes
    ''' Eigen3D and Nonlinear3D.
    ''' </summary>
    Private Sub GeneratePrincipalStrain(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose), ByVal modelDimensions As Integer)
        ' Only the element-level item is checked here, not its ply-bottom variant, so shell-only
        ' results do not stop a rerun.
        If fieldVariables.ElementItem(FieldVariableType.PrincipalStrain1) IsNot Nothing Then
            'Skip
        ElseIf model.AnalysisType <> AnalysisTypeType.MinCode And model.AnalysisType <> AnalysisTypeType.Static3D And model.AnalysisType <> AnalysisTypeType.StaticAxi And model.AnalysisType <> AnalysisTypeType.DynResp2D And model.AnalysisType <> AnalysisTypeType.DynResp3D And model.AnalysisType <> AnalysisTypeType.DynRespAxi Then
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Continuum))
                If el.HasMechanics Then
                    ' modelDimensions comes from Generate: 3 for a 3D model, otherwise 2.
                    Dim u = fieldVariables.NodeDisplacements(el, modelDimensions)
                    If u IsNot Nothing Then
                        ' The halving changes this element's strain array only inside the loop;
                        ' the values stored are the principal strains, not the halved components.
                        Dim s = SolutionVariableCollection.TotalStrainContinuum(el, u, poses(el.ElemId), model.IncompatibleModeHex8)
                        For pt = 1 To el.Etype
                            s(pt).XY /= 2
                            s(pt).YZ /= 2
                            s(pt).ZX /= 2
                            Dim p1, p2, p3 As Double
                            SolutionVariableCollection.PrincipalStress3D(s(pt), p1, p2, p3)
                            fieldVariables.ElementValue(FieldVariableType.PrincipalStrain1, el.ElemId, pt) = p1
                            fieldVariables.ElementValue(FieldVariableType.PrincipalStrain2, el.ElemId, pt) = p2
                            fieldVariables.ElementValue(FieldVariableType.PrincipalStrain3, el.ElemId, pt) = p3
                        Next
                    End If
                End If
            Next

            'shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                If el.HasMechanics Then
                    ' The CurvedShell is created before the displacement check and is disposed at
                    ' End Using whether or not ply strains were written.
                    Using st As CurvedShell = CurvedShell.Create(el, poses(el.ElemId), Nothing)
                        Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                        Dim ndr = fieldVariables.NodeRotations(el, 3)
                        If ndu IsNot Nothing AndAlso ndr IsNot Nothing Then
                            For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                                For sp = -1 To 1 Step 1
                                    Dim zeta = st.TCoordinate(lay, sp)
                                    Dim st6 = st.StrainLocalAtNodes(ndu, ndr, zeta)
                                    For pt = 1 To el.Etype
                                        ' Shell shears are halved under their UU..WU names because
                                        ' StrainLocalAtNodes results are read in local axes; the
                                        ' eigenvalues do not depend on which frame is used.
                                        st6(pt).UV = st6(pt).UV / 2
                                        st6(pt).VW = st6(pt).VW / 2
                                        st6(pt).WU = st6(pt).WU / 2
                                        Dim i1, i2, i3 As Double
                                        SolutionVariableCollection.PrincipalStress3D(st6(pt), i1, i2, i3)
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain1, lay, sp), el.ElemId, pt) = i1
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain2, lay, sp), el.ElemId, pt) = i2
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain3, lay, sp), el.ElemId, pt) = i3
                                    Next
                                Next
                            Next
                        End If
                    End Using
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Stores total strains as returned, without the halving the principal-strain paths apply.
    ''' Continuum values are computed for 3D elements only, and shell values per ply and position in
    ''' global axes via StrainGlobalAtNodes. The skip rules follow GeneratePrincipalStrain, except
    ''' that the ply-bottom item also counts as already present.
    ''' </summary>
    Private Sub GenerateStrain(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.StrainXX) IsNot Nothing Or fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StrainXX)) IsNot Nothing Then
            'skip
        ElseIf model.AnalysisType <> AnalysisTypeType.MinCode And model.AnalysisType <> AnalysisTypeType.Static3D And model.AnalysisType <> AnalysisTypeType.StaticAxi And model.AnalysisType <> AnalysisTypeType.DynResp2D And model.AnalysisType <> AnalysisTypeType.DynResp3D And model.AnalysisType <> AnalysisTypeType.DynRespAxi Then
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Continuum))
                If el.HasMechanics Then
                    ' Displacements are requested with 3 components here, whereas
                    ' GeneratePrincipalStrain passes the model's dimension count.
                    Dim u = fieldVariables.NodeDisplacements(el, 3)
                    If u IsNot Nothing Then
                        ' Stored components are the six values StrainXX..StrainZX, matching the ε
                        ' and γ keys of ComponentsStatic.
                        Dim s = SolutionVariableCollection.TotalStrainContinuum(el, u, poses(el.ElemId), model.IncompatibleModeHex8)
                        For pt = 1 To el.Etype
                            fieldVariables.ElementValue(FieldVariableType.StrainXX, el.ElemId, pt) = s(pt).XX
                            fieldVariables.ElementValue(FieldVariableType.StrainYY, el.ElemId, pt) = s(pt).YY
                            fieldVariables.ElementValue(FieldVariableType.StrainZZ, el.ElemId, pt) = s(pt).ZZ
                            fieldVariables.ElementValue(FieldVariableType.StrainXY, el.ElemId, pt) = s(pt).XY
                            fieldVariables.ElementValue(FieldVariableType.StrainYZ, el.ElemId, pt) = s(pt).YZ
                            fieldVariables.ElementValue(FieldVariableType.StrainZX, el.ElemId, pt) = s(pt).ZX
                        Next
                    End If
                End If
            Next

            'shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                If el.HasMechanics Then
                    Using st As CurvedShell = CurvedShell.Create(el, poses(el.ElemId), Nothing)
                        Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                        Dim ndr = fieldVariables.NodeRotations(el, 3)
                        If ndu IsNot Nothing AndAlso ndr IsNot Nothing Then
                            For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                                For sp = -1 To 1 Step 1
                                    Dim zeta = st.TCoordinate(lay, sp)
                                    ' Global-axis strains are used here, whereas
                                    ' GeneratePrincipalStrain and the ply-coordinate strain use
                                    ' local-axis strains.
                                    Dim st6 = st.StrainGlobalAtNodes(ndu, ndr, zeta)
                                    For pt = 1 To el.Etype
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainXX, lay, sp), el.ElemId, pt) = st6(pt).XX
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainYY, lay, sp), el.ElemId, pt) = st6(pt).YY
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainZZ, lay, sp), el.ElemId, pt) = st6(pt).ZZ
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainXY, lay, sp), el.ElemId, pt) = st6(pt).XY
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainYZ, lay, sp), el.ElemId, pt) = st6(pt).YZ
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainZX, lay, sp), el.ElemId, pt) = st6(pt).ZX
                                    Next
                                Next
                            Next
                        End If
                    End Using
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Principal stresses for the Internal solver. Continuum values come from global stress tensors
    ''' (flag True), and shell values from ShellStresses with flag False for each ply and position.
    ''' Principal values do not depend on the frame, so either flag gives the same numbers. The skip
    ''' rule matches GenerateStress.
    ''' </summary>
    Private Sub GeneratePrincipalStress(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.StressPrincipal1) IsNot Nothing Or fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressPrincipal1)) IsNot Nothing Then
            'Nothing to do
        ElseIf model.AnalysisType <> AnalysisTypeType.MinCode And model.AnalysisType <> AnalysisTypeType.Static3D And model.AnalysisType <> AnalysisTypeType.StaticAxi And model.AnalysisType <> AnalysisTypeType.DynResp2D And model.AnalysisType <> AnalysisTypeType.DynResp3D And model.AnalysisType <> AnalysisTypeType.DynRespAxi And model.AnalysisType <> AnalysisTypeType.Eigen3D And model.AnalysisType <> AnalysisTypeType.Nonlinear3D Then
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension.All, ElementType.Continuum))
                If el.HasMechanics Then
                    Dim s = ElementStressFunctions.StressContinuumOneElement(model.AnalysisType, el, globalTemperatureDiffs, fieldVariables, poses(el.ElemId), True, model.IncompatibleModeHex8)
                    If s IsNot Nothing Then
                        For pt = 1 To el.Etype
                            Dim p1, p2, p3 As Double
                            SolutionVariableCollection.PrincipalStress3D(s(pt), p1, p2, p3)
                            fieldVariables.ElementValue(FieldVariableType.StressPrincipal1, el.ElemId, pt) = p1
                            fieldVariables.ElementValue(FieldVariableType.StressPrincipal2, el.ElemId, pt) = p2
                            fieldVariables.ElementValue(FieldVariableType.StressPrincipal3, el.ElemId, pt) = p3
                        Next
                    End If
                End If
            Next

            'shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                If el.HasMechanics Then
                    Using st As CurvedShell = CurvedShell.Create(el, poses(el.ElemId), Nothing)
                        Dim ndu = fieldVariables.NodeDisplacements(el, 3)
                        Dim ndr = fieldVariables.NodeRotations(el, 3)
                        If ndu IsNot Nothing AndAlso ndr IsNot Nothing Then
                            ' The ply stresses come from this ShellStresses object, built inside
                            ' the Using block once displacements and rotations were found.
                            Dim st2 As New ShellStresses(ndu, ndr, globalTemperatureDiffs, el, poses(el.ElemId), False)
                            For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                                For sp = -1 To 1 Step 1
                                    For pt = 1 To el.Etype
                                        Dim p1, p2, p3 As Double
                                        ' Each ply, position and point gets its own three
                                        ' principal values, stored in the order PrincipalStress3D
                                        ' returns them.
                                        SolutionVariableCollection.PrincipalStress3D(st2(lay, sp, pt), p1, p2, p3)
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal1, lay, sp), el.ElemId, pt) = p1
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal2, lay, sp), el.ElemId, pt) = p2
                                        fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal3, lay, sp), el.ElemId, pt) = p3
                                    Next
                                Next
                            Next
                        End If
                    End Using
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Radioss path: principal stresses derived from stress components already held in the
    ''' collection, with no analysis-type check. Continuum elements read XX..ZX, and shells read ply
    ''' UU..WU for every ply and position. An element or ply position missing any component at point
    ''' 1 is skipped.
    ''' </summary>
    Private Sub GeneratePrincipalStressOpenRadioss(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection)
        If fieldVariables.ElementItem(FieldVariableType.StressPrincipal1) IsNot Nothing Or fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressPrincipal1)) IsNot Nothing Then
            'Nothing to do
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension.All, ElementType.Continuum))
                Dim s() As Vector6 = Nothing
                ' The completeness test covers point 1 only; the remaining points are read as they
                ' are.
                If HasAllElementVariables(fieldVariables, FieldMacroCommon.StressTensorComponents, el.ElemId) Then
                    ReDim s(el.Etype)
                    For pt = 1 To el.Etype
                        s(pt).XX = fieldVariables.ElementValue(FieldVariableType.StressXX, el.ElemId, pt)
                        s(pt).YY = fieldVariables.ElementValue(FieldVariableType.StressYY, el.ElemId, pt)
                        s(pt).ZZ = fieldVariables.ElementValue(FieldVariableType.StressZZ, el.ElemId, pt)
                        s(pt).XY = fieldVariables.ElementValue(FieldVariableType.StressXY, el.ElemId, pt)
                        s(pt).YZ = fieldVariables.ElementValue(FieldVariableType.StressYZ, el.ElemId, pt)
                        s(pt).ZX = fieldVariables.ElementValue(FieldVariableType.StressZX, el.ElemId, pt)
                    Next
                End If

                ' s is Nothing for elements that failed the check, so they get no principal
                ' values.
                If s IsNot Nothing Then
                    For pt = 1 To el.Etype
                        Dim p1, p2, p3 As Double
                        SolutionVariableCollection.PrincipalStress3D(s(pt), p1, p2, p3)
                        fieldVariables.ElementValue(FieldVariableType.StressPrincipal1, el.ElemId, pt) = p1
                        fieldVariables.ElementValue(FieldVariableType.StressPrincipal2, el.ElemId, pt) = p2
                        fieldVariables.ElementValue(FieldVariableType.StressPrincipal3, el.ElemId, pt) = p3
                    Next
                End If
            Next

            'shells
            For Each el In (New FilteredElements(model, Dimension._3D, ElementType.Shell))
                For lay = 1 To el.MaterialNeverNone.NumberOfPliesCompositeOrNot
                    For sp = -1 To 1 Step 1
                        Dim sc(5) As FieldVariableType
                        sc(0) = FieldVariableNames.PlyVariable(FieldVariableType.StressUU, lay, sp)
                        sc(1) = FieldVariableNames.PlyVariable(FieldVariableType.StressVV, lay, sp)
                        sc(2) = FieldVariableNames.PlyVariable(FieldVariableType.StressWW, lay, sp)
                        sc(3) = FieldVariableNames.PlyVariable(FieldVariableType.StressUV, lay, sp)
                        sc(4) = FieldVariableNames.PlyVariable(FieldVariableType.StressVW, lay, sp)
                        sc(5) = FieldVariableNames.PlyVariable(FieldVariableType.StressWU, lay, sp)
                        ' Shell values are read under the UU..WU names, which is why Dependencies
                        ' lists StressUU for this solver.
                        If HasAllElementVariables(fieldVariables, sc, el.ElemId) Then
                            For pt = 1 To el.Etype
                                Dim st As Vector6
                                st.UU = fieldVariables.ElementValue(sc(0), el.ElemId, pt)
                                st.VV = fieldVariables.ElementValue(sc(1), el.ElemId, pt)
                                st.WW = fieldVariables.ElementValue(sc(2), el.ElemId, pt)
                                st.UV = fieldVariables.ElementValue(sc(3), el.ElemId, pt)
                                st.VW = fieldVariables.ElementValue(sc(4), el.ElemId, pt)
                                st.WU = fieldVariables.ElementValue(sc(5), el.ElemId, pt)
                                Dim p1, p2, p3 As Double
                                SolutionVariableCollection.PrincipalStress3D(st, p1, p2, p3)
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal1, lay, sp), el.ElemId, pt) = p1
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal2, lay, sp), el.ElemId, pt) = p2
                                fieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal3, lay, sp), el.ElemId, pt) = p3
                            Next
                        End If
                    Next
                Next
            Next

        End If
    End Sub
    ''' <summary>
    ''' Radioss principal strains for continuum elements only. They are built from stored strain
    ''' components with the engineering shears halved on read, and the method is skipped entirely
    ''' once the element-level item exists.
    ''' </summary>
    Private Sub GeneratePrincipalStrainOpenRadioss(ByVal model As Bridador.ModelData, ByVal fieldVariables As SolutionVariableCollection)
        If fieldVariables.ElementItem(FieldVariableType.PrincipalStrain1) IsNot Nothing Then
            'Skip
        Else
            'volumes
            For Each el In (New FilteredElements(model, Dimension.All, ElementType.Continuum))
                If HasAllElementVariables(fieldVariables, FieldMacroCommon.StrainVectorComponents, el.ElemId) Then
                    For pt = 1 To el.Etype
                        Dim s As Vector6
                        s.XX = fieldVariables.ElementValue(FieldVariableType.StrainXX, el.ElemId, pt)
                        s.YY = fieldVariables.ElementValue(FieldVariableType.StrainYY, el.ElemId, pt)
                        s.ZZ = fieldVariables.ElementValue(FieldVariableType.StrainZZ, el.ElemId, pt)
                        ' For γXY = 0.004 stored, 0.002 enters the tensor, so a pure-shear state
                        ' with zero normal strains yields principal values of +0.002 and -0.002.
                        s.XY = fieldVariables.ElementValue(FieldVariableType.StrainXY, el.ElemId, pt) / 2
                        s.YZ = fieldVariables.ElementValue(FieldVariableType.StrainYZ, el.ElemId, pt) / 2
                        s.ZX = fieldVariables.ElementValue(FieldVariableType.StrainZX, el.ElemId, pt) / 2
                        Dim p1, p2, p3 As Double
                        SolutionVariableCollection.PrincipalStress3D(s, p1, p2, p3)
                        fieldVariables.ElementValue(FieldVariableType.PrincipalStrain1, el.ElemId, pt) = p1
                        fieldVariables.ElementValue(FieldVariableType.PrincipalStrain2, el.ElemId, pt) = p2
                        fieldVariables.ElementValue(FieldVariableType.PrincipalStrain3, el.ElemId, pt) = p3
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Entry point that fills the collection with this macro's values for the model's solver.
    ''' Internal computes from displacements and rotations through the private generators, then
    ''' averages to nodes. CCX optionally averages first and then derives node invariants. Radioss,
    ''' Mystran and CodeAster derive the values their results lack and then average. What is written
    ''' depends on both solver and macro; unmatched macros fall through to averaging only.
    ''' </summary>
    Public Overrides Sub Generate(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal time As Double?, ByVal temperatures As GlobalVector, ByVal globalTemperatureDiffs() As Double, ByVal poses As List(Of ElementPose), ByVal modeFrequency As Double?)
        Select Case model.Solver
            Case SolverType.Internal
                ' Stress macros are not generated at all when the model applies stress stiffness;
                ' strain macros still are. In that case nothing runs, not even NodeAveraging.
                If Not (IsStress And model.StressStiffnessApply()) Then
                    Dim dims As Integer
                    ' dims is used only by GeneratePrincipalStrain, for its displacement request.
                    If model.Is3D Then
                        dims = 3
                    Else
                        dims = 2
                    End If

                    ' The Green-Lagrange macros have no case here, so for them only NodeAveraging
                    ' runs.
                    Select Case MacroId
                        Case FieldVariableType.StressUU
                            GenerateStressInElementCoordinates(model, fieldVariables, time, globalTemperatureDiffs, poses)
                        Case FieldVariableType.StressVonMises
                            GenerateStressVonMises(model, fieldVariables, globalTemperatureDiffs, poses)
                        Case FieldVariableType.StrainXX
                            GenerateStrain(model, fieldVariables, globalTemperatureDiffs, poses)
                        Case FieldVariableType.StressPrincipal1
                            GeneratePrincipalStress(model, fieldVariables, globalTemperatureDiffs, poses)
                        Case FieldVariableType.StressXX
                            GenerateStress(model, fieldVariables, globalTemperatureDiffs, poses)
                        Case FieldVariableType.PrincipalStrain1
                            GeneratePrincipalStrain(model, fieldVariables, globalTemperatureDiffs, poses, dims)
                        Case FieldVariableType.StressTresca
                            GenerateTrescaStress(model, fieldVariables, globalTemperatureDiffs, poses)
                        Case FieldVariableType.Stress11
                            GenerateStressInPlyCoordinates(model, fieldVariables, globalTemperatureDiffs, poses)
                        Case FieldVariableType.Strain11
                            GenerateStrainInPlyCoordinates(model, fieldVariables, globalTemperatureDiffs, poses)
                    End Select

                    ' Runs after the generator so that newly written element values are averaged
                    ' to nodes. It also runs when the generator skipped because values already
                    ' existed.
                    NodeAveraging(model, fieldVariables)
                End If
            Case SolverType.CCX
                ' With Femaster results, element values are averaged first, and then every stress,
                ' strain and Green-Lagrange component gets a nodal averaged variable.
                ' GenerateForCcx needs these because it reads node items only. Without Femaster,
                ' the node items must already be in the collection or GenerateForCcx exits early.
                If model.Femaster Then
                    NodeAveraging(model, fieldVariables)
                    For Each groupIds In {FieldMacroCommon.StressTensorComponents, FieldMacroCommon.StrainVectorComponents, FieldMacroCommon.GreenLagrangeStrainComponents}
                        For Each fv As FieldVariableType In groupIds
                            ' All three component groups are averaged whatever the macro, so the
                            ' later derivation finds its sources regardless of which macro asked.
                            fieldVariables.GenerateNodalAveragedFieldVariable(model.Mesh, fv)
                        Next
                    Next
                End If
                ' Runs for every CCX model after any averaging, so the averaged node components
                ' must be created before this call, never after it.
                GenerateForCcx(model, fieldVariables)
            ' Radioss derives principal stress, principal strain and shell von Mises. Continuum
            ' von Mises is not derived here.
            Case SolverType.Radioss
                Select Case MacroId
                    Case FieldVariableType.StressPrincipal1
                        GeneratePrincipalStressOpenRadioss(model, fieldVariables)
                    Case FieldVariableType.PrincipalStrain1
                        GeneratePrincipalStrainOpenRadioss(model, fieldVariables)
                    Case FieldVariableType.StressVonMises
                        ' The ply-bottom check stands in for the marker that
                        ' GenerateShellStressVonMises lacks, so existing shell von Mises results
                        ' are not overwritten.
                        If fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressVonMises)) Is Nothing Then
                            GenerateShellStressVonMises(model, fieldVariables)
                        End If
                End Select

                NodeAveraging(model, fieldVariables)
            ' Only von Mises has a Mystran generator; NodeAveraging runs for every macro
            ' afterwards.
            Case SolverType.Mystran
                Select Case MacroId
                    Case FieldVariableType.StressVonMises
                        GenerateStressVonMisesMystran(model, fieldVariables)
                End Select

                NodeAveraging(model, fieldVariables)
            Case SolverType.CodeAster
                Select Case MacroId
                    Case FieldVariableType.StressVonMises
                        If fieldVariables.ElementItem(FieldVariableNames.Bottom(FieldVariableType.StressVonMises)) Is Nothing Then
                            GenerateShellStressVonMises(model, fieldVariables)
                        End If
                End Select
                ' CodeAster averages to nodes only for StressUU and StressVonMises; the other
                ' macros keep element values only.
                If MacroId = FieldVariableType.StressUU Or MacroId = FieldVariableType.StressVonMises Then
                    NodeAveraging(model, fieldVariables)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Lists the field variables that must be available before Generate runs for this macro and
    ''' solver. For Internal these are displacement-type results, plus ElectricPotential for the
    ''' stress macros. For the external solvers they are the component macros the derivations read.
    ''' Any unlisted combination, including the Green-Lagrange macros on Internal, returns an empty
    ''' list.
    ''' </summary>
    Public Overrides Function Dependencies(ByVal solver As SolverType) As IList(Of FieldVariableType)
        Select Case solver
            Case SolverType.Internal
                Select Case MacroId
                    Case FieldVariableType.StressUU
                        ' Array literals are returned as IList, so these results are fixed-size,
                        ' while the fallback at the end is a growable List.
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX, FieldVariableType.ElectricPotential}
                    Case FieldVariableType.StressXX
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX, FieldVariableType.ElectricPotential}
                    Case FieldVariableType.StressVonMises
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX, FieldVariableType.ElectricPotential}
                    Case FieldVariableType.StressPrincipal1
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX, FieldVariableType.ElectricPotential}
                    Case FieldVariableType.StrainXX
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                    Case FieldVariableType.PrincipalStrain1
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                    Case FieldVariableType.StressTresca
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX, FieldVariableType.ElectricPotential}
                    Case FieldVariableType.Stress11
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                    Case FieldVariableType.Strain11
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                End Select
            Case SolverType.CCX
                Select Case MacroId
                    Case FieldVariableType.StressVonMises
                        Return {FieldVariableType.StressXX}
                    Case FieldVariableType.StressPrincipal1
                        Return {FieldVariableType.StressXX}
                    Case FieldVariableType.PrincipalStrain1
                        ' CCX principal strain needs both strain families because GenerateForCcx
                        ' picks between them by analysis type.
                        Return {FieldVariableType.StrainXX, FieldVariableType.GreenLagrangeStrainXX}
                    Case FieldVariableType.StressTresca
                        Return {FieldVariableType.StressXX}
                    Case FieldVariableType.GreenLagrangePrincipalStrain1
                        Return {FieldVariableType.GreenLagrangeStrainXX}
                End Select
            Case SolverType.Radioss
                Select Case MacroId
                    Case FieldVariableType.StressPrincipal1
                        ' Both are listed because the Radioss generator reads XX..ZX for continuum
                        ' elements and ply UU..WU for shells.
                        Return {FieldVariableType.StressXX, FieldVariableType.StressUU}
                    Case FieldVariableType.PrincipalStrain1
                        Return {FieldVariableType.StrainXX}
                    Case FieldVariableType.StressVonMises
                        Return {FieldVariableType.StressUU}
                End Select
            Case SolverType.Mystran
                Select Case MacroId
                    Case FieldVariableType.StressVonMises
                        ' Mystran von Mises likewise reads global components for volumes and ply
                        ' element-coordinate components for shells.
                        Return {FieldVariableType.StressXX, FieldVariableType.StressUU}
                End Select
            Case SolverType.CodeAster
                Select Case MacroId
                    Case FieldVariableType.StressVonMises
                        Return {FieldVariableType.StressUU}
                End Select
        End Select
        Return New List(Of FieldVariableType)
    End Function
    ''' <summary>
    ''' Returns, as combined flags, the element types for which this macro has values under the
    ''' given solver. Unlisted combinations fall back to ElementType.All, for example StressUU with
    ''' CCX or any Green-Lagrange macro with Internal.
    ''' </summary>
    Public Overrides Function ValidElementTypes(ByVal solver As SolverType) As ElementType
        Select Case MacroId
            Case FieldVariableType.StressUU
                Select Case solver
                    ' Beams appear for StressUU only on Internal, matching the beam point values
                    ' GenerateStressInElementCoordinates writes.
                    Case SolverType.Internal : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                    ' For the external solvers, element-coordinate stress is offered for shells
                    ' only.
                    Case SolverType.Radioss : Return ElementType.Shell
                    Case SolverType.Mystran : Return ElementType.Shell
                    Case SolverType.CodeAster : Return ElementType.Shell
                End Select
            Case FieldVariableType.StressVonMises
                Select Case solver
                    Case SolverType.Internal : Return ElementType.Continuum Or ElementType.Shell
                    Case SolverType.CCX : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                    Case SolverType.Radioss : Return ElementType.Continuum Or ElementType.Shell
                    Case SolverType.Mystran : Return ElementType.Continuum Or ElementType.Shell
                    ' CodeAster von Mises is limited to shells, matching the shell-only derivation
                    ' in Generate.
                    Case SolverType.CodeAster : Return ElementType.Shell
                End Select
            Case FieldVariableType.StrainXX
                Select Case solver
                    Case SolverType.Internal : Return ElementType.Continuum Or ElementType.Shell
                    Case SolverType.CCX : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                    Case SolverType.Radioss : Return ElementType.Continuum
                    Case SolverType.Mystran : Return ElementType.Continuum Or ElementType.Shell
                End Select
            Case FieldVariableType.StressPrincipal1
                Select Case solver
                    Case SolverType.Internal : Return ElementType.Continuum Or ElementType.Shell
                    Case SolverType.CCX : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                    Case SolverType.Radioss : Return ElementType.Continuum Or ElementType.Shell
                End Select
            Case FieldVariableType.StressXX
                Select Case solver
                    Case SolverType.Internal : Return ElementType.Continuum Or ElementType.Shell
                    Case SolverType.CCX : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                    Case SolverType.Radioss : Return ElementType.Continuum
                    Case SolverType.Mystran : Return ElementType.Continuum
                End Select
            Case FieldVariableType.PrincipalStrain1
                Select Case solver
                    Case SolverType.Internal : Return ElementType.Continuum Or ElementType.Shell
                    Case SolverType.CCX : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                    Case SolverType.Radioss : Return ElementType.Continuum
                End Select
            Case FieldVariableType.StressTresca
                Select Case solver
                    Case SolverType.Internal : Return ElementType.Continuum Or ElementType.Shell
                    Case SolverType.CCX : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                End Select
            Case FieldVariableType.GreenLagrangeStrainXX
                Select Case solver
                    Case SolverType.CCX : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                End Select
            Case FieldVariableType.GreenLagrangePrincipalStrain1
                Select Case solver
                    Case SolverType.CCX : Return ElementType.Continuum Or ElementType.Shell Or ElementType.Beam
                End Select
            Case FieldVariableType.Stress11
                Select Case solver
                    ' Ply-coordinate macros are shell-only, since their generators loop over shell
                    ' elements alone.
                    Case SolverType.Internal : Return ElementType.Shell
                End Select
            Case FieldVariableType.Strain11
                Select Case solver
                    Case SolverType.Internal : Return ElementType.Shell
                End Select
        End Select

        Return ElementType.All
    End Function
    ''' <summary>
    ''' Decides whether a macro applies to an analysis type and solver. Every listed macro returns
    ''' False for solvers it has no case for, and ids outside MacroIds throw an exception carrying
    ''' an error code. Each macro keeps its own list, so changes must be made per case.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeStatic(ByVal macroId As FieldVariableType, ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case macroId
            Case FieldVariableType.StressUU
                Select Case solver
                    Case SolverType.Internal
                        ' StressUU on Internal accepts the same seven types that
                        ' GenerateStressInElementCoordinates computes for, so Nonlinear3D is
                        ' excluded here too.
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        ' On the external solvers each macro is tied to a single analysis type,
                        ' for example NonlinearDynResp3D for Radioss.
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.StressVonMises
                Select Case solver
                    Case SolverType.Internal, SolverType.CCX
                        ' Internal and CCX share one list of nine types, which also includes
                        ' Nonlinear3D and NonlinearDynResp3D.
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.StrainXX
                Select Case solver
                    Case SolverType.Internal
                        ' StrainXX on Internal accepts only Static3D and DynResp3D. On CCX it
                        ' accepts the six linear and dynamic types, with no nonlinear ones.
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.StressPrincipal1
                Select Case solver
                    Case SolverType.Internal, SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.StressXX
                Select Case solver
                    Case SolverType.Internal, SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.PrincipalStrain1
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.CCX
                        ' PrincipalStrain1 on CCX includes both nonlinear types, which
                        ' GenerateForCcx serves through the Green-Lagrange-to-logarithmic
                        ' conversion.
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.StressTresca
                Select Case solver
                    Case SolverType.Internal, SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.GreenLagrangeStrainXX
                Select Case solver
                    Case SolverType.CCX
                        ' The Green-Lagrange macros apply only to CCX nonlinear analyses.
                        Return analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.GreenLagrangePrincipalStrain1
                Select Case solver
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.Stress11
                Select Case solver
                    Case SolverType.Internal
                        ' GenerateStressInPlyCoordinates and GenerateStrainInPlyCoordinates call
                        ' ValidityAnalysisType themselves, so this list is also their run guard on
                        ' Internal: Static3D, DynResp3D and Eigen3D.
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.Strain11
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
        End Select
        ' Reached only for ids with no case above, since every case returns on each of its
        ' branches.
        Throw New Exception("E083332")
    End Function
    Public Overrides Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return ValidityAnalysisTypeStatic(MacroId, analysisType, solver)
    End Function
    ''' <summary>
    ''' Marks the six stress macros; the strain and Green-Lagrange macros return False. Generate
    ''' uses this to skip Internal generation when the model applies stress stiffness.
    ''' </summary>
    Public Overrides ReadOnly Property IsStress() As Boolean
        Get
            Select Case MacroId
                Case FieldVariableType.StressXX, FieldVariableType.StressUU, FieldVariableType.StressVonMises, FieldVariableType.StressTresca, FieldVariableType.StressPrincipal1, FieldVariableType.Stress11
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property
End Class
